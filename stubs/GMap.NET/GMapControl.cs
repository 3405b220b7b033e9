// Stand-in for GMap.NET.WindowsPresentation: a map control that draws the tiles of its
// provider in web-Mercator projection, places the markers' shapes at their positions, and
// pans (drag) and zooms (wheel) with the mouse.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.IO;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using GMap.NET.MapProviders;

namespace GMap.NET.WindowsPresentation
{
    public class GMapMarker
    {
        PointLatLng _position;
        UIElement _shape;
        Point _offset;

        public GMapMarker(PointLatLng pos)
        {
            _position = pos;
        }

        internal GMapControl Map { get; set; }

        public PointLatLng Position
        {
            get { return _position; }
            set { _position = value; Map?.PlaceMarker(this); }
        }

        public UIElement Shape
        {
            get { return _shape; }
            set
            {
                if (Map != null && _shape != null) Map.Children.Remove(_shape);
                _shape = value;
                if (Map != null && _shape != null) Map.Children.Add(_shape);
                Map?.PlaceMarker(this);
            }
        }

        /// <summary>Pixel offset of the shape's top-left corner from the position.</summary>
        public Point Offset
        {
            get { return _offset; }
            set { _offset = value; Map?.PlaceMarker(this); }
        }
    }

    public class GMapControl : Control
    {
        const int TileSize = 256;
        const double MaxLatitude = 85.05112878;

        GMapProvider _mapProvider;
        PointLatLng _position;
        double _zoom = 2;
        Point? _dragStart;
        readonly HashSet<string> _pending = new HashSet<string>();

        /// <summary>Holds the markers' shapes above the tiles.</summary>
        readonly Canvas _layer = new Canvas();

        public GMapControl()
        {
            AddVisualChild(_layer);
            ClipToBounds = true;
            Background = Brushes.Transparent;
            Markers.CollectionChanged += MarkersChanged;
            SizeChanged += (s, e) => Refresh();
        }

        public event PositionChanged OnPositionChanged;

        internal UIElementCollection Children { get { return _layer.Children; } }

        protected override int VisualChildrenCount { get { return 1; } }

        protected override Visual GetVisualChild(int index)
        {
            return _layer;
        }

        protected override Size MeasureOverride(Size constraint)
        {
            _layer.Measure(constraint);
            return new Size(0, 0);
        }

        protected override Size ArrangeOverride(Size arrangeBounds)
        {
            _layer.Arrange(new Rect(arrangeBounds));
            return arrangeBounds;
        }

        public ObservableCollection<GMapMarker> Markers { get; } = new ObservableCollection<GMapMarker>();

        public GMaps Manager { get { return GMaps.Instance; } }

        public int MinZoom { get; set; } = 2;
        public int MaxZoom { get; set; } = 17;
        public MouseWheelZoomType MouseWheelZoomType { get; set; }
        public bool CanDragMap { get; set; } = true;
        public MouseButton DragButton { get; set; } = MouseButton.Right;
        /// <summary>
        /// Never read here: the wheel zooms over a marker's shape as well, unlike GMap.NET, which
        /// zooms on the wheel only when the pointer is directly over the map unless this flag is
        /// set.
        /// </summary>
        public bool IgnoreMarkerOnMouseWheel { get; set; }

        bool _showCenter = true;
        public bool ShowCenter
        {
            get { return _showCenter; }
            set { _showCenter = value; InvalidateVisual(); }
        }

        public GMapProvider MapProvider
        {
            get { return _mapProvider; }
            set { _mapProvider = value; InvalidateVisual(); }
        }

        /// <summary>Zoom level, kept whole and within MinZoom..MaxZoom.</summary>
        public double Zoom
        {
            get { return _zoom; }
            set
            {
                // Rounding keeps every zoom a whole level, so 3.4 becomes 3, unlike GMap.NET,
                // whose WPF control also shows fractional zoom levels by scaling the tiles.
                _zoom = Math.Max(MinZoom, Math.Min(MaxZoom, Math.Round(value)));
                Refresh();
            }
        }

        /// <summary>Geographic position of the control's centre.</summary>
        public PointLatLng Position
        {
            get { return _position; }
            set
            {
                _position = new PointLatLng(Math.Max(-MaxLatitude, Math.Min(MaxLatitude, value.Lat)), value.Lng);
                Refresh();
                OnPositionChanged?.Invoke(_position);
            }
        }

        /// <summary>Sets the largest zoom at which rect fits into the control and centres it.</summary>
        public bool SetZoomToFitRect(RectLatLng rect)
        {
            var center = new PointLatLng(rect.Lat - rect.HeightLat / 2, rect.Lng + rect.WidthLng / 2);
            int zoom = MaxZoom;
            while (zoom > MinZoom)
            {
                var topLeft = ToWorldPixel(new PointLatLng(rect.Lat, rect.Lng), zoom);
                var bottomRight = ToWorldPixel(new PointLatLng(rect.Lat - rect.HeightLat, rect.Lng + rect.WidthLng), zoom);
                if (bottomRight.X - topLeft.X <= ActualWidth && bottomRight.Y - topLeft.Y <= ActualHeight)
                {
                    break;
                }
                zoom--;
            }
            _zoom = zoom;
            Position = center;
            return true;
        }

        /// <summary>Geographic position of a point given in the control's pixels.</summary>
        public PointLatLng FromLocalToLatLng(int x, int y)
        {
            return FromLocal(new Point(x, y));
        }

        PointLatLng FromLocal(Point local)
        {
            var center = ToWorldPixel(_position, (int)_zoom);
            return FromWorldPixel(new Point(center.X + local.X - ActualWidth / 2, center.Y + local.Y - ActualHeight / 2), (int)_zoom);
        }

        Point ToLocal(PointLatLng point)
        {
            var center = ToWorldPixel(_position, (int)_zoom);
            var p = ToWorldPixel(point, (int)_zoom);
            return new Point(p.X - center.X + ActualWidth / 2, p.Y - center.Y + ActualHeight / 2);
        }

        static Point ToWorldPixel(PointLatLng point, int zoom)
        {
            double size = TileSize * Math.Pow(2, zoom);
            double lat = Math.Max(-MaxLatitude, Math.Min(MaxLatitude, point.Lat)) * Math.PI / 180;
            double x = (point.Lng + 180) / 360 * size;
            double y = (1 - Math.Log(Math.Tan(lat) + 1 / Math.Cos(lat)) / Math.PI) / 2 * size;
            return new Point(x, y);
        }

        static PointLatLng FromWorldPixel(Point p, int zoom)
        {
            double size = TileSize * Math.Pow(2, zoom);
            double lng = p.X / size * 360 - 180;
            double lat = Math.Atan(Math.Sinh(Math.PI * (1 - 2 * p.Y / size))) * 180 / Math.PI;
            return new PointLatLng(lat, lng);
        }

        void MarkersChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            if (e.OldItems != null)
            {
                foreach (GMapMarker marker in e.OldItems)
                {
                    if (marker.Shape != null) Children.Remove(marker.Shape);
                    marker.Map = null;
                }
            }
            if (e.NewItems != null)
            {
                foreach (GMapMarker marker in e.NewItems)
                {
                    marker.Map = this;
                    if (marker.Shape != null) Children.Add(marker.Shape);
                    PlaceMarker(marker);
                }
            }
        }

        internal void PlaceMarker(GMapMarker marker)
        {
            if (marker.Shape == null) return;
            var p = ToLocal(marker.Position);
            Canvas.SetLeft(marker.Shape, p.X + marker.Offset.X);
            Canvas.SetTop(marker.Shape, p.Y + marker.Offset.Y);
        }

        void Refresh()
        {
            foreach (var marker in Markers) PlaceMarker(marker);
            InvalidateVisual();
        }

        protected override void OnRender(DrawingContext dc)
        {
            base.OnRender(dc);
            // the whole area takes the mouse, also where no tile has arrived yet
            dc.DrawRectangle(Background ?? Brushes.Transparent, null, new Rect(RenderSize));
            int zoom = (int)_zoom;
            if (_mapProvider != null && ActualWidth > 0 && ActualHeight > 0)
            {
                var center = ToWorldPixel(_position, zoom);
                double left = center.X - ActualWidth / 2, top = center.Y - ActualHeight / 2;
                long tiles = 1L << zoom;
                for (long ty = Math.Max(0, (long)Math.Floor(top / TileSize)); ty <= Math.Min(tiles - 1, (long)Math.Floor((top + ActualHeight) / TileSize)); ty++)
                {
                    for (long tx = (long)Math.Floor(left / TileSize); tx <= (long)Math.Floor((left + ActualWidth) / TileSize); tx++)
                    {
                        var image = Tile(new GPoint(((tx % tiles) + tiles) % tiles, ty), zoom);
                        if (image != null)
                        {
                            dc.DrawImage(image, new Rect(tx * TileSize - left, ty * TileSize - top, TileSize, TileSize));
                        }
                    }
                }
            }
            if (ShowCenter)
            {
                var pen = new Pen(Brushes.Red, 1);
                dc.DrawLine(pen, new Point(ActualWidth / 2 - 5, ActualHeight / 2), new Point(ActualWidth / 2 + 5, ActualHeight / 2));
                dc.DrawLine(pen, new Point(ActualWidth / 2, ActualHeight / 2 - 5), new Point(ActualWidth / 2, ActualHeight / 2 + 5));
            }
        }

        /// <summary>The tile from the cache, or null while it is being downloaded.</summary>
        ImageSource Tile(GPoint pos, int zoom)
        {
            var provider = _mapProvider;
            var key = PureImageCache.Key(provider, zoom, pos);
            PureImage cached;
            if (Manager.ImageCacheLocal.TryGet(key, out cached))
            {
                return cached == null ? null : Decoded.GetValue(cached, Decode);
            }
            if (_pending.Add(key))
            {
                int generation = Manager.Generation;
                ThreadPool.QueueUserWorkItem(_ =>
                {
                    PureImage image = null;
                    try
                    {
                        image = provider.GetTileImage(pos, zoom);
                    }
                    catch (Exception)
                    {
                    }
                    Dispatcher.BeginInvoke(new Action(() =>
                    {
                        _pending.Remove(key);
                        if (generation == Manager.Generation && image != null)
                        {
                            Manager.ImageCacheLocal.Put(key, image);
                            InvalidateVisual();
                        }
                    }));
                });
            }
            return null;
        }

        static readonly ConditionalWeakTable<PureImage, ImageSource> Decoded = new ConditionalWeakTable<PureImage, ImageSource>();

        static ImageSource Decode(PureImage image)
        {
            try
            {
                var bitmap = new BitmapImage();
                bitmap.BeginInit();
                bitmap.CacheOption = BitmapCacheOption.OnLoad;
                bitmap.StreamSource = new MemoryStream(image.Data);
                bitmap.EndInit();
                bitmap.Freeze();
                return bitmap;
            }
            catch (Exception)
            {
                return null;
            }
        }

        protected override void OnMouseDown(MouseButtonEventArgs e)
        {
            base.OnMouseDown(e);
            // a press on a marker's shape is the marker's, not a drag of the map
            if (CanDragMap && e.ChangedButton == DragButton && (e.OriginalSource == this || e.OriginalSource == _layer))
            {
                _dragStart = e.GetPosition(this);
                CaptureMouse();
            }
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (_dragStart.HasValue)
            {
                var now = e.GetPosition(this);
                var moved = FromLocal(new Point(ActualWidth / 2 - (now.X - _dragStart.Value.X), ActualHeight / 2 - (now.Y - _dragStart.Value.Y)));
                _dragStart = now;
                Position = moved;
            }
        }

        protected override void OnMouseUp(MouseButtonEventArgs e)
        {
            base.OnMouseUp(e);
            if (_dragStart.HasValue && e.ChangedButton == DragButton)
            {
                _dragStart = null;
                ReleaseMouseCapture();
            }
        }

        protected override void OnMouseWheel(MouseWheelEventArgs e)
        {
            base.OnMouseWheel(e);
            var mouse = e.GetPosition(this);
            var under = FromLocal(mouse);
            Zoom = _zoom + Math.Sign(e.Delta);
            if (MouseWheelZoomType == MouseWheelZoomType.ViewCenter)
            {
                return;
            }
            if (MouseWheelZoomType == MouseWheelZoomType.MousePositionAndCenter)
            {
                Position = under;
                return;
            }
            // keep the point under the mouse where it is
            var p = ToLocal(under);
            Position = FromLocal(new Point(ActualWidth / 2 + p.X - mouse.X, ActualHeight / 2 + p.Y - mouse.Y));
        }
    }
}
