/*
 * Gives a summary window its own project controller around an existing project and model.
 */
using TORVONIXDataModel;
using TORVONIXShared.DataStructure;
using TORVONIXShared;
using ZenleRio.UIControllers;

namespace TalveLio
{
    public class SummaryWindowViewModel : WindowViewModelBase
    {
        /// <summary>
        /// The controller is built with null arguments and shared with the help manager the base
        /// constructor already created; then the given model becomes active.
        /// </summary>
        public SummaryWindowViewModel(LorvaraTORVONIXProject project, LorvaraTORVONIXModelData model)
        {
            ProjectController = new LorvaraTORVONIXProjectController(null, null);
            ProjectController.Project = project;
            ContextHelpManager.ProjectController = ProjectController;
            ProjectController.ActiveModel = model;
        }

        
        #region properties
        /// <summary>
        /// Always false; assignments are ignored.
        /// </summary>
        public bool IsProjectTabSelected
        {
            get
            {
                return false;
            }
            set
            {
            }
        }

        #endregion
    }
}
