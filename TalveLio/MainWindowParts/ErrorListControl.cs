using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows.Controls;
using TORVONIXDataModel;
using ZenleRio.Validation;

namespace TalveLio.MainWindowParts
{
    /// <summary>
    /// One row of the error list: a validation message and the calculation it belongs to.
    /// </summary>
    public class ErrorListDataEntry
    {
        public ErrorListDataEntry(LorvaraTORVONIXModelData model, LorvaraTORVONIXValidationMessage msg)
        {
            Model = model;
            MsgType = msg.MsgType;
            Source = msg.MsgSource;
            Msg = msg.Msg;
        }

        public LorvaraTORVONIXValidationMessageType MsgType { get; private set; }
        public LorvaraTORVONIXModelData Model { get; private set; }
        public string Source { get; private set; }
        public string Msg { get; private set; }
    }

    /// <summary>
    /// Holds the rows of the error list (shown by dgError) and shows how many errors, warnings and
    /// messages they contain.
    /// </summary>
    public class ErrorListControl : UserControl
    {
        private readonly TextBlock m_Counts = new TextBlock();

        public ErrorListControl()
        {
            Content = m_Counts;
        }

        private readonly ObservableCollection<ErrorListDataEntry> m_Entries = new ObservableCollection<ErrorListDataEntry>();

        public ObservableCollection<ErrorListDataEntry> Entries
        {
            get { return m_Entries; }
        }

        /// <summary>
        /// Rebuilds the rows from every calculation's validation results.
        /// </summary>
        public void AddModelMsgs(Dictionary<LorvaraTORVONIXModelData, LorvaraTORVONIXValidationResults> results)
        {
            Entries.Clear();
            foreach (KeyValuePair<LorvaraTORVONIXModelData, LorvaraTORVONIXValidationResults> pair in results)
                foreach (LorvaraTORVONIXValidationMessage msg in pair.Value.GetMsgs())
                    Entries.Add(new ErrorListDataEntry(pair.Key, msg));
            m_Counts.Text = string.Format("{0} Errors   {1} Warnings   {2} Messages",
                Entries.Count(m => m.MsgType == LorvaraTORVONIXValidationMessageType.Error),
                Entries.Count(m => m.MsgType == LorvaraTORVONIXValidationMessageType.Warning),
                Entries.Count(m => m.MsgType == LorvaraTORVONIXValidationMessageType.Information));
        }
    }
}
