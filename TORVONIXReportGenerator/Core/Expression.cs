namespace TORVONIXReportGenerator.Core
{
    public static class Expression
    {
        /// <summary>
        /// Report expressions are VB, where a single quote starts a comment, so expressions written
        /// with single quotes in C# get double quotes.
        /// </summary>
        public static string ReplaceSingleQuoteWithDoubleQuote(string expression)
        {
            return expression.Replace('\'', '"');
        }
    }
}
