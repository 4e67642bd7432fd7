/*
 * Defines the three kinds of additional load on top of LorvaraTORVONIXLoad. Each kind adds its own
 * position fields, and each setter raises OnPropertyChanged with a property name taken from a
 * lambda. Each kind also overrides Type with a fixed AdditionalLoadType, so callers can tell the
 * kinds apart without type checks. HasAppliedAddLoads reads the super-dead and live components of
 * these loads from their three model lists.
 */
using TORVONIXDataResources;
using TORVONIXShared;
using System;
using System.Linq;
using System.Linq.Expressions;
using System.Threading.Tasks;

namespace TORVONIXDataModel
{
    /// <summary>
    /// A load running from StartDistance to EndDistance; nothing here keeps the two in order.
    /// </summary>
    public class LorvaraTORVONIXParallelLoad : LorvaraTORVONIXLoad
    {

        

        private double _startDistance;
        /// <summary>
        /// Start distance from left support or data form here 
        /// </summary>
        public double StartDistance
        {
            get
            {
                return _startDistance;
            }
            set
            {
                _startDistance = value;
                // Notification is raised on every assignment, even when the value has not changed.
                OnPropertyChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXParallelLoad>(s => s.StartDistance));
            }
        }

        private double _endDistance;
        /// <summary>
        /// End distance from left support or data form here 
        /// </summary>
        public double EndDistance
        {
            get
            {
                return _endDistance;
            }
            set
            {
                _endDistance = value;
                OnPropertyChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXParallelLoad>(s => s.EndDistance));
            }
        }

        /// <summary>
        /// Fixed per class and independent of the load's data.
        /// </summary>
        public override AdditionalLoadType Type
        {
            get
            {
                return AdditionalLoadType.Parallel;
            }
        }

    }

    /// <summary>
    /// A load at a single Location measured from the left.
    /// </summary>
    public class LorvaraTORVONIXPerpendicularLoad : LorvaraTORVONIXLoad
    {
        private double _location;
        /// <summary>
        /// distance from left to the point load or location of data form
        /// </summary>
        public double Location
        {
            get
            {
                return _location;
            }
            set
            {
                _location = value;
                OnPropertyChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXPerpendicularLoad>(s => s.Location));
            }
        }

        public override AdditionalLoadType Type
        {
            get
            {
                return AdditionalLoadType.Perpendicular;
            }
        }

    }

    /// <summary>
    /// A load with both a Length and a Location. As with the other kinds, each setter notifies
    /// unconditionally.
    /// </summary>
    public class LorvaraTORVONIXPointLoad : LorvaraTORVONIXLoad
    {
        private double _length;
        public double Length
        {
            get
            {
                return _length;
            }
            set
            {
                _length = value;
                OnPropertyChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXPointLoad>(s => s.Length));
            }
        }

        private double _location;
        /// <summary>
        /// distance from left to the point load or location of data form
        /// </summary>
        public double Location
        {
            get
            {
                return _location;
            }
            set
            {
                _location = value;
                OnPropertyChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXPointLoad>(s => s.Location));
            }
        }

        public override AdditionalLoadType Type
        {
            get
            {
                return AdditionalLoadType.Point;
            }
        }

    }

}
