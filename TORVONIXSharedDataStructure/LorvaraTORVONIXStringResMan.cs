namespace TORVONIXShared
{
    /// <summary>
    /// Texts used by the main window; MainWinTitle equals the "MainWinTitle" application resource.
    /// </summary>
    public static class LorvaraTORVONIXStringResMan
    {
        public static string MainWinTitle = "TORVONIX Deck Software";
        public static string TechnicalHelpFilePath = "http://www.floordecks.example/download/TORVONIX-Technical-Help.pdf";
    }
}
