/*
 * Fixed labels naming the area of the model that a validation message refers to.
 */
namespace ZenleRio.Validation
{
    public class LorvaraTORVONIXValidationMsgSource
    {
        public const string GA = "General Arrangement";
        public const string Loading = "Loading";
        public const string Slab = "Slab";
        public const string Reinforcement = "Reinforcement";
        public const string Analysis = "Analysis";
        public const string AdditionalLoads = "Additional Loads";
        public const string Other = "Other";
    }
}
