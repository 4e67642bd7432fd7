/*
 * Holds interface state as public fields rather than properties: a project-level record of the
 * last active model, and per-model flags for each input section.
 */
namespace TORVONIXDataModel
{
    public class LorvaraTORVONIXProjectEnvironmentSettings
    {
        public string LastActiveModel;
    }

    /// <summary>
    /// Each section (details, GA, loading, profile, slab, analysis) has its own enabled and
    /// expanded flags, and all of them start false.
    /// </summary>
    public class LorvaraTORVONIXModelEnvironmentSettings
    {
        public bool Details_IsExpanded;

        public bool GA_IsEnabled;
        public bool GA_IsExpanded;

        public bool Loading_IsEnabled;
        public bool Loading_IsExpanded;

        public bool Profile_IsEnabled;
        public bool Profile_IsExpanded;

        public bool Slab_IsEnabled;
        public bool Slab_IsExpanded;
        public bool Slab_IsVisited;

        public bool Analysis_IsEnabled;
        public bool Analysis_IsExpanded;

        public bool IsVisited;
        public bool Report;
    }
}
