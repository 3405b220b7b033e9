/*
 * Sends register and revoke requests for a licence to a web endpoint and keeps the parsed answer.
 * Both calls build a query-string URL and start an asynchronous download. The
 * DownloadStringCompleted handler then sets License and LicenseStatus before raising
 * ServiceCallCompleted, so subscribers can read those properties when the event fires.
 */
using System.Net;
using Meteonorm7.Helpers;
using Meteonorm7.Helpers.Misc;
using System.Windows;
using System;
using Meteonorm7.Models.Importers;
using System.ComponentModel;
using System.Security.Cryptography;

namespace Meteonorm7.Models
{
    public class LicensingService : WebClient
    {
        public const string LicencingURL = "https://licensing.example/api_v1/licencing";
        public const string LicencingURLBeta = "https://licensing-test.example/api_v1/licencing";

        public License License { get; private set; }

        public LicenseErrorCodes LicenseStatus { get; private set; }

        public event EventHandler<AsyncCompletedEventArgs> ServiceCallCompleted;


        public LicensingService()
            : base()
        {
            // Uses the proxy from WebserviceLayer and wires the completion handler once for all
            // later requests.
            this.Proxy = WebserviceLayer.Proxy();
            DownloadStringCompleted += LicenseDownloadCompleted;
        }

        public void OnServiceCallCompleted(AsyncCompletedEventArgs e)
        {
            if (ServiceCallCompleted != null) ServiceCallCompleted(this, e);
        }

        public void Register(string preName, string name, string email, string serial)
        {
            // The BetaChannel application property selects the test endpoint.
            string url = (bool)Application.Current.Properties["BetaChannel"] ? LicencingURLBeta : LicencingURL;

            // The placeholders are out of order, and {6} is the VersionChannel setting. The serial
            // goes through Serial.CleanSerialString, while the PC id, names and email are
            // URL-escaped.
            String Path = String.Format("{0}?action=register&channel={6}&serial={1}&pcident={2}&name={3}&prename={4}&email={5}",
                url,
                Serial.CleanSerialString(serial),
                Uri.EscapeDataString(PC.ID()),
                Uri.EscapeDataString(name),
                Uri.EscapeDataString(preName),
                Uri.EscapeDataString(email), Meteonorm7.Properties.Settings.Default.VersionChannel);
            

            // As with any WebClient, only one asynchronous request can run on an instance at a
            // time.
            DownloadStringAsync(new Uri(Path));
        }

        public void Revoke(License license)
        {
            string url = (bool)Application.Current.Properties["BetaChannel"] ? LicencingURLBeta : LicencingURL;

            String Path = String.Format("{0}?action=revoke&channel={6}&serial={1}&pcident={2}&name={3}&prename={4}&email={5}",
                url,
                license.Serial,
                Uri.EscapeDataString(PC.ID()),
                Uri.EscapeDataString(license.Name),
                Uri.EscapeDataString(license.PreName),
                Uri.EscapeDataString(license.Email), Meteonorm7.Properties.Settings.Default.VersionChannel);

            DownloadStringAsync(new Uri(Path));

        }

        private void LicenseDownloadCompleted(object sender, DownloadStringCompletedEventArgs e)
        {
            // A transport error clears License and reports ServerError. Otherwise LicenseImporter
            // parses the JSON result and supplies the status code through its out parameter.
            if (e.Error != null)
            {
                License = null;
                LicenseStatus = LicenseErrorCodes.ServerError;
            }
            else
            {
                LicenseErrorCodes errorCode;

                License = LicenseImporter.ConvertJSONToLicense(e.Result, out errorCode);
                LicenseStatus = errorCode;
            }

            ServiceCallCompleted(sender, e);
        }
    }
}
