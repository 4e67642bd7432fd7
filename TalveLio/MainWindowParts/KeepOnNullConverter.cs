using System;
using System.Globalization;
using System.Windows.Data;

namespace TalveLio.MainWindowParts
{
    /// <summary>
    /// Passes a selection on, but not the null a combo box selects when its items no longer hold the
    /// bound value, so the calculation keeps its input.
    /// </summary>
    public class KeepOnNullConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return value;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return value ?? Binding.DoNothing;
        }
    }
}
