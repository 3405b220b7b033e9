/*
 * A GMap.NET tile provider that inserts zoom and tile position into a fixed outdoor-style tile URL
 * and downloads the tile over HTTP. It is reached through one static Instance and uses itself as
 * its only overlay.
 */
using GMap.NET;
using GMap.NET.MapProviders;
using System;

namespace Meteonorm7.Models.MapProviders
{
    public class MapBoxProvider : OpenStreetMapProviderBase
    {
        public static readonly MapBoxProvider Instance;
        private GMapProvider[] _overlays;
        private readonly string _Name = "MapBox";
        private readonly Guid _id = new Guid("088020C1-0CCE-487C-98EB-8714E3C40F5D");

        private const string UrlFormat = "https://api.mapbox.com/styles/v1/mapbox/outdoors-v9/tiles/256/{0}/{1}/{2}@2x?access_token=YOUR_MAPBOX_ACCESS_TOKEN";

        static MapBoxProvider()
        {
            Instance = new MapBoxProvider();
        }

        public override Guid Id
        {
            get { return _id; }
        }

        public override string Name
        {
            get { return this._Name; }
        }

        public override GMapProvider[] Overlays
        {
            // Creates the overlay array on first access; it holds only this provider.
            get { return _overlays ?? (_overlays = new GMapProvider[] {this}); }
        }

        public override PureImage GetTileImage(GPoint pos, int zoom)
        {
            string url = MakeTileImageUrl(pos, zoom);
            try
            {
                // Any download failure is swallowed and the tile comes back as null.
                return GetTileImageUsingHttp(url);
            }
            catch
            {
            }
            return null;
        }

        static string MakeTileImageUrl(GPoint pos, int zoom)
        {
            // The placeholders are filled in order with zoom, X and Y.
            return string.Format(UrlFormat, zoom, pos.X, pos.Y);
        }
    }
}
