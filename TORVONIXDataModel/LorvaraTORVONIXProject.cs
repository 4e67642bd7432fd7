/*
 * Represents a project: its models, locale, design code, details and environment settings. The
 * constructor creates Models, Details and EnvironmentSettings so they are never null after
 * construction; CurVersion and Locale keep their default values. Models is an
 * ObservableCollection, so listeners see models being added or removed.
 */
using TORVONIXShared;
using TORVONIXShared.DataStructure;
using System.Collections.ObjectModel;
using System.Linq;

namespace TORVONIXDataModel
{
    public class LorvaraTORVONIXProject
    {
        public LorvaraTORVONIXProjectEnvironmentSettings EnvironmentSettings { get; set; }
        public ObservableCollection<LorvaraTORVONIXModelData> Models { get; set; }
        public LorvaraTORVONIXCurVersion CurVersion { get; set; }
        public LorvaraTORVONIXLocale Locale { get; set; }
        public LorvaraTORVONIXDesignCode DesignCode { get; set; }
        public LorvaraTORVONIXDetails Details { get; set; }
        public string Name { set; get; }

        public bool IsLoading { set; get; }

        public LorvaraTORVONIXProject()
        {
            Models = new ObservableCollection<LorvaraTORVONIXModelData>();
            Details = new LorvaraTORVONIXDetails();
            EnvironmentSettings = new LorvaraTORVONIXProjectEnvironmentSettings();
        }

        /// <summary>
        /// Counts only Passed models; other statuses fall into neither this count nor
        /// FailedModels.
        /// </summary>
        public int PassedModels
        {
            get
            {
                // Recounted by scanning every model on each read. The class raises no change
                // notification, so bound views do not refresh when a model's status changes.
                return Models.Count(m => m.AnalysisStatus == LorvaraTORVONIXAnalysisStatus.Passed);
            }
        }

        public int FailedModels
        {
            get
            {
                return Models.Count(m => m.AnalysisStatus == LorvaraTORVONIXAnalysisStatus.Failed);
            }
        }

    }
}
