/*
 * A WPF control with an integer Angle dependency property that tilts the InclinationLine element:
 * each change runs a callback that sets the line's rotation to the negated angle.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace BriteFen
{
    /// <summary>
    /// Interaction logic for Inclination.xaml
    /// </summary>
    public partial class Inclination : UserControl
    {
        /// <summary>
        /// The default of 0 leaves the line unrotated. Every change, including bindings and styles,
        /// goes through ChangeAngle.
        /// </summary>
        public static readonly DependencyProperty AngleProperty =
            DependencyProperty.Register("Angle", typeof(int), typeof(Inclination), new FrameworkPropertyMetadata(0, new PropertyChangedCallback(ChangeAngle)));

        public int Angle
        {
            get { return (int)GetValue(AngleProperty); }
            set { SetValue(AngleProperty, value); }
        }

        public Inclination()
        {
            InitializeComponent();
        }

        static void ChangeAngle(DependencyObject source, DependencyPropertyChangedEventArgs e)
        {
            Inclination incl = source as Inclination;
            if (incl != null)
                incl.UpdateAngle(int.Parse(e.NewValue.ToString()));
        }

        private void UpdateAngle(int newValue)
        {
            // If the line's RenderTransform is not a RotateTransform, the change is silently
            // ignored. WPF rotates clockwise for positive angles, so Angle 30 becomes -30, a
            // counterclockwise tilt.
            RotateTransform rot_transform = InclinationLine.RenderTransform as RotateTransform;
            if (rot_transform != null)
                rot_transform.Angle = (double)(- newValue);
        }

    }
}
