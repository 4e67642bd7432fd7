/*
 * Holds one validation message together with its text, model name, source area and severity.
 */
namespace ZenleRio.Validation
{
    public class LorvaraTORVONIXValidationMessage
    {
        /// <summary>
        /// The source argument comes third but fills MsgSource; msgtype sets the severity that
        /// decides IsValid and HasWarning.
        /// </summary>
        public LorvaraTORVONIXValidationMessage(string msg, string modelName, string source, LorvaraTORVONIXValidationMessageType msgtype)
        {
            Msg = msg;
            ModelName = modelName;
            MsgType = msgtype;
            MsgSource = source;
        }

        public string MsgSource
        {
            get; set;
        }

        public LorvaraTORVONIXValidationMessageType MsgType
        {
            get; set;
        }

        public string ModelName
        {
            get; set;
        }

        public string Msg
        {
            get; set;
        }
    }
}
