namespace TORVONIXShared.DataStructure
{
    /// <summary>
    /// The numbers are set explicitly, so renaming or reordering members keeps stored values the
    /// same.
    /// </summary>
    public enum LorvaraTORVONIXAnalysisStatus
    {
        /// <summary>
        /// Integer value '0'
        /// </summary>
        Passed = 0,

        /// <summary>
        /// Integer value '1'
        /// </summary>
        Failed = 1,

        /// <summary>
        /// Integer value '2'
        /// </summary>
        NotAnalysed = 2
    }
}
