/*
 * Holds the concrete grades offered for each design code and concrete weight as shared instances,
 * and finds a grade again from its stored Label. GetNWCGrades and GetLWCGrades compare the code
 * with BS5950 by reference to choose a list, so every other code, Eurocode included, gets the
 * Eurocode list. The string conversion walks both codes' lists in turn, so a Label saved under
 * either code resolves to the same shared instance it came from.
 */
using System;
using System.Linq;

namespace TORVONIXShared.DataStructure
{
    /// <summary>
    /// Concrete strength classes with cylinder (fck) and cube (fcu) strengths in N/mm². BS 5950
    /// grades are named by cube strength, Eurocode classes as fck/fcu; every Label is unique over
    /// the four sets, so a stored Label finds its grade.
    /// </summary>
    public class LorvaraTORVONIXConcreteGrade
    {
        /// <summary>
        /// Returns a new array on each call, so a caller may reorder or edit its list without
        /// touching other callers. The grades inside the array are still the shared instances.
        /// </summary>
        public static LorvaraTORVONIXConcreteGrade[] GetNWCGrades(LorvaraTORVONIXDesignCode code)
        {
            if (code == LorvaraTORVONIXDesignCode.BS5950)
            {
                return new LorvaraTORVONIXConcreteGrade[] { BS_C25, BS_C30, BS_C35, BS_C40 };
            }
            return new LorvaraTORVONIXConcreteGrade[] { EC_C25_30, EC_C28_35, EC_C30_37, EC_C32_40, EC_C35_45, EC_C40_50 };
        }

        /// <summary>
        /// The BS 5950 lightweight grades repeat the fck and fcu of the normal weight grade with
        /// the same number: LC30 and C30 both have fck 25 and fcu 30. The Eurocode lightweight
        /// classes have their own pairs.
        /// </summary>
        public static LorvaraTORVONIXConcreteGrade[] GetLWCGrades(LorvaraTORVONIXDesignCode code)
        {
            if (code == LorvaraTORVONIXDesignCode.BS5950)
            {
                return new LorvaraTORVONIXConcreteGrade[] { BS_LC25, BS_LC30, BS_LC35, BS_LC40 };
            }
            return new LorvaraTORVONIXConcreteGrade[] { EC_LC20_22, EC_LC25_28, EC_LC30_33, EC_LC35_38 };
        }

        /// <summary>
        /// Returns the shared instance with this Label under any code and type; unknown text throws
        /// NotSupportedException.
        /// </summary>
        public static explicit operator LorvaraTORVONIXConcreteGrade(string value)
        {
            // Searches BS 5950 first, then Eurocode, and within each code normal weight before
            // lightweight. Matching is by exact, case-sensitive text, so "C30" returns BS_C30 and
            // "C30/37" returns EC_C30_37, while "c30" or "C30 " throws.
            foreach (LorvaraTORVONIXDesignCode code in new LorvaraTORVONIXDesignCode[] { LorvaraTORVONIXDesignCode.BS5950, LorvaraTORVONIXDesignCode.Eurocode })
            {
                LorvaraTORVONIXConcreteGrade grade = GetNWCGrades(code).Concat(GetLWCGrades(code)).FirstOrDefault(g => g.Label == value);
                if (grade != null)
                {
                    return grade;
                }
            }
            throw new NotSupportedException();
        }

        public override string ToString()
        {
            return Label;
        }

        public string Label { get; private set; }
        public double fck { get; private set; }
        public double fcu { get; private set; }

        //BS5950 normal weight
        public static LorvaraTORVONIXConcreteGrade BS_C25 = new LorvaraTORVONIXConcreteGrade { Label = "C25", fck = 20, fcu = 25 };
        /// <summary>
        /// A BS grade number is its cube strength fcu, so BS_C30 has the same fck and fcu as
        /// EC_C25_30 but a different Label and is a different instance.
        /// </summary>
        public static LorvaraTORVONIXConcreteGrade BS_C30 = new LorvaraTORVONIXConcreteGrade { Label = "C30", fck = 25, fcu = 30 };
        public static LorvaraTORVONIXConcreteGrade BS_C35 = new LorvaraTORVONIXConcreteGrade { Label = "C35", fck = 28, fcu = 35 };
        public static LorvaraTORVONIXConcreteGrade BS_C40 = new LorvaraTORVONIXConcreteGrade { Label = "C40", fck = 32, fcu = 40 };

        //BS5950 light weight
        public static LorvaraTORVONIXConcreteGrade BS_LC25 = new LorvaraTORVONIXConcreteGrade { Label = "LC25", fck = 20, fcu = 25 };
        public static LorvaraTORVONIXConcreteGrade BS_LC30 = new LorvaraTORVONIXConcreteGrade { Label = "LC30", fck = 25, fcu = 30 };
        public static LorvaraTORVONIXConcreteGrade BS_LC35 = new LorvaraTORVONIXConcreteGrade { Label = "LC35", fck = 28, fcu = 35 };
        public static LorvaraTORVONIXConcreteGrade BS_LC40 = new LorvaraTORVONIXConcreteGrade { Label = "LC40", fck = 32, fcu = 40 };

        //Eurocode normal weight
        public static LorvaraTORVONIXConcreteGrade EC_C25_30 = new LorvaraTORVONIXConcreteGrade { Label = "C25/30", fck = 25, fcu = 30 };
        public static LorvaraTORVONIXConcreteGrade EC_C28_35 = new LorvaraTORVONIXConcreteGrade { Label = "C28/35", fck = 28, fcu = 35 };
        public static LorvaraTORVONIXConcreteGrade EC_C30_37 = new LorvaraTORVONIXConcreteGrade { Label = "C30/37", fck = 30, fcu = 37 };
        public static LorvaraTORVONIXConcreteGrade EC_C32_40 = new LorvaraTORVONIXConcreteGrade { Label = "C32/40", fck = 32, fcu = 40 };
        public static LorvaraTORVONIXConcreteGrade EC_C35_45 = new LorvaraTORVONIXConcreteGrade { Label = "C35/45", fck = 35, fcu = 45 };
        public static LorvaraTORVONIXConcreteGrade EC_C40_50 = new LorvaraTORVONIXConcreteGrade { Label = "C40/50", fck = 40, fcu = 50 };

        //Eurocode light weight
        public static LorvaraTORVONIXConcreteGrade EC_LC20_22 = new LorvaraTORVONIXConcreteGrade { Label = "LC20/22", fck = 20, fcu = 22 };
        public static LorvaraTORVONIXConcreteGrade EC_LC25_28 = new LorvaraTORVONIXConcreteGrade { Label = "LC25/28", fck = 25, fcu = 28 };
        public static LorvaraTORVONIXConcreteGrade EC_LC30_33 = new LorvaraTORVONIXConcreteGrade { Label = "LC30/33", fck = 30, fcu = 33 };
        public static LorvaraTORVONIXConcreteGrade EC_LC35_38 = new LorvaraTORVONIXConcreteGrade { Label = "LC35/38", fck = 35, fcu = 38 };
    }
}
