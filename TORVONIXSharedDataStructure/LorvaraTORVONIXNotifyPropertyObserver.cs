/*
 * Gives derived classes the INotifyPropertyChanged event and one protected method that raises it
 * for a named property.
 */
using System.ComponentModel;

namespace TORVONIXShared
{
    /// <summary>
    /// Base for classes that announce property changes.
    /// </summary>
    public class LorvaraTORVONIXNotifyPropertyObserver : INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;

        protected void OnPropertyChanged(string propertyName)
        {
            // Read into a local first, so a handler removed between the check and the call cannot
            // cause a NullReferenceException.
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null)
                handler(this, new PropertyChangedEventArgs(propertyName));
        }
    }
}
