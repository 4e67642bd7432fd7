/*
 * Copies the results of one analysis run from a PRISAVIA object into plain properties that callers
 * read after SetResults has run. SetResults groups the main checks into four design stages of
 * unity factors. It copies scalar loads, section values and fire data, and reads the fire point
 * arrays and the perpendicular and parallel load arrays through the source's 1-based getters. It
 * also samples 51 points of moment, shear and deflection for the diagrams and the table.
 * MaxUnityFactor, Passed and the per-check lookups are worked out from the stage objects on every
 * read, and the class stores no reference to the source after SetResults returns.
 */
using System.Collections.Generic;
using System;
using TORVONIXShared;
using TORVONIXShared.DataStructure;
using System.Linq;

namespace TORVONIXAnalysisOutput
{
    /// <summary>
    /// Output of one composite slab analysis, copied from a PRISAVIA object by SetResults. The four
    /// stages each hold their own unity factors, and the top-level MaxUnityFactor and Passed are
    /// worked out from them. Any property that reads a stage throws until SetResults has run,
    /// because the stages start out null.
    /// </summary>
    public class LorvaraCMFGDAOutput
    {
        /// <summary>
        /// Extracts all the results for a given PRISAVIA. 
        /// </summary>
        /// <remarks>
        /// The results extracted by this function with the properties and functions of this class (See below).
        /// There are a lot of properties in this class -> see the remaining code for the full details.
        /// </remarks>
        /// <param name="PRISAVIA">A PRISAVIA object</param>
        public void SetResults(PRISAVIA.PRISAVIA_DLL.PRISAVIA PRISAVIA)
        {
            // Short alias for the source object. Every value below is read from it, and it lives
            // only as a local, so nothing in this class refers back to it once the method ends.
            var GD = PRISAVIA;

            // CONSTRUCTION STAGE DESIGN CHECKS.
            this.ConstructionStage = new LorvaraTORVONIXDesignStageOutput();

            // Each entry pairs a display label from the private label fields with the source's
            // unity factor and a type value. The lookup properties search for that type value.
            // Entries given no trailing flag take whatever default the constructor declares for
            // it.
            this.ConstructionStage.UnityFactors.Add(new LorvaraTORVONIXUnityFactorOutput(this.Construction_AA_Deck_bending_resistance_check, GD.ufs_aa, LorvaraTORVONIXUnityFactorType.DeckBending));
            this.ConstructionStage.UnityFactors.Add(new LorvaraTORVONIXUnityFactorOutput(this.Construction_BB_Deck_vertical_shear_resistance_check, GD.ufs_bb, LorvaraTORVONIXUnityFactorType.DeckVerticalShear));
            this.ConstructionStage.UnityFactors.Add(new LorvaraTORVONIXUnityFactorOutput(this.Construction_CC_Deck_web_crushing_resistance_check, GD.ufs_cc, LorvaraTORVONIXUnityFactorType.DeckWebCrushing));
            // The trailing flag is true only when noSpans is not 1. The entry is added whatever
            // the flag is, so MomentShearInteractionUF still finds it when the flag is false.
            this.ConstructionStage.UnityFactors.Add(new LorvaraTORVONIXUnityFactorOutput(this.Construction_DD_Interaction_of_bending_moment_and_shear, GD.ufs_dd, LorvaraTORVONIXUnityFactorType.MomentShearInteraction, (GD.noSpans != 1)));
            // Uses the same noSpans condition as the shear interaction entry above, so the two
            // interaction checks always get the same flag in one run.
            this.ConstructionStage.UnityFactors.Add(new LorvaraTORVONIXUnityFactorOutput(this.Construction_EE_Interaction_of_bending_moment_and_web_crushing, GD.ufs_ee, LorvaraTORVONIXUnityFactorType.MomentWebCrush, (GD.noSpans != 1)));

            // NORMAL STAGE DESIGN CHECKS.
            this.NormalStage = new LorvaraTORVONIXDesignStageOutput();

            // The flag is the negation of deck_shutter, so every normal-stage entry gets false
            // when deck_shutter is set. The entries are added in either case.
            this.NormalStage.UnityFactors.Add(new LorvaraTORVONIXUnityFactorOutput(this.Normal_FF_Slab_bending_resistance_check, GD.ufs_ff, LorvaraTORVONIXUnityFactorType.SlabBending, !GD.deck_shutter));
            // The flag needs two conditions: deck_shutter must be false and deck_LongShearMeth
            // must be exactly 1. For example, deck_shutter false with a method value of 2 gives
            // false, and deck_shutter true gives false for any method.
            this.NormalStage.UnityFactors.Add(new LorvaraTORVONIXUnityFactorOutput(this.Normal_GG_Shear_bond_resistance_check, GD.ufs_gg, LorvaraTORVONIXUnityFactorType.SlabShearBond, (!GD.deck_shutter && GD.deck_LongShearMeth == 1)));
            this.NormalStage.UnityFactors.Add(new LorvaraTORVONIXUnityFactorOutput(this.Normal_HH_Vertical_shear_resistance_check, GD.ufs_hh, LorvaraTORVONIXUnityFactorType.SlabVerticalShear, !GD.deck_shutter));
            this.NormalStage.UnityFactors.Add(new LorvaraTORVONIXUnityFactorOutput(this.Normal_PP_Punching_shear_check, GD.ufs_pp, LorvaraTORVONIXUnityFactorType.SlabShearPunch, !GD.deck_shutter));

            // SERVICEABILITY STAGE DESIGN CHECKS.
            this.ServiceabilityStage = new LorvaraTORVONIXDesignStageOutput();

            // Takes no flag, so unlike the other serviceability entries this one does not depend
            // on deck_shutter.
            this.ServiceabilityStage.UnityFactors.Add(new LorvaraTORVONIXUnityFactorOutput(this.Serviceability_II_Deck_deflection_using_construction, GD.ufs_ii, LorvaraTORVONIXUnityFactorType.DeckDefDuringConst));
            // The flag is true only when curProject_icode is 1 and noSpans is not 1. For example,
            // curProject_icode 1 with noSpans 1 gives false, and so does curProject_icode 2 with
            // any span count.
            this.ServiceabilityStage.UnityFactors.Add(new LorvaraTORVONIXUnityFactorOutput(this.Serviceability_i2_SLS_interaction_at_internal_support, GD.ufs_i2, LorvaraTORVONIXUnityFactorType.InteractionAtInternalSpan, (GD.curProject_icode == 1 && GD.noSpans != 1)));
            this.ServiceabilityStage.UnityFactors.Add(new LorvaraTORVONIXUnityFactorOutput(this.Serviceability_KK_Total_deflection_check, GD.ufs_kk, LorvaraTORVONIXUnityFactorType.DeckDefTotal, !GD.deck_shutter));
            this.ServiceabilityStage.UnityFactors.Add(new LorvaraTORVONIXUnityFactorOutput(this.Serviceability_LL_Natural_frequency_check, GD.ufs_ll, LorvaraTORVONIXUnityFactorType.NaturalFrequency, !GD.deck_shutter));
            this.ServiceabilityStage.UnityFactors.Add(new LorvaraTORVONIXUnityFactorOutput(this.Serviceability_JJ_Imposed_load_deflection_check, GD.ufs_jj, LorvaraTORVONIXUnityFactorType.ImposedDef, !GD.deck_shutter));

            // FIRE DESIGN CHECKS.
            this.FireStage = new LorvaraTORVONIXDesignStageOutput();

            // The fire stage holds just this one entry. Its flag follows deck_shutter in the same
            // way as the normal-stage entries.
            this.FireStage.UnityFactors.Add(new LorvaraTORVONIXUnityFactorOutput(this.Fire_MM_design, GD.ufs_mm, LorvaraTORVONIXUnityFactorType.Fire, !GD.deck_shutter));

            // GENERIC RESULTS
            this.Imposed = GD.lLoad_ilo;
            // These descriptive names copy source values that are copied again further down under
            // the source's own names: Imposed and lLoad_ilo, Partitions and lLoad_ilp,
            // CeilingAndServices and lLoad_scs, Finishes and lLoad_sfi, Screeds and lLoad_ssd,
            // WetConcreteWeight and lLoad_dlcW, ReinfSelfWeight and lLoad_reinft. If one mapping
            // of a pair is changed, change the other too or the two properties will disagree.
            this.Partitions = GD.lLoad_ilp;
            this.CeilingAndServices = GD.lLoad_scs;
            this.Finishes = GD.lLoad_sfi;
            this.DeckSelfWeight = GD.deck_wt;
            this.Screeds = GD.lLoad_ssd;
            this.WetConcreteWeight = GD.lLoad_dlcW;
            this.DryConcreteWeight = GD.lLoad_dlc;
            this.ReinfSelfWeight = GD.lLoad_reinft;
            this.NominalSheetThk = GD.deck_tn;
            this.DesignSheetThk = GD.deck_t;
            this.DeckYield = GD.deck_py;
            this.deck_Ix = GD.deck_Ix;
            this.deck_Ixh = GD.deck_Ixh;
            this.AverageInertia = GD.slab_Ix_mean;
            this.ConcreteVolume = GD.slab_vcd;
            this.DeckKr = GD.deck_Kr;
            // The shear-bond coefficient depends on the method. It is deck_Mr when
            // deck_LongShearMeth equals the mk member of LorvaraTORVONIXShearDesignMethod, and
            // deck_tauuRD for any other value.
            this.ShearBondCoeff = GD.deck_LongShearMeth == (int)LorvaraTORVONIXShearDesignMethod.mk ? GD.deck_Mr : GD.deck_tauuRD;
            // From here on most assignments copy a source member into the property of the same
            // name with no conversion.
            this.lLoad_dld = GD.lLoad_dld;
            this.deck_h = GD.deck_h;

            // The span values are copied as given. spanType stays an int, and is not checked
            // against stSINGLE or stDOUBLEorCONTINUOUS here.
            this.spanType = GD.spanType;
            this.span1 = GD.span1;
            this.span2 = GD.span2;
            this.span = GD.span;
            this.deck_leff = GD.deck_leff;
            this.deck_clearSpan = GD.deck_clearSpan;

            this.typeofdeck = GD.typeofdeck;
            this.deck_bearingW = GD.deck_bearingW;

            this.Europsf_gamma_G = GD.Europsf_gamma_G;
            this.Europsf_gamma_Q = GD.Europsf_gamma_Q;

            this.lLoad_dlcW = GD.lLoad_dlcW;
            this.lLoad_dlcp = GD.lLoad_dlcp;
            this.lLoad_reinft = GD.lLoad_reinft;
            this.lLoad_ilc = GD.lLoad_ilc;

            this.cs_VaMMaxOverallShear = GD.cs_VaMMaxOverallShear;
            this.cs_Va = GD.cs_Va;
            this.cs_Vr = GD.cs_Vr;
            this.deck_Prop = GD.deck_Prop;
            this.cs_Pw = GD.cs_Pw;
            this.cs_VaWMaxReac = GD.cs_VaWMaxReac;
            this.cs_xmP = GD.cs_xmP;
            this.cs_Map = GD.cs_Map;
            // Sub-check factors like this one are wrapped with their raw member name as the label
            // and the UnDefined type. They are not added to any stage, so they never affect
            // MaxUnityFactor, Passed or the per-check lookups.
            this.ufs_aaP = new LorvaraTORVONIXUnityFactorOutput("ufs_aaP", GD.ufs_aaP, LorvaraTORVONIXUnityFactorType.UnDefined);
            this.cs_MrP = GD.cs_MrP;
            this.cs_pdist = GD.cs_pdist;
            this.cs_ManW = GD.cs_ManW;
            this.cs_MrN = GD.cs_MrN;
            this.ufs_aaN = new LorvaraTORVONIXUnityFactorOutput("ufs_aaN", GD.ufs_aaN, LorvaraTORVONIXUnityFactorType.UnDefined);
            this.slab_h = GD.slab_h;
            this.cs_def1 = GD.cs_def1;
            this.lLoad_cdLnPcrit = GD.lLoad_cdLnPcrit;
            this.cs_def = GD.cs_def;
            this.lLoad_cdLA = GD.lLoad_cdLA;
            this.lLoad_cdLPcrit = GD.lLoad_cdLPcrit;
            this.lLoad_cdL = GD.lLoad_cdL;
            this.lLoad_cdLnP = GD.lLoad_cdLnP;
            this.lLoad_cdLAnP = GD.lLoad_cdLAnP;
            this.cs_VaW = GD.cs_VaW;
            this.cs_ManWMaxReac = GD.cs_ManWMaxReac;
            this.ufs_ee1 = new LorvaraTORVONIXUnityFactorOutput("ufs_ee1", GD.ufs_ee1, LorvaraTORVONIXUnityFactorType.UnDefined);
            this.ufs_ee2 = new LorvaraTORVONIXUnityFactorOutput("ufs_ee2", GD.ufs_ee2, LorvaraTORVONIXUnityFactorType.UnDefined);
            this.cs_RcUP = GD.cs_RcUP;
            this.cs_ManSLS = GD.cs_ManSLS;
            this.cs_VaSLSMaxHog = GD.cs_VaSLSMaxHog;
            this.ufs_i21 = new LorvaraTORVONIXUnityFactorOutput("ufs_i21", GD.ufs_i21, LorvaraTORVONIXUnityFactorType.UnDefined);
            // Wraps the same source value as the InteractionAtInternalSpan entry in the
            // serviceability stage, but as a separate object with the UnDefined type and no flag.
            // The two objects can therefore differ in how they are classified.
            this.ufs_i2 = new LorvaraTORVONIXUnityFactorOutput("ufs_i2", GD.ufs_i2, LorvaraTORVONIXUnityFactorType.UnDefined);
            this.cs_ManSLSMaxReact = GD.cs_ManSLSMaxReact;
            this.CS_VaMW = GD.CS_VaMW;
            this.deck_MfRd = GD.deck_MfRd;
            this.deck_MplRd = GD.deck_MplRd;
            this.cs_ManWMaxIntermShear = GD.cs_ManWMaxIntermShear;
            this.cs_VAMWMaxIntermShear = GD.cs_VAMWMaxIntermShear;
            this.ufs_dd1 = new LorvaraTORVONIXUnityFactorOutput("ufs_dd1", GD.ufs_dd1, LorvaraTORVONIXUnityFactorType.UnDefined);
            this.ufs_dd2 = new LorvaraTORVONIXUnityFactorOutput("ufs_dd2", GD.ufs_dd2, LorvaraTORVONIXUnityFactorType.UnDefined);
            this.cs_VaSLS = GD.cs_VaSLS;
            this.lLoad_ssd = GD.lLoad_ssd;
            this.lLoad_dlcD = GD.lLoad_dlcD;
            this.lLoad_ilp = GD.lLoad_ilp;
            this.lLoad_ilo = GD.lLoad_ilo;
            this.lLoad_scs = GD.lLoad_scs;
            this.slab_Leff = GD.slab_Leff;
            this.ns_defD = GD.ns_defD;
            this.deck_Ix_dyn = GD.deck_Ix_dyn;
            this.ns_defD = GD.ns_defD;
            this.lLoad_NFL = GD.lLoad_NFL;
            this.lLoad_sfi = GD.lLoad_sfi;
            this.supwidth = GD.supwidth;
            this.out_Fire_total_UDL = GD.out_Fire_total_UDL;
            this.fire_Msag = GD.fire_Msag;
            this.fire_Mr = GD.fire_Mr;
            this.fire_Ma = GD.fire_Ma;
            this.deck_z = GD.deck_z;
            this.deck_dc = GD.deck_dc;
            this.deck_Fcon = GD.deck_Fcon;
            this.ns_Map = GD.ns_Map;
            this.ns_MrP = GD.ns_MrP;
            this.lLoad_idL = GD.lLoad_idL;
            this.lLoad_idLA = GD.lLoad_idLA;
            this.ns_def = GD.ns_def;
            this.slab_alpha = GD.slab_alpha;
            this.slab_Ixc = GD.slab_Ixc;
            this.slab_Ixu = GD.slab_Ixu;
            this.ns_defA = GD.ns_defA;
            this.ns_defpr = GD.ns_defpr;
            this.lLoad_tdL = GD.lLoad_tdL;
            this.lLoad_tdLA = GD.lLoad_tdLA;
            this.ns_Vas = GD.ns_Vas;
            this.VertShear_dp = GD.VertShear_dp;
            this.Europsf_gamma_VS = GD.Europsf_gamma_VS;
            this.deck_Mr = GD.deck_Mr;
            this.deck_ap = GD.deck_ap;
            this.deck_ape = GD.deck_ape;
            this.ns_Lv = GD.ns_Lv;
            this.NS_P_pbRd = GD.NS_P_pbRd;
            this.deck_Kr = GD.deck_Kr;
            this.deck_LongShearMeth = GD.deck_LongShearMeth;
            this.VertShear_bw = GD.VertShear_bw;
            this.deck_Pw = GD.deck_Pw;
            this.VertShear_C_Rdc = GD.VertShear_C_Rdc;
            this.VertShear_k = GD.VertShear_k;
            this.VertShear_rho_l = GD.VertShear_rho_l;
            this.slab_fck = GD.slab_fck;
            this.VertShear_nu_min = GD.VertShear_nu_min;
            this.ns_VS = GD.ns_VS;
            this.ns_Vr = GD.ns_Vr;
            this.punch_failLoad = GD.punch_failLoad;
            this.punch_ShearA_conc = GD.punch_ShearA_conc;
            this.punch_ShearA_control = GD.punch_ShearA_control;
            this.punch_nu_Rdmax = GD.punch_nu_Rdmax;
            this.punch_punchVdes = GD.punch_punchVdes;
            this.punch_punchVMax = GD.punch_punchVMax;
            this.punch_nu_Rdc = GD.punch_nu_Rdc;
            this.ns_Va = GD.ns_Va;
            this.bar_Area_transv_reinf_concentr_load = GD.bar_Area_transv_reinf_concentr_load;
            this.psf_dead = GD.psf_dead;
            this.psf_live = GD.psf_live;
            this.cs_RLM = GD.cs_RLM;
            this.cs_udlT = GD.cs_udlT;
            this.cs_VaM = GD.cs_VaM;
            this.Va1 = GD.Va1;
            this.cs_RLP = GD.cs_RLP;
            this.cs_Man = GD.cs_Man;
            this.Va3 = GD.Va3;
            this.ns_V_stud = GD.ns_V_stud;
            this.ns_V_deck = GD.ns_V_deck;
            // The property is deck_Fdeck but the source member is spelled deck_fdeck. They differ
            // only in case.
            this.deck_Fdeck = GD.deck_fdeck;
            this.deck_Fbar = GD.deck_Fbar;
            this.deck_ds_m = GD.deck_ds_m;
            this.punch_shearA = GD.punch_shearA;
            this.deck_dd = GD.deck_dd;
            this.deck_br = GD.deck_br;
            this.deck_ds_V = GD.deck_ds_V;
            this.ns_vc = GD.ns_vc;
            this.deck_st = GD.deck_st;
            this.Fire_FibreSpan = GD.Fire_FibreSpan;
            this.fire_upLift = GD.fire_upLift;
            this.Fire_UF2 = GD.Fire_UF2;
            this.Fire_UF1 = GD.Fire_UF1;
            this.Min_mom = GD.Min_mom;
            this.FibreMaxSpanLoc = GD.FibreMaxSpanLoc;
            this.FibreMaxSpanMom = GD.FibreMaxSpanMom;
            this.Max_mom = GD.Max_mom;
            this.FibreMaxSupMom = GD.FibreMaxSupMom;
            this.slab_fcu = GD.slab_fcu;
            // Both boolean display switches, this one and Out_fibre, are copied unchanged from the
            // source.
            this.OutputBendingDeflectionTable = GD.OutputBendingDeflectionTable;
            this.fire_prd = GD.fire_prd;
            this.fire_prdmax = GD.fire_prdmax;
            this.fire_Mhog = GD.fire_Mhog;
            this.fire_MposMax = GD.fire_MposMax;
            this.fire_FIL1 = GD.fire_FIL1;
            this.fire_FIL2 = GD.fire_FIL2;
            this.fire_SLW = GD.fire_SLW;
            this.Out_fibre = GD.Out_fibre;
            this.fire_Leff = GD.fire_Leff;
            this.lload_dlcSuperPonding = GD.lload_dlcSuperPonding;
            this.slab_rhoD = GD.slab_rhoD;
            this.slab_rhoW = GD.slab_rhoW;
            this.Fire_ilo = GD.Fire_ilo;
            this.Fire_ilp = GD.Fire_ilp;
            this.fire_Pro = GD.fire_Pro;
            this.deck_yp = GD.deck_yp;

            // The four arrays are made new on each call with fixed lengths of 10, 10, 10 and 3,
            // whatever the source holds.
            this.Fire_xi = new double[10];
            this.Fire_Mi = new double[10];
            this.Fire_di = new double[10];
            this.Fire_Ri = new double[3];
            // The source getters are 1-based, so index i goes into slot i - 1. For example,
            // Fire_xi[0] holds get_Fire_xi(1) and Fire_xi[9] holds get_Fire_xi(10).
            for (int i = 1; i <= 10; i++)
            {
                this.Fire_xi[i - 1] = GD.get_Fire_xi(i);
                this.Fire_Mi[i - 1] = GD.get_Fire_Mi(i);
                this.Fire_di[i - 1] = GD.get_Fire_di(i);
                // Fire_Ri has only three slots, so only the first three passes of the loop read
                // reactions.
                if (i <= 3)
                {
                    this.Fire_Ri[i - 1] = GD.get_Fire_Ri(i);
                }
            }

            // Both arrays start as zero-length arrays, so after SetResults the properties are
            // empty arrays rather than null when the source reports no perpendicular loads.
            float[] load_reinfFlagALR = new float[0];
            float[] load_valueALR = new float[0];
            // getPerpendicularLoad is called only when NUMALR is positive. The names, positions,
            // lengths and widths it returns through ref are locals of this block and are dropped
            // at its end. Only the values and the reinforcement flags are kept.
            if (GD.NUMALR > 0.0)
            {
                string[] load_nameALR = new string[0];
                float[] load_positionxALR = new float[0];
                float[] load_positionyALR = new float[0];
                float[] load_lengthALR = new float[0];
                float[] load_widthALR = new float[0];
                GD.getPerpendicularLoad(ref load_valueALR, ref load_nameALR, ref load_positionxALR, ref load_positionyALR, ref load_lengthALR, ref load_reinfFlagALR, ref load_widthALR);
            }
            // Stores whatever the ref call left in the two locals, or the empty arrays when the
            // call was skipped.
            this.load_reinfFlagALR = load_reinfFlagALR;
            this.load_valueALR = load_valueALR;

            float[] load_reinfFlagALL = new float[0];
            float[] load_valueALL = new float[0];
            // Follows the same pattern for parallel loads: getParallelLoad is called only when
            // NUMALL is positive, and only the values and reinforcement flags survive the block.
            if (GD.NUMALL > 0.0)
            {
                string[] load_nameALL = new string[0];
                float[] load_positionxALL = new float[0];
                float[] load_positionyALL = new float[0];
                float[] load_startALL = new float[0];
                float[] load_endALL = new float[0];
                float[] load_startxALL = new float[0];
                float[] load_endxALL = new float[0];
                // The width list starts as null rather than an empty array. Whatever the ref call
                // returns in it is discarded with the other locals.
                List<float> load_widthALL = null;
                GD.getParallelLoad(ref load_valueALL, ref load_nameALL, ref load_positionxALL, ref load_positionyALL, ref load_startxALL, ref load_endALL, ref load_widthALL, ref load_reinfFlagALL, ref load_endxALL);
            }
            this.load_valueALL = load_valueALL;
            this.load_reinfFlagALL = load_reinfFlagALL;

            // The number of sampling points, shared by the CalcGraphics call, the loop bound and
            // the table length. All three must match for the 1-based indices 1 to 51 to line up.
            int steps = 51;
            this.BendingMomentDiagramData = new LorvaraTORVONIXGraphOutput();
            this.BendingMomentDiagramAddData = new LorvaraTORVONIXGraphOutput();
            this.ShearDiagramData = new LorvaraTORVONIXGraphOutput();
            this.DeflectionDiagramData = new LorvaraTORVONIXGraphOutput();
            // The table is given its 51 slots before the deck_shutter test. When deck_shutter is
            // true, TabularResults therefore holds 51 null entries and the four graph objects stay
            // empty.
            this.TabularResults = new LorvaraCMFGTabularResult[steps];
            if (!GD.deck_shutter)
            {
                // CalcGraphics must run before the get_Position, get_tM, get_tMplRd, get_tV and
                // get_DefT calls, because those read the points it computes for this step count.
                GD.CalcGraphics(steps);
                for (int i = 1; i <= steps; i++)
                {
                    // Each point i gives one x position from get_Position(i). All four series and
                    // table row i - 1 use it, so they line up point for point.
                    this.BendingMomentDiagramData.Add(GD.get_Position(i), GD.get_tM(i));
                    this.BendingMomentDiagramAddData.Add(GD.get_Position(i), GD.get_tMplRd(i));
                    this.ShearDiagramData.Add(GD.get_Position(i), GD.get_tV(i));
                    this.DeflectionDiagramData.Add(GD.get_Position(i), GD.get_DefT(i));
                    // Each row holds the same position, moment, shear and deflection as the
                    // diagram points at index i. The get_tMplRd series has no column in the table.
                    this.TabularResults[i - 1] = new LorvaraCMFGTabularResult();
                    this.TabularResults[i - 1].Dis = GD.get_Position(i);
                    this.TabularResults[i - 1].Mom = GD.get_tM(i);
                    this.TabularResults[i - 1].Shear = GD.get_tV(i);
                    this.TabularResults[i - 1].Def = GD.get_DefT(i);
                }
            }
        }
        /// <summary>
        /// Null until SetResults runs, and then 51 entries long. The entries are filled only when
        /// the source's deck_shutter was false.
        /// </summary>
        public LorvaraCMFGTabularResult[] TabularResults
        {
            get; set;
        }

        /// <summary>
        /// Points pair get_Position with get_tM. Empty after SetResults when deck_shutter was set.
        /// </summary>
        public LorvaraTORVONIXGraphOutput BendingMomentDiagramData
        {
            get; set;
        }

        /// <summary>
        /// A second series drawn against the same positions as the bending moment diagram, with
        /// values from get_tMplRd.
        /// </summary>
        public LorvaraTORVONIXGraphOutput BendingMomentDiagramAddData
        {
            get; set;
        }

        public LorvaraTORVONIXGraphOutput ShearDiagramData
        {
            get; set;
        }

        public LorvaraTORVONIXGraphOutput DeflectionDiagramData
        {
            get; set;
        }

        /// <summary>
        /// The stage properties have public setters. Because MaxUnityFactor, Passed and the lookups
        /// read the stages on every access, assigning a different stage object changes all of them
        /// at once.
        /// </summary>
        public LorvaraTORVONIXDesignStageOutput ConstructionStage
        {
            get; set;
        }

        public LorvaraTORVONIXDesignStageOutput NormalStage
        {
            get; set;
        }

        public LorvaraTORVONIXDesignStageOutput ServiceabilityStage
        {
            get; set;
        }

        public LorvaraTORVONIXDesignStageOutput FireStage
        {
            get; set;
        }

        /// <summary>
        /// Gets each stage's own maximum and returns the largest one whose IsApplicable is true.
        /// For example, with stage maxima of 0.8 (construction), 0.95 (normal, not applicable), 0.9
        /// (serviceability) and 0.7 (fire), the result is the serviceability factor 0.9.
        /// </summary>
        public LorvaraTORVONIXUnityFactorOutput MaxUnityFactor
        {
            get
            {
                List<LorvaraTORVONIXUnityFactorOutput> UFs = new List<LorvaraTORVONIXUnityFactorOutput>();
                UFs.Add(this.ConstructionStage.MaxUnityFactor);
                UFs.Add(this.NormalStage.MaxUnityFactor);
                UFs.Add(this.ServiceabilityStage.MaxUnityFactor);
                UFs.Add(this.FireStage.MaxUnityFactor);
                // The search starts from the first applicable stage maximum. First throws
                // InvalidOperationException if none of the four is applicable.
                LorvaraTORVONIXUnityFactorOutput maxUF = UFs.First(UF => UF.IsApplicable == true);
                // The loop starts at index 1 because index 0 has already been looked at as the
                // first seed candidate. If the seed came from a later index, comparing it with
                // itself changes nothing. The comparison is strictly greater, so on a tie the
                // earlier stage in the order construction, normal, serviceability, fire is kept.
                for (int i = 1; i < UFs.Count; i++)
                {
                    if (UFs[i].IsApplicable == false)
                    { continue; }
                    if (UFs[i].Value > maxUF.Value)
                    {
                        maxUF = UFs[i];
                    }
                }
                return maxUF;
            }
        }

        /// <summary>
        /// If PRISAVIA passes all design checks in all stages then it returns true
        /// </summary>
        public bool Passed
        {
            // True only when all four stages report Passed as true. The && stops at the first
            // stage that does not pass, so later stages are not read in that case.
            get
            {
                if (this.ConstructionStage.Passed == true && this.NormalStage.Passed == true && this.ServiceabilityStage.Passed == true && this.FireStage.Passed == true)
                    return true;
                else
                    return false;
            }
        }

        public string PassedString
        {
            get
            {
                // Works out Passed again on every read, and with it all four stage results, rather
                // than caching the text.
                return this.Passed == true ? "PASS" : "FAIL";
            }
        }

        public string PassedImage
        {
            get
            {
                // These are WPF pack URIs to images compiled into the TORVONIXStyle assembly. Renaming
                // or moving either image breaks this binding without a compile error.
                return this.Passed == true ? "pack://application:,,,/TORVONIXStyle;component/Images/Passed.png" : "pack://application:,,,/TORVONIXStyle;component/Images/Failed.png";
            }
        }

        #region Construction Stage - UnityFactors
        /// <summary>
        /// FirstOrDefault returns the first entry of the given type, or null if there is none.
        /// SetResults adds one DeckBending entry, so after it runs this returns that entry whatever
        /// its flag is.
        /// </summary>
        public LorvaraTORVONIXUnityFactorOutput DeckBendingUF
        {
            get
            {
                return this.ConstructionStage.UnityFactors.FirstOrDefault(UF => UF.Type == LorvaraTORVONIXUnityFactorType.DeckBending);
            }
        }

        public LorvaraTORVONIXUnityFactorOutput DeckVerticalShearUF
        {
            get
            {
                return this.ConstructionStage.UnityFactors.FirstOrDefault(UF => UF.Type == LorvaraTORVONIXUnityFactorType.DeckVerticalShear);
            }
        }

        public LorvaraTORVONIXUnityFactorOutput DeckWebCrushingUF
        {
            get
            {
                return this.ConstructionStage.UnityFactors.FirstOrDefault(UF => UF.Type == LorvaraTORVONIXUnityFactorType.DeckWebCrushing);
            }
        }

        /// <summary>
        /// Returns the entry even for a single-span run, where its flag was set to false. A caller
        /// that only wants checks that count must test IsApplicable itself.
        /// </summary>
        public LorvaraTORVONIXUnityFactorOutput MomentShearInteractionUF
        {
            get
            {
                return this.ConstructionStage.UnityFactors.FirstOrDefault(UF => UF.Type == LorvaraTORVONIXUnityFactorType.MomentShearInteraction);
            }
        }

        public LorvaraTORVONIXUnityFactorOutput MomentWebCrushUF
        {
            get
            {
                return this.ConstructionStage.UnityFactors.FirstOrDefault(UF => UF.Type == LorvaraTORVONIXUnityFactorType.MomentWebCrush);
            }
        }
        #endregion

        #region Normal Stage - UnityFactors
        /// <summary>
        /// Returns the slab bending entry. Its flag is false for a deck_shutter run, but the entry
        /// is still present.
        /// </summary>
        public LorvaraTORVONIXUnityFactorOutput SlabBendingUF
        {
            get
            {
                return this.NormalStage.UnityFactors.FirstOrDefault(UF => UF.Type == LorvaraTORVONIXUnityFactorType.SlabBending);
            }
        }

        public LorvaraTORVONIXUnityFactorOutput SlabVerticalShearUF
        {
            get
            {
                return this.NormalStage.UnityFactors.FirstOrDefault(UF => UF.Type == LorvaraTORVONIXUnityFactorType.SlabVerticalShear);
            }
        }

        /// <summary>
        /// Returns the shear-bond entry. Its flag also depends on the source's deck_LongShearMeth
        /// being 1, so this entry can be present but not applicable even when deck_shutter is
        /// false.
        /// </summary>
        public LorvaraTORVONIXUnityFactorOutput SlabShearBondUF
        {
            get
            {
                return this.NormalStage.UnityFactors.FirstOrDefault(UF => UF.Type == LorvaraTORVONIXUnityFactorType.SlabShearBond);
            }
        }

        public LorvaraTORVONIXUnityFactorOutput SlabShearPunchUF
        {
            get
            {
                return this.NormalStage.UnityFactors.FirstOrDefault(UF => UF.Type == LorvaraTORVONIXUnityFactorType.SlabShearPunch);
            }
        }
        #endregion

        #region  Serviceability Stage - UnityFactors
        /// <summary>
        /// Returns the construction-deflection entry. It was added without a flag, so its
        /// applicability is the constructor's default.
        /// </summary>
        public LorvaraTORVONIXUnityFactorOutput DeckDefDuringConstUF
        {
            get
            {
                return this.ServiceabilityStage.UnityFactors.FirstOrDefault(UF => UF.Type == LorvaraTORVONIXUnityFactorType.DeckDefDuringConst);
            }
        }

        /// <summary>
        /// The name puts UF first, unlike its neighbours, but the lookup works the same way,
        /// searching the serviceability stage for DeckDefTotal.
        /// </summary>
        public LorvaraTORVONIXUnityFactorOutput UFDeckDefTotal
        {
            get
            {
                return this.ServiceabilityStage.UnityFactors.FirstOrDefault(UF => UF.Type == LorvaraTORVONIXUnityFactorType.DeckDefTotal);
            }
        }

        public LorvaraTORVONIXUnityFactorOutput NaturalFrequencyUF
        {
            get
            {
                return this.ServiceabilityStage.UnityFactors.FirstOrDefault(UF => UF.Type == LorvaraTORVONIXUnityFactorType.NaturalFrequency);
            }
        }

        public LorvaraTORVONIXUnityFactorOutput ImposedDefUF
        {
            get
            {
                return this.ServiceabilityStage.UnityFactors.FirstOrDefault(UF => UF.Type == LorvaraTORVONIXUnityFactorType.ImposedDef);
            }
        }

        /// <summary>
        /// Returns the stage entry of type InteractionAtInternalSpan. This is a separate object
        /// from the ufs_i2 property, which wraps the same source value with the UnDefined type.
        /// </summary>
        public LorvaraTORVONIXUnityFactorOutput InteractionAtInternalSpanUF
        {
            get
            {
                return this.ServiceabilityStage.UnityFactors.FirstOrDefault(UF => UF.Type == LorvaraTORVONIXUnityFactorType.InteractionAtInternalSpan);
            }
        }
        #endregion

        #region  Fire Stage - UnityFactors
        /// <summary>
        /// Returns the single fire-stage entry added by SetResults, or null if FireStage has been
        /// replaced by a stage without one.
        /// </summary>
        public LorvaraTORVONIXUnityFactorOutput FireUF
        {
            get
            {
                return this.FireStage.UnityFactors.FirstOrDefault(UF => UF.Type == LorvaraTORVONIXUnityFactorType.Fire);
            }
        }
        #endregion

        // Construction Stage Unity Factor Labels
        private string Construction_AA_Deck_bending_resistance_check = "Deck bending resistance check";
        /// <summary>
        /// These instance fields are set when the object is built, so the labels are ready when
        /// SetResults passes them to the stage entries. Editing the text changes the label shown
        /// for each check.
        /// </summary>
        private string Construction_BB_Deck_vertical_shear_resistance_check = "Deck vertical shear resistance check";
        private string Construction_CC_Deck_web_crushing_resistance_check = "Deck web crushing resistance check";
        private string Construction_DD_Interaction_of_bending_moment_and_shear = "Interaction of bending moment and shear";
        private string Construction_EE_Interaction_of_bending_moment_and_web_crushing = "Interaction of bending moment and web crushing";

        // Normal Stage Unity Factor Labels
        private string Normal_FF_Slab_bending_resistance_check = "Slab bending resistance check";
        /// <summary>
        /// The normal-stage labels are paired with the SlabBending, SlabShearBond,
        /// SlabVerticalShear and SlabShearPunch entries, in that order in SetResults.
        /// </summary>
        private string Normal_GG_Shear_bond_resistance_check = "Shear bond resistance check";
        private string Normal_HH_Vertical_shear_resistance_check = "Vertical shear resistance check";
        private string Normal_PP_Punching_shear_check = "Punching shear check";

        // Serviceability Stage Unity Factor Labels
        private string Serviceability_II_Deck_deflection_using_construction = "Deck deflection during construction";
        /// <summary>
        /// Unlike the other labels, this one carries its own "i2." prefix in the text.
        /// </summary>
        private string Serviceability_i2_SLS_interaction_at_internal_support = "i2. SLS interaction at internal support";
        private string Serviceability_JJ_Imposed_load_deflection_check = "Imposed load deflection check";
        private string Serviceability_KK_Total_deflection_check = "Total deflection check";
        private string Serviceability_LL_Natural_frequency_check = "Natural frequency check";

        // Fire Stage Unity Factor Labels
        private string Fire_MM_design = "Fire design";

        /// <summary>
        /// Holds the same number as lLoad_ilo, because both are set from the source's lLoad_ilo.
        /// </summary>
        public double Imposed
        {
            get;
            set;
        }

        /// <summary>
        /// Holds the same number as lLoad_ilp, because both are set from the source's lLoad_ilp.
        /// </summary>
        public double Partitions
        {
            get;
            set;
        }

        /// <summary>
        /// Holds the same number as lLoad_scs, because both are set from the source's lLoad_scs.
        /// </summary>
        public double CeilingAndServices
        {
            get;
            set;
        }

        /// <summary>
        /// Holds the same number as lLoad_sfi, because both are set from the source's lLoad_sfi.
        /// </summary>
        public double Finishes
        {
            get;
            set;
        }

        /// <summary>
        /// Copied from the source's deck_wt. No other property holds this value.
        /// </summary>
        public double DeckSelfWeight
        {
            get;
            set;
        }

        public double lLoad_dld
        {
            get;
            set;
        }

        public double deck_h
        {
            get;
            set;
        }

        /// <summary>
        /// Holds the same number as lLoad_ssd, because both are set from the source's lLoad_ssd.
        /// </summary>
        public double Screeds
        {
            get;
            set;
        }

        /// <summary>
        /// Holds the same number as lLoad_dlcW, because both are set from the source's lLoad_dlcW.
        /// </summary>
        public double WetConcreteWeight
        {
            get;
            set;
        }

        /// <summary>
        /// Copied from the source's lLoad_dlc. This is a different member from lLoad_dlcD and
        /// lLoad_dlcW, which have their own properties.
        /// </summary>
        public double DryConcreteWeight
        {
            get;
            set;
        }

        /// <summary>
        /// Holds the same number as lLoad_reinft, because both are set from the source's
        /// lLoad_reinft.
        /// </summary>
        public double ReinfSelfWeight
        {
            get;
            set;
        }

        /// <summary>
        /// Copied from the source's deck_tn, while DesignSheetThk below comes from deck_t.
        /// </summary>
        public double NominalSheetThk
        {
            get;
            set;
        }

        public double DesignSheetThk
        {
            get;
            set;
        }

        /// <summary>
        /// Copied from the source's deck_py.
        /// </summary>
        public double DeckYield
        {
            get;
            set;
        }

        public double deck_Ix
        {
            get;
            set;
        }

        public double deck_Ixh
        {
            get;
            set;
        }

        /// <summary>
        /// Copied from the source's slab_Ix_mean. This is separate from slab_Ixc and slab_Ixu.
        /// </summary>
        public double AverageInertia
        {
            get;
            set;
        }

        /// <summary>
        /// Copied from the source's slab_vcd.
        /// </summary>
        public double ConcreteVolume
        {
            get;
            set;
        }


        /// <summary>
        /// Holds the same number as deck_Kr, because both are set from the source's deck_Kr.
        /// </summary>
        public double DeckKr
        {
            get;
            set;
        }

        /// <summary>
        /// Holds either deck_Mr or deck_tauuRD, depending on the shear design method. Read it
        /// together with deck_LongShearMeth to know which quantity it is.
        /// </summary>
        public double ShearBondCoeff
        {
            get;
            set;
        }

        public int spanType
        {
            get;
            set;
        }

        public double span1
        {
            get;
            set;
        }

        public double span2
        {
            get;
            set;
        }

        public double span
        {
            get;
            set;
        }

        public double deck_leff
        {
            get;
            set;
        }

        public double deck_clearSpan
        {
            get;
            set;
        }

        public int typeofdeck
        {
            get;
            set;
        }

        public double deck_bearingW
        {
            get;
            set;
        }

        public double Europsf_gamma_G
        {
            get;
            set;
        }

        public double Europsf_gamma_Q
        {
            get;
            set;
        }

        public double lLoad_dlcW
        {
            get;
            set;
        }

        public double lLoad_dlcp
        {
            get;
            set;
        }

        public double lLoad_reinft
        {
            get;
            set;
        }

        public double lLoad_ilc
        {
            get;
            set;
        }

        public double cs_VaMMaxOverallShear
        {
            get;
            set;
        }

        public double cs_Va
        {
            get;
            set;
        }

        public double cs_Vr
        {
            get;
            set;
        }

        public double deck_Prop
        {
            get;
            set;
        }

        public double cs_Pw
        {
            get;
            set;
        }

        public double cs_VaWMaxReac
        {
            get;
            set;
        }

        public double cs_xmP
        {
            get;
            set;
        }

        public double cs_Map
        {
            get;
            set;
        }

        /// <summary>
        /// Sub-check factor wrapped with the UnDefined type. It stays outside every stage.
        /// </summary>
        public LorvaraTORVONIXUnityFactorOutput ufs_aaP
        {
            get;
            set;
        }

        public double cs_MrP
        {
            get;
            set;
        }

        public double cs_pdist
        {
            get;
            set;
        }

        public double cs_ManW
        {
            get;
            set;
        }

        public double cs_MrN
        {
            get;
            set;
        }

        public LorvaraTORVONIXUnityFactorOutput ufs_aaN
        {
            get;
            set;
        }

        public double slab_h
        {
            get;
            set;
        }

        public double cs_def1
        {
            get;
            set;
        }

        public double lLoad_cdLnPcrit
        {
            get;
            set;
        }

        public double cs_def
        {
            get;
            set;
        }

        public double lLoad_cdLA
        {
            get;
            set;
        }

        public double lLoad_cdLPcrit
        {
            get;
            set;
        }

        public double lLoad_cdL
        {
            get;
            set;
        }

        public double lLoad_cdLnP
        {
            get;
            set;
        }

        public double lLoad_cdLAnP
        {
            get;
            set;
        }

        public double cs_VaW
        {
            get;
            set;
        }

        public double cs_ManWMaxReac
        {
            get;
            set;
        }

        public LorvaraTORVONIXUnityFactorOutput ufs_ee1
        {
            get;
            set;
        }

        public LorvaraTORVONIXUnityFactorOutput ufs_ee2
        {
            get;
            set;
        }

        public double cs_RcUP
        {
            get;
            set;
        }

        public double cs_ManSLS
        {
            get;
            set;
        }

        public double cs_VaSLSMaxHog
        {
            get;
            set;
        }

        public LorvaraTORVONIXUnityFactorOutput ufs_i21
        {
            get;
            set;
        }

        public LorvaraTORVONIXUnityFactorOutput ufs_i2
        {
            get;
            set;
        }

        public double cs_ManSLSMaxReact
        {
            get;
            set;
        }

        public double CS_VaMW
        {
            get;
            set;
        }

        public double deck_MfRd
        {
            get;
            set;
        }

        public double deck_MplRd
        {
            get;
            set;
        }

        public double cs_ManWMaxIntermShear
        {
            get;
            set;
        }

        public double cs_VAMWMaxIntermShear
        {
            get;
            set;
        }

        public LorvaraTORVONIXUnityFactorOutput ufs_dd1
        {
            get;
            set;
        }

        public LorvaraTORVONIXUnityFactorOutput ufs_dd2
        {
            get;
            set;
        }

        public double cs_VaSLS
        {
            get;
            set;
        }

        public double lLoad_ssd
        {
            get;
            set;
        }

        public double lLoad_dlcD
        {
            get;
            set;
        }

        public double lLoad_ilp
        {
            get;
            set;
        }

        public double lLoad_ilo
        {
            get;
            set;
        }

        public double lLoad_scs
        {
            get;
            set;
        }

        public double slab_Leff
        {
            get;
            set;
        }

        public double deck_Ix_dyn
        {
            get;
            set;
        }

        public double ns_defD
        {
            get;
            set;
        }

        public double lLoad_NFL
        {
            get;
            set;
        }

        public double lLoad_sfi
        {
            get;
            set;
        }

        public double supwidth
        {
            get;
            set;
        }

        public double out_Fire_total_UDL
        {
            get;
            set;
        }

        public double fire_Msag
        {
            get;
            set;
        }

        public double fire_Mr
        {
            get;
            set;
        }

        public double fire_Ma
        {
            get;
            set;
        }

        public double deck_z
        {
            get;
            set;
        }

        public double deck_dc
        {
            get;
            set;
        }

        public double deck_Fcon
        {
            get;
            set;
        }

        public double ns_Map
        {
            get;
            set;
        }

        public double ns_MrP
        {
            get;
            set;
        }

        public double slab_alpha
        {
            get;
            set;
        }

        public double lLoad_idL
        {
            get;
            set;
        }

        public double lLoad_idLA
        {
            get;
            set;
        }

        public double ns_def
        {
            get;
            set;
        }

        public double slab_Ixc
        {
            get;
            set;
        }

        public double slab_Ixu
        {
            get;
            set;
        }

        public double ns_defA
        {
            get;
            set;
        }

        public double ns_defpr
        {
            get;
            set;
        }

        public double lLoad_tdL
        {
            get;
            set;
        }

        public double lLoad_tdLA
        {
            get;
            set;
        }

        public double ns_Vas
        {
            get;
            set;
        }

        public double VertShear_dp
        {
            get;
            set;
        }

        public double Europsf_gamma_VS
        {
            get;
            set;
        }

        public double deck_Mr
        {
            get;
            set;
        }

        public double deck_ap
        {
            get;
            set;
        }

        public double deck_ape
        {
            get;
            set;
        }

        public double ns_Lv
        {
            get;
            set;
        }

        public double NS_P_pbRd
        {
            get;
            set;
        }

        public double deck_Kr
        {
            get;
            set;
        }

        /// <summary>
        /// Stored as a double. SetResults tests the source's own value, not this property, when it
        /// sets the shear-bond flag and picks ShearBondCoeff.
        /// </summary>
        public double deck_LongShearMeth
        {
            get;
            set;
        }

        public double VertShear_nu_minn
        {
            get;
            set;
        }

        public double VertShear_bw
        {
            get;
            set;
        }

        public double deck_Pw
        {
            get;
            set;
        }

        public double VertShear_C_Rdc
        {
            get;
            set;
        }

        public double VertShear_k
        {
            get;
            set;
        }

        public double VertShear_rho_l
        {
            get;
            set;
        }

        public double slab_fck
        {
            get;
            set;
        }

        public double VertShear_nu_min
        {
            get;
            set;
        }

        public double ns_VS
        {
            get;
            set;
        }

        public double ns_Vr
        {
            get;
            set;
        }

        /// <summary>
        /// The only string result copied from the source. It is passed through as given.
        /// </summary>
        public string punch_failLoad
        {
            get;
            set;
        }

        public double punch_ShearA_conc
        {
            get;
            set;
        }

        public double punch_ShearA_control
        {
            get;
            set;
        }

        public double punch_nu_Rdmax
        {
            get;
            set;
        }

        public double punch_punchVde
        {
            get;
            set;
        }

        public double punch_punchVMax
        {
            get;
            set;
        }

        public double punch_punchVdes
        {
            get;
            set;
        }

        public double punch_nu_Rdc
        {
            get;
            set;
        }

        public double ns_Va
        {
            get;
            set;
        }

        public double bar_Area_transv_reinf_concentr_load
        {
            get;
            set;
        }

        /// <summary>
        /// After SetResults this holds an empty array when NUMALR was not positive. It comes from
        /// the same getPerpendicularLoad call as load_valueALR.
        /// </summary>
        public float[] load_reinfFlagALR
        {
            get;
            set;
        }

        /// <summary>
        /// Filled from the same getParallelLoad call as load_valueALL, or left as an empty array
        /// when NUMALL was not positive.
        /// </summary>
        public float[] load_reinfFlagALL
        {
            get;
            set;
        }

        public float[] load_valueALL
        {
            get;
            set;
        }

        public float[] load_valueALR
        {
            get;
            set;
        }

        public double psf_dead
        {
            get;
            set;
        }

        public double psf_live
        {
            get;
            set;
        }

        public double cs_RLM
        {
            get;
            set;
        }

        public double cs_udlT
        {
            get;
            set;
        }

        public double cs_VaM
        {
            get;
            set;
        }

        public double Va1
        {
            get;
            set;
        }

        public double cs_RLP
        {
            get;
            set;
        }

        public double cs_Man
        {
            get;
            set;
        }

        public double Va3
        {
            get;
            set;
        }

        public double ns_V_stud
        {
            get;
            set;
        }

        public double ns_V_deck
        {
            get;
            set;
        }

        public double deck_Fdeck
        {
            get;
            set;
        }

        public double deck_Fbar
        {
            get;
            set;
        }

        public double deck_ds_m
        {
            get;
            set;
        }

        public double punch_shearA
        {
            get;
            set;
        }

        public double deck_dd
        {
            get;
            set;
        }

        public double deck_br
        {
            get;
            set;
        }

        public double deck_ds_V
        {
            get;
            set;
        }

        public double ns_vc
        {
            get;
            set;
        }

        public double deck_st
        {
            get;
            set;
        }

        public double Fire_FibreSpan
        {
            get;
            set;
        }

        public double fire_upLift
        {
            get;
            set;
        }

        public double Fire_UF2
        {
            get;
            set;
        }

        public double Fire_UF1
        {
            get;
            set;
        }

        public double Min_mom
        {
            get;
            set;
        }

        public double FibreMaxSpanLoc
        {
            get;
            set;
        }

        public double FibreMaxSpanMom
        {
            get;
            set;
        }

        public double Max_mom
        {
            get;
            set;
        }

        public double FibreMaxSupMom
        {
            get;
            set;
        }

        public double slab_fcu
        {
            get;
            set;
        }

        public bool OutputBendingDeflectionTable
        {
            get;
            set;
        }

        public double fire_prd
        {
            get;
            set;
        }

        public double fire_prdmax
        {
            get;
            set;
        }

        public double fire_Mhog
        {
            get;
            set;
        }

        public double fire_MposMax
        {
            get;
            set;
        }

        public double fire_FIL1
        {
            get;
            set;
        }

        public double fire_FIL2
        {
            get;
            set;
        }

        public double fire_SLW
        {
            get;
            set;
        }

        public bool Out_fibre
        {
            get;
            set;
        }

        public double fire_Leff
        {
            get;
            set;
        }

        public double Fire_ilo
        {
            get;
            set;
        }

        public double Fire_ilp
        {
            get;
            set;
        }

        public double fire_Pro
        {
            get;
            set;
        }

        public double deck_yp
        {
            get;
            set;
        }

        /// <summary>
        /// The getter returns 0 on every read. There is no setter and SetResults does not touch it.
        /// </summary>
        public int Deep_Deck
        {
            get
            {
                return 0;
            }
        }

        /// <summary>
        /// The getter returns 2 on every read, whatever the source or spanType holds.
        /// </summary>
        public int stDOUBLEorCONTINUOUS
        {
            get
            {
                return 2;
            }
        }

        /// <summary>
        /// The getter returns 1 on every read, whatever the source or spanType holds.
        /// </summary>
        public int stSINGLE
        {
            get
            {
                return 1;
            }
        }

        public double lload_dlcSuperPonding
        {
            get;
            set;
        }

        public double slab_rhoD
        {
            get;
            set;
        }

        public double slab_rhoW
        {
            get;
            set;
        }

        /// <summary>
        /// Ten values after SetResults. Slot k holds the source's get_Fire_xi(k + 1), and Fire_Mi
        /// and Fire_di follow the same indexing.
        /// </summary>
        public double[] Fire_xi
        {
            get;
            set;
        }

        public double[] Fire_Mi
        {
            get;
            set;
        }

        public double[] Fire_di
        {
            get;
            set;
        }

        /// <summary>
        /// Three values after SetResults. Slot k holds the source's get_Fire_Ri(k + 1).
        /// </summary>
        public double[] Fire_Ri
        {
            get;
            set;
        }
    }
}
