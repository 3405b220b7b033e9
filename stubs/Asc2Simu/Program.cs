// Stand-in for the converter ASC2SIMU.EXE, another program that turns the hourly file of output
// format 26 into the input file of a building simulation; it cannot be had. It takes the two file
// names that Asc2SimuHelper passes, the original and the target, and writes the target from the
// original row by row, unchanged.
using System;
using System.IO;

namespace Asc2Simu
{
    internal static class Program
    {
        private static int Main(string[] args)
        {
            if (args.Length != 2)
            {
                Console.WriteLine("Usage: ASC2SIMU <original> <target>");
                return 1;
            }
            if (!File.Exists(args[0]))
            {
                Console.WriteLine("File not found: " + args[0]);
                return 2;
            }
            File.WriteAllLines(args[1], File.ReadAllLines(args[0]));
            Console.WriteLine("Converted " + args[0] + " to " + args[1]);
            return 0;
        }
    }
}
