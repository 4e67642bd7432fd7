using System;
using System.Globalization;
using System.Windows.Data;
using TORVONIXDataResources;
using TORVONIXShared.DataStructure;

namespace TalveLio.MainWindowParts
{
    /// <summary>
    /// Bar diameters offered for a design code and reinforcement type.
    /// </summary>
    public class BarDiametersConverter : IMultiValueConverter
    {
        public object Convert(object[] values, Type targetType, object parameter, CultureInfo culture)
        {
            if (!(values[0] is LorvaraTORVONIXDesignCode) || !(values[1] is LorvaraTORVONIXReinforcementType))
                return null;
            return LorvaraTORVONIXResourceManager.Instance.GetApplicableBarDiameters((LorvaraTORVONIXDesignCode)values[0], (LorvaraTORVONIXReinforcementType)values[1]);
        }

        public object[] ConvertBack(object value, Type[] targetTypes, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }
}
