/*
 * Gathers validation messages and reports whether any of them is an error or a warning. Rule
 * results are added one at a time or as arrays, and null entries are dropped. An empty list means
 * the model is valid with no warnings.
 */
using System.Collections.Generic;
using System.Linq;

namespace ZenleRio.Validation
{
    public class LorvaraTORVONIXValidationResults
    {
        protected List<LorvaraTORVONIXValidationMessage> m_Msgs
            = new List<LorvaraTORVONIXValidationMessage>();

        public LorvaraTORVONIXValidationMessage[] GetMsgs()
        {
            // Returns a copy in an array, so callers cannot change the stored list.
            return m_Msgs.ToArray();
        }

        public void Clear()
        {
            m_Msgs.Clear();
        }

        public bool IsValid
        {
            // Warnings do not make the results invalid; only messages typed as errors do.
            get { return !m_Msgs.Any(m => m.MsgType == LorvaraTORVONIXValidationMessageType.Error); }
        }

        public bool HasWarning
        {
            get { return m_Msgs.Any(m => m.MsgType == LorvaraTORVONIXValidationMessageType.Warning); }
        }

        public void AddMsg(LorvaraTORVONIXValidationMessage msg)
        {
            // Rules can return null to mean the check passed, and such results are skipped here.
            if (msg == null)
                return;
            m_Msgs.Add(msg);
        }

        public void AddMsgRange(LorvaraTORVONIXValidationMessage[] msgs)
        {
            // A null array adds nothing, and each element still goes through the null check in
            // AddMsg.
            if (msgs == null)
                return;
            foreach (LorvaraTORVONIXValidationMessage msg in msgs)
                AddMsg(msg);
        }
    }
}
