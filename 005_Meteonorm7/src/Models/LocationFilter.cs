/*
 * Holds on/off switches for location types and world regions, and each switch raises
 * PropertyChanged only when its value actually changes. The constructor turns every switch on, so
 * a new filter shows everything and FilterActive is false. FilterActive becomes true as soon as
 * any one switch is off. Shows requires both the type switch and the region switch to pass. Types
 * outside the four listed always pass the type check, and each pair of coordinates falls into
 * exactly one region through ordered latitude/longitude tests.
 */
using System.ComponentModel;
using System.Linq.Expressions;
using System.Runtime.CompilerServices;
using meteonorm7DllAccess;

namespace Meteonorm7.Models
{
    public class LocationFilter : INotifyPropertyChanged
    {
        private bool _showWeatherstations;
        private bool _showWeatherstationsWithoutGlobalRadiation;
        private bool _showInterpolatedCities;
        private bool _showDRY;

        private bool _showEurope;
        private bool _showSwitzerland;
        private bool _showUSA;
        private bool _showAmericas;
        private bool _showAfrica;
        private bool _showAsia;
        private bool _showOceania;

        public event PropertyChangedEventHandler PropertyChanged;

        protected virtual void OnPropertyChanged(string propertyName)
        {
            // The handler is copied to a local so that a subscriber detaching between the null
            // check and the call cannot cause a null invocation.
            var handler = PropertyChanged;
            if (handler != null) handler(this, new PropertyChangedEventArgs(propertyName));
        }

        /// <summary>
        /// Raises this object's PropertyChanged event for all properties that the provided expression references.
        /// </summary>
        protected virtual void OnPropertyChanged<T>(Expression<System.Func<T>> selectorExpression)
        {
            // The name is taken from the lambda's member access: () => ShowAsia yields "ShowAsia".
            // A lambda whose body is not a member access throws ArgumentException.
            if (selectorExpression == null)
                throw new System.ArgumentNullException("selectorExpression");
            MemberExpression body = selectorExpression.Body as MemberExpression;
            if (body == null)
                throw new System.ArgumentException("The body must be a member expression");
            OnPropertyChanged(body.Member.Name);
        }

        protected bool SetField<T>(ref T field, T value, Expression<System.Func<T>> selectorExpression)
        {
            // Equal values, compared with object.Equals, return false and raise nothing. Otherwise
            // the field is stored and notified under the name from selectorExpression.
            if (Equals(field, value))
            {
                return false;
            }
            field = value;
            OnPropertyChanged(selectorExpression);
            return true;
        }

        public bool ShowWeatherstations
        {
            get { return _showWeatherstations; }
            set { SetField(ref _showWeatherstations, value, () => ShowWeatherstations); }
        }

        public bool ShowWeatherstationsWithoutGlobalRadiation
        {
            get { return _showWeatherstationsWithoutGlobalRadiation; }
            set { SetField(ref _showWeatherstationsWithoutGlobalRadiation, value, () => ShowWeatherstationsWithoutGlobalRadiation); }
        }

        public bool ShowInterpolatedCities
        {
            get { return _showInterpolatedCities; }
            set { SetField(ref _showInterpolatedCities, value, () => ShowInterpolatedCities); }
        }

        public bool ShowDRY
        {
            get { return _showDRY; }
            set { SetField(ref _showDRY, value, () => ShowDRY); }
        }

        public bool ShowEurope
        {
            get { return _showEurope; }
            set { SetField(ref _showEurope, value, () => ShowEurope); }
        }

        public bool ShowSwitzerland
        {
            get { return _showSwitzerland; }
            set { SetField(ref _showSwitzerland, value, () => ShowSwitzerland); }
        }

        public bool ShowUSA
        {
            get { return _showUSA; }
            set { SetField(ref _showUSA, value, () => ShowUSA); }
        }
        public bool ShowAmericas
        {
            get { return _showAmericas; }
            set { SetField(ref _showAmericas, value, () => ShowAmericas); }
        }
        public bool ShowAfrica
        {
            get { return _showAfrica; }
            set { SetField(ref _showAfrica, value, () => ShowAfrica); }
        }
        public bool ShowAsia
        {
            get { return _showAsia; }
            set { SetField(ref _showAsia, value, () => ShowAsia); }
        }
        public bool ShowOceania
        {
            get { return _showOceania; }
            set { SetField(ref _showOceania, value, () => ShowOceania); }
        }

        public bool FilterActive
        {
            get
            {
                // Computed on every read. The setters raise change events only under their own
                // names, so nothing announces a change of FilterActive.
                return
                    !ShowAfrica ||
                    !ShowAmericas ||
                    !ShowAsia ||
                    !ShowDRY ||
                    !ShowEurope ||
                    !ShowInterpolatedCities ||
                    !ShowOceania ||
                    !ShowSwitzerland ||
                    !ShowUSA ||
                    !ShowWeatherstations ||
                    !ShowWeatherstationsWithoutGlobalRadiation;
            }
        }

        /// <summary>
        /// Whether the location list shows the location, by its type and by its region.
        /// </summary>
        public bool Shows(Location location)
        {
            return ShowsType(location) && ShowsRegion(location.Coordinates);
        }

        private bool ShowsType(Location location)
        {
            switch (location.type)
            {
                case LocationTypes.Weatherstation:
                    return ShowWeatherstations;
                case LocationTypes.WeatherstationWithoutGlobalRadiation:
                    return ShowWeatherstationsWithoutGlobalRadiation;
                case LocationTypes.City:
                    return ShowInterpolatedCities;
                case LocationTypes.DRY:
                    return ShowDRY;
                default:
                    // Any other type, batch mode for example, is never hidden by type.
                    return true;
            }
        }

        /// <summary>
        /// The switch of the location's region, decided by plain latitude/longitude boxes (checked in
        /// this order), so places close to a border may fall on its other side.
        /// </summary>
        private bool ShowsRegion(Coordinates coordinates)
        {
            // Worked cases: Bern (46.9, 7.4) is Switzerland. Sydney (-33.9, 151.2) is Oceania. New
            // York (40.7, -74.0) is USA. Paris (48.9, 2.3) fails every Africa test and is Europe.
            // Tokyo (35.7, 139.7) reaches the end and is Asia.
            double lat = coordinates.Latitude, lon = coordinates.Longitude;
            if (lat >= 45.8 && lat <= 47.9 && lon >= 5.9 && lon <= 10.5)
                return ShowSwitzerland;
            // Tested before the longitude -30 rule, so eastern Pacific points south of the equator
            // and west of -140 count as Oceania rather than Americas.
            if ((lat < -10 && lon >= 110) || (lat < 25 && lon >= 140) || (lat < 0 && lon < -140))
                return ShowOceania;
            // Everything west of -30 that is not already Oceania splits at 15°N. Mexico City
            // (19.4, -99.1) uses ShowUSA, while São Paulo (-23.5, -46.6) uses ShowAmericas.
            if (lon < -30)
                return lat >= 15 ? ShowUSA : ShowAmericas;
            // Maghreb and West Africa, the Algerian and Tunisian coast, Libya and Egypt, the Red Sea
            // coast, Sudan, then East Africa with Madagascar
            if ((lat <= 35.95 && lon <= 11.7) || (lat <= 37.4 && lon >= -1.2 && lon <= 11.7) ||
                (lat <= 34 && lon <= 32.5) || (lat <= 29.4 && lon <= 34.5) || (lat <= 22 && lon <= 38.6) ||
                (lat <= 12 && lon <= 52))
                return ShowAfrica;
            // Istanbul (41.0, 29.0) lies east of 26.5 and south of 42, so it fails both tests and
            // falls to Asia.
            if ((lat >= 35 && lon <= 26.5) || (lat >= 42 && lon <= 60))
                return ShowEurope;
            // Every point not caught above lands here. Riyadh (24.7, 46.7), for example, passes no
            // Africa test and is Asia.
            return ShowAsia;
        }

        public LocationFilter()
        {
            // Each assignment goes through SetField. The fields start false, so each one raises
            // PropertyChanged once here.
            ShowAfrica = true;
            ShowAmericas = true;
            ShowAsia = true;
            ShowDRY = true;
            ShowEurope = true;
            ShowInterpolatedCities = true;
            ShowOceania = true;
            ShowSwitzerland = true;
            ShowUSA = true;
            ShowWeatherstations = true;
            ShowWeatherstationsWithoutGlobalRadiation = true;
        }
    }
}
