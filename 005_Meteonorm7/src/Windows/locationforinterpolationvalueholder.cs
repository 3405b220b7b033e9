/*
 * Flattens a Location into strings and twelve nullable monthly values for data grid binding.
 * Everything is read once in the constructor, so later changes to the Location do not show until a
 * new holder is built. InterpolationMonthlyValues.UpdateDataGrid builds new holders on each
 * refresh.
 */
using Meteonorm7.Models;
using System;
using SelratorGUI.Translation;

namespace Meteonorm7.Windows {
    /// <summary>
    /// Very minimal version of location data used for grid binding.
    /// Contains all direct data, a few calculated fields and no references to the actual Location-Object.
    /// </summary>
    public class LocationForInterpolationValueHolder {
        /// <summary>
        /// Filled from Location.id.
        /// </summary>
        public string Guid { get; set; }
        public string Name { get; set; }
        public string Coordinates { get; set; }
        /// <summary>
        /// Display text built from the translated "{0} a.s.l." template, not a number.
        /// </summary>
        public string Altitude { get; set; }

        /// <summary>
        /// Imported gh values per calendar month, read with month numbers from 1 for January
        /// through 12 for December.
        /// </summary>
        public float? GhJan { get; set; }
        public float? GhFeb { get; set; }
        public float? GhMar { get; set; }
        public float? GhApr { get; set; }
        public float? GhMay { get; set; }
        public float? GhJun { get; set; }
        public float? GhJul { get; set; }
        public float? GhAug { get; set; }
        public float? GhSep { get; set; }
        public float? GhOct { get; set; }
        public float? GhNov { get; set; }
        public float? GhDec { get; set; }

        public LocationForInterpolationValueHolder(Location l) {
            this.Guid = l.id;
            this.Name = l.name;
            // Stored as the ToString text of the WGS coordinates.
            this.Coordinates = l.Coordinates.WGS.ToString();
            // The altitude value fills the {0} placeholder of the translated template.
            this.Altitude = string.Format(StringTranslateExtension.Translate("{0} a.s.l.").ToString(), l.Coordinates.Altitude);
            this.GhJan = l.Data.ImportedData.GetValue(Meteonorm7.Models.ImportedDataHeaders.gh, 1);
            this.GhFeb = l.Data.ImportedData.GetValue(Meteonorm7.Models.ImportedDataHeaders.gh, 2);
            this.GhMar = l.Data.ImportedData.GetValue(Meteonorm7.Models.ImportedDataHeaders.gh, 3);
            this.GhApr = l.Data.ImportedData.GetValue(Meteonorm7.Models.ImportedDataHeaders.gh, 4);
            this.GhMay = l.Data.ImportedData.GetValue(Meteonorm7.Models.ImportedDataHeaders.gh, 5);
            this.GhJun = l.Data.ImportedData.GetValue(Meteonorm7.Models.ImportedDataHeaders.gh, 6);
            this.GhJul = l.Data.ImportedData.GetValue(Meteonorm7.Models.ImportedDataHeaders.gh, 7);
            this.GhAug = l.Data.ImportedData.GetValue(Meteonorm7.Models.ImportedDataHeaders.gh, 8);
            this.GhSep = l.Data.ImportedData.GetValue(Meteonorm7.Models.ImportedDataHeaders.gh, 9);
            this.GhOct = l.Data.ImportedData.GetValue(Meteonorm7.Models.ImportedDataHeaders.gh, 10);
            this.GhNov = l.Data.ImportedData.GetValue(Meteonorm7.Models.ImportedDataHeaders.gh, 11);
            this.GhDec = l.Data.ImportedData.GetValue(Meteonorm7.Models.ImportedDataHeaders.gh, 12);



        }
    }
}
