namespace ZenleRio.Validation
{
  /// <summary> Represents An Enum to define the message type </summary>
  public enum LorvaraTORVONIXValidationMessageType
  {
    /// <summary> when the message type is a Warning message </summary>
    Warning,
    /// <summary> when the message type is an Error message </summary>
    Error,
    /// <summary> when the message type is simply Information </summary>
    Information
  }
}
