/*
 * Re-raises the inner button's click as a bubbling ButtonClick routed event owned by NextButton,
 * which containers can handle through the ButtonClick event.
 */
using System;
using System.Windows;

namespace Meteonorm7.Views
{
    /// <summary>
    ///     Interaction logic for NextButton.xaml
    /// </summary>
    public partial class NextButton
    {
        public static readonly RoutedEvent ButtonClickEvent = EventManager.RegisterRoutedEvent(
            "ButtonClick",
            RoutingStrategy.Bubble,
            typeof(RoutedEventHandler),
            typeof(NextButton));

        public NextButton()
        {
            try
            {
                InitializeComponent();
            }
            catch (Exception e)
            {
                // A failure while loading the XAML is written to the console and swallowed, so
                // construction still returns.
                Console.WriteLine(e.ToString());
            }
        }

        public event RoutedEventHandler ButtonClick
        {
            add { AddHandler(ButtonClickEvent, value); }
            remove { RemoveHandler(ButtonClickEvent, value); }
        }

        private void InnerButtonClick(object sender, RoutedEventArgs e)
        {
            RaiseEvent(new RoutedEventArgs(ButtonClickEvent));
        }
    }
}
