/*
 * Win32 and WPF interop helpers: flashing a window through user32's FlashWindowEx, wrapping a WPF
 * window's handle as a Windows Forms owner, and a depth-first search of the visual tree.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Interop;
using System.Windows.Media;

namespace Meteonorm7.Helpers.Misc
{
    public static class WPFUtilities
    {
        [StructLayout(LayoutKind.Sequential)]
        private struct FLASHWINFO
        {
            public uint cbSize;
            public IntPtr hwnd;
            public uint dwFlags;
            public uint uCount;
            public uint dwTimeout;
        }

        /// <summary>
        /// FLASHW_ALL flashes both caption and taskbar button; FLASHW_TIMERNOFG keeps flashing
        /// until the window comes to the foreground.
        /// </summary>
        private const uint FLASHW_ALL = 3;
        private const uint FLASHW_TIMERNOFG = 12;

        [DllImport("user32.dll")]
        [return: MarshalAs(UnmanagedType.Bool)]
        private static extern bool FlashWindowEx(ref FLASHWINFO pwfi);

        /// <summary>
        /// Flashes the window's caption and taskbar button until the window comes to the foreground
        /// </summary>
        public static bool FlashWindowEx(Window window)
        {
            // uCount is the maximum so the count never ends the flashing and the foreground flag
            // does; the handle is zero while the window has no Win32 window yet.
            var info = new FLASHWINFO
            {
                hwnd = new WindowInteropHelper(window).Handle,
                dwFlags = FLASHW_ALL | FLASHW_TIMERNOFG,
                uCount = uint.MaxValue,
                dwTimeout = 0
            };
            // cbSize must hold the struct's own size for the call to accept it, so it is set once
            // the struct exists.
            info.cbSize = (uint)Marshal.SizeOf(info);
            return FlashWindowEx(ref info);
        }
    }

    public static class WinFormsInterop
    {
        private class Win32Window : System.Windows.Forms.IWin32Window
        {
            public Win32Window(IntPtr handle)
            {
                Handle = handle;
            }

            public IntPtr Handle { get; private set; }
        }

        /// <summary>
        /// The window that shows the visual, as owner for Windows Forms dialogs
        /// </summary>
        public static System.Windows.Forms.IWin32Window GetIWin32Window(Visual visual)
        {
            var source = PresentationSource.FromVisual(visual) as HwndSource;
            // A visual not shown in an HwndSource yields a wrapper around a zero handle, meaning
            // no owner window.
            return new Win32Window(source == null ? IntPtr.Zero : source.Handle);
        }
    }

    public static class VisualTreeExtensions
    {
        /// <summary>
        /// The first descendant of type T, depth first, or null
        /// </summary>
        public static T FindVisualChild<T>(this DependencyObject parent) where T : DependencyObject
        {
            for (int i = 0; i < VisualTreeHelper.GetChildrenCount(parent); i++)
            {
                var child = VisualTreeHelper.GetChild(parent, i);
                // Each child is tested before its own subtree, so the result is the first match in
                // depth-first preorder.
                var found = child as T ?? child.FindVisualChild<T>();
                if (found != null)
                {
                    return found;
                }
            }
            return null;
        }
    }
}
