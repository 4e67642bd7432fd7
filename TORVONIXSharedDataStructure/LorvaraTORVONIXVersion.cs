namespace TORVONIXShared
{
    /// <summary>
    /// Version texts written into project files and printed on the report.
    /// </summary>
    public static class LorvaraTORVONIXVersion
    {
        public const string VERSION = "3.0.0";
        public const string EngineVersion = "3000.1";
        public const string CommonLibVersion = "1.0.0";
        public const string BuildNo = "1";
    }
}
