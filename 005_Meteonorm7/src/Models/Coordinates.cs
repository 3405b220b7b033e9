/*
 * Holds a geographic position as WGS84 latitude, longitude and optional altitude in a bindable
 * object, and converts it to and from CH1903 through Coordinator. Each component setter raises
 * PropertyChanged only when its value differs from the stored one. The WGS and CH setters assign
 * all three components through those setters, so listeners get at most three separate
 * notifications and never a combined one. The CH1903 getters convert again on every read and cache
 * nothing.
 */
using System.ComponentModel;
using System.Windows;
using Meteonorm7.Helpers.Coordinates;

namespace Meteonorm7.Models
{
    public class Coordinates : INotifyPropertyChanged
    {
        #region Variables
        private double _latitude;
        private double _longitude;
        private double? _altitude;
        #endregion

        #region INotifyProperty Implementation
        public event PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// Copies the delegate to a local first, so a handler that unsubscribes between the null
        /// check and the call cannot cause a null delegate to be invoked.
        /// </summary>
        private void OnPropertyChanged(string p)
        {
            PropertyChangedEventHandler temp = PropertyChanged;
            if (temp != null)
            {
                temp(this, new PropertyChangedEventArgs(p));
            }
        }
        #endregion

        #region Accessors
        public double Latitude
         {
             get
             {
                 return _latitude;
             }
             set
             {
                 // Unchanged values return early without notifying. For NaN, == is always false,
                 // so assigning NaN notifies every time.
                 if (_latitude == value)
                 {
                     return;
                 }

                 _latitude = value;
                 OnPropertyChanged("Latitude");
             }
         }
        public double Longitude
        {
            get
            {
                return _longitude;
            }
            set
            {
                if (_longitude == value)
                {
                    return;
                }

                _longitude = value;
                OnPropertyChanged("Longitude");
            }
        }
        public double? Altitude
        {
            get
            {
                return _altitude;
            }
            set
            {
                // Lifted nullable equality: null == null is true, but null compared with any
                // number is false, so switching between "no altitude" and a value always notifies.
                if (_altitude == value)
                {
                    return;
                }

                _altitude = value;
                OnPropertyChanged("Altitude");
            }
        }
        #endregion

        #region CH1903 convenience accessors
        public double ChX
        {
            get
            {
                // Altitude is not passed here. Reading both ChX and ChY runs the WGS-to-CH
                // conversion twice.
                return Coordinator.WGS2CH(new WGS84(Latitude, Longitude)).X;
            }
        }
        public double ChY
        {
            get
            {
                return Coordinator.WGS2CH(new WGS84(Latitude, Longitude)).Y;
            }
        }
        #endregion

        #region PageUtilities Accessors

        public WGS84 WGS
        {
            get
            {
                return new WGS84(Latitude, Longitude, Altitude);
            }
            set
            {
                Latitude = value.Latitude;
                Longitude = value.Longitude;
                Altitude = value.Altitude;
            }
        }

        public CH1903 CH
        {
            get
            {
                return Coordinator.WGS2CH(new WGS84(Latitude, Longitude, Altitude));
            }
            set
            {
                // Whatever altitude CH2WGS returns replaces the current one, including null.
                WGS84 wgs = Coordinator.CH2WGS(value);
                Latitude = wgs.Latitude;
                Longitude = wgs.Longitude;
                Altitude = wgs.Altitude;
            }
        }

        #endregion

        /// <summary>
        /// Chains to the three-argument constructor with a null altitude.
        /// </summary>
        public Coordinates(double latitude, double longitude) : this(latitude, longitude, null)
        {

        }

        public Coordinates(double latitude, double longitude, double? altidue)
        {
            Latitude = latitude;
            Longitude = longitude;
            Altitude = altidue;
        }

        /// <summary>
        /// Goes through the WGS setter. The fields start at 0, 0 and null, so matching components
        /// raise no event, and nothing can be subscribed yet anyway.
        /// </summary>
        public Coordinates(WGS84 wgs)
        {
            WGS = wgs;
        }

        public Point ToPoint()
        {
            // Latitude becomes Point.X and longitude becomes Point.Y.
            return new Point(Latitude, Longitude);
        }
    }
}
