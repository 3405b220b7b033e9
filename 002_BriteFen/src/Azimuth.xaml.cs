/*
 * Rotates a polygon to show a direction. Setting the Angle dependency property calls ChangeAngle,
 * which passes the new value to UpdateAngle to turn the polygon's rotate transform.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace BriteFen
{
    /// <summary>
    /// Interaction logic for Azimuth.xaml
    /// </summary>
    public partial class Azimuth : UserControl
    {
        /// <summary>
        /// Defaults to 0. The change callback runs only when the value changes, so the default
        /// alone does not rotate the polygon.
        /// </summary>
        public static readonly DependencyProperty
          AngleProperty = DependencyProperty.Register("Angle",typeof(int),typeof(Azimuth), new FrameworkPropertyMetadata(0,ChangeAngle));

        public int Angle
        {
            get { return (int)GetValue(AngleProperty); }
            set { SetValue(AngleProperty, value); }
        }

        public Azimuth()
        {
            InitializeComponent();
            
        }

        private static void ChangeAngle(DependencyObject source, DependencyPropertyChangedEventArgs e)
        {
            Azimuth p = source as Azimuth;
            if(p!= null)
            {
                p.UpdateAngle(int.Parse(e.NewValue.ToString()));
            }
        }

        private void UpdateAngle(int newValue)
        {
            RotateTransform t = DirectionPolygon.RenderTransform as RotateTransform;
            // Rotates only if the polygon's RenderTransform is a RotateTransform. Subtracting 180
            // offsets the display, so an Angle of 90 gives -90 degrees.
            if(t != null)
                t.Angle = newValue - 180.0;
        }
    }
}
