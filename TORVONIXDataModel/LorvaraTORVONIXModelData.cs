using System.Collections.ObjectModel;
using TORVONIXShared;
using TORVONIXShared.DataStructure;

namespace TORVONIXDataModel
{
    /// <summary>
    /// One calculation of a project: its identity, design code and every input part, the three
    /// additional load lists and the last analysis result.
    /// </summary>
    public class LorvaraTORVONIXModelData : LorvaraTORVONIXNotifyPropertyObserver
    {
        private string name;
        public string Name
        {
            get { return name; }
            set { name = value; OnPropertyChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXModelData>(s => s.Name)); }
        }
        public string GUID { get; set; }
        public string Index { get; set; }

        public LorvaraTORVONIXCurVersion CurVersion { get; set; }
        public LorvaraTORVONIXDesignCode DesignCode { get; set; }
        public LorvaraTORVONIXLocale Locale { get; set; }

        public LorvaraTORVONIXDetails Details { get; set; }
        public LorvaraTORVONIXProfileData ProfileData { get; set; }
        public LorvaraTORVONIXSpanData SpanData { get; set; }
        public LorvaraTORVONIXSlabData SlabData { get; set; }
        public LorvaraTORVONIXBarData BarData { get; set; }
        public LorvaraTORVONIXStudData StutData { get; set; }
        public LorvaraTORVONIXReinforcementData ReinforcementData { get; set; }
        public LorvaraCMFUDLLoadingData UDLLoadingData { get; set; }
        public LorvaraTORVONIXDesignSettings DesignSettings { get; set; }
        public LorvaraTORVONIXModelEnvironmentSettings EnvironmentSettings { get; set; }

        public ObservableCollection<LorvaraTORVONIXParallelLoad> AdditionalParallelLoads { get; set; }
        public ObservableCollection<LorvaraTORVONIXPerpendicularLoad> AdditionalPerpendicularLoads { get; set; }
        public ObservableCollection<LorvaraTORVONIXPointLoad> AdditionalPointLoads { get; set; }
        public bool ApplyAddLoading { get; set; }

        /// <summary>
        /// The analysis result (a LorvaraCMFGDAOutput), null until the model is analysed.
        /// </summary>
        public object AnalysisOutput { get; set; }
        public LorvaraTORVONIXAnalysisStatus AnalysisStatus { get; set; }

        /// <summary>
        /// Whether the model goes into the report; kept in the environment settings that are saved.
        /// </summary>
        public bool Report
        {
            get { return EnvironmentSettings.Report; }
            set { EnvironmentSettings.Report = value; OnPropertyChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXModelData>(s => s.Report)); }
        }

        public LorvaraTORVONIXModelData()
        {
            Details = new LorvaraTORVONIXDetails();
            ProfileData = new LorvaraTORVONIXProfileData();
            SpanData = new LorvaraTORVONIXSpanData();
            SlabData = new LorvaraTORVONIXSlabData();
            BarData = new LorvaraTORVONIXBarData();
            StutData = new LorvaraTORVONIXStudData();
            ReinforcementData = new LorvaraTORVONIXReinforcementData();
            UDLLoadingData = new LorvaraCMFUDLLoadingData();
            DesignSettings = new LorvaraTORVONIXDesignSettings();
            EnvironmentSettings = new LorvaraTORVONIXModelEnvironmentSettings();
            AdditionalParallelLoads = new ObservableCollection<LorvaraTORVONIXParallelLoad>();
            AdditionalPerpendicularLoads = new ObservableCollection<LorvaraTORVONIXPerpendicularLoad>();
            AdditionalPointLoads = new ObservableCollection<LorvaraTORVONIXPointLoad>();
            // The enum's default value is Passed, so a new model is marked as not analysed.
            AnalysisStatus = LorvaraTORVONIXAnalysisStatus.NotAnalysed;
        }

        public override string ToString()
        {
            return Name;
        }
    }
}
