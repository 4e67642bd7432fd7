using System;
using System.Globalization;
using System.Threading;
using System.Xml.Linq;

namespace TORVONIXReportGenerator.Core
{
    /// <summary>
    /// Shared pieces of the RDL 2010/01 output: the namespaces, the name counter and the helpers
    /// that leave out unset values.
    /// </summary>
    internal static class Rdl
    {
        internal static readonly XNamespace Ns = "http://schemas.microsoft.com/sqlserver/reporting/2010/01/reportdefinition";
        internal static readonly XNamespace Rd = "http://schemas.microsoft.com/SQLServer/reporting/reportdesigner";

        /// <summary>
        /// Content width in inches, the width of the header and footer rules.
        /// </summary>
        internal const double ContentWidth = 7.21;

        private static int s_Counter;

        /// <summary>
        /// One counter for the whole report, so every generated name is unique.
        /// </summary>
        internal static int NextNumber()
        {
            return Interlocked.Increment(ref s_Counter);
        }

        internal static string Format(double value)
        {
            return value.ToString("0.#####", CultureInfo.InvariantCulture);
        }

        internal static XElement E(string name, params object[] content)
        {
            return new XElement(Ns + name, content);
        }

        /// <summary>
        /// Null for a null value or an enum's Default member, so the element is left out.
        /// </summary>
        internal static XElement Opt(string name, object value)
        {
            if (value == null) return null;
            if (value is Enum && value.ToString() == "Default") return null;
            return E(name, value.ToString());
        }
    }
}
