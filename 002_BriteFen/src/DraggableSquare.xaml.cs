/*
 * Lets a square ask its container to remove it. The remove menu item's handler raises the bubbling
 * RemoveClick routed event, which any ancestor can handle without holding a reference to the
 * square.
 */
using System.Windows;
using System.Windows.Controls;

namespace BriteFen
{
    /// <summary>
    /// Interaction logic for DraggableSquare.xaml
    /// </summary>
    public partial class DraggableSquare : UserControl
    {
        // Declare the routed event
        public static readonly RoutedEvent RemoveClickEvent = EventManager.RegisterRoutedEvent(
            "RemoveClick", RoutingStrategy.Bubble, typeof(RoutedEventHandler), typeof(DraggableSquare));

        // Provide CLR accessors for the event
        public event RoutedEventHandler RemoveClick
        {
            add { AddHandler(RemoveClickEvent, value); }
            remove { RemoveHandler(RemoveClickEvent, value); }
        }

        public DraggableSquare()
        {
            InitializeComponent();
        }

        private void RemoveMenuItemClicked(object sender, RoutedEventArgs e)
        {
            // Raised on the square itself, so the square is the event's source, and the event
            // bubbles up through its parents until a handler marks it handled.
            RaiseEvent(new RoutedEventArgs(RemoveClickEvent));
        }
    }
}
