/*
 * Converts a license between three forms: the stored XML file, the JSON response of the online
 * license request, and the License model. ReadLicenseFromDisk parses the XML, and
 * SaveLicenceToDisk writes it together with a separate signature file. Both set Signature by
 * hashing the raw XML text joined to PCident with an 'ä' separator. ConvertJSONToLicense hashes
 * the raw JSON alone and derives the license type from the serial, rejecting type 0. Reading and
 * conversion errors are logged and give null, while write errors are logged and rethrown.
 */
using Meteonorm7.Helpers;
using Meteonorm7.Helpers.Misc;
using Meteonorm7.Models;
using meteonorm7DllAccess;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Xml.Linq;

namespace Meteonorm7.Models.Importers
{
    static class LicenseImporter
    {
        // loads local licence file from disk.
        public static License ReadLicenseFromDisk(string filename)
        {
            // A missing file gives null with an information log, not an error.
            if (!File.Exists(filename))
            {
                Logger.Information("License file does not yet exist.");
                return null;
            }
            var license = new License();
            try
            {
                // RawLicenseString keeps the file text exactly as read, so the signature covers
                // that text and not re-serialized XML.
                var root = XElement.Parse(license.RawLicenseString = File.ReadAllText(filename));

                // The hash input is the raw text, the 'ä' separator and the license's PCident, in
                // that order, the same as in SaveLicenceToDisk.
                license.Signature = Strings.Hash(string.Format("{0}ä{1}", license.RawLicenseString, license.PCident));
                // These elements are required. A missing one makes Element return null, the Value
                // access throws, and the catch below returns null for the whole license.
                license.Name = root.Element("name").Value;
                license.PreName = root.Element("prename").Value;
                license.Email = root.Element("email").Value;
                license.Serial = root.Element("serial").Value;
                // Dates are parsed with the invariant culture, matching the yyyy-MM-dd form that
                // SaveLicenceToDisk writes.
                license.RegistrationDate = DateTime.Parse(root.Element("registrationdate").Value, CultureInfo.InvariantCulture);
                license.Channel = root.Element("channel").Value;
                // expiration date isn't mandatory
                var expirationelement = root.Element("expirationdate");
                if (expirationelement != null)
                {
                    license.ExpirationDate = DateTime.Parse(expirationelement.Value, CultureInfo.InvariantCulture);
                }
                //options isn't mandatory
                var optionselement = root.Element("options");
                if (optionselement != null && optionselement.HasElements)
                {
                    license.Options = new List<LicenseOptions>();
                    foreach (var optionelement in optionselement.Elements("option"))
                    {
                        // Each option is parsed as an integer and cast to LicenseOptions; one
                        // non-numeric option makes the whole license null.
                        license.Options.Add((LicenseOptions)(int.Parse(optionelement.Value)));
                    }
                }
                //clientid isn't mandatory
                var cliidelement = root.Element("clientid");
                if (cliidelement != null)
                {
                    license.ClientId = cliidelement.Value;
                }
                // The license type is not stored in the file; it is always derived from the
                // serial.
                license.Type = (LicenseType)Serial.GetLicenseType(license.Serial);
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
                return null;
            }
            return license;
        }

        // save serverside license to disk
        public static void SaveLicenceToDisk(License license, string filename, string signaturefile)
        {
            // clientid and expirationdate are always written, even when not set, and both dates
            // use the yyyy-MM-dd format.
            XElement root = new XElement("license",
                                         new XElement("name", license.Name),
                                         new XElement("prename", license.PreName),
                                         new XElement("email", license.Email),
                                         new XElement("clientid", license.ClientId),
                                         new XElement("serial", license.Serial),
                                         new XElement("registrationdate", license.RegistrationDate.ToString("yyyy-MM-dd")),
                                         new XElement("expirationdate", license.ExpirationDate.ToString("yyyy-MM-dd")),
                                         new XElement("channel", license.Channel));
            // An empty non-null list writes an empty options element, which ReadLicenseFromDisk
            // skips because it has no child elements.
            if (license.Options != null)
            {
                XElement options = new XElement("options");
                foreach (var opt in license.Options)
                {
                    options.Add(new XElement("option", (int)opt));
                }
                root.Add(options);
            }
            try
            {
                // Type, raw string and signature are refreshed on the passed license before the
                // files are written, so the object in memory matches what is saved.
                license.Type = (LicenseType)Serial.GetLicenseType(license.Serial);
                license.RawLicenseString = root.ToString();
                license.Signature = Strings.Hash(string.Format("{0}ä{1}", license.RawLicenseString, license.PCident));
                File.WriteAllText(filename, license.RawLicenseString);
                // After writing, each file is made writable for everyone.
                Files.MakeFileWritableForEveryone(filename);
                File.WriteAllText(signaturefile, license.Signature);
                Files.MakeFileWritableForEveryone(signaturefile);
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
                // The exception is rethrown after logging so the caller sees that saving failed.
                throw;
            }
        }

        // convert online webrequest response to license object
        public static License ConvertJSONToLicense(string license, out LicenseErrorCodes status)
        {
            try
            {
                JObject root = JObject.Parse(license);
                // The error code is read first; a status other than OK returns null and leaves
                // status as the server's code.
                status = (LicenseErrorCodes)(int)root["errorcode"];
                if (status != LicenseErrorCodes.OK)
                    return null;
                // Required keys: a missing one gives a null token, the ToString call throws, and
                // the result is UnknownError.
                var lic = new License
                {
                    Email = root["email"].ToString(),
                    Name = root["name"].ToString(),
                    PreName = root["prename"].ToString(),
                    Serial = root["serial"].ToString(),
                    PCident = root["pcident"].ToString(),
                    RegistrationDate = DateTime.Parse(root["registrationdate"].ToString(), CultureInfo.InvariantCulture),
                    Channel = root["channel"].ToString(),
                    RawLicenseString = license,
                    Signature = Strings.Hash(license)
                };
                // The JSON key is "client", while the XML file uses "clientid".
                if (root["client"] != null)
                {
                    lic.ClientId = root["client"].ToString();
                }
                if (root["options"] != null)
                {
                    lic.Options = new List<LicenseOptions>();
                    foreach (JToken option in root["options"])
                    {
                        int optionValue;
                        // Options that are not integers are skipped one by one, unlike in
                        // ReadLicenseFromDisk, where one bad option rejects the license.
                        if (int.TryParse(option.ToString(), out optionValue))
                        {
                            try
                            {
                                lic.Options.Add((LicenseOptions)optionValue);
                            }
                            catch (Exception ex)
                            {
                                Logger.Exception(ex);
                            }
                        }
                    }
                }
                if (root["expirationdate"] != null)
                {
                    lic.ExpirationDate = DateTime.Parse(root["expirationdate"].ToString(), CultureInfo.InvariantCulture);
                }
                int licType = Serial.GetLicenseType(lic.Serial);
                // A serial that gives type 0 is reported as InvalidSerial even when the server
                // answered OK.
                if (licType == 0)
                {
                    status = LicenseErrorCodes.InvalidSerial;
                    return null;
                }
                lic.Type = (LicenseType)licType;
                return lic;
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
                // Any other parsing failure, such as a missing key or a bad date, is reported as
                // UnknownError.
                status = LicenseErrorCodes.UnknownError;
                return null;
            }
        }
    }
}
