namespace TORVONIXShared
{
    /// <summary>
    /// Asks the input area to focus the control of the named property.
    /// </summary>
    public delegate void SetFocusEventHandler(string propname);
}
