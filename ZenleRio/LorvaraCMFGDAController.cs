/*
 * Turns a model into inputs for a newly created PRISAVIA engine, runs that engine's analysis and
 * returns an output object built from its results. Analyse creates and resets the engine, then
 * calls the setters in a fixed order, and each setter writes model values into engine fields, cast
 * to float or mapped through PrisaviaValue. Some setters read engine fields that earlier setters
 * wrote, so the order of calls matters. Profile, fire and fibre tables come from ResourceManager.
 * Fibre-type and fire-table header values go into modGLB rather than into the engine instance.
 */
using TORVONIXShared.DataStructure;
using PRISAVIA;
using MB.Tools;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using TORVONIXDataModel;
using TORVONIXAnalysisOutput;
using TORVONIXDataResources;

namespace ZenleRio
{
    /// <summary>
    /// Fills a fresh PRISAVIA engine from a model, runs its analysis and wraps the results; one engine
    /// instance is held per call to Analyse.
    /// </summary>
    public class LorvaraCMFGDAController
    {
        /// <summary>
        /// Replaced on every Analyse call, so the setters always act on the engine made by the
        /// latest call.
        /// </summary>
        private PRISAVIA.PRISAVIA_DLL.PRISAVIA _prisavia = null;

        public LorvaraCMFGDAController()
        {
            // Defaults to the shared singleton; the setter allows another manager to be supplied
            // before Analyse is called.
            ResourceManager = LorvaraTORVONIXResourceManager.Instance;
        }

        public ILorvaraTORVONIXResourceManager ResourceManager
        {
            get; set;
        }

        /// <summary>
        /// The call order below matters: SetFireFibre_Data reads slab_reinfType, slab_type, slab_h,
        /// fire_prd and deck_tn from the engine, so it must run after the reinforcement, slab,
        /// design-settings and profile setters.
        /// </summary>
        public LorvaraCMFGDAOutput Analyse(LorvaraTORVONIXModelData model)
        {
            _prisavia = new PRISAVIA.PRISAVIA_DLL.PRISAVIA();
            // reset runs on the new instance before any field is written, so every value set below
            // lands on a reset engine.
            _prisavia.reset();

            _prisavia.curVersion = model.CurVersion.PrisaviaValue;
            _prisavia.curProject_icode = model.DesignCode.PrisaviaValue;
            _prisavia.iLocale = model.Locale.PrisaviaValue;

            SetDesignSettings(model.DesignSettings,model.DesignCode);
            SetSpanData(model.SpanData);
            SetUDLLoadingData(model.UDLLoadingData, model.DesignCode);
            SetSlabData(model.SlabData, model.DesignSettings.FireResistancePeriod, model.ProfileData.Name, model.DesignCode);
            SetProfileData(model.ProfileData, model.DesignCode);
            SetStudData(model.StutData);
            SetBarData(model.BarData);

            SetAdditionalLoadsData(model.AdditionalParallelLoads, model.AdditionalPerpendicularLoads, model.AdditionalPointLoads, model.ApplyAddLoading);
            SetReinforcementData(model.ReinforcementData);

            // Fire fibre data is loaded only when a fibre dosage is given; inside, it is skipped
            // again unless the reinforcement type on the engine is 0.
            if (model.ReinforcementData.FibreDosage != null)
                SetFireFibre_Data(model.ProfileData.Name, (double)model.ReinforcementData.FibreDosage, model.DesignCode);
            // Fibre type coefficients apply only to Eurocode models that name a fibre type.
            if (model.IsEurocode() && model.ReinforcementData.FibreType != null)
            {
                SetFibreTypeData(model.ReinforcementData.FibreType);
            }

            //Always
            SetFireData();            

            //Run Analyse/Design 
            _prisavia.analyse();

            //Create Analysis Object
            LorvaraCMFGDAOutput output = new LorvaraCMFGDAOutput();
            // SetResults reads results from the engine after analyse, so it must come after the
            // analyse call.
            output.SetResults(_prisavia);
            return output;
        } 

        #region PRISAVIA Interaction Method

        /// <summary>
        /// Copies the six coefficients into modGLB.FibreType, outside the engine instance, one to
        /// one with no conversion.
        /// </summary>
        void SetFibreTypeData(LorvaraTORVONIXFibreType fibreType)
        {
            modGLB.FibreType.c1 = fibreType.c1;
            modGLB.FibreType.g1 = fibreType.g1;
            modGLB.FibreType.m1 = fibreType.m1;
            modGLB.FibreType.c4 = fibreType.c4;
            modGLB.FibreType.g4 = fibreType.g4;
            modGLB.FibreType.m4 = fibreType.m4; 
        }

        void SetAdditionalLoadsData(
            System.Collections.ObjectModel.ObservableCollection<LorvaraTORVONIXParallelLoad> additionalParallelLoads,
            System.Collections.ObjectModel.ObservableCollection<LorvaraTORVONIXPerpendicularLoad> additionalPerpendicularLoads,
            System.Collections.ObjectModel.ObservableCollection<LorvaraTORVONIXPointLoad> additionalPointLoads,
            bool applyAddLoading)
        {
            // When additional loading is switched off, no extra loads reach the engine, even if
            // the collections hold items.
            if (!applyAddLoading) return;

            // Parallel loads are added first, then point loads, then perpendicular loads; each
            // value is narrowed from double to float for the engine API.
            foreach (LorvaraTORVONIXParallelLoad load in additionalParallelLoads)
                _prisavia.addParallelLoad(
                    (float)load.SuperDeadComponent,
                    (float)load.LiveComponenet,                    
                    (float)load.Width,
                    (float)load.Thickness,
                    (float)load.StartDistance,
                    (float)load.EndDistance,
                    99000f);

            foreach (LorvaraTORVONIXPointLoad load in additionalPointLoads)
                _prisavia.addPointLoad(
                    (float)load.SuperDeadComponent,
                    (float)load.LiveComponenet,                 
                    (float)load.Width,
                    (float)load.Thickness,
                    (float)load.Location,
                    (float)load.Length,
                    99000f);

            foreach (LorvaraTORVONIXPerpendicularLoad load in additionalPerpendicularLoads)
                _prisavia.addPerpendicularLoad(
                    (float)load.SuperDeadComponent,
                    (float)load.LiveComponenet,                
                    (float)load.Width,
                    (float)load.Thickness,
                    (float)load.Location);
        }

        /// <summary>
        /// Loads the fire fibre rows for the current deck from a comma-separated resource that
        /// mixes 7-field header rows with 5-field data rows under each header.
        /// </summary>
        private void SetFireFibre_Data(string profileName, double FibreDosage, LorvaraTORVONIXDesignCode designCode)
        {
            // Only reinforcement type 0 on the engine uses this table. That value is set by
            // SetReinforcementData, which Analyse calls first.
            if (_prisavia.slab_reinfType != 0)
                return;
            // For Eurocode, only the dosage is stored in modGLB.FibreDetails and the resource
            // table is not read.
            if(designCode == LorvaraTORVONIXDesignCode.Eurocode)
            {
                modGLB.FibreDetails.novoMesh = (float)FibreDosage;
                return;
            }
            // Slab type 0 maps to "NW" and 1 to "LW", matching the concrete field of header rows;
            // any other slab type leaves the initial value.
            string concrete = "";
            if (_prisavia.slab_type == 0.0f)
                concrete = "NW";
            else if (_prisavia.slab_type == 1f)
                concrete = "LW";
            // The cast happens before the multiply, so the depth is rounded down to a multiple of
            // ten: a slab_h of 135 gives 13.5, then 13, then 130.
            int slabDepth = (int)(_prisavia.slab_h / 10f) * 10;
            Stream fibreStream = ResourceManager.GetFibreStream(profileName, FibreDosage);
            using (StreamReader streamReader = new StreamReader(fibreStream))
            {
                // First pass scans header rows. Rows without exactly 7 fields, or whose deck name
                // does not match the profile, are skipped.
                while (streamReader.Peek() >= 0)
                {
                    string[] fields = streamReader.ReadLine().Split(',');
                    if (fields.Length != 7)
                        continue;
                    // The deck name is compared in lower case with spaces removed, against the
                    // trimmed profile name in lower case, so "Deck 60" in the file compares as
                    // "deck60".
                    if (fields[0].ToLower().Replace(" ", "") != LorvaraTORVONIXResHelper.GetTrimmedProfile(profileName).ToLower())
                        continue;
                    // Each profile-matching header is copied into modGLB.Fire before checking the
                    // other fields. If none matches fully, the loop reads to the end, modGLB.Fire
                    // holds the last profile match, and the second loop adds nothing.
                    modGLB.Fire.Cur_deck = fields[0];
                    modGLB.Fire.Cur_Sthk = Convert.ToInt32(fields[1]);
                    modGLB.Fire.Cur_FR = Convert.ToInt32(fields[2]);
                    modGLB.Fire.Cur_td = Convert.ToSingle(fields[3], CultureInfo.InvariantCulture);
                    modGLB.Fire.Cur_conc = fields[4];
                    modGLB.Fire.Cur_Fdos = Convert.ToSingle(fields[5], CultureInfo.InvariantCulture);
                    modGLB.Fire.Cur_dgrade = Convert.ToSingle(fields[6], CultureInfo.InvariantCulture);
                    // Stops at the header whose fire period, concrete type, deck thickness and
                    // rounded slab depth all equal the engine values, leaving the reader just
                    // after it.
                    if ((modGLB.Fire.Cur_FR == _prisavia.fire_prd && modGLB.Fire.Cur_conc == concrete && modGLB.Fire.Cur_td == _prisavia.deck_tn) && modGLB.Fire.Cur_Sthk == slabDepth)
                        break;
                }
                // Second pass adds the 5-field data rows that follow the chosen header and stops
                // at the next 7-field header. Rows with any other field count are skipped.
                while (streamReader.Peek() >= 0)
                {
                    string[] fields = streamReader.ReadLine().Split(',');
                    if (fields.Length == 5)
                    {
                        _prisavia.addFireFibreData(Convert.ToSingle(fields[0], CultureInfo.InvariantCulture), Convert.ToSingle(fields[1], CultureInfo.InvariantCulture),
                            Convert.ToSingle(fields[2], CultureInfo.InvariantCulture), Convert.ToSingle(fields[3], CultureInfo.InvariantCulture), Convert.ToSingle(fields[4], CultureInfo.InvariantCulture));
                    }
                    else if (fields.Length == 7)
                        break;
                }
            }
        }

        /// <summary>
        /// Feeds the fire table to the engine as consecutive records of ten floats each.
        /// </summary>
        private void SetFireData()
        {
            List<float> fireData = ResourceManager.GetFireData();
            // Integer division drops any trailing partial record: 25 values give 2 records and the
            // last 5 are ignored.
            for (int index = 0; index < fireData.Count / 10; ++index)
                _prisavia.addFireData(fireData[index * 10], fireData[index * 10 + 1], fireData[index * 10 + 2], fireData[index * 10 + 3], fireData[index * 10 + 4], fireData[index * 10 + 5], fireData[index * 10 + 6], fireData[index * 10 + 7], fireData[index * 10 + 8], fireData[index * 10 + 9]);
        }

        /// <summary>
        /// Must run before SetFireFibre_Data, which tests the slab_reinfType set here.
        /// </summary>
        private void SetReinforcementData(LorvaraTORVONIXReinforcementData reinforcementData)
        {
            _prisavia.slab_reinfType = reinforcementData.ReinforcementType.PrisaviaValue;
            _prisavia.mesh_cover = (float)reinforcementData.MeshCover;
            _prisavia.mesh_py = (float)reinforcementData.MeshYield;
            _prisavia.mesh_layer = reinforcementData.MeshLayer.PrisaviaValue;
            // Fibre reinforcement still needs a mesh type in the engine, so A142 is passed in
            // place of a user choice.
            if (reinforcementData.ReinforcementType == LorvaraTORVONIXReinforcementType.Fibre)
            {
                _prisavia.mesh_type = LorvaraTORVONIXMeshType.A142.PrisaviaValue;
            }
            else if (reinforcementData.ReinforcementType == LorvaraTORVONIXReinforcementType.Mesh)
            {
                _prisavia.mesh_type = reinforcementData.MeshType.PrisaviaValue;
            }
            else
            {
                // Any reinforcement type other than fibre or mesh aborts Analyse before the engine
                // runs.
                throw new NotSupportedException();
            }

        }

        /// <summary>
        /// Sets partial safety factors for the chosen code, then the deflection, frequency and fire
        /// settings shared by both codes.
        /// </summary>
        private void SetDesignSettings(LorvaraTORVONIXDesignSettings designSettings, LorvaraTORVONIXDesignCode designCode)
        {
            // Eurocode uses its own gamma and psi factors, with the psi values taken from the
            // building category; BS5950 uses dead, imposed, superimposed dead and fire factors
            // instead.
            if(designCode == LorvaraTORVONIXDesignCode.Eurocode)
            {
                _prisavia.fire_EuroMeth =designSettings.FireDesignMethod.PrisaviaValue;
                _prisavia.Europsf_gamma_G = (float)designSettings.Psf_Dead;
                _prisavia.Europsf_gamma_Q = (float)designSettings.Psf_Live;
                _prisavia.Europsf_psi0 = (float)designSettings.BuildingCategory.Europsf_psi0;
                _prisavia.Europsf_psi1 = (float)designSettings.BuildingCategory.Europsf_psi1;
                _prisavia.Europsf_psi2 = (float)designSettings.BuildingCategory.Europsf_psi2;
                _prisavia.Europsf_gamma_M0= (float)designSettings.Europsf_gamma_M0;
                _prisavia.Europsf_gamma_M1 = (float)designSettings.Europsf_gamma_M1;
                _prisavia.Europsf_gamma_C = (float)designSettings.Europsf_gamma_C;
                _prisavia.Europsf_gamma_S = (float)designSettings.Europsf_gamma_S;
                _prisavia.Europsf_gamma_VS = (float)designSettings.Europsf_gamma_VS;
                _prisavia.Europsf_xi = (float)designSettings.Europsf_xi;
            }
            else if(designCode == LorvaraTORVONIXDesignCode.BS5950)
            {
                _prisavia.fire_Meth = (float)designSettings.FireDesignMethod.PrisaviaValue;
                _prisavia.psf_FIRE = (float)designSettings.Psf_Fire;
                _prisavia.psf_dead = (float)designSettings.Psf_Dead;
                _prisavia.psf_live = (float)designSettings.Psf_Live;
                _prisavia.psf_sdead = (float)designSettings.Psf_SDead;
            }
            else
            {
                // Codes other than Eurocode and BS5950 abort Analyse here, before any of the
                // shared settings below are written.
                throw new NotSupportedException();
            }

            _prisavia.deck_LongShearMeth = designSettings.ShearDsignMethod.PrisaviaValue;
            // Read later by SetFireFibre_Data to pick the matching header row in the fibre table.
            _prisavia.fire_prd = (float)designSettings.FireResistancePeriod;
            _prisavia.fire_Pro = (float)(designSettings.ProportionOfLiveLoad/100);
            _prisavia.deck_pyFireMax = 350;

            _prisavia.lLoad_cdL = (float)designSettings.Def_ConstructionStageLimit;
            _prisavia.lLoad_cdLA = (float)designSettings.Def_ConstructionStageAbsoluteLimit;
            _prisavia.lLoad_cdLnP = (float)designSettings.Def_ConstructionStageNoPondingLimit;
            _prisavia.lLoad_cdLAnP = (float)designSettings.Def_ConstructionStageNoPondingAbsoluteLimit;
            _prisavia.lLoad_idL = (float)designSettings.Def_ImposedLimit;
            _prisavia.lLoad_idLA = (float)designSettings.Def_ImposedAbsoluteLimit;
            _prisavia.lLoad_tdL = (float)designSettings.Def_TotalLimit;
            _prisavia.lLoad_tdLA = (float)designSettings.Def_TotalAbsoluteLimit;
            _prisavia.lLoad_NFL = (float)designSettings.NaturalFrqLimit;
        }

        /// <summary>
        /// Diameter is read through .Value and StudAccount is cast to bool, so these properties
        /// must hold values when Analyse is called.
        /// </summary>
        private void SetStudData(LorvaraTORVONIXStudData studData)
        {
            _prisavia.stud_dia = (float)studData.Diameter.Value;
            _prisavia.stud_no = (short)studData.Num;
            _prisavia.stud_use = (bool)studData.StudAccount;
        }

        private void SetBarData(LorvaraTORVONIXBarData barData)
        {
            _prisavia.bar_dia = (float)barData.Diameter.Value;
            _prisavia.bar_py = (float)barData.Yield;
            _prisavia.bar_yr = (float)barData.AxisDistance;
        }

        /// <summary>
        /// Looks up the deck profile by name, grade, thickness and design code, then copies its
        /// section properties into the engine.
        /// </summary>
        private void SetProfileData(LorvaraTORVONIXProfileData profileData, LorvaraTORVONIXDesignCode designCode)
        {
            _prisavia.deck_shutter = profileData.PermanentShuttering.PrisaviaValue;
            LorvaraTORVONIXProfileInstance profile = ResourceManager.FindProfile(profileData.Name, profileData.Grade, profileData.Thk, designCode);

            _prisavia.deck_h = (float)profile.deck_h;
            _prisavia.deck_wtr = (float)profile.deck_wtr;
            _prisavia.deck_wcr = (float)profile.deck_wcr;
            _prisavia.deck_st = (float)profile.deck_st;
            // deck_tn is read later by SetFireFibre_Data when it matches header rows in the fibre
            // table.
            _prisavia.deck_tn = (float)profile.deck_tn;
            _prisavia.deck_t = (float)profile.deck_t;
            _prisavia.deck_ap = (float)profile.deck_ap;
            _prisavia.deck_wt = (float)profile.deck_wt;
            _prisavia.deck_yp = (float)profile.deck_yp;
            _prisavia.deck_Ix = (float)profile.deck_Ix;
            _prisavia.deck_Ixh = (float)profile.deck_Ixh;
            _prisavia.deck_MrP = (float)profile.deck_MrP;
            _prisavia.deck_MrN = (float)profile.deck_MrN;
            _prisavia.deck_Mr = (float)profile.deck_Mr;
            _prisavia.deck_Kr = (float)profile.deck_Kr;
            _prisavia.deck_tauuRD = (float)profile.deck_TauuRd;
            _prisavia.pdlim = (float)profile.pdlim;
            _prisavia.deck_Pw = (float)profile.deck_Pw;
            _prisavia.deck_WCC = (float)profile.deck_WCC;
            _prisavia.deck_EIhog_k = (float)profile.EIhog_k;
            _prisavia.deck_EIhog_m = (float)profile.EIhog_m;
            _prisavia.typeofdeck = profile.typeofdeck;
            _prisavia.deck_py = (float)profile.deck_py;
            // deck_pyR starts from the same yield strength as deck_py.
            _prisavia.deck_pyR = (float)profile.deck_py;
            _prisavia.Vdove = (float)profile.Vdove;
            _prisavia.deck_intRadius = (float)profile.deck_intRadius;
            _prisavia.deck_MfRd = (float)profile.deck_MfRd;
            _prisavia.deck_MplRd = (float)profile.deck_MplRd;
            _prisavia.deck_PNA = (float)profile.deck_PNA;
            _prisavia.deck_ape = (float)profile.deck_Ape;
            _prisavia.deck_MP_lowerlimit = (float)profile.MP_lowerlimit;
            _prisavia.deck_Interaction_limit = (float)profile.Interaction_limit;
            _prisavia.deck_RP_factor = (float)profile.RP_factor;
            _prisavia.deck_MrNResidual = (float)profile.deck_MrNResidual;
            _prisavia.iem_flag = (bool)profile.iem_flag;
            _prisavia.fire_prdmax = (float)profile.fire_prdmax;
            _prisavia.deck_FibreDataRefYield = (float)profile.deck_FibreDataRefYield;
            // Web crushing has no engine field, so it is attached to the project as a named meta
            // property.
            MetaPropertyExtender.SetMetaProperty(_prisavia.PrisaviaProject, "web_crushing_combined_uf", profile.webcrushUF);
        }
        
        /// <summary>
        /// Copies slab properties, then sets Fbond_Lim from a table keyed on design code, fire
        /// period and deck profile.
        /// </summary>
        private void SetSlabData(LorvaraTORVONIXSlabData slab, double FireResistPeriod, string profileName, LorvaraTORVONIXDesignCode designCode)
        {
            _prisavia.slab_rhoD = (float)slab.DryDensity;
            _prisavia.slab_rhoW = (float)slab.WetDensity;
            _prisavia.slab_type = (float)slab.ConcreteType.PrisaviaValue;
            _prisavia.slab_h = (float)slab.Depth;
            _prisavia.slab_alpha = (float)slab.ModularRatio;
            _prisavia.slab_class = slab.ConcreteGrade.Label;
            _prisavia.slab_fck = (float)slab.ConcreteGrade.fck;
            _prisavia.slab_fcu = (float)slab.ConcreteGrade.fcu;
            _prisavia.slab_continuity = slab.Continuity.PrisaviaValue;
            
            // Only BS5950 assigns a value, so under Eurocode Fbond_Lim stays 0.
            double val = 0;
            if (designCode == LorvaraTORVONIXDesignCode.BS5950)
            {
                // Fire periods fall into three bands: up to 60, above 60 and below 120, and 120 or
                // more. For example, a period of 90 with a profile that IsMetFloor80 accepts gives
                // 0.023.
                if (FireResistPeriod <= 60)
                {
                    // In the two lower bands, a profile that none of the four tests accepts throws
                    // NotSupportedException.
                    if (LorvaraTORVONIXResHelper.IsMetFloor55(profileName))
                        val = 0.084;
                    else if (LorvaraTORVONIXResHelper.IsMetFloor60(profileName))
                        val = 0.074;
                    else if (LorvaraTORVONIXResHelper.IsMetFloor80(profileName))
                        val = 0.043;
                    else if (LorvaraTORVONIXResHelper.IsComFlor60(profileName))
                        val = 0.074;
                    else
                        throw new NotSupportedException();
                }
                else if (FireResistPeriod < 120)
                {
                    if (LorvaraTORVONIXResHelper.IsMetFloor55(profileName))
                        val = 0.03;
                    else if (LorvaraTORVONIXResHelper.IsMetFloor60(profileName))
                        val = 0.039;
                    else if (LorvaraTORVONIXResHelper.IsMetFloor80(profileName))
                        val = 0.023;
                    else if (LorvaraTORVONIXResHelper.IsComFlor60(profileName))
                        val = 0.039;
                    else
                        throw new NotSupportedException();
                }
                else
                {
                    // In this band, a profile that none of the tests accepts leaves the value at
                    // 0.
                    if (LorvaraTORVONIXResHelper.IsMetFloor55(profileName))
                        val = 0.022;
                    else if (LorvaraTORVONIXResHelper.IsMetFloor60(profileName))
                        val = 0.0001;
                    else if (LorvaraTORVONIXResHelper.IsMetFloor80(profileName))
                        val = 0.0215;
                    else if (LorvaraTORVONIXResHelper.IsComFlor60(profileName))
                        val = 0.0001;
                }
            }
            _prisavia.Fbond_Lim = (float)val;
        }
        
        /// <summary>
        /// Copies the distributed loads and screed data, and stores the construction load as a
        /// project meta property.
        /// </summary>
        private void SetUDLLoadingData(LorvaraCMFUDLLoadingData udl, LorvaraTORVONIXDesignCode designCode)
        {
            _prisavia.lLoad_ilo = (float)udl.ImposedLoad;
            _prisavia.lLoad_scs = (float)udl.CeilingServices;
            _prisavia.lLoad_sfi = (float)udl.Finishes;
            _prisavia.lLoad_ilp = (float)udl.Partitions;
            _prisavia.slab_hs = (float)udl.ScreedDepth;
            _prisavia.slab_RhoS = (float)udl.ScreedDensity;
            // Under Eurocode the stored construction load is half the model value, so 1.5 becomes
            // 0.75; other codes store it unchanged.
            MetaPropertyExtender.SetMetaProperty(_prisavia.PrisaviaProject, "TORVONIXConstructionLoad", designCode == LorvaraTORVONIXDesignCode.Eurocode ? udl.ConstLoad/2.0 : udl.ConstLoad);
        }
                
        /// <summary>
        /// Span lengths, widths, propping number and span type are copied directly; propping and
        /// span type are mapped through PrisaviaValue.
        /// </summary>
        private void SetSpanData(LorvaraTORVONIXSpanData spanData)
        {
            _prisavia.span1 = (float)spanData.SpanLength1;
            _prisavia.span2 = (float)spanData.SpanLength2;
            _prisavia.supwidth = (float)spanData.SupportWidth;
            _prisavia.propWidth = (float)spanData.DeckPropWidth;
            _prisavia.deck_Prop = (float)spanData.DeckProppingNumber.PrisaviaValue;
            _prisavia.spanType = spanData.SpanType.PrisaviaValue;
        }
        #endregion

    }
}
