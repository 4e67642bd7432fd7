/*
 * Base view model for windows: it holds a project controller and a context-help manager and
 * supplies display labels that change with the project. The help manager is created here.
 * ProjectController must be assigned by a derived class or caller before any label is read, since
 * each getter dereferences it. Load labels switch wording between Eurocode and other design codes,
 * and the span label comes from application resources. The virtual methods do nothing here and
 * exist to be overridden.
 */
using TORVONIXDataModel;
using ZenleRio.UIControllers;
using TORVONIXShared;
using TORVONIXShared.DataStructure;
using System.Windows;
using ZenleRio;

namespace TalveLio
{
    public class WindowViewModelBase : LorvaraTORVONIXNotifyPropertyObserver
    {
        #region Properties
        public WindowViewModelBase()
        {
            ContextHelpManager = new LorvaraTORVONIXContextHelpManager();
        }
        /// <summary>
        /// Not created in this class; stays null until a derived constructor or caller sets it.
        /// </summary>
        public LorvaraTORVONIXProjectController ProjectController
        {
            get;
            set;
        }
        public LorvaraTORVONIXContextHelpManager ContextHelpManager { get; set; }


        /// <summary>
        /// Both resource keys must exist in the application resources, and the found object is
        /// turned into text with ToString. A double span uses the numbered key for its first span.
        /// </summary>
        public string Spand1Label
        {
            get
            {
                if (ProjectController.ActiveModel.SpanData.SpanType == LorvaraTORVONIXSpanType.DOUBLESPAN)
                {
                    return Application.Current.Resources["GA_SpanLength1"].ToString();
                }
                else
                {
                    return Application.Current.Resources["GA_SpanLength"].ToString();
                }
            }
        }

        /// <summary>
        /// The load labels contain a newline so the wording and the unit sit on two lines. Only
        /// Eurocode gets the variable and permanent terms; every other design code keeps the live,
        /// dead and imposed terms.
        /// </summary>
        public string LiveLoadLabel_kNm
        {
            get
            {
                if (ProjectController.Project.DesignCode == LorvaraTORVONIXDesignCode.Eurocode)
                {
                    return "Variable\n kN/m";
                }
                else
                {
                    return "Live\n kN/m";
                }
            }
        }
        public string DeadLoadLabel_kNm
        {
            get
            {
                if (ProjectController.Project.DesignCode == LorvaraTORVONIXDesignCode.Eurocode)
                {
                    return "Super-permanent\nkN/m";
                }
                else
                {
                    return "Super-dead\nkN/m";
                }
            }
        }
        public string LiveLoadLabel_kN
        {
            get
            {
                if (ProjectController.Project.DesignCode == LorvaraTORVONIXDesignCode.Eurocode)
                {
                    return "Variable\n kN";
                }
                else
                {
                    return "Live\n kN";
                }
            }
        }
        public string DeadLoadLabel_kN
        {
            get
            {
                if (ProjectController.Project.DesignCode == LorvaraTORVONIXDesignCode.Eurocode)
                {
                    return "Super-permanent\nkN";
                }
                else
                {
                    return "Super-dead\nkN";
                }
            }
        }
        public string DeadFacLabel
        {
            get
            {
                if (ProjectController.Project.DesignCode == LorvaraTORVONIXDesignCode.Eurocode)
                {
                    return "Permanent Load";
                }
                else
                {
                    return "Dead Load";
                }
            }
        }
        public string ImposedFacLabel
        {
            get
            {
                if (ProjectController.Project.DesignCode == LorvaraTORVONIXDesignCode.Eurocode)
                {
                    return "Variable Load";
                }
                else
                {
                    return "Imposed Load";
                }
            }
        }
        public string ImposedDefLabel
        {
            get
            {
                if (ProjectController.Project.DesignCode == LorvaraTORVONIXDesignCode.Eurocode)
                {
                    return "Variable Loads(mm)";
                }
                else
                {
                    return "Imposed Loads (mm)";
                }
            }
        }
        #endregion

        #region Methods
        /// <summary>
        /// Empty in this class, so callers can invoke it on any window view model; overrides supply
        /// the behaviour.
        /// </summary>
        public virtual void AnalyseSelectedModel()
        {
        }

        /// <summary>
        /// control the add loading graph show out state
        /// </summary>
        /// <param name="b">show or not </param>
        /// <param name="loadingtype">0:dead load dia;1:imposed load dia</param> 
        public virtual void ShowAddLoadingGraph(bool b, int loadingtype)
        {
        }

        /// <summary>
        /// update the graph according to the graph number
        /// set the focus to the graph
        /// </summary>
        /// <param name="propname"></param>
        public virtual void SetFocus(string propname)
        {
        }
        #endregion
    }
}
