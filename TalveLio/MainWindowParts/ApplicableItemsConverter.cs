using System;
using System.Globalization;
using System.Linq;
using System.Windows;
using System.Windows.Data;
using TORVONIXDataResources;

namespace TalveLio.MainWindowParts
{
    /// <summary>
    /// Items of a combo box: the resource manager method named by the parameter, called with the
    /// bound values as its arguments; no items while a value is missing.
    /// </summary>
    public class ApplicableItemsConverter : IMultiValueConverter
    {
        public object Convert(object[] values, Type targetType, object parameter, CultureInfo culture)
        {
            if (values.Any(v => v == null || v == DependencyProperty.UnsetValue))
                return null;
            return typeof(LorvaraTORVONIXResourceManager).GetMethod((string)parameter).Invoke(LorvaraTORVONIXResourceManager.Instance, values);
        }

        public object[] ConvertBack(object value, Type[] targetTypes, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }
}
