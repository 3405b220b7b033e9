using System;
using System.Globalization;
using System.Windows;
using System.Windows.Controls;
using System.Linq;
using System.Windows.Shapes;
using System.Collections.Generic;
using System.Windows.Input;
using System.Windows.Interop;
using System.Windows.Media;
using System.Windows.Media.Effects;
using System.Windows.Media.Imaging;
using System.IO;
using VexTile.ClipperLib;
using meteonorm7DllAccess.Calculations.Helpers;
using Point = System.Windows.Point;
using Bitmap = System.Drawing.Bitmap;
using Graphics = System.Drawing.Graphics;

namespace BriteFen
{
    /// <summary>
    /// Interaction logic for HorizonEditor.xaml
    /// </summary>
    public partial class HorizonEditor
    {
        public delegate void HorizoneModifiedByUserManipulation(object sender, EventArgs args);

        #region DependencyProperties

        public static readonly DependencyProperty BackgroundImageProperty = 
            DependencyProperty.Register(
                name: "BackgroundImage",
                propertyType: typeof (string),
                ownerType: typeof (HorizonEditor),
                typeMetadata: new FrameworkPropertyMetadata(defaultValue: null,
                                                            propertyChangedCallback: ChangeBackgroundImage));

        public static readonly DependencyProperty OverlayOpacityProperty =
            DependencyProperty.Register(
                name: "OverlayOpacity",
                propertyType: typeof (int),
                ownerType: typeof (HorizonEditor),
                typeMetadata: new FrameworkPropertyMetadata(defaultValue: 50,
                                                            propertyChangedCallback: InitiateRedraw));

        public static readonly DependencyProperty ImageBrightnessProperty =
            DependencyProperty.Register(
                name: "ImageBrightness",
                ownerType: typeof (HorizonEditor),
                propertyType: typeof (int),
                typeMetadata: new FrameworkPropertyMetadata(defaultValue : 0,
                                                            propertyChangedCallback : InitiateRedraw));

        public static readonly DependencyProperty ImageContrastProperty =
            DependencyProperty.Register(
                name: "ImageContrast",
                ownerType: typeof(HorizonEditor),
                propertyType: typeof(int),
                typeMetadata: new FrameworkPropertyMetadata(defaultValue: 0,
                                                            propertyChangedCallback: InitiateRedraw));

        public static readonly DependencyProperty MouseAzimuthProperty =
            DependencyProperty.Register(
                name: "MouseAzimuth",
                ownerType: typeof (HorizonEditor),
                propertyType: typeof (int),
                typeMetadata: new PropertyMetadata(defaultValue: 0));

        public static readonly DependencyProperty MouseInclinationProperty =
          DependencyProperty.Register(
              name: "MouseInclination",
              ownerType: typeof(HorizonEditor),
              propertyType: typeof(int),
              typeMetadata: new PropertyMetadata(defaultValue: 0));

        public static readonly DependencyProperty SunPathsEnabledProperty = DependencyProperty.Register(
            name: "SunPathsEnabled",
                ownerType: typeof (HorizonEditor),
                propertyType: typeof (bool),
                typeMetadata: new FrameworkPropertyMetadata(defaultValue: true,
                                                            propertyChangedCallback: InitiateRedraw));

        public static readonly DependencyProperty ReflectionPathsEnabledProperty = DependencyProperty.Register(
            name: "ReflectionPathsEnabled",
                ownerType: typeof (HorizonEditor),
                propertyType: typeof (bool),
                typeMetadata: new FrameworkPropertyMetadata(defaultValue: false,
                                                            propertyChangedCallback: InitiateRedraw));

        public static readonly DependencyProperty TopographicalHorizonEnabledProperty = DependencyProperty.Register(
            name: "TopographicalHorizonEnabled",
                ownerType: typeof (HorizonEditor),
                propertyType: typeof (bool),
                typeMetadata: new FrameworkPropertyMetadata(defaultValue: true,
                                                            propertyChangedCallback: InitiateRedraw));

        #endregion DependencyProperties

        #region Properties

        #region DependencyPropertyWrappers

        public string BackgroundImage
        {
            get { return (string)GetValue(BackgroundImageProperty); }
            set
            {
                SetValue(BackgroundImageProperty, value);
                ImageBrightness = 0;
                ImageContrast = 0;
            }
        }

        public int OverlayOpacity
        {
            get { return (int)GetValue(OverlayOpacityProperty); }
            set { SetValue(OverlayOpacityProperty, value); }
        }

        public int ImageBrightness
        {
            get { return (int)GetValue(ImageBrightnessProperty); }
            set { SetValue(ImageBrightnessProperty, value); }
        }

        public int ImageContrast
        {
            get { return (int)GetValue(ImageContrastProperty); }
            set { SetValue(ImageContrastProperty, value); }
        }

        public int MouseAzimuth
        {
            get { return (int)GetValue(MouseAzimuthProperty); }
            set { SetValue(MouseAzimuthProperty, value); }
        }

        public int MouseInclination
        {
            get { return (int)GetValue(MouseInclinationProperty); }
            set { SetValue(MouseInclinationProperty, value); }
        }

        public bool SunPathsEnabled
        {
            get { return (bool)GetValue(SunPathsEnabledProperty); }
            set { SetValue(SunPathsEnabledProperty, value); }
        }

        public bool ReflectionPathsEnabled
        {
            get { return (bool)GetValue(ReflectionPathsEnabledProperty); }
            set { SetValue(ReflectionPathsEnabledProperty, value); }
        }

        public bool TopographicalHorizonEnabled
        {
            get { return (bool)GetValue(TopographicalHorizonEnabledProperty); }
            set { SetValue(TopographicalHorizonEnabledProperty, value); }
        }

        #endregion DependencyPropertyWrappers

        #region Paths


        public List<HorizonPoint> SummerSunPath;
        public List<HorizonPoint> EquinoxSunPath;
        public List<HorizonPoint> WinterSunPath;
        public List<HorizonPoint> SummerReflectionPath;
        public List<HorizonPoint> EquinoxReflectionPath;
        public List<HorizonPoint> WinterReflectionPath;
        public List<HorizonPoint> TopographicalHorizon = new List<HorizonPoint>();
        public List<HorizonPoint> UserHorizon = new List<HorizonPoint>();     // Changes from the UI

        #endregion Paths

        #region CustomProperties

        private UIElement _currentlyDraggedElement;
        private bool _leftClickStartedOnEditor;
        private readonly List<UIElement> _lineCache = new List<UIElement>();
        private readonly Brush _originalBackground;
        private HorizonPoint _lastSquarePosition;
        private static ImageBrush _currentImage;

        #endregion CustomProperties

        #region Methods

        public event HorizoneModifiedByUserManipulation UserHasModifiedHorizon;

        /// <summary>
        /// Count:
        /// - Will not be zero
        /// - Spans over the entire interval (-180 - 180 degrees)
        /// </summary>
        public List<HorizonPoint> FinalHorizon
        {
            get { return CalculateFinalHorizon(); }
        }

        /// <summary>
        /// Count:
        /// - Might be zero (if no elements of the final horizon where found on interval -180 - 180)
        /// </summary>
        public List<HorizonPoint> FinalHorizonClean
        {
            get { return CalculateFinalHorizonClean(); }
        }

        #endregion Methods

        #endregion Properties

        #region Events




        #endregion Events

        #region Constructor

        public HorizonEditor()
        {
            InitializeComponent();
            _originalBackground = Canvas.Background;
        }

        #endregion Constructor

        #region PublicMethods

        public void Redraw()
        {
            DrawLines();
        }

        public void ClearUserHorizon()
        {
            UserHorizon = new List<HorizonPoint>();
            DrawLines();
        }

        #endregion PublicMethods

        #region PrivateMethods

        #region Drawing

        /// <summary>
        /// Draws the final horizon, path and circles, without drawing everything in the canvas.
        /// </summary>
        private void DrawFinalHorizon()
        {
            // Final horizon
            SolidColorBrush finalHorizonStrokeBrush = new SolidColorBrush(Colors.OrangeRed);
            // Erase drawing
            ClearUserHorizonPath();

            // Draw
            DrawHorizonPath(FinalHorizon, finalHorizonStrokeBrush, 1, "userHorizonPath");
            AddHoverEditSquares(UserHorizon, 10, _currentlyDraggedElement.Uid);
        }

        /// <summary>
        /// Draws sunpaths, background lines, topographical horizon and user generated horizon. 
        /// </summary>
        private void DrawLines()
        {
            // Only draw if there are changes in size
            double actualCanvasHeight = Canvas.ActualHeight;
            double actualCanvasWidth = Canvas.ActualWidth;

            if (actualCanvasHeight <= 0 && actualCanvasWidth <= 0)
                return;

            // Clear
            ClearCanvas();

            // Colors
            SolidColorBrush polyLineColor = new SolidColorBrush(Colors.Blue);
            SolidColorBrush backgroundYellowBrush = new SolidColorBrush(Colors.Yellow);
            SolidColorBrush reflectionPathBrush = new SolidColorBrush(Colors.BlanchedAlmond);
            SolidColorBrush topographicalHorizonStrokeBrush = new SolidColorBrush(Colors.Green);
            SolidColorBrush userHorizonStrokeBrush = new SolidColorBrush(Colors.OrangeRed);
            SolidColorBrush finalHorizonStrokeBrush = new SolidColorBrush(Colors.Red);

            // Draw sun paths
            if (SunPathsEnabled)
            {
                // Summer sun path
                DrawSunPath(SummerSunPath, 15, 7, 5, backgroundYellowBrush, 15, true);
                // Equinox / fall sun path
                DrawSunPath(EquinoxSunPath, 15, 7, 5, backgroundYellowBrush, 15, true);
                // Winter sun path
                DrawSunPath(WinterSunPath, 15, 7, 5, backgroundYellowBrush, 15, true);
            }
            if (ReflectionPathsEnabled)
            {
                // Reflection pahts
                DrawSunPath(SummerReflectionPath, 15, 7, 5, reflectionPathBrush, 15, true);
                DrawSunPath(EquinoxReflectionPath, 15, 7, 5, reflectionPathBrush, 15, true);
                DrawSunPath(WinterReflectionPath, 15, 7, 5, reflectionPathBrush, 15, true);
            }

            if (TopographicalHorizonEnabled)
            {
                // Horizon
                DrawHorizon(TopographicalHorizon, 5, topographicalHorizonStrokeBrush);
            }

            // Draw user generated horizon (part of the horizon, that the user can edit)
            DrawHorizon(UserHorizon, 5, userHorizonStrokeBrush);

            // Draw the resulting horizon (can has the exact same shape as the user generated horizon)
            DrawHorizonPath(FinalHorizon, finalHorizonStrokeBrush);


            // Vertical ticks
            for (double y = 10; y < 90; y += 10)
            {
                // Tick
                var vertTick = 0 + (actualCanvasHeight/90.0)*(90 - y);
                Line tick = new Line
                                {X1 = 0, X2 = 15, Y1 = vertTick, Y2 = vertTick, Stroke = polyLineColor, StrokeThickness = 1};
                DrawOnCanvas(tick);

                // Tick label
                TextBlock label = new TextBlock
                                      {
                                          Text = string.Format("{0:00}°", y),
                                          Foreground = polyLineColor,
                                          Margin = new Thickness(5, vertTick - 10 - 5, 0, 0),
                                          FontSize = 10
                                      };
                DrawOnCanvas(label);
            }

            // Horizontal ticks
            for (double x = -170; x < 180; x += 20)
            {
                // Tick
                var horTick = 0 + (actualCanvasWidth/360.0)*(x + 180);
                Line tick = new Line
                                {X1 = horTick, X2 = horTick, Y1 = actualCanvasHeight, Y2 = actualCanvasHeight - 15, Stroke = polyLineColor, StrokeThickness = 1};
                DrawOnCanvas(tick);

                // Tick label
                TextBlock label = new TextBlock
                                      {
                                          Text = string.Format("{0:00}°", x),
                                          Foreground = polyLineColor,
                                          Margin = new Thickness(horTick + 3, actualCanvasHeight - 5 - 10, 0, actualCanvasHeight - 5),
                                          FontSize = 10,
                                          VerticalAlignment = VerticalAlignment.Bottom,
                                      };
                DrawOnCanvas(label);
            }

            // If we start dragging over a UserHorizon element do not add a new one
            AddHoverEditSquares(UserHorizon, pointWidth: 10);

        }

        /// <summary>
        /// Draws a horizon path (line).
        /// </summary>
        /// <param name="path"></param>
        /// <param name="color"></param>
        /// <param name="thickness"></param>
        /// <param name="lineName"></param>
        private void DrawHorizonPath(ICollection<HorizonPoint> path, Brush color, int thickness = 3, string lineName = "")
        {
            // Nothing to draw without points
            if (path == null || !path.Any())
                return;

            // Polyline that corresponds to the line that is drawn
            Polyline line = new Polyline
                                {
                                    Stroke = color,
                                    StrokeThickness = thickness,
                                };

            // Remove unnecessary points at the end of the interval
            HorizonPoint lastRightPoint = null;
            HorizonPoint lastLeftPoint = null;
            foreach (var point in path)
            {
                bool draw = true;

                // If we move from right to left draw only the last point on the right part of the interval
                if (point.X == -180)
                {
                    if (lastLeftPoint != null)
                    {
                        if (point.Y == 0)
                            draw = false;
                        else
                            line.Points.Remove(GetPoint(lastLeftPoint));
                    }
                    else
                        lastLeftPoint = point;
                }
                else if (point.X == 180)
                {
                    if (lastRightPoint != null)
                    {
                        if (point.Y == 0)
                            draw = false;
                        else
                            line.Points.Remove(GetPoint(lastRightPoint));
                    }
                    else
                        lastRightPoint = point;
                }

                // Add Point to polyline
                if (draw)
                    line.Points.Add(GetPoint(point));
            }

            line.Name = lineName;
            if (line.Name.Equals("userHorizonPath"))
            {
                line.Uid = "UH";
                DrawOnCanvas(line);
            }
            else
                DrawOnCanvas(line);
        }

        /// <summary>
        /// Adds DraggableSquare on top of the points defined in 'userHorizon'.
        /// </summary>
        /// <param name="userHorizon"></param>
        /// <param name="pointWidth"></param>
        /// <param name="uid"></param>
        private void AddHoverEditSquares(IEnumerable<HorizonPoint> userHorizon, int pointWidth, string uid = "")
        {
            if (userHorizon == null)
                return;

            foreach (var point in userHorizon)
            {
                var rect = new DraggableSquare
                               {
                                   Width = pointWidth,
                                   Height = pointWidth,
                                   Margin = new Thickness(GetX(point) - pointWidth / 2.0, GetY(point) - pointWidth / 2.0, 0, 0),
                                   DataContext = point,
                               };
                rect.MouseLeftButtonDown += OnMouseLeftButtonDownOverSquare;
                rect.MouseLeftButtonUp += OnMouseLeftButtonUp;
                rect.RemoveClick += RemovePointFromUserHorizon;

                if (uid.Equals(""))
                    rect.Uid = "sq" + point.X;
                else
                    rect.Uid = uid;

                DrawOnCanvas(rect);
            }
        }

        #endregion Drawing

        private void RemovePointFromUserHorizon(object sender, RoutedEventArgs routedEventArgs)
        {
            var senderRect = sender as DraggableSquare;
            if (senderRect == null || !(senderRect.DataContext is HorizonPoint))
                return;
            HorizonPoint point = (HorizonPoint)senderRect.DataContext;
            UserHorizon.Remove(point);
            UserHasModifiedHorizon(this, null);
            DrawLines();
        }

        #region CanvasEventHandlers

        /// <summary>
        /// Updates azimuth, inclination, the last drawn square position and redraws the "UserDrawnHorizon".
        /// </summary>
        private void Canvas_MouseMove(object sender, MouseEventArgs e)
        {
            var pt = TranslateCurrentMousePosition();

            // Update mouse azimuth and inclination
            MouseAzimuth = (int)pt.X;
            MouseInclination = (int)pt.Y;

            if (!(_currentlyDraggedElement is DraggableSquare) || _lastSquarePosition == null)
                return;

            // Update UserDrawnHorizon
            var draggableSquare = ((DraggableSquare)_currentlyDraggedElement);
            draggableSquare.Margin = new Thickness(
                left: GetX(pt) - draggableSquare.Width/2.0,
                top: GetY(pt) - draggableSquare.Height/2.0,
                right: 0, bottom: 0);

            var currPosition = TranslateCanvasCoordinates(Mouse.GetPosition(Canvas).X, Mouse.GetPosition(Canvas).Y);

            if (_lastSquarePosition.X != currPosition.X || _lastSquarePosition.Y != currPosition.Y)
            {
                UserHorizon.Remove(_lastSquarePosition);
                UserHorizon.Add(currPosition);
                UserHasModifiedHorizon(this, null);
                _lastSquarePosition = currPosition;
            }

            DrawFinalHorizon();
        }

        /// <summary>
        /// If we did not drag a square and a mouse down event has been started on the editor => add a new element to the user horizon.
        /// If we did drag an element => nothing more to do than cleaning up and updating _lastSquarePosition and
        /// _currentlyDraggedElement.
        /// </summary>
        private void OnMouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            // Mark event as handled to avoid unnecessary redraws
            e.Handled = true;

            // If we did not drag an element, add a new element to the user drawn horizon
            if (_currentlyDraggedElement == null && _leftClickStartedOnEditor)
                TryAddingPointToUserHorizon(TranslateCurrentMousePosition());
            else if (_currentlyDraggedElement != null || _lastSquarePosition != null)
            {
                // Update "UserDrawnHorizon" and the points that describe the object (DoesPointInPolygon works fine with ordered points)
                // The HoverEditSquares are already updated in Canvas_MouseMove
                if (!(_currentlyDraggedElement is DraggableSquare)
                    || !(((DraggableSquare) _currentlyDraggedElement).DataContext is HorizonPoint))
                {
                    return;
                }
                // _lastSquarePosition not to be dragged any more
                UserHorizon.Remove(_lastSquarePosition);

                TryAddingPointToUserHorizon(TranslateCurrentMousePosition());

                _currentlyDraggedElement = null;
                _lastSquarePosition = null;
            }


            // Left mouse button was released; clear current drag element and lastSquarePosition
            _leftClickStartedOnEditor = false;
            DrawLines();
        }

        /// <summary>
        /// Marks the start of an event that may end at OnMouseLeftButtonUp.
        /// </summary>
        private void OnMouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            _leftClickStartedOnEditor = true;
        }

        private void OnMouseLeftButtonDownOverSquare(
            object sender,
            MouseButtonEventArgs mouseButtonEventArgs)
        {
            _currentlyDraggedElement = sender as UIElement;
            if (_currentlyDraggedElement is DraggableSquare)
                _lastSquarePosition = (HorizonPoint) ((DraggableSquare) _currentlyDraggedElement).DataContext;
        }

        #endregion CanvasEventHandlers

        /// <summary>
        /// Adds the point to the user horizon. If a point with the same azimuth already exists,
        /// the point is shifted by one degree towards the middle of the interval (at most 12 times).
        /// </summary>
        /// <param name="point"></param>
        private void TryAddingPointToUserHorizon(HorizonPoint point)
        {
            if (UserHorizon == null)
            {
                UserHorizon = new List<HorizonPoint> { point };
                return;
            }

            int step = point.X > 0 ? -1 : 1;
            for (int attempt = 0; attempt < 12; attempt++)
            {
                if (UserHorizon.Any(p => Math.Abs(p.X - point.X) < 0.1))
                {
                    point.X += step;
                }
                else
                {
                    UserHorizon.Add(point);
                    UserHasModifiedHorizon(this, null);
                    return;
                }
            }
        }

        #region DrawHorizon

        /// <summary>
        /// Draws the given horizon (pocket or country side).
        /// </summary>
        /// <param name="horizon"></param>
        /// <param name="pointWidth"></param>
        /// <param name="color"></param>
        private void DrawHorizon(ICollection<HorizonPoint> horizon, int pointWidth, SolidColorBrush color)
        {
            // Validations and return statement
            if (horizon == null || horizon.Count == 0)
                return;

            var semiTransparentColor = new SolidColorBrush(color.Color)
                                           {
                                               Opacity = Math.Max(0, Math.Min(1, OverlayOpacity/100f))
                                           };

            // Create polygon for horizon
            Polygon polygon = new Polygon
                                  {
                                      Stroke = color,
                                      StrokeThickness = 1,
                                      Fill = semiTransparentColor,
                                      FillRule = FillRule.Nonzero
                                  };

            // Check the points and search for outermost points.
            var orderedHorizon = horizon.OrderBy(p => p.X);
            var minX = new HorizonPoint(orderedHorizon.First().X, orderedHorizon.First().Y);
            var maxX = new HorizonPoint(orderedHorizon.Last().X, orderedHorizon.Last().Y);

            polygon.Points.Add(GetPoint(new HorizonPoint(-180, 0)));
            double y180 = 0;
            if (minX.X != -180 || maxX.X != 180)
            {
                y180 = GetY180(orderedHorizon);
                polygon.Points.Add(GetPoint(new HorizonPoint(-180, y180)));
            }

            foreach (var point in horizon.OrderBy(p => p.X))
            {
                // Add horizon to path
                polygon.Points.Add(GetPoint(point));

                // Draw indicators
                DrawOnCanvas(GetCircleAtPoint(point, pointWidth, color));
            }

            if (minX.X != -180 || maxX.X != 180)
            {
                polygon.Points.Add(GetPoint(new HorizonPoint(180, y180)));
            }
            polygon.Points.Add(GetPoint(new HorizonPoint(180, 0)));

            // Draw horizon
            DrawOnCanvas(polygon);
        }

        #endregion DrawHorizon

        /// <summary>
        /// Draws an imaginary line (ramp) from the outermost point on the left side (x = -180, y = n) to the 
        /// outermost point on the right side (x = 180, y = m). This function returns the height (y) on the left side.
        /// </summary>
        /// <param name="horizon"></param>
        /// <returns></returns>
        private static double GetY180(IEnumerable<HorizonPoint> horizon)
        {
            // Without points there is nothing to calculate
            if (horizon == null)
                return 0;

            if (!horizon.Any())
                return 0;


            HorizonPoint leftMostPoint = new HorizonPoint(horizon.First().X, horizon.First().Y);
            HorizonPoint rightMostPoint = new HorizonPoint(horizon.Last().X, horizon.Last().Y);

            double y180 = leftMostPoint.Y;
            if (leftMostPoint.X != -180 || rightMostPoint.X != 180)
            {
                // Vollständiger Horizont von -180 bis 180
                var horizontalDelta = leftMostPoint.X + 180 + (180 - rightMostPoint.X);
                var verticalDelta = (leftMostPoint.Y - rightMostPoint.Y);
                var slopePerXDegrees = verticalDelta/horizontalDelta;
                var horizontalDistanceLeftPointToMinus180 = leftMostPoint.X + 180;
                y180 = leftMostPoint.Y - (horizontalDistanceLeftPointToMinus180)*slopePerXDegrees;
            }
            return y180;
        }

        /// <summary>
        /// Draws a sunpath (sun or the reflected sun, since both have the exact same path).
        /// </summary>
        /// <param name="path"></param>
        /// <param name="sunFontHeight"> </param>
        /// <param name="sunPathPointWidth"> </param>
        /// <param name="sunPathDotWidth"> </param>
        /// <param name="sunPathColor"> </param>
        /// <param name="scaleLength"> </param>
        /// <param name="withHourlyLabels"> </param>
        /// <param name="withShadows"> </param>
        private void DrawSunPath(ICollection<HorizonPoint> path, int sunFontHeight, int sunPathPointWidth, int sunPathDotWidth, Brush sunPathColor, int scaleLength, bool withHourlyLabels, bool withShadows = true)
        {
            // Nothing to draw without points
            if (path == null || !path.Any())
                return;

            var actualCanvasHeight = Canvas.ActualHeight;

            // Shadow for points and labels
            DropShadowEffect shadow = withShadows
                                          ? new DropShadowEffect { Color = Colors.Black, ShadowDepth = 0.5, BlurRadius = 1 }
                                          : null;

            int index = 0;
            HorizonPoint lastPoint = null;
            foreach (var point in path)
            {
                bool onTheHour = (index % 4 == 0);
                bool onAnEvenHour = onTheHour && ((index / 4) % 2 == 0);

                // Hour
                var hour = Math.Floor((double)index / 4);
                var minutes = (index - hour * 4) * 15;
                var text = string.Format("{0}:{1}", hour.ToString("00"), minutes.ToString("00"));

                if (point == null)
                {
                    lastPoint = null;
                    index++;
                    continue;
                }

                // Draw line between last point and the new one
                if (lastPoint != null)
                {
                    if (Math.Abs(lastPoint.X - point.X) < 180)
                        DrawOnCanvas(new Line
                                          {
                                              Stroke = sunPathColor,
                                              StrokeThickness = 1,
                                              X1 = GetX(lastPoint),
                                              X2 = GetX(point),
                                              Y1 = GetY(lastPoint),
                                              Y2 = GetY(point)
                                          });
                    else
                    {
                        var direction = lastPoint.X - point.X > 0 ? 1 : -1;

                        DrawOnCanvas(new Line
                                         {
                                             Stroke = sunPathColor,
                                             StrokeThickness = 1,
                                             X1 = GetX(lastPoint),
                                             X2 = GetX(point) + Canvas.ActualWidth*direction,
                                             Y1 = GetY(lastPoint),
                                             Y2 = GetY(point)
                                         });
                        DrawOnCanvas(new Line
                                         {
                                             Stroke = sunPathColor,
                                             StrokeThickness = 1,
                                             X1 = GetX(lastPoint) - Canvas.ActualWidth * direction,
                                             X2 = GetX(point),
                                             Y1 = GetY(lastPoint),
                                             Y2 = GetY(point)
                                         });
                    }
                }

                // Draw current point
                if (onTheHour)
                {
                    // Point is drawn at full every hour, otherwise as a smaller dot
                    DrawOnCanvas(GetCircleAtPoint(point, sunPathPointWidth, sunPathColor, shadow), text);
                }
                else
                {
                    DrawOnCanvas(GetCircleAtPoint(point, sunPathDotWidth, sunPathColor, shadow), text);
                }

                // Draw X labels every 2 hours
                if (withHourlyLabels && onAnEvenHour && GetX(point) > scaleLength && 
                            actualCanvasHeight - GetY(point) > scaleLength)
                {
                    // Text
                    var hourLabel = hour.ToString(CultureInfo.InvariantCulture);

                    // Calculate distance
                    double horDistanceToPoint = point.X > 0 ? sunPathPointWidth - 5 : -(sunPathPointWidth + 5);

                    // Calculate vertical distance
                    int vertDistanceToPoint = -(sunPathPointWidth + sunFontHeight);

                    // If we are in previous loops
                    if (lastPoint != null)
                    {
                        horDistanceToPoint = lastPoint.Y - point.Y >= 0 ? sunPathPointWidth - 5 : -(sunPathPointWidth + 5);
                    }

                    // Prepare label
                    TextBlock horLabel = new TextBlock
                                             {
                                                 Text = hourLabel,
                                                 Foreground = sunPathColor,
                                                 FontSize = sunFontHeight,
                                                 Margin = new Thickness(GetX(point) + horDistanceToPoint, GetY(point) + vertDistanceToPoint, 0, 0),
                                                 Effect = shadow,
                                             };

                    DrawOnCanvas(horLabel);
                }

                lastPoint = point;
                index++;
            }
        }

        #region FinalHorizonCalculations

        /// <summary>
        /// Calculates the merged horizon of the topographical horizon and the user horizon.
        /// </summary>
        /// <returns></returns>
        private List<HorizonPoint> CalculateFinalHorizon()
        {
            if (!TopographicalHorizonEnabled)
                return ExtendedHorizon(UserHorizon);

            // Handle empty UserHorizons
            if (UserHorizon == null || UserHorizon.Count == 0)
                return ExtendedHorizon(TopographicalHorizon);

            // Convert the topographical horizon to a Clipper polygon (takes care of the interval boundaries)
            List<IntPoint> topographicalPolygon = ConvertHorizonToClipperPolygon(TopographicalHorizon, false);

            // Convert the user's horizon to a Clipper polygon (takes care of the interval boundaries)
            List<IntPoint> userPolygon = ConvertHorizonToClipperPolygon(UserHorizon, true);

            // Calculate intersection
            Clipper c = new Clipper();
            List<List<IntPoint>> solution = new List<List<IntPoint>>();
            c.AddPolygon(topographicalPolygon, PolyType.ptSubject);
            c.AddPolygon(userPolygon, PolyType.ptSubject);
            c.Execute(ClipType.ctUnion, solution, PolyFillType.pftNonZero, PolyFillType.pftNonZero);

            // Convert the available polygon with its IntPoints to a List<HorizonPoint>/path 
            return ConvertClipperSolutionToHorizon(solution);
        }

        /// <summary>
        /// Returns an array of HorizonPoints that only shows the maximum height of the
        /// user drawn polygon and the topographical horizon.
        /// </summary>
        /// <returns></returns>
        private List<HorizonPoint> CalculateFinalHorizonClean()
        {
            // We need to find the minimum and maximum of all 360 points
            List<HorizonPoint> fullPath = new List<HorizonPoint>();

            // Get final horizon
            List<HorizonPoint> finalHorizon = CalculateFinalHorizon();
            if (finalHorizon == null)
                return fullPath;

            // Find all points on the actual horizon, not on the parameters
            for (double azimuth = -180; azimuth <= 180; azimuth += 1)
            {
                // Check for any point that is on -180 or 180. Even if the value is off by 0.1, this
                // counts as a valid value (the horizon is closed)
                if (finalHorizon.Any(p => Math.Abs(p.X - azimuth) < 0.1))
                {
                    // Add the point with the highest value at this distance. Uses the darkest segment.
                    fullPath.Add(finalHorizon.Where(p => Math.Abs(p.X - azimuth) < 0.1).OrderByDescending(p => p.Y).First());
                }
            }

            // Update border values to be consistent
            var leftP = fullPath.First();
            var rightP = fullPath.Last();
            rightP.Y = leftP.Y = Math.Max(leftP.Y, rightP.Y);

            return fullPath;
        }

        /// <summary>
        /// Adds two points that span over the entire interval.
        /// </summary>
        /// <param name="horizon"></param>
        /// <returns></returns>
        private List<HorizonPoint> ExtendedHorizon(IEnumerable<HorizonPoint> horizon)
        {
            if (horizon == null)
                return null;

            List<HorizonPoint> extendedTopHorizon = new List<HorizonPoint>(horizon.OrderBy(pt => pt.X));
            var y180 = GetY180(horizon.OrderBy(pt => pt.X));
            extendedTopHorizon.Insert(0, new HorizonPoint(-180, y180));
            extendedTopHorizon.Add(new HorizonPoint(180, y180));

            return SortPointsByX(extendedTopHorizon);
        }

        #region CalculationHelpers

        private static List<HorizonPoint> ConvertClipperSolutionToHorizon(IEnumerable<List<IntPoint>> list)
        {
            if (list == null || !list.Any())
                return null;

            var listWithIntesection = list.OrderByDescending(l => l.Count).First();
            if (listWithIntesection.IndexOf(new IntPoint(-180, 0)) > 0)
                listWithIntesection.Remove(new IntPoint(-180, 0));
            if (listWithIntesection.IndexOf(new IntPoint(180, 0)) > 0)
                listWithIntesection.Remove(new IntPoint(180, 0));
            List<HorizonPoint> workingList = listWithIntesection.Select(intPoint => new HorizonPoint(Math.Round((double)intPoint.X), Math.Round((double)intPoint.Y))).ToList();
            workingList.Insert(0, new HorizonPoint(-180, 0));
            workingList.Add(new HorizonPoint(180, 0));

            return SortPointsByX(workingList);
        }

        /// <summary>
        /// Sorts points ordered by their X value.
        /// </summary>
        /// <param name="h"></param>
        /// <returns></returns>
        private static List<HorizonPoint> SortPointsByX(IEnumerable<HorizonPoint> h)
        {
            return h.OrderBy(p => p.X).ToList();
        }

        private static List<IntPoint> ConvertHorizonToClipperPolygon(IEnumerable<HorizonPoint> horizon, bool isUserHorizon)
        {
            List<IntPoint> workingHorizon = new List<IntPoint> { new IntPoint(-180, 0) };
            double leftPointOn180 = GetY180(horizon.OrderBy(pt => pt.X));
            if (leftPointOn180 != 0 & isUserHorizon)
            {
                workingHorizon.Add(new IntPoint(-180, (long)leftPointOn180));
            }
            workingHorizon.AddRange(horizon.OrderBy(point => point.X).Select(point => new IntPoint((long)point.X, (long)point.Y)));
            if (leftPointOn180 != 0 & isUserHorizon)
            {
                workingHorizon.Add(new IntPoint(180, (long)leftPointOn180));
            }
            workingHorizon.Add(new IntPoint(180, 0));
            return workingHorizon;
        }

        #endregion CalculationHelpers

        #endregion FinalHorizonCalculations

        #region CanvasHelpers


        /// <summary>
        /// Draws a 'circle' of size 'width' at the location of the specified point.
        /// - Color is used for stroke and fill
        /// - Effect can be used to supply shadows
        /// </summary>
        /// <param name="point"></param>
        /// <param name="width"></param>
        /// <param name="color"></param>
        /// <param name="effect"></param>
        /// <returns></returns>
        private Ellipse GetCircleAtPoint(HorizonPoint point, int width, Brush color, Effect effect = null)
        {
            return new Ellipse
                         {
                             Width = width,
                             Height = width,
                             Stroke = color,
                             StrokeThickness = 1,
                             Fill = color,
                             Effect = effect,
                             Margin = new Thickness(GetX(point) - width/2.0,GetY(point) - width/2.0,0,0),
                         };
        }

        /// <summary>
        /// Draws the given UIElement onto the canvas. If toolTipText is provided the tooltip will be drawn.
        /// </summary>
        /// <param name="element"></param>
        /// <param name="toolTipText"></param>
        private void DrawOnCanvas(UIElement element, string toolTipText = "")
        {
            // Tooltip
            if (!string.IsNullOrWhiteSpace(toolTipText))
                ToolTipService.SetToolTip(element, new ToolTip { Content = toolTipText });

            _lineCache.Add(element);
            Canvas.Children.Add(element);
        }

        /// <summary>
        /// Removes all the elements in _lineCache from the canvas. This list contains all the elements
        /// that were drawn by the 'DrawOnCanvas' function.
        /// </summary>
        private void ClearCanvas()
        {
            foreach (var line in _lineCache)
            {
                Canvas.Children.Remove(line);
            }
            _lineCache.Clear();
        }

        private void ClearUserHorizonPath()
        {
            // has to be a list, because the collection needs to be stable throughout loop
            foreach (var elementToBeDeleted in
                Canvas.Children.Cast<UIElement>().Where(
                    ui => ui.Uid.StartsWith("UH") || ui.Uid.Equals(_currentlyDraggedElement.Uid)).ToList())
            {
                Canvas.Children.Remove(elementToBeDeleted);
            }
        }

        #region CanvasCoordinates

        /// <summary>
        /// Gets the absolute X coordinate on the canvas for the given point in relative coords.
        /// </summary>
        /// <param name="p"></param>
        /// <returns></returns>
        private double GetX(HorizonPoint p)
        {
            return Canvas.ActualWidth/360.0*(p.X + 180);
        }

        /// <summary>
        /// Gets the absolute Y coordinate on the canvas for the given point in relative coords.
        /// </summary>
        /// <param name="p"></param>
        /// <returns></returns>
        private double GetY(HorizonPoint p)
        {
            return Canvas.ActualHeight/90.0*(90 - p.Y);
        }

        private Point GetPoint(HorizonPoint p)
        {
            return new Point(x: GetX(p), y: GetY(p));
        }

        /// <summary>
        /// Calculates the HorizonPoint coordinates of the provided Canvas point.
        /// </summary>
        /// <param name="x"> </param>
        /// <param name="y"></param>
        /// <returns></returns>
        private HorizonPoint TranslateCanvasCoordinates(double x, double y)
        {
            return new HorizonPoint(
                x: Math.Round((x/(Canvas.ActualWidth/360.0)) - 180),
                y: Math.Round(90 - (y/(Canvas.ActualHeight/90.0))));
        }

        /// <summary>
        /// Calculates the HorizonPoint coordinates of the current mouse position inside the Canvas.
        /// </summary>
        /// <returns></returns>
        private HorizonPoint TranslateCurrentMousePosition()
        {
            var m = System.Windows.Input.Mouse.GetPosition(Canvas);
            return TranslateCanvasCoordinates(m.X, m.Y);
        }

        #endregion CanvasCoordinates

        #endregion CanvasHelpers

        #region ImageProperties

        /// <summary>
        /// Changes the current Image of the editor.
        /// </summary>
        /// <param name="source"></param>
        /// <param name="e"></param>
        private static void ChangeBackgroundImage(DependencyObject source, DependencyPropertyChangedEventArgs e)
        {
            // Sanity check
            HorizonEditor editor = source as HorizonEditor;
            if (editor == null)
                return;

            if (e.NewValue != null)
            {
                // Create a new BitmapImage object 
                // BitmapImage for the static methode CreateBitmapSourceFromHBitmap also has to be a class variable,
                // in order to change it, when we call ChangeImageBrightnessAndContrast (otherwise we would need to handcraft the bitmap)
                var bImage = new BitmapImage();
                bImage.BeginInit();
                bImage.CacheOption = BitmapCacheOption.OnLoad;
                bImage.CreateOptions |= BitmapCreateOptions.IgnoreImageCache;
                bImage.CreateOptions |= BitmapCreateOptions.IgnoreColorProfile;
                bImage.UriSource = new Uri(e.NewValue.ToString());
                bImage.EndInit();
                editor.Canvas.Background =
                    new ImageBrush(
                        bImage);
                _currentImage = new ImageBrush(bImage);
            }
            else
                editor.Canvas.Background = editor._originalBackground;
        }

        public void ChangeImageBrightnessAndContrast()
        {
            // No image selected => do not change anything 
            if (Canvas.Background.GetType() != typeof (ImageBrush))
                return;

            try
            {
                // Cash current image to modify it
                var imageBrush = new ImageBrush();

                // Convert current BitmapImage to Bitmap (necessary for brightness and contrast) and modify image
                Bitmap bmp = BitmapImage2Bitmap((BitmapImage)_currentImage.ImageSource);
                bmp = AdjustBrightness(bmp, ImageBrightness);
                bmp = AdjustContrast(bmp, ImageContrast);

                // Update image
                var hBitmap = bmp.GetHbitmap();
                var bitmapSource = Imaging.CreateBitmapSourceFromHBitmap(hBitmap, IntPtr.Zero, Int32Rect.Empty, BitmapSizeOptions.FromEmptyOptions());
                DeleteObject(hBitmap);
                bmp.Dispose();
                imageBrush.ImageSource = bitmapSource;
                Canvas.Background = imageBrush;
            }
            catch { }
        }

        private Bitmap AdjustBrightness(Bitmap im, int value)
        {
            Bitmap buffer = im;
            float brightness = value / 255.0f;


            Bitmap tempBmp = new Bitmap(buffer.Width, buffer.Height);
            Graphics g = Graphics.FromImage(tempBmp);

            System.Drawing.Imaging.ColorMatrix cm = new System.Drawing.Imaging.ColorMatrix(new float[][]{
                new float[]{1, 0, 0, 0, 0},
                new float[]{0, 1, 0, 0, 0},
                new float[]{0, 0, 1, 0, 0},
                new float[]{0, 0, 0, 1, 0},
                new float[]{brightness, brightness, brightness, 0, 1}
                });

            System.Drawing.Imaging.ImageAttributes attributes = new System.Drawing.Imaging.ImageAttributes();

            attributes.SetColorMatrix(cm);

            g.DrawImage(buffer, new System.Drawing.Rectangle(0, 0, buffer.Width, buffer.Height), 0, 0, buffer.Width, buffer.Height,
                        System.Drawing.GraphicsUnit.Pixel, attributes);

            attributes.Dispose();
            g.Dispose();

            return tempBmp;
        }

        private static Bitmap AdjustContrast(Bitmap im, int value)
        {
            Bitmap buffer = im;
            float contrast = (100 + value) / 100.0f;

            contrast *= contrast;
            float brightness = (1.0f - contrast) / 2.0f;

            Bitmap tempBmp = new Bitmap(buffer.Width, buffer.Height);
            Graphics g = Graphics.FromImage(tempBmp);

            System.Drawing.Imaging.ColorMatrix cm = new System.Drawing.Imaging.ColorMatrix(new float[][]{
                new float[]{contrast, 0, 0, 0, 0},
                new float[]{0, contrast, 0, 0, 0},
                new float[]{0, 0, contrast, 0, 0},
                new float[]{0, 0, 0, 1, 0},
                new float[]{brightness, brightness, brightness, 0, 1}
                });



            System.Drawing.Imaging.ImageAttributes attributes = new System.Drawing.Imaging.ImageAttributes();

            attributes.SetColorMatrix(cm);

            g.DrawImage(buffer, new System.Drawing.Rectangle(0, 0, buffer.Width, buffer.Height), 0, 0, buffer.Width, buffer.Height,
                        System.Drawing.GraphicsUnit.Pixel, attributes);

            attributes.Dispose();
            g.Dispose();

            return tempBmp;
        }

        private static Bitmap BitmapImage2Bitmap(BitmapImage bitmapImage)
        {
            using (System.IO.MemoryStream outStream = new System.IO.MemoryStream())
            {
                BitmapEncoder enc = new BmpBitmapEncoder();
                enc.Frames.Add(BitmapFrame.Create(bitmapImage));
                enc.Save(outStream);
                using (Bitmap bitmap = new System.Drawing.Bitmap(outStream))
                {
                    return new Bitmap(bitmap);
                }
            }
        }

        [System.Runtime.InteropServices.DllImport("gdi32.dll")]
        private static extern bool DeleteObject(IntPtr hObject);

        #endregion ImageProperties

        #endregion PrivateMethods

        #region Methods


        private static void InitiateRedraw(DependencyObject source, DependencyPropertyChangedEventArgs e)
        {
            HorizonEditor editor = source as HorizonEditor;
            if (editor == null)
                return;

            editor.Redraw();
        }

        private void SizeChanged(object sender, SizeChangedEventArgs e)
        {
            DrawLines();
        }

        private void OnMouseLeaveCanvas(object sender, MouseEventArgs e)
        {
            // If mouse is out of the canvas, discard hovering square
            if (_currentlyDraggedElement != null)
            {
                // Remove the dragged point
                UserHorizon.Remove(_lastSquarePosition);

                _lastSquarePosition = null;
                _currentlyDraggedElement = null;

                // Dirty hack to clear square
                DrawLines();
                UserHasModifiedHorizon(this, null);
            }

            // Remove mouse position
            MouseAzimuth = 0;
            MouseInclination = 0;
        }

        public MemoryStream GetHorizonImage()
        {
            // Bugfix for pictures too small or too big
            var rtb = new RenderTargetBitmap((int)(Canvas.ActualWidth * 300.0 / 96.0), (int)(Canvas.ActualHeight * 300.0 / 96.0), 300.0, 300.0, PixelFormats.Pbgra32);
            rtb.Render(Canvas);

            var pngEncoder = new PngBitmapEncoder();
            pngEncoder.Frames.Add(BitmapFrame.Create(rtb));
            var fs = new MemoryStream();
            pngEncoder.Save(fs);
            fs.Seek(0, SeekOrigin.Begin);

            var bitmapDos = new BitmapImage();
            bitmapDos.BeginInit();
            bitmapDos.StreamSource = fs;
            bitmapDos.DecodePixelWidth = 1800;
            bitmapDos.EndInit();

            var pngEncoderCopy = new PngBitmapEncoder();
            pngEncoderCopy.Frames.Add(BitmapFrame.Create(bitmapDos));

            fs = new MemoryStream();
            pngEncoderCopy.Save(fs);
            fs.Seek(0, SeekOrigin.Begin);

            return fs;
        }

        #endregion Methods
    }
}
