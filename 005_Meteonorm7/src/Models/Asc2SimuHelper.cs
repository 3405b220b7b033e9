/*
 * Runs the external converter binary on one file, passing the source and target paths as two
 * quoted arguments. It copies each line the binary writes to standard output into the log, then
 * logs the exit code.
 */
using Meteonorm7.Helpers.Misc;
using System.Diagnostics;
using System.IO;

namespace Meteonorm7.Models
{
	public static class Asc2SimuHelper
	{
		public static void ConvertOutputForSWSimu(string original, string target)
		{
			Logger.Information(string.Format("Converting file '{0}' for SW-Simu to '{1}'", original, target));

			var process = new Process
			{
				StartInfo = new ProcessStartInfo
				{
					FileName = Directories.Asc2SimuBinary,
					Arguments = string.Format("\"{0}\" \"{1}\"", original, target),
					UseShellExecute = false,
					RedirectStandardOutput = true,
					CreateNoWindow = true
				}
			};

			process.Start();

			using (StreamReader reader = process.StandardOutput)
			{
				// Draining standard output before WaitForExit keeps the child process from
				// blocking on a full output pipe.
				while (!reader.EndOfStream)
				{
					Logger.Information(reader.ReadLine());
				}
			}
			process.WaitForExit();

			Logger.Information(string.Format("Conversion done. Exit code: {0}", process.ExitCode));
		}
	}
}
