/*
 * Holds the values that every additional load shares: identity, colour, size, and the super-dead
 * and live components. A subclass states which of three kinds it is through Type. Each setter
 * stores the value and then notifies, even when the value has not changed. The property name
 * passed to OnPropertyChanged comes from a lambda, not from a string literal.
 */
using TORVONIXShared;

namespace TORVONIXDataModel
{
    /// <summary>
    /// Base of the additional loads; each setter raises a change notification under the
    /// property's own name.
    /// </summary>
    public abstract class LorvaraTORVONIXLoad : LorvaraTORVONIXNotifyPropertyObserver
    {
        /// <summary>
        /// The three kinds match the three additional load lists that a calculation keeps:
        /// parallel, perpendicular and point.
        /// </summary>
        public enum AdditionalLoadType { Parallel, Perpendicular, Point }

        /// <summary>
        /// It is abstract and has no setter, so each subclass fixes its kind and an instance cannot
        /// change it.
        /// </summary>
        public abstract AdditionalLoadType Type { get; }

        private string _name;
        public string Name
        {
            get { return _name; }
            set { _name = value; OnPropertyChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXLoad>(s => s.Name)); }
        }

        private int _number;
        public int Number
        {
            get { return _number; }
            set { _number = value; OnPropertyChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXLoad>(s => s.Number)); }
        }

        /// <summary>
        /// The setter stores any string as given, and the "#RRGGBB" form is not checked here.
        /// </summary>
        private string _color;
        /// <summary>
        /// HTML colour, "#RRGGBB".
        /// </summary>
        public string Color
        {
            get { return _color; }
            set { _color = value; OnPropertyChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXLoad>(s => s.Color)); }
        }

        private double _width;
        public double Width
        {
            get { return _width; }
            set { _width = value; OnPropertyChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXLoad>(s => s.Width)); }
        }

        private double _thickness;
        public double Thickness
        {
            get { return _thickness; }
            set { _thickness = value; OnPropertyChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXLoad>(s => s.Thickness)); }
        }

        private double _superDeadComponent;
        public double SuperDeadComponent
        {
            get { return _superDeadComponent; }
            set { _superDeadComponent = value; OnPropertyChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXLoad>(s => s.SuperDeadComponent)); }
        }

        private double _liveComponenet;
        public double LiveComponenet
        {
            get { return _liveComponenet; }
            set { _liveComponenet = value; OnPropertyChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXLoad>(s => s.LiveComponenet)); }
        }
    }
}
