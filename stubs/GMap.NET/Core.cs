// Stand-in for the GMap.NET core library (namespaces GMap.NET and GMap.NET.MapProviders):
// geographic points and rectangles, tile coordinates, the tile-provider base classes that
// fetch tiles over HTTP, and an in-memory tile cache.
using System;
using System.Collections.Concurrent;
using System.IO;
using System.Linq;
using System.Net;
using GMap.NET.MapProviders;

namespace GMap.NET
{
    public struct PointLatLng
    {
        public PointLatLng(double lat, double lng)
        {
            Lat = lat;
            Lng = lng;
        }

        public double Lat { get; set; }
        public double Lng { get; set; }
    }

    /// <summary>A rectangle given by its north-west corner and its extent in degrees.</summary>
    public struct RectLatLng
    {
        public RectLatLng(double lat, double lng, double widthLng, double heightLat)
        {
            Lat = lat;
            Lng = lng;
            WidthLng = widthLng;
            HeightLat = heightLat;
        }

        public double Lat { get; set; }
        public double Lng { get; set; }
        public double WidthLng { get; set; }
        public double HeightLat { get; set; }
    }

    /// <summary>Tile coordinates.</summary>
    public struct GPoint
    {
        public GPoint(long x, long y)
        {
            X = x;
            Y = y;
        }

        public long X { get; set; }
        public long Y { get; set; }
    }

    public enum MouseWheelZoomType
    {
        MousePositionAndCenter,
        MousePositionWithoutCenter,
        ViewCenter
    }

    public delegate void PositionChanged(PointLatLng point);

    /// <summary>The encoded bytes of one tile image.</summary>
    public class PureImage
    {
        public PureImage(byte[] data)
        {
            Data = data;
        }

        public byte[] Data { get; private set; }
    }

    /// <summary>Tiles kept in memory, keyed by provider, zoom and tile position.</summary>
    public class PureImageCache
    {
        class Entry
        {
            public PureImage Image;
            public DateTime Stored;
        }

        readonly ConcurrentDictionary<string, Entry> _tiles = new ConcurrentDictionary<string, Entry>();

        internal static string Key(GMapProvider provider, int zoom, GPoint pos)
        {
            return string.Format("{0}/{1}/{2}/{3}", provider.Id, zoom, pos.X, pos.Y);
        }

        internal bool TryGet(string key, out PureImage image)
        {
            Entry entry;
            image = _tiles.TryGetValue(key, out entry) ? entry.Image : null;
            return entry != null;
        }

        internal void Put(string key, PureImage image)
        {
            _tiles[key] = new Entry { Image = image, Stored = DateTime.Now };
        }

        /// <summary>Removes the tiles stored before date and returns how many were removed.</summary>
        public int DeleteOlderThan(DateTime date)
        {
            var old = _tiles.Where(t => t.Value.Stored < date).Select(t => t.Key).ToList();
            Entry removed;
            return old.Count(key => _tiles.TryRemove(key, out removed));
        }
    }

    /// <summary>The tile manager: the cache and the pending downloads.</summary>
    public class GMaps
    {
        public static readonly GMaps Instance = new GMaps();

        public PureImageCache ImageCacheLocal { get; } = new PureImageCache();

        /// <summary>Counts cancellations; downloads started before the last one are dropped.</summary>
        internal int Generation { get; private set; }

        public void CancelTileCaching()
        {
            Generation++;
        }
    }
}

namespace GMap.NET.MapProviders
{
    public abstract class GMapProvider
    {
        public static IWebProxy WebProxy { get; set; }
        public static string UserAgent { get; set; }

        public abstract Guid Id { get; }
        public abstract string Name { get; }
        public abstract GMapProvider[] Overlays { get; }
        public abstract PureImage GetTileImage(GPoint pos, int zoom);

        protected PureImage GetTileImageUsingHttp(string url)
        {
            var request = (HttpWebRequest)WebRequest.Create(url);
            if (WebProxy != null)
            {
                request.Proxy = WebProxy;
            }
            if (UserAgent != null)
            {
                request.UserAgent = UserAgent;
            }
            using (var response = request.GetResponse())
            using (var stream = response.GetResponseStream())
            using (var memory = new MemoryStream())
            {
                stream.CopyTo(memory);
                return new PureImage(memory.ToArray());
            }
        }
    }

    /// <summary>Base of the providers of OpenStreetMap-style (web Mercator, 256 px) tiles.</summary>
    public abstract class OpenStreetMapProviderBase : GMapProvider
    {
    }
}
