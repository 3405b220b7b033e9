/*
 * Helpers that configure GMap.NET map controls, build location markers and stop or clear tile
 * caching. Every setup overload first applies the shared defaults in SetUpMapProperties(map), then
 * overrides the position or zoom, so the base call has to come first. The proxy and user agent are
 * set on the static GMapProvider, so they apply to every map in the process and not only to the
 * one passed in.
 */
using System;
using System.Windows;
using System.Windows.Input;
using GMap.NET;
using GMap.NET.MapProviders;
using GMap.NET.WindowsPresentation;
using Meteonorm7.Helpers.Imaging;
using Meteonorm7.Models;
using Meteonorm7.Models.MapProviders;
using meteonorm7DllAccess;

namespace Meteonorm7.Views
{
    public static class GMapHelper
    {
        public static void SetUpMapProperties(GMapControl map)
        {
            GMapProvider.WebProxy = WebserviceLayer.Proxy();
            GMapProvider.UserAgent = "Meteonorm 7, email=support@vendor.example (Via GMap.NET)";

            // Tile Provider
            map.MapProvider = MapBoxProvider.Instance;

            // Map Properties
            map.MinZoom = 2;
            map.MaxZoom = 17;
            map.Zoom = 12;
            map.MouseWheelZoomType = MouseWheelZoomType.MousePositionWithoutCenter;
            map.CanDragMap = true;
            map.DragButton = MouseButton.Left;
            map.ShowCenter = false;
            map.Position = new PointLatLng(30, 5);
            map.IgnoreMarkerOnMouseWheel = true;
        }
        
        public static void SetUpMapProperties(GMapControl map, Location location)
        {
            SetUpMapProperties(map);

            // Position
            if (location != null)
            {
                map.Position = new PointLatLng(location.Coordinates.Latitude, location.Coordinates.Longitude);
            }
        }

        public static void SetUpMapPropertiesGlobal(GMapControl map)
        {
            SetUpMapProperties(map);

            // Map Properties
            map.Zoom = 2;
            map.ShowCenter = true;
        }

        public static void DestroyMap(GMapControl map)
        {
            map.Manager.CancelTileCaching();
        }

        public static GMapMarker GenerateMarkerFromLocation(Location location)
        {
            // Colour comes from the name of the location's type, so every location of the same
            // type gets the same colour.
            var shape = Round.FilledCircle(ColorGenerator.ColorFromString(Enum.GetName(typeof(LocationTypes), location.type)));
            shape.ToolTip = location.name;
            // The location is kept as the shape's DataContext so marker handlers can get back to
            // it.
            shape.DataContext = location;

            return new GMapMarker(new PointLatLng(location.Coordinates.Latitude, location.Coordinates.Longitude))
                   {
                       Shape = shape,
                       Offset = new Point(-5, -5)
                   };
        }

        public static void ClearMapCache(GMapControl map)
        {
            map.Manager.CancelTileCaching();
            // Deleting images older than the current time removes every tile cached so far.
            map.Manager.ImageCacheLocal.DeleteOlderThan(DateTime.Now);
        }
    }
}
