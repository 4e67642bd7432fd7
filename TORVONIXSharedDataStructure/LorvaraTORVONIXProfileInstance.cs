/*
 * Holds the properties of one deck profile as public settable values, plus its design code,
 * product name and grade. An instance is filled either through the parameterless constructor
 * followed by property setters, or through the long constructor, which copies each argument into
 * the matching property. Nothing is calculated or checked here, so any range rules on these values
 * belong to the code that reads them.
 */
namespace TORVONIXShared.DataStructure
{
    public class LorvaraTORVONIXProfileInstance
    {
        public LorvaraTORVONIXDesignCode DesignCode { get; set; }
        public string ProductName { get; set; }
        public string Grade { get; set; }
        public double Thk { get; set; }
        public double deck_h { get; set; }
        public double deck_wtr { get; set; }
        public double deck_wcr { get; set; }
        public double deck_st { get; set; }
        public double deck_tn { get; set; }
        public double deck_t { get; set; }
        public double deck_ap { get; set; }
        public double deck_wt { get; set; }
        public double deck_yp { get; set; }
        public double deck_Ix { get; set; }
        public double deck_Ixh { get; set; }
        public double deck_MrP { get; set; }
        public double deck_MrN { get; set; }
        public double deck_Mr { get; set; }
        public double deck_Kr { get; set; }
        public double pdlim { get; set; }
        public double deck_Pw { get; set; }
        public double deck_WCC { get; set; }
        public double EIhog_k { get; set; }
        public double EIhog_m { get; set; }
        public int typeofdeck { get; set; }
        public double deck_py { get; set; }
        public double Vdove { get; set; }
        public double deck_TauuRd { get; set; }
        public double deck_intRadius { get; set; }
        public double deck_MfRd { get; set; }
        public double deck_MplRd { get; set; }
        public double deck_PNA { get; set; }
        public double deck_Ape { get; set; }
        /// <summary>
        /// These four properties have no constructor parameter, so they stay 0 after either
        /// constructor until they are set separately.
        /// </summary>
        public double MP_lowerlimit { get; set; }
        public double Interaction_limit { get; set; }
        public double RP_factor { get; set; }
        public double deck_MrNResidual { get; set; }
        public double webcrushUF { get; set; }
        public bool iem_flag { get; set; }
        public double fire_prdmax { get; set; }


        public double deck_FibreDataRefYield { get; set; }


        /// <summary>
        /// Leaves every double at 0, every bool false and the strings and DesignCode null, so
        /// callers must set each needed property after construction.
        /// </summary>
        public LorvaraTORVONIXProfileInstance()
        {

        }

        /// <summary>
        /// Returns null for an instance whose ProductName was never set.
        /// </summary>
        public override string ToString()
        {
            return ProductName;
        }

        /// <summary>
        /// Arguments are positional and do not follow the property declaration order: _deck_TauuRd
        /// comes after _deck_Kr, _iem_flag comes after _deck_WCC, and _fire_prdmax and
        /// _deck_FibreDataRefYield come before _deck_py. Callers must match this list exactly,
        /// since most parameters are doubles and a swap still compiles.
        /// </summary>
        public LorvaraTORVONIXProfileInstance(LorvaraTORVONIXDesignCode designCode, string _ProductName, string _Grade, double _Gauge, double _deck_h, double _deck_wtr, double _deck_wcr, double _deck_st, double _deck_tn, double _deck_t, double _deck_ap, double _deck_wt, double _deck_yp, double _deck_Ix, double deck_Ixh, double _deck_MrP, double _deck_MrN, double _deck_Mr, double _deck_Kr, double _deck_TauuRd, double _pdlim, double _deck_Pw, double _deck_WCC, bool _iem_flag, double _EIhog_k, double _EIhog_m, int _typeofdeck, double _fire_prdmax, double _deck_FibreDataRefYield, double _deck_py, double _Vdove, double _deck_intRadius, double _deck_MfRd, double _deck_MplRd, double _deck_PNA, double _deck_Ape, double webcrushUF)
        {
            this.DesignCode = designCode;
            this.ProductName = _ProductName;
            this.Grade = _Grade;
            // The gauge argument is stored under the name Thk.
            this.Thk = _Gauge;
            this.deck_h = _deck_h;
            this.deck_wtr = _deck_wtr;
            this.deck_wcr = _deck_wcr;
            this.deck_st = _deck_st;
            this.deck_tn = _deck_tn;
            this.deck_t = _deck_t;
            this.deck_ap = _deck_ap;
            this.deck_wt = _deck_wt;
            this.deck_yp = _deck_yp;
            this.deck_Ix = _deck_Ix;
            // The parameter deck_Ixh shares the property's name, so "this." is what makes the left
            // side the property; without it the parameter would be assigned to itself and the
            // property would stay 0.
            this.deck_Ixh = deck_Ixh;
            this.deck_MrP = _deck_MrP;
            this.deck_MrN = _deck_MrN;
            this.deck_Mr = _deck_Mr;
            this.deck_Kr = _deck_Kr;
            this.deck_TauuRd = _deck_TauuRd;
            this.pdlim = _pdlim;
            this.iem_flag = _iem_flag;
            this.deck_Pw = _deck_Pw;
            this.deck_WCC = _deck_WCC;
            this.EIhog_k = _EIhog_k;
            this.EIhog_m = _EIhog_m;
            this.typeofdeck = _typeofdeck;
            this.fire_prdmax = _fire_prdmax;
            this.deck_FibreDataRefYield = _deck_FibreDataRefYield;
            this.deck_py = _deck_py;
            this.Vdove = _Vdove;
            this.deck_intRadius = _deck_intRadius;
            this.deck_MfRd = _deck_MfRd;
            this.deck_MplRd = _deck_MplRd;
            this.deck_PNA = _deck_PNA;
            this.deck_Ape = _deck_Ape;
            // Same as deck_Ixh: the parameter webcrushUF has no underscore, so "this." is needed
            // to reach the property.
            this.webcrushUF = webcrushUF;
        }
    }

}
