// Stand-in for the ComponentOne numeric box (C1.WPF.C1NumericBox): a text box that holds a
// number within Minimum..Maximum. Typed text is taken on Enter or when the box loses focus;
// the arrow keys and the mouse wheel step the value by 1.
using System;
using System.Globalization;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace C1.WPF
{
    public class C1NumericBox : TextBox
    {
        public static readonly DependencyProperty MinimumProperty = DependencyProperty.Register(
            "Minimum", typeof(double), typeof(C1NumericBox), new PropertyMetadata(double.MinValue, RangeChanged));

        public static readonly DependencyProperty MaximumProperty = DependencyProperty.Register(
            "Maximum", typeof(double), typeof(C1NumericBox), new PropertyMetadata(double.MaxValue, RangeChanged));

        public static readonly DependencyProperty ValueProperty = DependencyProperty.Register(
            "Value", typeof(double), typeof(C1NumericBox),
            new FrameworkPropertyMetadata(0d, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, ValueChanged, CoerceValue));

        public C1NumericBox()
        {
            ShowValue();
        }

        public double Minimum
        {
            get { return (double)GetValue(MinimumProperty); }
            set { SetValue(MinimumProperty, value); }
        }

        public double Maximum
        {
            get { return (double)GetValue(MaximumProperty); }
            set { SetValue(MaximumProperty, value); }
        }

        public double Value
        {
            get { return (double)GetValue(ValueProperty); }
            set { SetValue(ValueProperty, value); }
        }

        static object CoerceValue(DependencyObject d, object value)
        {
            var box = (C1NumericBox)d;
            return Math.Max(box.Minimum, Math.Min(box.Maximum, (double)value));
        }

        static void RangeChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            d.CoerceValue(ValueProperty);
        }

        static void ValueChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((C1NumericBox)d).ShowValue();
        }

        void ShowValue()
        {
            Text = Value.ToString(CultureInfo.CurrentCulture);
        }

        /// <summary>Takes the typed number, or shows the current value again when the text is none.</summary>
        void TakeText()
        {
            double typed;
            if (double.TryParse(Text, NumberStyles.Float, CultureInfo.CurrentCulture, out typed))
            {
                Value = typed;
            }
            ShowValue();
        }

        protected override void OnLostKeyboardFocus(KeyboardFocusChangedEventArgs e)
        {
            TakeText();
            base.OnLostKeyboardFocus(e);
        }

        protected override void OnPreviewKeyDown(KeyEventArgs e)
        {
            switch (e.Key)
            {
                case Key.Enter:
                    TakeText();
                    break;
                case Key.Up:
                    TakeText();
                    // The step is always 1 in this stub, for the arrow keys and the mouse wheel
                    // alike; the library's box steps by its Increment property.
                    Value += 1;
                    e.Handled = true;
                    break;
                case Key.Down:
                    TakeText();
                    Value -= 1;
                    e.Handled = true;
                    break;
            }
            base.OnPreviewKeyDown(e);
        }

        protected override void OnMouseWheel(MouseWheelEventArgs e)
        {
            if (IsKeyboardFocusWithin)
            {
                TakeText();
                Value += Math.Sign(e.Delta);
                e.Handled = true;
            }
            base.OnMouseWheel(e);
        }
    }
}
