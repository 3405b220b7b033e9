/*
 * Exception thrown by HoricatcherConfigHelper.getConfig when no saved entry exists for the
 * requested input file; it only forwards the three standard Exception constructors.
 */
using System;
using Meteonorm7.Models;

namespace Meteonorm7.Windows {
    public class ConfigDoesNotExistException : Exception {
        public ConfigDoesNotExistException()
            : base() { }
        public ConfigDoesNotExistException(string message)
            : base(message) { }
        public ConfigDoesNotExistException(string message, Exception inner)
            : base(message, inner) { }
    }
}
