/*
 * Creates small 10 by 10 black-outlined circle shapes; Circle fills one with the translucent blue
 * from ColorGenerator.
 */
using System.Windows.Media;
using System.Windows.Shapes;

namespace Meteonorm7.Helpers.Imaging
{
    public static class Round
    {
        public static Shape Circle()
        {
            return FilledCircle(ColorGenerator.SelratorBlueTransparent());
        }

        public static Shape FilledCircle(Brush fillColor)
        {
            Ellipse circle = new Ellipse();

            circle.Height = 10;
            circle.Width = 10;
            circle.Stroke = Brushes.Black;
            circle.StrokeThickness = 0.5;
            circle.Fill = fillColor;

            return circle;
        }
    }
}
