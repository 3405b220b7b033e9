/*
 * Describes a user-defined output format and reads and writes it as a .muf text file. Save writes
 * one line for each parameter in the full list, holding that parameter's 1-based position in
 * MyParameters or 0 when it is unused. A final comma-separated line follows with the separator,
 * units, header mode and extension. Load reads the same layout back and rebuilds MyParameters in
 * position order, matching line numbers to MufIndex. Units are stored as enum numbers, each
 * followed by a bracketed description that Load skips.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using Meteonorm7.Helpers.Misc;
using Microsoft.VisualBasic.FileIO;

namespace Meteonorm7.Models
{
    /// <summary>
    /// This class represents a user defined output format
    /// </summary>
    public class CustomOutputformat
    {
        public string Name { get; set; }

        public string Filename { get; set; }

        public List<OutputformatParameter> MyParameters { get; set; }

        //Muf File Properties
        public UnitMonthlyValues UnitMonthlyValues { get; set; }

        public UnitTemperature UnitTemperature { get; set; }

        public UnitWind UnitWind { get; set; }

        public UnitHourlyValues UnitHourlyValues { get; set; }

        public UnitAirPressure UnitAirPressure { get; set; }

        public Hyphen Hyphen { get; set; }

        public string HyphenFreeEntry { get; set; }

        public Headers Headers { get; set; }

        public string Extension { get; set; }

        public CustomOutputformat()
        {
            Extension = "dat";
        }

        public void DeleteMyself()
        {
            try
            {
                // Failures are logged and not passed on to the caller.
                File.Delete(Filename);
            }
            catch (Exception e)
            {
                Logger.Exception(e);
            }
        }

        public void Initialize(IEnumerable<OutputformatParameter> initialList)
        {
            MyParameters = new List<OutputformatParameter>(initialList);
        }

        public void Save(ObservableCollection<OutputformatParameter> allParameters)
        {
            // With no file name yet, the name is built in the custom formats directory from Name
            // plus ".muf".
            if (Filename == null)
            {
                // If name has changed, this will be wrong!
                Filename = Path.Combine(Directories.CustomFormatsDirectory, $"{Name}.muf");
            }

            // The fixed separators overwrite HyphenFreeEntry. For a free entry, the typed
            // two-character sequences \n and \t become a real newline and tab before writing; Load
            // turns them back.
            switch (Hyphen)
            {
                case Hyphen.commata:
                    HyphenFreeEntry = ",";
                    break;
                case Hyphen.tab:
                    HyphenFreeEntry = "\t";
                    break;
                case Hyphen.semicolon:
                    HyphenFreeEntry = ";";
                    break;
                case Hyphen.freeEntry:
                    HyphenFreeEntry = HyphenFreeEntry.Replace(@"\n", Environment.NewLine);
                    HyphenFreeEntry = HyphenFreeEntry.Replace(@"\t", "\t");
                    break;
            }
            var fileContent = "";
            // Example: if allParameters has 5 entries and MyParameters holds MufIndex 3 and then
            // MufIndex 0, the lines are 2,0,0,1,0. A MufIndex outside 0 to Count-1 throws
            // IndexOutOfRangeException.
            var indexes = new int[allParameters.Count];
            var indexOffset = 1;
            foreach (var p in MyParameters)
            {
                indexes[p.MufIndex] = indexOffset;
                indexOffset++;
            }

            fileContent += string.Join("\n", indexes);
            fileContent += "\n";
            // Fields 0 to 13: separator number, quoted separator text, then five unit numbers each
            // followed by its bracketed description, then the header mode and the quoted
            // extension. That makes 14 fields, matching what Load expects.
            fileContent += $"{(int)Hyphen},\"{HyphenFreeEntry}\",{(int)UnitAirPressure},\"[{UnitAirPressure.Description()}]\",{(int)UnitHourlyValues},\"[{UnitHourlyValues.Description()}]\",{(int)UnitMonthlyValues},\"[{UnitMonthlyValues.Description()}]\",{(int)UnitTemperature},\"[{UnitTemperature.Description()}]\",{(int) UnitWind},\"[{UnitWind.Description()}]\",{(int)Headers},\"{Extension}\"";

            // An existing file at Filename is overwritten.
            using (var sr = new StreamWriter(Filename))
            {
                sr.Write(fileContent);
            }
        }

        public void Load(ObservableCollection<OutputformatParameter> allParameters)
        {
            // An empty file name leaves every property unchanged. Past this check MyParameters is
            // replaced even if reading then fails.
            if (string.IsNullOrEmpty(Filename))
            {
                return;
            }

            MyParameters = new List<OutputformatParameter>();
            try
            {
                var tempParameterList = new Dictionary<int, OutputformatParameter>();
                var parser = new TextFieldParser(Filename);
                parser.SetDelimiters(new[] { "," });
                parser.TextFieldType = FieldType.Delimited;
                parser.TrimWhiteSpace = false;
                while (!parser.EndOfData)
                {
                    // TextFieldParser.LineNumber is the 1-based number of the line about to be
                    // read, so lineNumber is the 0-based index matched to MufIndex. Example: "1"
                    // on the third line puts the parameter with MufIndex 2 first.
                    var lineNumber = parser.LineNumber - 1;
                    var parts = parser.ReadFields();
                    if (parts != null && parts.Length == 1)
                    {
                        // A zero marks an unused parameter. Positions are stored as value minus
                        // one, and a repeated position makes Add throw, which the catch reports as
                        // a load error.
                        int currentIndex = int.Parse(parts[0]);
                        if (currentIndex == 0)
                        {
                            continue;
                        }
                        var parameter = allParameters.FirstOrDefault(p => p.MufIndex == lineNumber);
                        if (parameter != null)
                        {
                            tempParameterList.Add(currentIndex - 1, parameter);
                        }
                        continue;
                    }
                    // The settings line ends the loop, and nothing after it is read. A 13-field
                    // line has no extension, so the current Extension is kept.
                    if (parts != null && (parts.Length == 13 || parts.Length == 14))
                    {
                        // Preset
                        Hyphen = (Hyphen)int.Parse(parts[0]);
                        HyphenFreeEntry = parts[1];
                        UnitAirPressure = (UnitAirPressure)int.Parse(parts[2]);
                        UnitHourlyValues = (UnitHourlyValues)int.Parse(parts[4]);
                        UnitMonthlyValues = (UnitMonthlyValues)int.Parse(parts[6]);
                        UnitTemperature = (UnitTemperature)int.Parse(parts[8]);
                        UnitWind = (UnitWind)int.Parse(parts[10]);
                        Headers = (Headers)int.Parse(parts[12]);
                        if (parts.Length == 14)
                        {
                            Extension = parts[13];
                        }
                        // A real newline and tab are turned back into the escaped text form,
                        // mirroring Save.
                        HyphenFreeEntry = HyphenFreeEntry.Replace(Environment.NewLine, @"\n");
                        HyphenFreeEntry = HyphenFreeEntry.Replace("\t", @"\t");

                        break;
                    }
                    // Any other field count closes the parser and throws. The catch below rethrows
                    // that error with the format's name.
                    parser.Close();
                    throw new Exception($"Invalid muf file: Unknown number of fields on line {lineNumber}.");
                }
                // Positions are taken in ascending order. Gaps are skipped, and positions at or
                // beyond allParameters.Count are dropped.
                for (int i = 0; i < allParameters.Count; i++)
                {
                    if (tempParameterList.ContainsKey(i))
                    {
                        MyParameters.Add(tempParameterList[i]);
                    }
                }
                parser.Close();
            }
            catch (Exception e)
            {
                // Every failure is logged and then rethrown as a plain Exception carrying the
                // format name and the original message.
                Logger.Exception(e);
                throw new Exception($"Trouble reading muf file '{Name}': {e.Message}");
            }
        }
    }

    /// <summary>
    /// This class represents a single output parameter with settings on how to save it
    /// </summary>
    public class OutputformatParameter
    {
        public string Name { get; set; }

        public string Group { get; set; }

        public int MufIndex { get; set; }

        public int? InitialIndex { get; set; }

        public string Abbreviation { get; set; }
    }
}
