/*
 * Loads the list of output file formats from an XML definition, collecting each group's title in
 * order through the out parameter. Every item below a group becomes a SystemOutputFormat tagged
 * with that group's title. Load and parse errors are not caught and reach the caller.
 */
using System;
using System.Collections.Generic;
using System.Xml.Linq;

namespace Meteonorm7.Models.Importers
{
    public static class SystemFormatsImporter
    {
        public static List<SystemOutputFormat> ImportSystemFormatsFromXML(String filename, out List<String> groupNames)
        {
            var result = new List<SystemOutputFormat>();
            groupNames = new List<string>();

            var xml = XDocument.Load(filename);

            foreach (var xmlGroup in xml.Descendants("group"))
            {
                // A group without a title attribute throws NullReferenceException.
                var groupName = xmlGroup.Attribute("title").Value;
                groupNames.Add(groupName);

                foreach (var item in xmlGroup.Descendants("item"))
                {
                    // value, name and parameter attributes and a tooltip element are required:
                    // missing ones throw, and value must parse as Int32. Extension defaults to
                    // "dat". Orientation and albedo are true only for exactly "true", which is
                    // case-sensitive.
                    var format = new SystemOutputFormat
                    {
                        Group = groupName,
                        ID = Int32.Parse(item.Attribute("value").Value),
                        Name = item.Attribute("name").Value,
                        Parameter = item.Attribute("parameter").Value,
                        Info = item.Element("tooltip").Value,
                        Extension = item.Attribute("extension") != null
                            ? item.Attribute("extension").Value
                            : "dat",
                        HasOrientation = item.Attribute("orientation") != null &&
                                         item.Attribute("orientation").Value == "true",
                        HasAlbedo = item.Attribute("albedo") != null && item.Attribute("albedo").Value == "true"
                    };

                    // These flags are assigned only when the attribute exists, so an absent
                    // attribute leaves SystemOutputFormat's own default rather than forcing false.
                    if (item.Attribute("minutesoutput") != null)
                        format.HasMinutesOutput = item.Attribute("minutesoutput").Value == "true";

                    if (item.Attribute("tenminutesoutput") != null)
                        format.HasTenMinutesOutput = item.Attribute("tenminutesoutput").Value == "true";

                    if (item.Attribute("houroutput") != null)
                        format.HasHourOutput = item.Attribute("houroutput").Value == "true";

                    if (item.Attribute("dayoutput") != null)
                        format.HasDayOutput = item.Attribute("dayoutput").Value == "true";

                    if (item.Attribute("monthoutput") != null)
                        format.HasMonthOutput = item.Attribute("monthoutput").Value == "true";

                    if (item.Attribute("ignoresinclination") != null)
                        format.IgnoresInclination = item.Attribute("ignoresinclination").Value == "true";

                    result.Add(format);
                }
            }


            return result;
        }
    }
}
