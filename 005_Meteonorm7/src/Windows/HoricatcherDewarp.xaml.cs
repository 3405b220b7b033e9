/*
 * Runs a dialog that turns a circular mirror photo into a panorama image for a location and, when
 * asked, corrects its north alignment from the sun's position. loadImage fills the input canvas,
 * reads camera model and capture time from the image metadata, and reapplies any saved settings
 * for that file. The user places and sizes the red circle over the mirror, and startConversion
 * renders the panorama on a BackgroundWorker, shows the preview and saves the settings. Clicking
 * the sun in the preview yields a north/south deviation and a new render, and Apply hands the
 * output file back through PanoramaFile.
 */
using C1.WPF;
using Meteonorm7.Helpers.Horicatcher;
using Meteonorm7.Helpers.Misc;
using Meteonorm7.Models;
using SelratorGUI.Translation;
using static SelratorGUI.Translation.StringTranslateExtension;
using System;
using System.ComponentModel;
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Animation;
using System.Windows.Media.Imaging;
using WPFCustomMessageBox;

namespace Meteonorm7.Windows
{
   public partial class HoricatcherDewarp : System.Windows.Window
   {
      /// <summary>
      /// Created by btnShowSun_Click for each sun fade and kept in a field so the running animation
      /// stays referenced.
      /// </summary>
      private Storyboard _myStoryboard;
      /// <summary>
      /// Only two places set this: loadImage clears it to null and btnApply_Click sets it to the
      /// rendered output, so it stays null unless the user applied a result.
      /// </summary>
      public string PanoramaFile { get; private set; }

      readonly Location _location;
      BackgroundWorker _backgroundWorker;
      string _inputFile;
      BitmapImage _inputBitmap;
      string _outputFilename;
      /// <summary>
      /// Settings of the last render or of the restored file. btnDetectAzimuth_Click reads it only
      /// when _previewImageExists is true, and every path that sets that flag assigns this first or
      /// right after.
      /// </summary>
      HoricatcherConfig _currentRenderingConfig;
      bool _previewImageExists;

      /// <summary>
      /// Each zoom step scales by this factor. Because _zoom rejects newZoomLevel * 1.3 &gt; 20,
      /// the level runs from 0 to 15 (15 * 1.3 = 19.5, 16 * 1.3 = 20.8).
      /// </summary>
      const double ZoomFactorStep = 1.3;
      const double MaxZoomLevel = 20;
      int _zoomLevel = 0;
      /// <summary>
      /// Starting width and height of the red circle in canvas units, applied whenever a new image
      /// is loaded.
      /// </summary>
      const int RedcircleOriginalRadius = 108;
      bool _isPanning = false;
      Point _panningMousePos;

      public HoricatcherDewarp( Location location )
      {
         InitializeComponent();
         _location = location;
      }

      void WindowLoaded( object sender, RoutedEventArgs e )
      {
         // A negative offset already carries its minus sign, so only non-negative offsets need
         // "+", e.g. -3 gives "UTC-3" and 2 gives "UTC+2".
         string offset = _location.timezone < 0 ? ("UTC" + _location.timezone) : ("UTC+" + _location.timezone);
         lblTimezoneInfo.Text = "(" + Translate( "timezone" ) + ": " + offset + ")";

         for( int i = 0; i < 24; i++ )
            comboHour.Items.Add( i );
         for( int i = 0; i < 60; i++ )
            comboMinute.Items.Add( i );

         // The first model is the default until metadata detection or saved settings pick another.
         HoricatcherCamera[] cameras = HoricatcherCamera.GetAllCameraModels();
         foreach( HoricatcherCamera cam in cameras )
            comboCameraModel.Items.Add( cam );
         comboCameraModel.SelectedItem = cameras[0];

         // Reopens the image last applied for this location, which also restores its saved
         // settings.
         if( !string.IsNullOrEmpty( _location.Data.HoricatcherInputfile ) )
            loadImage( _location.Data.HoricatcherInputfile );

         cnvMirrorImage.MouseWheel += new MouseWheelEventHandler( cnvMirrorImage_MouseWheel );
         cnvMirrorImage.MouseLeftButtonDown += new MouseButtonEventHandler( cnvMirrorImage_MouseLeftButtonDown );
         cnvMirrorImage.MouseLeftButtonUp += cnvMirrorImage_MouseLeftButtonUp;
         cnvMirrorImage.MouseMove += cnvMirrorImage_MouseMove;
         cnvMirrorImage.MouseRightButtonDown += cnvMirrorImage_MouseRightButtonDown;
      }

      void cnvMirrorImage_MouseLeftButtonDown( object sender, MouseButtonEventArgs e )
      {
         // Capturing the mouse keeps move and button-up events arriving when the pointer leaves
         // the canvas, so panning cannot get stuck on.
         cnvMirrorImage.CaptureMouse();
         _isPanning = true;
         // Positions are taken relative to the border, not the canvas, because the canvas itself
         // moves under the render transform while panning.
         _panningMousePos = e.GetPosition( borderMirrorImage );
      }

      void cnvMirrorImage_MouseLeftButtonUp( object sender, MouseButtonEventArgs e )
      {
         cnvMirrorImage.ReleaseMouseCapture();
         _isPanning = false;
      }

      void cnvMirrorImage_MouseMove( object sender, MouseEventArgs e )
      {
         if( !_isPanning )
            return;

         Point currentPos = e.GetPosition( borderMirrorImage );
         double deltaX = currentPos.X - _panningMousePos.X;
         double deltaY = currentPos.Y - _panningMousePos.Y;
         // Storing the new position makes each move an incremental delta instead of one measured
         // from where the drag began.
         _panningMousePos = currentPos;

         if( deltaX == 0 && deltaY == 0 )
            return;

         // The deltas below are clamped so the transformed canvas keeps covering the border. E.g.
         // with topLeft.X = -10 and deltaX = 25 the left edge would reach 15, so deltaX becomes 10
         // and the edge stops at 0.
         Point topLeft = GetImageCanvasTopLeft();
         Point bottomRight = GetImageCanvasBottomRight();

         //nach rechts ziehen
         if( topLeft.X + deltaX > 0 )
            deltaX = -topLeft.X;
         //nach links ziehen
         else if( bottomRight.X + deltaX < borderMirrorImage.ActualWidth )
            deltaX = borderMirrorImage.ActualWidth - bottomRight.X;
         //nach unten ziehen
         if( topLeft.Y + deltaY > 0 )
            deltaY = -topLeft.Y;
         //nach oben ziehen
         else if( bottomRight.Y + deltaY < borderMirrorImage.ActualHeight )
            deltaY = borderMirrorImage.ActualHeight - bottomRight.Y;

         // The offset is added to the current matrix so existing zoom and earlier pans are kept.
         Matrix m = cnvMirrorImage.RenderTransform.Value;
         m.OffsetX += deltaX;
         m.OffsetY += deltaY;
         cnvMirrorImage.RenderTransform = new MatrixTransform( m );
      }

      Point GetImageCanvasTopLeft()
      {
         // Maps the canvas corner through the current zoom/pan transform into the coordinates of
         // the border.
         return cnvMirrorImage.RenderTransform.Transform( new Point( 0, 0 ) );
      }

      Point GetImageCanvasBottomRight()
      {
         return cnvMirrorImage.RenderTransform.Transform( new Point( cnvMirrorImage.ActualWidth, cnvMirrorImage.ActualHeight ) );
      }

      void cnvMirrorImage_MouseWheel( object sender, MouseWheelEventArgs e )
      {
         // The mouse point is in untransformed canvas coordinates, which is what ScaleAtPrepend in
         // _zoom expects for its center.
         Point zoomPoint = e.GetPosition( cnvMirrorImage );
         if( e.Delta > 0 )
            ZoomIn( zoomPoint );
         else
            ZoomOut( zoomPoint );
      }

      void ResetZoom()
      {
         // The identity transform undoes every zoom and pan at once; the level counter must be
         // reset with it to keep the limits in _zoom correct.
         cnvMirrorImage.RenderTransform = new MatrixTransform();
         _zoomLevel = 0;
      }

      void ZoomIn( Point zoomCenter )
      {
         _zoom( true, zoomCenter );
      }

      void ZoomOut( Point zoomCenter )
      {
         _zoom( false, zoomCenter );
      }

      void _zoom( bool zoomIn, Point zoomCenter )
      {
         int newZoomLevel;
         if( zoomIn )
            //einzoomen
            newZoomLevel = _zoomLevel + 1;
         else
            //auszoomen
            newZoomLevel = _zoomLevel - 1;

         //zoom nicht zu gross
         if( (newZoomLevel * ZoomFactorStep) > MaxZoomLevel )
            return;
         //nicht weiter auszoomen, als das Bild ist
         if( newZoomLevel < 0 )
            return;

         // Prepending the scale around the given center keeps the point under the mouse or the
         // canvas middle in place on screen.
         Matrix m = cnvMirrorImage.RenderTransform.Value;
         if( zoomIn )
            //einzoomen
            m.ScaleAtPrepend( ZoomFactorStep, ZoomFactorStep, zoomCenter.X, zoomCenter.Y );
         else
            //auszoomen
            m.ScaleAtPrepend( 1 / ZoomFactorStep, 1 / ZoomFactorStep, zoomCenter.X, zoomCenter.Y );

         cnvMirrorImage.RenderTransform = new MatrixTransform( m );
         // The level is committed only after the transform is applied, so it always counts the
         // steps actually taken.
         _zoomLevel = newZoomLevel;

         //imgCanvas ist zoomed. Wegen Ränder wieder korrigieren
         Point imgCanvasTopLeft = GetImageCanvasTopLeft();
         Point imgCanvasBottomRight = GetImageCanvasBottomRight();
         //rechter Rand zu weit links?
         if( imgCanvasBottomRight.X < borderMirrorImage.ActualWidth )
         {
            //zu weit links -> rechts korrigieren
            m.OffsetX += borderMirrorImage.ActualWidth - imgCanvasBottomRight.X;
            cnvMirrorImage.RenderTransform = new MatrixTransform( m );
         }
         //linker Rand zu sehen?
         else if( imgCanvasTopLeft.X > 0 )
         {
            //zu sehen -> nach links korrigieren
            m.OffsetX -= imgCanvasTopLeft.X;
            cnvMirrorImage.RenderTransform = new MatrixTransform( m );
         }

         //zu weit unten?
         if( imgCanvasTopLeft.Y > 0 )
         {
            //zu weit unten -> hoch korrigieren
            m.OffsetY -= imgCanvasTopLeft.Y;
            cnvMirrorImage.RenderTransform = new MatrixTransform( m );
         }
         //zu weit oben?
         else if( imgCanvasBottomRight.Y < borderMirrorImage.ActualHeight )
         {
            //zu weit oben -> runter korrigieren
            m.OffsetY += borderMirrorImage.ActualHeight - imgCanvasBottomRight.Y;
            cnvMirrorImage.RenderTransform = new MatrixTransform( m );
         }
      }

      void btnZoomIn_Click( object sender, RoutedEventArgs e )
      {
         //vom Center zoomen
         Point zoomPoint = new Point( cnvMirrorImage.ActualWidth / 2, cnvMirrorImage.ActualHeight / 2 );

         ZoomIn( zoomPoint );
      }

      void btnZoomOut_Click( object sender, RoutedEventArgs e )
      {
         //vom Center zoomen
         Point zoomPoint = new Point( cnvMirrorImage.ActualWidth / 2, cnvMirrorImage.ActualHeight / 2 );

         ZoomOut( zoomPoint );
      }

      void btnResetZoom_Click( object sender, RoutedEventArgs e )
      {
         ResetZoom();
      }

      void btnLoadImage_Click( object sender, RoutedEventArgs e )
      {
         var dlg = new Microsoft.Win32.OpenFileDialog();
         // ShowDialog returns a nullable bool, so only an explicit true means a file was chosen.
         if( dlg.ShowDialog() == true )
            loadImage( dlg.FileName );
      }

      void loadImage( string filename )
      {
         // The path is stored before decoding, so it stays set even when loading fails and the
         // method returns early.
         _inputFile = filename;

         _previewImageExists = false;

         try
         {
            _inputBitmap = new BitmapImage();
            _inputBitmap.BeginInit();
            // CacheOption None with IgnoreColorProfile; a decode or missing-file failure is caught
            // below, reported to the user, logged, and leaves the rest of the dialog unchanged.
            _inputBitmap.CacheOption = BitmapCacheOption.None;
            _inputBitmap.CreateOptions |= BitmapCreateOptions.IgnoreColorProfile;
            _inputBitmap.UriSource = new System.Uri( _inputFile );
            _inputBitmap.EndInit();
         }
         catch( FileNotFoundException ex )
         {
            CustomMessageBox.Show( Translate( "File not found" ), Translate( "Error" ), MessageBoxButton.OK, MessageBoxImage.Error );
            Logger.Exception( ex );
            return;
         }
         catch( Exception ex )
         {
            CustomMessageBox.Show( ex.Message, Translate( "Error" ), MessageBoxButton.OK, MessageBoxImage.Error );
            Logger.Exception( ex );
            return;
         }

         cnvMirrorImage.Background = new ImageBrush( _inputBitmap );
         cnvMirrorImage.ToolTip = _inputFile;
         // Fields are reset to defaults before metadata detection and RestoreParams so no values
         // from a previous image remain.
         txtNorthDeviation.Value = 0;

         comboCameraModel.SelectedItem = comboCameraModel.Items[0];
         comboHour.SelectedItem = 0;
         comboMinute.SelectedItem = 0;
         datePicker.SelectedDate = null;

         hidePreview();

         string msgCameraModel = Translate( "Warning! The camera model could not be detected automatically from the input image. Select the camera manually!" );
         string msgDateTime = Translate( "Date and time could not be extracted from your input image." );

         // The file is opened a second time through a stream just to read metadata; DelayCreation
         // avoids decoding pixels, and the finally block closes the stream on every path.
         FileStream fs = null;
         try
         {
            fs = new FileStream( _inputFile, FileMode.Open, FileAccess.Read );
            BitmapFrame bitmapFrame = BitmapFrame.Create( fs, BitmapCreateOptions.DelayCreation, BitmapCacheOption.None );
            BitmapMetadata bitmapMetadata = (BitmapMetadata) bitmapFrame.Metadata;
            if( bitmapMetadata != null )
            {
               // Camera and date detection each have their own try, so a failure of one still lets
               // the other succeed and set its own indicator icon.
               try
               {
                  HoricatcherCamera cam = HoricatcherCamera.getCameraByMetadata( bitmapMetadata.CameraManufacturer, bitmapMetadata.CameraModel );
                  comboCameraModel.SelectedItem = cam;

                  imgCameraInfo.Visibility = Visibility.Visible;
                  tooltipCameraInfo.Text = string.Format( Translate( "The camera model ({0}) has been automatically determined from your input image file." ), cam.ToString() );
                  imgCameraError.Visibility = Visibility.Collapsed;
               }
               catch
               {
                  imgCameraInfo.Visibility = Visibility.Collapsed;
                  imgCameraError.Visibility = Visibility.Visible;
                  tooltipCameraError.Text = msgCameraModel;
                  Logger.Information( "Camera model " + bitmapMetadata.CameraManufacturer + " " + bitmapMetadata.CameraModel + " is unknown." );
               }

               try
               {
                  // Metadata without a parseable capture date throws here and shows the date/time
                  // warning instead.
                  DateTime date = DateTime.Parse( bitmapMetadata.DateTaken );
                  comboHour.SelectedItem = date.Hour;
                  comboMinute.SelectedItem = date.Minute;
                  datePicker.SelectedDate = date;

                  imgDateTimeError.Visibility = Visibility.Collapsed;
                  imgDateTimeHelp.Visibility = Visibility.Visible;
                  tooltipDateTime.Text = string.Format( Translate( "Date and time ({0}) have been automatically determined from your input image file. Make sure date and time correspond to the given timezone!" ), date.ToShortDateString() + ", " + date.ToShortTimeString() );
               }
               catch
               {
                  imgDateTimeError.Visibility = Visibility.Visible;
                  imgDateTimeHelp.Visibility = Visibility.Collapsed;
                  tooltipDateTimeError.Text = msgDateTime;
               }
            }
            else
            {
               Logger.Information( "Unknown camera model, no bitmap metadata found." );
            }
         }
         catch( Exception ex )
         {
            // Any failure opening the stream or reading metadata marks both camera and date as not
            // detected.
            imgDateTimeError.Visibility = Visibility.Visible;
            imgDateTimeHelp.Visibility = Visibility.Collapsed;
            tooltipDateTimeError.Text = msgDateTime;

            imgCameraInfo.Visibility = Visibility.Collapsed;
            imgCameraError.Visibility = Visibility.Visible;
            tooltipCameraError.Text = msgCameraModel;
            Logger.Exception( ex );
         }
         finally
         {
            if( fs != null )
               fs.Close();
         }

         // The canvas height is fixed and the width follows the image's aspect ratio, e.g. a 3000
         // x 2000 image on a 400 high canvas gives factor 5 and width 600.
         double factorInputToImgCanvas = _inputBitmap.Height / cnvMirrorImage.Height;
         cnvMirrorImage.Width = _inputBitmap.Width / factorInputToImgCanvas;
         borderMirrorImage.Width = cnvMirrorImage.Width;

         // The circle returns to its default size and is centered before RestoreParams may move
         // and resize it to saved values.
         redCircle.Width = RedcircleOriginalRadius;
         redCircle.Height = RedcircleOriginalRadius;
         setReticle( cnvMirrorImage.Width / 2, cnvMirrorImage.Height / 2 );

         ResetZoom();
         PanoramaFile = null;

         // Runs after the canvas is sized, so saved circle positions are clamped against the final
         // canvas size.
         RestoreParams( filename );

         redCircle.Visibility = Visibility.Visible;
         reticle.Visibility = Visibility.Visible;
         lblDefineCenter.Visibility = Visibility.Visible;
         lblZoomPan.Visibility = Visibility.Visible;
         btnEnlargeCircle.Visibility = Visibility.Visible;
         btnDiminishCircle.Visibility = Visibility.Visible;
         panelZoom.IsEnabled = true;
         btnDewarp.IsEnabled = true;
         btnDetectAzimuth.IsEnabled = true;

         // Ends any pending sun-click mode that belonged to the previous image.
         abortClickOnSun();
      }

      void cnvMirrorImage_MouseRightButtonDown( object sender, MouseButtonEventArgs e )
      {
         // Right-click moves the circle center; the left button is reserved for panning.
         Point p = e.GetPosition( cnvMirrorImage );
         setReticle( p.X, p.Y );
      }

      void setReticle( double x, double y )
      {
         // The clamps keep the whole circle inside the canvas; both reticle and circle are
         // centered on the same clamped point.
         double halfCircleRadius = redCircle.Width / 2;

         //Kreis darf nicht ausserhalb Canvas sein
         if( x < halfCircleRadius )
            x = halfCircleRadius;
         else if( x + halfCircleRadius > cnvMirrorImage.ActualWidth )
            x = cnvMirrorImage.ActualWidth - halfCircleRadius;
         if( y < halfCircleRadius )
            y = halfCircleRadius;
         else if( y + halfCircleRadius > cnvMirrorImage.ActualHeight )
            y = cnvMirrorImage.ActualHeight - halfCircleRadius;

         Canvas.SetLeft( reticle, x - reticle.ActualWidth / 2 );
         Canvas.SetTop( reticle, y - reticle.ActualHeight / 2 );

         Canvas.SetLeft( redCircle, x - halfCircleRadius );
         Canvas.SetTop( redCircle, y - halfCircleRadius );
      }

      double getReticleX()
      {
         // Converts the reticle's stored left edge back to its center point, the inverse of
         // setReticle.
         return Canvas.GetLeft( reticle ) + reticle.ActualWidth / 2;
      }

      double getReticleY()
      {
         return Canvas.GetTop( reticle ) + reticle.ActualHeight / 2;
      }

      void resizeRedCircle( double delta )
      {
         // The prospective half size is tested before anything changes, so a step that would push
         // the circle past a canvas edge is ignored.
         double halfCircleRadius = (redCircle.ActualWidth + delta) / 2;
         double centerX = getReticleX();
         double centerY = getReticleY();

         //Ändert sich der Radius vom Kreis so, dass er ausserhalb des Panoramas ist: abourt.
         if( centerX - halfCircleRadius < 0 || centerX + halfCircleRadius > cnvMirrorImage.ActualWidth )
            return;
         if( centerY - halfCircleRadius < 0 || centerY + halfCircleRadius > cnvMirrorImage.ActualHeight )
            return;
         // A circle 2 units wide or smaller is rejected, which stops shrinking just above that
         // size.
         if( redCircle.Width + delta <= 2 )
            return;

         redCircle.Height += delta;
         redCircle.Width += delta;
         //die Koordinaten sind 'left' und 'top' vom roten Kreis -> muss nachgezogen werden
         double left = Canvas.GetLeft( redCircle );
         double top = Canvas.GetTop( redCircle );
         // The position is moved by half the growth so the circle stays centered on the reticle,
         // e.g. growing by 1 shifts left and top by -0.5.
         Canvas.SetLeft( redCircle, left + delta / -2 );
         Canvas.SetTop( redCircle, top + delta / -2 );
      }

      void btnEnlargeCircle_Click( object sender, RoutedEventArgs e )
      {
         resizeRedCircle( 1 );
      }

      void btnDiminishCircle_Click( object sender, RoutedEventArgs e )
      {
         resizeRedCircle( -1 );
      }

      void btnDewarp_Click( object sender, RoutedEventArgs e )
      {
         startConversion();
      }

      void startConversion()
      {
         // Inputs are disabled during rendering and enabled again in RunWorkerCompleted; Apply
         // stays off until a new preview arrives.
         gridParams.IsEnabled = false;
         btnApply.IsEnabled = false;
         btnLoadImage.IsEnabled = false;
         hidePreview();

         panelProgress.Visibility = Visibility.Visible;
         // Canvas units are scaled to image pixels, e.g. 3000 px over a 600 wide canvas gives 5,
         // so a reticle at (300, 200) and a circle 108 wide give center (1500, 1000) and radius
         // 270.
         double factor = (double) _inputBitmap.PixelWidth / cnvMirrorImage.ActualWidth;
         int centerX = (int) Math.Round( factor * getReticleX() );
         double factorY = (double) _inputBitmap.PixelWidth / cnvMirrorImage.ActualWidth;
         int centerY = (int) Math.Round( factorY * getReticleY() );
         int radius = (int) Math.Round( redCircle.ActualWidth * factor * 0.5 );

         string directory = Directories.HoricatcherImagesDirectory;
         if( !directory.EndsWith( "\\" ) )
            directory += "\\";
         // The full input path becomes the output name by replacing backslashes and colons, e.g.
         // D:\pics\a.jpg becomes D__pics_a.jpg in the images directory, so different sources get
         // different names.
         _outputFilename = directory + _inputFile.Replace( '\\', '_' ).Replace( ':', '_' );

         int northSouthDev = (int) txtNorthDeviation.Value;
         // All UI values are copied into locals here because the DoWork lambda runs on a worker
         // thread and must not touch controls.
         int cameraAngle = ((HoricatcherCamera) comboCameraModel.SelectedItem).AzimuthOffset;

         _backgroundWorker = new BackgroundWorker()
         {
            WorkerSupportsCancellation = true,
            WorkerReportsProgress = true
         };
         
         // Set by the worker and read in RunWorkerCompleted; captured locals carry the result
         // across threads instead of the event args.
         string previewFile = null;
         string error = null;

         //Load images etc
         _backgroundWorker.DoWork += new DoWorkEventHandler( ( object sender2, DoWorkEventArgs e2 ) =>
         {
            HoricatcherConverter hc = new HoricatcherConverter( _inputFile, _outputFilename, centerX, centerY, radius, northSouthDev, cameraAngle, 0 );
            //try catch -> because background worker exception cannot be handled in main thread
            try
            {
               // The worker and its event args are passed in so the converter can report progress
               // and see cancellation requests.
               previewFile = hc.convert( _backgroundWorker, e2 );
            }
            catch( Exception ex )
            {
               Logger.Exception( ex );
               // The exception is turned into a message here so the UI thread can show it in
               // RunWorkerCompleted.
               error = Translate( "Conversion failed" ) + " (" + hc.errorMessage + ")";
            }
         } );


         //Show created preview images
         _backgroundWorker.RunWorkerCompleted += new RunWorkerCompletedEventHandler( ( object sender2, RunWorkerCompletedEventArgs e2 ) =>
         {
            panelProgress.Visibility = Visibility.Hidden;
            btnLoadImage.IsEnabled = true;
            gridParams.IsEnabled = true;

            // Settings are saved and taken as the current config only after a successful render; a
            // null preview with no error means nothing is shown.
            if( previewFile != null )
            {
               showPreview( previewFile );
               saveParams( _inputFile );
               _currentRenderingConfig = getCurrentConfig();
            }
            else if( error != null )
               CustomMessageBox.Show( error );
         } );

         _backgroundWorker.ProgressChanged += new ProgressChangedEventHandler( ( object sender2, ProgressChangedEventArgs e2 ) =>
         {
            progressBar.Value = e2.ProgressPercentage;
         } );


         // Starts the work; the completion and progress handlers run back on the thread that
         // started the worker, so they can update controls.
         _backgroundWorker.RunWorkerAsync();
      }

      void hidePreview()
      {
         cnvPreview.Visibility = Visibility.Hidden;
         btnShowSun.Visibility = Visibility.Hidden;
      }

      void showPreview( string imagefile )
      {
         BitmapImage bmImage;
         try
         {
            bmImage = new BitmapImage();
            bmImage.BeginInit();
            // OnLoad with IgnoreImageCache reads the file fully and skips WPF's image cache, so a
            // rerender written to the same path shows its new content.
            bmImage.CacheOption = BitmapCacheOption.OnLoad;
            bmImage.CreateOptions = BitmapCreateOptions.IgnoreImageCache;
            bmImage.UriSource = new Uri( imagefile );
            bmImage.EndInit();

            cnvPreview.Background = new ImageBrush( bmImage );

         }
         catch( Exception ex )
         {
            Logger.Exception( ex );
            return;
         }

         double imgAspectRatio = bmImage.Width / bmImage.Height;
         // Preview width is fixed and height follows the image's aspect ratio.
         cnvPreview.Height = cnvPreview.Width / imgAspectRatio;
         cnvPreview.Visibility = Visibility.Visible;
         btnShowSun.Visibility = Visibility.Visible;
         btnApply.IsEnabled = true;

         // The shown preview becomes the file Apply returns, which also covers a preview restored
         // from saved settings.
         _outputFilename = imagefile;
         _previewImageExists = true;
      }

      void btnCancelFindSunAzimuth_Click( object sender, RoutedEventArgs e )
      {
         abortClickOnSun();
      }

      void abortClickOnSun()
      {
         // Detaching the handler ends the click-the-sun mode; removing a handler that is not
         // attached does nothing.
         cnvPreview.MouseDown -= cnvPreview_Click;
         panelClickOnSun.Visibility = Visibility.Collapsed;
      }

      void btnDetectAzimuth_Click( object sender, RoutedEventArgs e )
      {
         if( !datePicker.SelectedDate.HasValue || comboHour.SelectedItem == null || comboMinute.SelectedItem == null )
         {
            CustomMessageBox.Show( Translate( "Enter date and time of the image" ) );
            return;
         }

         // A preview rendered with a non-zero deviation is rerendered at zero first, so the
         // clicked pixel's azimuth matches an unrotated panorama.
         if( !_previewImageExists || _currentRenderingConfig.northSouthDeviation != 0 )
         {
            txtNorthDeviation.Value = 0;
            startConversion();
         }

         //show informational panel: click on sun position
         cnvPreview.MouseDown -= cnvPreview_Click;
         cnvPreview.MouseDown += cnvPreview_Click;
         panelClickOnSun.Visibility = Visibility.Visible;
      }

      void cnvPreview_Click( object sender, MouseButtonEventArgs args )
      {
         Point tmp = args.GetPosition( cnvPreview );

         // The horizontal click position alone gives the azimuth, with the panorama width taken as
         // the full circle.
         double azimuthOfClickedPixel = Calculations.CalculateAzimuthOfPanoramaPoint( tmp.X, cnvPreview.ActualWidth, onNorthernHemisphere( _location ) );

         DateTime picturedate;
         if( datePicker.SelectedDate.HasValue )
            picturedate = new DateTime( datePicker.SelectedDate.Value.Year, datePicker.SelectedDate.Value.Month, datePicker.SelectedDate.Value.Day, (int) comboHour.SelectedItem, (int) comboMinute.SelectedItem, 0 );
         else
         {
            CustomMessageBox.Show( Translate( "Enter date and time of the image" ), Translate( "Error" ) );
            return;
         }

         double calculatedSunAzimuth = SunPaths.CalculateSunAzimuth( _location, picturedate );
         // The gap between the computed sun azimuth and the clicked azimuth becomes the new
         // deviation, which the following conversion applies.
         txtNorthDeviation.Value = Calculations.CalculateNorthSouthDeviation( calculatedSunAzimuth, azimuthOfClickedPixel, onNorthernHemisphere( _location ) );
         abortClickOnSun();

         startConversion();
      }

      void btnShowSun_Click( object sender, RoutedEventArgs e )
      {
         //validate input
         DateTime picturedate;
         if( datePicker.SelectedDate.HasValue )
            picturedate = new DateTime( datePicker.SelectedDate.Value.Year, datePicker.SelectedDate.Value.Month, datePicker.SelectedDate.Value.Day, (int) comboHour.SelectedItem, (int) comboMinute.SelectedItem, 0 );
         else
         {
            CustomMessageBox.Show( Translate( "Enter date and time of the image" ), Translate( "Error" ) );
            return;
         }

         //Sonnenazimuth: -180°..+180°
         double sunazimuth = SunPaths.CalculateSunAzimuth( _location, picturedate );
         double sunazimuth360;

         //nördliche Hemisphäre
         if( onNorthernHemisphere( _location ) )
            sunazimuth360 = sunazimuth + 180;
         //südliche Hemisphäre
         else
         {
            if( sunazimuth <= 0 )
               //negative Azimuthwerte oder Null
               sunazimuth360 = 360 + sunazimuth;
            else
               //positive Azimuthwerte
               sunazimuth360 = sunazimuth;
         }

         // E.g. a 720 wide preview and sun azimuth -90: northern gives 90 and x = 180, southern
         // gives 270 and x = 540.
         double x = cnvPreview.ActualWidth / 360 * sunazimuth360;

         double sunaltitude = SunPaths.CalculateSunAltitude( _location, picturedate );
         // Altitude maps linearly from the bottom, 90 degrees per full height, e.g. 180 high and
         // altitude 30 gives y = 120; negative altitudes land below the preview.
         double y = cnvPreview.ActualHeight - (cnvPreview.ActualHeight / 90 * sunaltitude);

         // The sun counts as hidden only when its marker would lie entirely below the bottom edge.
         if( y - (theSun.ActualHeight / 2) > cnvPreview.ActualHeight )
         {
            //sun below the horizon: with a valid camera definition, the north/south deviation may be wrong.
            //-> inform user to refine the camera definition.
            CustomMessageBox.Show( Translate( "The sun is not visible at the specified time/date." ) );
            return;
         }

         theSun.Visibility = Visibility.Visible;
         theSun.Opacity = 1.0;

         Canvas.SetLeft( theSun, x - (theSun.ActualWidth / 2) );
         Canvas.SetTop( theSun, y - (theSun.ActualHeight / 2) );

         DoubleAnimation myDoubleAnimation = new DoubleAnimation();
         myDoubleAnimation.From = 1.0;
         myDoubleAnimation.To = 0.0;
         myDoubleAnimation.Duration = new Duration( TimeSpan.FromSeconds( 3 ) );

         // Configure the animation to target the object's Opacity property.
         _myStoryboard = new Storyboard();
         _myStoryboard.Children.Add( myDoubleAnimation );
         // Target lookup by name is resolved against this window, which is why Begin receives
         // this.
         Storyboard.SetTargetName( myDoubleAnimation, theSun.Name );
         Storyboard.SetTargetProperty( myDoubleAnimation, new PropertyPath( OpacityProperty ) );                

         _myStoryboard.Begin( this );
      }

      bool onNorthernHemisphere( Location loc )
      {
         // The equator counts as northern hemisphere.
         return loc.Coordinates.Latitude >= 0;
      }

      void btnApply_Click( object sender, RoutedEventArgs e )
      {
         //allenfalls vorheriges Panorama ersetzen
         PanoramaFile = _outputFilename;
         // Storing the input path lets the next open of this dialog for the location reload the
         // same image.
         _location.Data.HoricatcherInputfile = _inputFile;
         Close();
      }

      void btnCancel_Click( object sender, RoutedEventArgs e )
      {
         Close();
      }

      void winMain_Closing( object sender, CancelEventArgs e )
      {
         // Only requests cancellation; the worker may still finish after the window has closed.
         if( _backgroundWorker != null && _backgroundWorker.IsBusy )
            _backgroundWorker.CancelAsync();
      }

      void btnAbortRendering_Click( object sender, RoutedEventArgs e )
      {
         // Leaving sun-click mode too, since a pending sun click would otherwise start a new
         // conversion.
         _backgroundWorker.CancelAsync();  //just requests cancellation, does not kill thread!
         abortClickOnSun();
      }

      void RestoreParams( string inputfile )
      {
         if( string.IsNullOrEmpty( _inputFile ) )
            return;

         try
         {
            // Saved settings keyed by the input file; if loading fails the defaults set by
            // loadImage remain.
            _currentRenderingConfig = HoricatcherConfigHelper.getConfig( _inputFile );
         }
         catch
         {
            return;
         }

         redCircle.Height = _currentRenderingConfig.radius;
         redCircle.Width = _currentRenderingConfig.radius;
         // setReticle clamps the saved center, so settings from a larger canvas still keep the
         // circle inside.
         setReticle( _currentRenderingConfig.centerX, _currentRenderingConfig.centerY );

         // The saved preview is shown only if its output file still exists on disk.
         if( File.Exists( _currentRenderingConfig.outputfile ) )
            showPreview( _currentRenderingConfig.outputfile );

         txtNorthDeviation.Value = _currentRenderingConfig.northSouthDeviation;
         comboCameraModel.SelectedItem = _currentRenderingConfig.cameraModel;
         comboHour.SelectedItem = _currentRenderingConfig.hour;
         comboMinute.SelectedItem = _currentRenderingConfig.minute;
         // A saved config without a date leaves the date picker as loadImage left it.
         if( _currentRenderingConfig.date.HasValue )
            datePicker.SelectedDate = _currentRenderingConfig.date;
      }

      void saveParams( string inputfile )
      {
         // Writes the settings under the current input file so RestoreParams can find them next
         // time.
         if( !string.IsNullOrEmpty( inputfile ) )
            HoricatcherConfigHelper.saveConfig( _inputFile, getCurrentConfig() );
      }

      HoricatcherConfig getCurrentConfig()
      {
         DateTime? date;
         if( datePicker.SelectedDate.HasValue )
            date = datePicker.SelectedDate.Value;
         else
            date = null;

         // The hour and minute casts assume both combos have a selection.
         return new HoricatcherConfig( _inputFile, getReticleX(), getReticleY(), redCircle.Width, _outputFilename, (int) txtNorthDeviation.Value, (HoricatcherCamera) comboCameraModel.SelectedItem, (int) comboHour.SelectedItem, (int) comboMinute.SelectedItem, date );
      }
   }
}
