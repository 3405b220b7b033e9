/*
 * Formats each message as one line with the local time and a kind tag and sends it to the trace
 * listeners.
 */
using System;
using System.Diagnostics;
using System.Globalization;

namespace Meteonorm7.Helpers.Misc
{
    /// <summary>
    /// Writes time-stamped lines to the trace listeners (the exceptions log, see App.OnStartup)
    /// </summary>
    public static class Logger
    {
        public static void Information(string message)
        {
            Write("INFO", message);
        }

        public static void Exception(Exception exception)
        {
            Write("EXCEPTION", exception == null ? "(null)" : exception.ToString());
        }

        private static void Write(string kind, string message)
        {
            Trace.WriteLine(string.Format(CultureInfo.InvariantCulture, "{0:yyyy-MM-dd HH:mm:ss} {1}: {2}", DateTime.Now, kind, message));
            // Flushing after every line puts it in the log even if the process ends right after.
            Trace.Flush();
        }
    }
}
