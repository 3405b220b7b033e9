/*
 * A GMap.NET tile provider for toner-style PNG tiles. It fills zoom and tile position into a fixed
 * URL and downloads the tile over HTTP. The private constructor means the static Instance is the
 * only object outside code can get, and that object is its own single overlay.
 */
using GMap.NET;
using GMap.NET.MapProviders;
using System;

namespace Meteonorm7.Models.MapProviders
{
    public class StamenTonerProvider : OpenStreetMapProviderBase
    {
        public static readonly StamenTonerProvider Instance;
        private GMapProvider[] _overlays;
        private readonly string _Name = "StamenToner";
        private readonly Guid _id = new Guid("E813AE4A-8A56-42F0-AB15-062F09C37FA3");

        private const string UrlFormat = @"http://tile.stamen.com/toner/{0}/{1}/{2}.png";

        /// <summary>
        /// Private, so code outside the class can only use Instance.
        /// </summary>
        private StamenTonerProvider()
        {
        }

        static StamenTonerProvider()
        {
            Instance = new StamenTonerProvider();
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
            get
            {
                // The overlay array is created on first access and holds only this provider.
                if (_overlays == null)
                {
                    _overlays = new GMapProvider[] {this};
                }
                return _overlays;
            }
        }

        public override PureImage GetTileImage(GPoint pos, int zoom)
        {
            string url = MakeTileImageUrl(pos, zoom, string.Empty);

            try
            {
                // Any failure is swallowed and null is returned instead of a tile.
                return GetTileImageUsingHttp(url);
            }
            catch (Exception)
            {
            }
            return null;
        }

        /// <summary>
        /// The URL contains only zoom, X and Y; the language argument does not affect it.
        /// </summary>
        string MakeTileImageUrl(GPoint pos, int zoom, string language)
        {
            return string.Format(UrlFormat, zoom, pos.X, pos.Y);
        }
    }
}
