/*
 * Collects validation messages for a model by running the shared rule checks in a fixed order into
 * one results object. A ComFlor 60 profile returns the empty results, which count as valid. Every
 * other model gets the slab, loading and reinforcement checks. Eurocode models also get the
 * single-reinforcement and fibre-type checks. Null messages from rules are dropped by the results
 * object.
 */
using TORVONIXDataModel;
using MB.Tools;
using System.Linq;
using TORVONIXShared.DataStructure;

namespace ZenleRio.Validation
{
    public class LorvaraTORVONIXModelValidator
    {
        /// <summary>
        /// A single shared instance; the validator holds no state of its own between calls.
        /// </summary>
        public static LorvaraTORVONIXModelValidator Instance = new LorvaraTORVONIXModelValidator();

        public LorvaraTORVONIXValidationResults Validate(LorvaraTORVONIXModelData model)
        {
            LorvaraTORVONIXValidationResults results = new LorvaraTORVONIXValidationResults();

            //Comflor 60 is exempt from validation
            if (TORVONIXDataResources.LorvaraTORVONIXResHelper.IsComFlor60(model.ProfileData.Name))
                return results;

            //Slab
            results.AddMsgRange(LorvaraTORVONIXValidationRules.Instance.Validate_Limits(model));
            results.AddMsg(LorvaraTORVONIXValidationRules.Instance.Validate_MeshCoverLimits(model));
            results.AddMsg(LorvaraTORVONIXValidationRules.Instance.Validate_MeshAreaLimits(model));
            results.AddMsg(LorvaraTORVONIXValidationRules.Instance.Validate_Insulation(model));
            results.AddMsg(LorvaraTORVONIXValidationRules.Instance.Validate_Misc(model));
            results.AddMsgRange(LorvaraTORVONIXValidationRules.Instance.Validate_AddLoads(model));
            results.AddMsg(LorvaraTORVONIXValidationRules.Instance.Validate_MeshOrFibreSelected(model));
            
            //Eurocode
            if (model.DesignCode == LorvaraTORVONIXDesignCode.Eurocode)
            {
                results.AddMsg(LorvaraTORVONIXValidationRules.Instance.Validate_SingleSlabReinDefined(model));
                results.AddMsg(LorvaraTORVONIXValidationRules.Instance.Validate_FibreTypeSelected(model));
            }

            return results;
        }


    }
}
