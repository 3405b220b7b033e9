/*
 * Exception thrown by HoricatcherCamera.getCameraByMetadata when no known camera matches the given
 * metadata; it only forwards the standard Exception constructors.
 */
using System;

namespace Meteonorm7.Windows {
    public class UnknownCameraException : Exception {
        public UnknownCameraException()
            : base() { }
        public UnknownCameraException(string message)
            : base(message) { }
        public UnknownCameraException(string message, Exception inner)
            : base(message, inner) { }
    }
}
