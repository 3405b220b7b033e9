/*
 * Loads output-format metadata from three sources: parameter definitions from an XML file, the
 * list of ".muf" format files in a directory, and single format files picked from anywhere. A
 * picked file is copied into the custom formats directory under a free name.
 * ReturnInitialParametersInOrder works on the parameters read by ReadParametersFromDisk and keeps
 * only those that carry an initial index.
 */
using System;
using System.Linq;
using System.Collections.ObjectModel;
using System.IO;
using System.Windows;
using System.Windows.Documents;
using System.Xml.Linq;
using Meteonorm7.Helpers.Misc;
using System.Collections.Generic;

namespace Meteonorm7.Models.Importers
{
    public static class CustomFormatsImporter
    {
        public static ObservableCollection<OutputformatParameter> ReadParametersFromDisk(string parametersDefinitionFile)
        {
            var paramCollection = new ObservableCollection<OutputformatParameter>();

            // Any failure while loading is logged and rethrown as one exception naming the file,
            // so callers never get a partial collection. This includes a missing required
            // attribute, whose Value access throws.
            try
            {
                // XML
                var doc = XElement.Load(parametersDefinitionFile);

                foreach (var p in doc.Descendants("parameter"))
                {
                    var parameter = new OutputformatParameter
                        {
                            Name = p.Attribute("name").Value,
                            Group = p.Attribute("group").Value,
                            MufIndex = int.Parse(p.Attribute("mufindex").Value),
                            Abbreviation = p.Attribute("abbr").Value
                       };
                    // The initindex attribute is optional; parameters without it keep a null
                    // InitialIndex and are left out of the initial selection.
                    if (p.Attribute("initindex") != null)
                    {
                        parameter.InitialIndex = (int.Parse(p.Attribute("initindex").Value));
                    }
                    paramCollection.Add(parameter);
                }
            }
            catch (Exception e)
            {
                Logger.Exception(e);
                throw new Exception(string.Format("Output parameter definition file is broken. Replace file '{0}' or re-install Meteonorm 7.", parametersDefinitionFile));
            }

            return paramCollection;
        }

        public static List<OutputformatParameter> ReturnInitialParametersInOrder(IEnumerable<OutputformatParameter> allParameters)
        {
            var initialParameters = allParameters
                .Where(p => p.InitialIndex != null)
                .ToList();

            // Sorts ascending by InitialIndex, so indexes 3, 1, 2 come out as 1, 2, 3; List.Sort
            // is not stable, so the order of equal indexes is not fixed.
            initialParameters.Sort((p1, p2) => p1.InitialIndex.Value - p2.InitialIndex.Value);

            return initialParameters;
        }

        public static ObservableCollection<CustomOutputformat> ReadFormatsFromDisk(string formatsDirectory)
        {
            var returnValue = new ObservableCollection<CustomOutputformat>();
            var availableFormats = Directory.GetFiles(formatsDirectory, "*.muf");
            foreach (var myFormat in availableFormats)
            {
                returnValue.Add(new CustomOutputformat { Filename = myFormat, Name = Path.GetFileNameWithoutExtension(myFormat) });
            }
            return returnValue;
        }

        public static CustomOutputformat ImportFormatFileFromDisk(string filename)
        {
            var rawFormat = new CustomOutputformat { Filename = filename, Name = Path.GetFileNameWithoutExtension(filename) };

            // copy to the user's formats directory, in case of absence (load a format from imaginable anywhere)
            try
            {
                // Files already inside the custom formats directory are used in place; the
                // directory check is a plain string comparison.
                if (Path.GetDirectoryName(rawFormat.Filename) != Directories.CustomFormatsDirectory)
                {
                    var newFilename = Path.Combine(Directories.CustomFormatsDirectory, Path.GetFileName(rawFormat.Filename));
                    var baseName = Path.GetFileNameWithoutExtension(newFilename);
                    // Numbering starts at 2 and always builds on the original base name: if
                    // "a.muf" exists, the next tries are "a-2.muf", then "a-3.muf", and so on.
                    int i = 2;
                    while (File.Exists(newFilename))
                    {
                        newFilename = Path.Combine(Directories.CustomFormatsDirectory,
                                                               string.Format("{0}-{1}{2}", baseName, i,
                                                                             Path.GetExtension(newFilename)));
                        i++;
                    }
                    File.Copy(rawFormat.Filename, newFilename);
                    rawFormat.Filename = newFilename;
                    rawFormat.Name = Path.GetFileNameWithoutExtension(newFilename);
                }
            }
            catch(Exception e)
            {
                Logger.Exception(e);
                // A failed copy is logged and turns the result into null, so callers must check
                // for null before using the format.
                rawFormat = null;
            }

            return rawFormat;
        }
    }
}
