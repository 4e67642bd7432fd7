using System;
using System.Collections;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Resources;
using System.Runtime.InteropServices;
using System.Text;

namespace TORVONIXShared
{
    /// <summary>
    /// Helpers shared by the data, report and window parts.
    /// </summary>
    public static class LorvaraTORVONIXSharedFun
    {
        private const string ComponentMark = ";component/";

        /// <summary>
        /// Opens a resource named "Assembly;component/path" without WPF. The path is matched
        /// case-insensitively against the assembly's manifest resources, then against the entries of
        /// its WPF "Assembly.g.resources". Missing throws ApplicationException.
        /// </summary>
        public static Stream GetResourceStream(string relUri)
        {
            string name = relUri;
            if (name.StartsWith("pack://application:,,,", StringComparison.OrdinalIgnoreCase))
                name = name.Substring("pack://application:,,,".Length);
            name = name.TrimStart('/');

            int mark = name.IndexOf(ComponentMark, StringComparison.OrdinalIgnoreCase);
            if (mark > 0)
            {
                string assemblyName = name.Substring(0, mark);
                string path = name.Substring(mark + ComponentMark.Length).Replace('\\', '/');
                Assembly assembly = FindAssembly(assemblyName);
                if (assembly != null)
                {
                    string resource = assembly.GetManifestResourceNames().FirstOrDefault(r => string.Equals(r.Replace('\\', '/'), path, StringComparison.OrdinalIgnoreCase));
                    if (resource != null)
                        return assembly.GetManifestResourceStream(resource);

                    Stream stream = FindWpfResource(assembly, assemblyName + ".g.resources", path);
                    if (stream != null)
                        return stream;
                }
            }
            throw new ApplicationException("Missing resource file: " + relUri);
        }

        private static Assembly FindAssembly(string assemblyName)
        {
            Assembly assembly = AppDomain.CurrentDomain.GetAssemblies().FirstOrDefault(a => string.Equals(a.GetName().Name, assemblyName, StringComparison.OrdinalIgnoreCase));
            if (assembly != null)
                return assembly;
            try
            {
                return Assembly.Load(assemblyName);
            }
            catch (IOException)
            {
                return null;
            }
        }

        private static Stream FindWpfResource(Assembly assembly, string resourcesName, string path)
        {
            string resources = assembly.GetManifestResourceNames().FirstOrDefault(r => string.Equals(r, resourcesName, StringComparison.OrdinalIgnoreCase));
            if (resources == null)
                return null;
            using (ResourceReader reader = new ResourceReader(assembly.GetManifestResourceStream(resources)))
            {
                foreach (DictionaryEntry entry in reader)
                {
                    if (string.Equals(Uri.UnescapeDataString((string)entry.Key), path, StringComparison.OrdinalIgnoreCase))
                    {
                        Stream stream = entry.Value as Stream;
                        if (stream == null)
                            return null;
                        MemoryStream copy = new MemoryStream();
                        stream.CopyTo(copy);
                        copy.Position = 0;
                        return copy;
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// The ratio used for pass/fail, rounded to the three decimals UFFrmt prints, so a printed
        /// UF and its PASS/FAIL always agree.
        /// </summary>
        public static double UnityFactor(double ratio)
        {
            return Math.Round(ratio, 3, MidpointRounding.AwayFromZero);
        }

        /// <summary>
        /// Formats a unity factor for the report text with three decimals.
        /// </summary>
        public static string UFFrmt(double value)
        {
            return UnityFactor(value).ToString("0.000");
        }

        /// <summary>
        /// Managed form of shlwapi PathCompactPathEx: a string of max - 1 characters or more is
        /// shortened to max - 1 by replacing the end of the folder part with "..." while keeping the
        /// file name; a string with no separator is cut and ends in "...".
        /// </summary>
        public static string PathCompactPathEx(string path, int max)
        {
            if (path == null || path.Length < max)
                return path;
            if (max < 2)
                return "";

            int sep = path.LastIndexOfAny(new char[] { '\\', '/' });
            string file = sep < 0 ? path : path.Substring(sep);
            int keep = max - 1 - 3 - file.Length;
            if (sep >= 0 && keep >= 0)
                return path.Substring(0, keep) + "..." + file;

            // No folder part, or the file name alone is too long: cut the tail.
            if (max <= 4)
                return new string('.', max - 1);
            return file.Substring(0, max - 4) + "...";
        }

        [DllImport("user32.dll", SetLastError = true)]
        public static extern bool SetWindowPos(IntPtr hWnd, IntPtr hWndInsertAfter, int x, int y, int cx, int cy, SetWindowPosFlags flags);

        [Flags]
        public enum SetWindowPosFlags : uint
        {
            /// <summary>
            /// SWP_NOSIZE: keeps the current size.
            /// </summary>
            IgnoreResize = 0x0001
        }
    }
}
