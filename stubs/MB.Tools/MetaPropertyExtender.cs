// Stand-in for the MB.Tools library (MB.Tools.MetaPropertyExtender), which cannot be had:
// named values attached to any object, kept as long as the object lives.
using System.Collections.Generic;
using System.Runtime.CompilerServices;

namespace MB.Tools
{
    public static class MetaPropertyExtender
    {
        private static readonly ConditionalWeakTable<object, Dictionary<string, object>> Table =
            new ConditionalWeakTable<object, Dictionary<string, object>>();

        public static void SetMetaProperty(object target, string name, object value)
        {
            Dictionary<string, object> values = Table.GetOrCreateValue(target);
            lock (values)
                values[name] = value;
        }

        /// <summary>Returns the value attached under name, or null when there is none.</summary>
        public static object GetMetaProperty(object target, string name)
        {
            if (target == null)
                return null;
            Dictionary<string, object> values;
            if (!Table.TryGetValue(target, out values))
                return null;
            object value;
            lock (values)
                return values.TryGetValue(name, out value) ? value : null;
        }
    }
}
