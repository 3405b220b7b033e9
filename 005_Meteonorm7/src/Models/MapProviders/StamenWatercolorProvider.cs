/*
 * A GMap.NET tile provider for watercolor-style JPEG tiles. It fills zoom and tile position into a
 * fixed URL and downloads the tile over HTTP. The private constructor means code outside the class
 * can only use the static Instance, which is its own single overlay.
 */
using GMap.NET;
using GMap.NET.MapProviders;
using System;

namespace Meteonorm7.Models.MapProviders
{
    public class StamenWatercolorProvider : OpenStreetMapProviderBase
    {
        public static readonly StamenWatercolorProvider Instance;
        private GMapProvider[] _overlays;
        private readonly string _Name = "StamenWatercolor";
        private readonly Guid _id = new Guid("980D8494-F036-4B3A-9E07-07FFEA7ABB6A");

        private const string UrlFormat = "http://tile.stamen.com/watercolor/{0}/{1}/{2}.jpg";

        /// <summary>
        /// Private, so the instance created by the static constructor is the only one outside code
        /// can reach.
        /// </summary>
        private StamenWatercolorProvider()
        {
        }

        static StamenWatercolorProvider()
        {
            Instance = new StamenWatercolorProvider();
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
                    _overlays = new GMapProvider[] { this };
                }
                return _overlays;
            }
        }

        public override PureImage GetTileImage(GPoint pos, int zoom)
        {
            string url = MakeTileImageUrl(pos, zoom, string.Empty);

            try
            {
                // Download errors are swallowed, so a failed tile is returned as null.
                return GetTileImageUsingHttp(url);
            }
            catch (Exception)
            {
            }
            return null;
        }

        /// <summary>
        /// Only zoom, X and Y fill the URL placeholders; the language argument does not affect it.
        /// </summary>
        string MakeTileImageUrl(GPoint pos, int zoom, string language)
        {
            return string.Format(UrlFormat, zoom, pos.X, pos.Y);
        }
    }
}
