/*
 * Shared settings and helpers for every report builder. Options holds the print settings and TOP
 * is a vertical cursor in inches that the placement helpers read and advance; both are static, so
 * every report built in the process sees the same values. The string constants are prefixes for
 * embedded image names. GetWidths gives fixed column layouts, and FM, Passed and UFLimitFormat
 * turn numbers and unity-factor results into display text at the current precision.
 */
using System;
using TORVONIXReportGenerator.Core;
using TORVONIXAnalysisOutput;
using TORVONIXDataModel;
using BrisaTro;
using TORVONIXDataResources;

namespace TORVONIXReportGenerator
{
    public static class LorvaraReportHelper
    {
        public const String TORVONIX_Logo3 = "TORVONIX_Logo3";
        public const String LORVARA_ReportLogo = "LORVARA_ReportLogo";
        public const String SlabImg = "SlabImg";
        public const String GAImg = "GAImg";
        public const String ProfileImg = "ProfileImg";
        public const String LoadingImg = "LoadingImg";
        public const String MomentDiaImg = "MomentDiaImg";
        public const String ShearDiaImg = "ShearDiaImg";
        public const String DefDiaImg = "DefDiaImg";
        public static LorvaraTORVONIXReportingOptions Options = new LorvaraTORVONIXReportingOptions();

        public static String FONTFAMILY = "Times New Roman";
        public const Double DEFAULTFONTSIZE = 9;
        /// <summary>
        /// The vertical position, in inches, where the next item goes inside the current container.
        /// The generator resets it at the start of each model section and inside each keep-together
        /// rectangle.
        /// </summary>
        public static Double TOP = 0;
        public static double TABLE_LEFT = 0.2;
        public static double DEFAULT_LEFT = 0.1;

        /// <summary>
        /// The explicit cast throws if the model's AnalysisOutput holds an object of another type.
        /// </summary>
        public static LorvaraCMFGDAOutput GetAnalysisOutput( this LorvaraTORVONIXModelData modelData)
        {
            return (LorvaraCMFGDAOutput)modelData.AnalysisOutput;
        }

        /// <summary>
        /// Options.Precision picks the number of decimals: values 0 to 6 map directly and any other
        /// value falls back to two. With precision 3, 3.14159 gives 3.142. The #0 part keeps a
        /// leading zero, so 0.5 at precision 1 gives 0.5 rather than .5.
        /// </summary>
        public static String FM(this Double val)
        {
            if (Options.Precision == 0)
                return String.Format("{0:#0}", val);
            if (Options.Precision == 1)
                return String.Format("{0:#0.0}", val);
            if (Options.Precision == 2)
                return String.Format("{0:#0.00}", val);
            if (Options.Precision == 3)
                return String.Format("{0:#0.000}", val);
            if (Options.Precision == 4)
                return String.Format("{0:#0.0000}", val);
            if (Options.Precision == 5)
                return String.Format("{0:#0.00000}", val);
            if (Options.Precision == 6)
                return String.Format("{0:#0.000000}", val);

            return String.Format("{0:#0.00}", val);
        }

        public const String sUF = "UNITY FACTOR";

        /// <summary>
        /// Returns column widths in inches that add up to 7.11. Five columns give 2, 1, 1, 1 and
        /// the remaining 2.11; three give 2.25, 3.5 and 1.36; two give 4 and 3.11. Any other count
        /// throws NotSupportedException.
        /// </summary>
        public static double[] GetWidths(int colNo)
        {
            double sum = 7.11;
            double[] widths;

            if (colNo == 5)
            {
                widths = new double[5];
                widths[0] = 2.0;
                widths[1] = 1.0;
                widths[2] = 1.0;
                widths[3] = 1.0;
                widths[4] = sum - (widths[0] + widths[1] + widths[2] + widths[3]);
                return widths;
            }

            if (colNo == 3)
            {
                widths = new double[3];
                widths[0] = 2.25;
                widths[1] = 3.5;
                widths[2] = 1.36;
                return widths;
            }

            if (colNo == 2)
            {
                widths = new double[2];
                widths[0] = 4;
                widths[1] = sum - widths[0];
                return widths;
            }
            throw new NotSupportedException();
        }

        internal static TORVONIXReportGenerator.Tables.LorvaraTORVONIXCommonTable AddThreeColTable(LorvaraTORVONIXReportGenerator reportGenerator)
        {
            TORVONIXReportGenerator.Tables.LorvaraTORVONIXCommonTable tbl = new TORVONIXReportGenerator.Tables.LorvaraTORVONIXCommonTable();
            tbl.ColWidths = GetWidths(3);
            // The third column is right-aligned and coloured by its value: blue for PASS or
            // SATISFACTORY, red for anything else. The expression is written with single quotes
            // and passed through ReplaceSingleQuoteWithDoubleQuote before it is stored.
            tbl.TextAligns[2] = TORVONIXReportGenerator.Core.TextAlign.Right;

            tbl.ColorExpressions[2] = TORVONIXReportGenerator.Core.Expression.ReplaceSingleQuoteWithDoubleQuote("=Iif(Fields!Col2.Value = 'PASS' OR Fields!Col2.Value = 'SATISFACTORY', 'Blue', 'Red')");                        
            // Registering through the generator adds the table's item, dataset and data source at
            // the same time.
            reportGenerator.AddCommonTable(tbl);

            return tbl;
        }

        public static String Passed(LorvaraTORVONIXUnityFactorOutput UF)
        {
            return (UF.Passed == false ? "FAIL" : "PASS");
        }

        /// <summary>
        /// The sign follows UF.Passed, not a comparison of the two numbers. At precision 2, a
        /// passing value 0.85 against limit 1 gives 0.85  ≤  1.00. There are two spaces on each
        /// side because both the format and the operator string carry spaces.
        /// </summary>
        public static string UFLimitFormat(LorvaraTORVONIXUnityFactorOutput UF)
        {
            string s = String.Format("{0} {1} {2}", FM(UF.Value), (UF.Passed == false ? " > " : " ≤ "), FM(UF.Limit));
            return s;
        }

        /// <summary>
        /// Removes hyphens. The generator applies it to image names made of a prefix plus a model
        /// GUID, so those names contain no hyphens.
        /// </summary>
        public static String CLSCompliant(String str)
        {
            return str.Replace("-", "");
        }

    }
}
