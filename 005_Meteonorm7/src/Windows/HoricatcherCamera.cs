/*
 * Holds a fixed table of supported cameras, each with a manufacturer, a model and an integer
 * azimuth offset, and resolves free-form manufacturer and model strings to one of its entries.
 * GetAllCameraModels builds the table, and getCameraByMetadata scans it in order, returning the
 * first entry that matches both fields or throwing UnknownCameraException.
 */
using System;
using System.Linq;

namespace Meteonorm7.Windows {
    /// <summary>
    /// Stores information about supported horicatcher cameras and their metadata
    /// </summary>
    public struct HoricatcherCamera {
        public string Manufacturer;
        public string Model;
        /// <summary>
        /// A per-model value that is copied through unchanged; the table uses -30, -45 or 0.
        /// </summary>
        public int AzimuthOffset;

        public HoricatcherCamera(string manufacturer, string model, int offset) {
            this.Manufacturer = manufacturer;
            this.Model = model;
            this.AzimuthOffset = offset;
        }

        public override string ToString() {
            return this.Manufacturer + " " + this.Model;
        }
        
        
        /// <summary>
        /// Builds a new array on every call, so a caller that changes an element affects no other
        /// caller. Order matters, because getCameraByMetadata returns the first match.
        /// </summary>
        public static HoricatcherCamera[] GetAllCameraModels() {

            return new HoricatcherCamera[]{
                new HoricatcherCamera("Sony", "DSC-HX10v", -30),
                new HoricatcherCamera("Sony", "DSC-HX60V", -30),
                new HoricatcherCamera("Sony", "DSC-H70", -30),
                new HoricatcherCamera("Sony", "DSC-W270", -45),
                new HoricatcherCamera("Sony", "DSC-W110", -45),
                new HoricatcherCamera("Sony", "DSC-W35", -45),
                new HoricatcherCamera("Olympus", "C8080", 0),
                new HoricatcherCamera("Nikon", "Coolpix L4", 0),
                new HoricatcherCamera("Nikon", "Coolpix E4600", 0),
                new HoricatcherCamera("Nikon", "Coolpix E4100", 0),
                new HoricatcherCamera("Canon", "Ixus 180", 0),

            };
        }
        /// <summary>
        /// Looks for a camera defined in GetAllCameraModels() and returns it.<br/>
        /// It performs simple case-insensitive substring matching in both directions on manufacturer and model.<br />
        /// Throws an UnknownCameraException if no camera matches.<br/>
        /// </summary>
        public static HoricatcherCamera getCameraByMetadata(string manufacturer, string model) {
            foreach (HoricatcherCamera camera in HoricatcherCamera.GetAllCameraModels()) {
                // Matching checks lowercased substrings in both directions, so an empty string
                // matches every entry. A short model such as "DSC-W" matches DSC-W270 before
                // DSC-W110 because DSC-W270 comes earlier in the table. A null argument throws on
                // ToLower.
                if ((manufacturer.ToLower().Contains(camera.Manufacturer.ToLower()) || camera.Manufacturer.ToLower().Contains(manufacturer.ToLower()))) {
                    if ((model.ToLower().Contains(camera.Model.ToLower()) || camera.Model.ToLower().Contains(model.ToLower()))) {
                        return camera;
                    }
                }
            }
            throw new UnknownCameraException();
        }

    }
}
