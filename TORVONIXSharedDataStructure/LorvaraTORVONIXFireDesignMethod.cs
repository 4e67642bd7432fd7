using System;

namespace TORVONIXShared.DataStructure
{
    /// <summary>
    /// Fire design methods. BS 5950 values go to the engine's fire_Meth (stSimple 0, stEngi 1) and
    /// Eurocode values to fire_euroMeth (en_FireEuroMeth), so the two sets overlap in number and the
    /// design code picks the set.
    /// </summary>
    public class LorvaraTORVONIXFireDesignMethod
    {
        /// <summary>
        /// Returns the shared instance of the given code's set with this value; any other value
        /// throws NotSupportedException.
        /// </summary>
        public static LorvaraTORVONIXFireDesignMethod Convert(int prisaviaValue, LorvaraTORVONIXDesignCode code)
        {
            if (code == LorvaraTORVONIXDesignCode.BS5950)
            {
                if (LorvaraTORVONIXFireDesignMethod.Simple.PrisaviaValue == prisaviaValue)
                {
                    return LorvaraTORVONIXFireDesignMethod.Simple;
                }
                else if (LorvaraTORVONIXFireDesignMethod.FireEngineering.PrisaviaValue == prisaviaValue)
                {
                    return LorvaraTORVONIXFireDesignMethod.FireEngineering;
                }
            }
            else
            {
                if (LorvaraTORVONIXFireDesignMethod.Bar.PrisaviaValue == prisaviaValue)
                {
                    return LorvaraTORVONIXFireDesignMethod.Bar;
                }
                else if (LorvaraTORVONIXFireDesignMethod.MeshDeck.PrisaviaValue == prisaviaValue)
                {
                    return LorvaraTORVONIXFireDesignMethod.MeshDeck;
                }
                else if (LorvaraTORVONIXFireDesignMethod.FibreBar.PrisaviaValue == prisaviaValue)
                {
                    return LorvaraTORVONIXFireDesignMethod.FibreBar;
                }
            }
            throw new NotSupportedException();
        }

        public override string ToString()
        {
            return Label;
        }

        public string Label { get; private set; }
        public int PrisaviaValue { get; private set; }

        //BS5950
        public static LorvaraTORVONIXFireDesignMethod Simple = new LorvaraTORVONIXFireDesignMethod { Label = "Simple", PrisaviaValue = 0 };
        public static LorvaraTORVONIXFireDesignMethod FireEngineering = new LorvaraTORVONIXFireDesignMethod { Label = "Fire Engineering", PrisaviaValue = 1 };

        //Eurocode: en_FireEuroMeth Eurocode_Standard_Method, UK_NCCI_Method, Eurocode_Fibre_Method
        public static LorvaraTORVONIXFireDesignMethod Bar = new LorvaraTORVONIXFireDesignMethod { Label = "Bar", PrisaviaValue = 0 };
        public static LorvaraTORVONIXFireDesignMethod MeshDeck = new LorvaraTORVONIXFireDesignMethod { Label = "Mesh and Deck", PrisaviaValue = 1 };
        public static LorvaraTORVONIXFireDesignMethod FibreBar = new LorvaraTORVONIXFireDesignMethod { Label = "Fibre and Bar", PrisaviaValue = 2 };
    }
}
