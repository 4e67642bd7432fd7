using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace TORVONIXShared
{
    public static class LorvaraTORVONIXCollectionExtensions
    {
        /// <summary>
        /// Adds the items in order, each raising its own change notification.
        /// </summary>
        public static void AddRange<T>(this ObservableCollection<T> collection, IEnumerable<T> items)
        {
            foreach (T item in items)
                collection.Add(item);
        }
    }
}
