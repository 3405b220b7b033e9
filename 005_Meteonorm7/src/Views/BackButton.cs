/*
 * A reusable back button that re-raises its inner button's click as its own bubbling ButtonClick
 * routed event, so parent elements can handle it without reaching the inner button.
 */
using System.Windows;
using System.Windows.Controls;

namespace Meteonorm7.Views
{
    /// <summary>
    /// Interaction logic for BackButton.xaml
    /// </summary>
    public partial class BackButton
    {
        public static readonly RoutedEvent ButtonClickEvent = EventManager.RegisterRoutedEvent(
        "ButtonClick", RoutingStrategy.Bubble, typeof(RoutedEventHandler), typeof(BackButton));

        public event RoutedEventHandler ButtonClick
        {
            add { AddHandler(ButtonClickEvent, value); }
            remove { RemoveHandler(ButtonClickEvent, value); }
        }

        public BackButton()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Handler for the inner button's click; it raises ButtonClick from this control, so
        /// bubbling starts at the BackButton.
        /// </summary>
        private void InnerButtonClick(object sender, RoutedEventArgs e)
        {
            RaiseEvent(new RoutedEventArgs(ButtonClickEvent));
        }
    }
}
