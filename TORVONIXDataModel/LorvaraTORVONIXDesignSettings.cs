/*
 * Holds a model's design settings. Partial factors, deflection limits, fire and shear methods and
 * other limits are plain settable values. The Europsf_* values are read-only and have no backing
 * field, so they are not stored per instance; each read looks the value up again from the shared
 * LorvaraTORVONIXResourceDefaults instance.
 */
using TORVONIXDataResources;
using TORVONIXShared.DataStructure;
using System.Linq.Expressions;
using TORVONIXShared;

namespace TORVONIXDataModel
{
    public class LorvaraTORVONIXDesignSettings
    {

        /// <summary>
        /// Applies only under Eurocode, according to IsBuildingCategoryApplicable.
        /// </summary>
        public LorvaraTORVONIXBuildingCategory BuildingCategory { get; set; }
        public double Psf_Fire { get; set; }
        public double Psf_Dead { get; set; }
        /// <summary>
        /// Psf_Fire and Psf_SDead count only under BS5950; IsPsf_FireApplicable and
        /// IsPsf_SDeadApplicable return false for other codes.
        /// </summary>
        public double Psf_Live { get; set; }
        public double Psf_SDead { get; set; }

        /// <summary>
        /// The deflection limits come in pairs, a limit and a matching absolute limit, for four
        /// cases: construction stage, construction stage without ponding, imposed load and total
        /// load.
        /// </summary>
        public double Def_ConstructionStageLimit { get; set; }
        public double Def_ConstructionStageAbsoluteLimit { get; set; }
        public double Def_ConstructionStageNoPondingLimit { get; set; }
        public double Def_ConstructionStageNoPondingAbsoluteLimit { get; set; }
        public double Def_ImposedLimit { get; set; }
        public double Def_ImposedAbsoluteLimit { get; set; }
        public double Def_TotalLimit { get; set; }
        public double Def_TotalAbsoluteLimit { get; set; }

        public LorvaraTORVONIXFireDesignMethod FireDesignMethod { get; set; }
        public LorvaraTORVONIXShearDesignMethod ShearDsignMethod { get; set; }

        public double FireResistancePeriod { get; set; }
        /// <summary>
        /// Applies only under BS5950, according to IsProportionOfLiveLoadApplicable.
        /// </summary>
        public double ProportionOfLiveLoad { get; set; }
        public double NaturalFrqLimit { get; set; }

        /// <summary>
        /// The getter takes the property's own name from the lambda through GetProName, finds the
        /// matching range in the resource defaults and returns that range's Default value. Because
        /// the key is the property name, a rename has to match the key in the resources. The other
        /// Europsf_* getters below follow the same pattern.
        /// </summary>
        public double Europsf_gamma_M0
        {
            get
            {
                return LorvaraTORVONIXResourceDefaults.Instance.FindRange(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXDesignSettings>(s => s.Europsf_gamma_M0)).Default.Value;
            }
        }
        public double Europsf_gamma_M1
        {
            get
            {
                return LorvaraTORVONIXResourceDefaults.Instance.FindRange(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXDesignSettings>(s => s.Europsf_gamma_M1)).Default.Value;
            }
        }
        public double Europsf_gamma_C
        {
            get
            {
                return LorvaraTORVONIXResourceDefaults.Instance.FindRange(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXDesignSettings>(s => s.Europsf_gamma_C)).Default.Value;
            }
        }
        public double Europsf_gamma_S
        {
            get
            {
                return LorvaraTORVONIXResourceDefaults.Instance.FindRange(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXDesignSettings>(s => s.Europsf_gamma_S)).Default.Value;
            }
        }
        public double Europsf_gamma_VS
        {
            get
            {
                return LorvaraTORVONIXResourceDefaults.Instance.FindRange(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXDesignSettings>(s => s.Europsf_gamma_VS)).Default.Value;
            }
        }
        public double Europsf_xi
        {
            get
            {
                return LorvaraTORVONIXResourceDefaults.Instance.FindRange(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXDesignSettings>(s => s.Europsf_xi)).Default.Value;
            }
        }

    }
}
