/*
 * Starts the desktop application and reports its crashes. At startup it migrates and fills in user
 * settings, prepares the user directories and exception log, and reads the "/beta" flag into
 * Properties["BetaChannel"]. It then picks the interface language, offers an update, checks the
 * license (showing welcome and registration dialogs if needed) and builds the shared State. Only
 * after those steps does it show MainWindow. The crash handler logs an unhandled exception, offers
 * a mail or an anonymous report to the beta or regular endpoint depending on that flag, and then
 * shuts the application down. OnExit saves State whenever startup got far enough to create it.
 */
using System;
using System.Collections.Specialized;
using System.Globalization;
using System.Net;
using System.Threading;
using System.Windows;
using System.Windows.Markup;
using C1.WPF;
using SelratorGUI.Translation;
using Meteonorm7.Models;
using Meteonorm7.Helpers.Misc;
using Meteonorm7.Properties;
using Meteonorm7.Windows;
using System.Diagnostics;
using WPFCustomMessageBox;
using System.Windows.Threading;
using Newtonsoft.Json;
using System.Runtime.InteropServices;

namespace Meteonorm7
{
    /// <summary>
    /// Interaction logic for App.xaml
    /// </summary>
    public partial class App : Application
    {
        /// <summary>
        /// Shared application state, created near the end of OnStartup and saved in OnExit; it
        /// stays null if startup ends early for an update.
        /// </summary>
        public State State;

        /// <summary>
        /// Created during startup; later code reads CurrentLicense and the location limit from it.
        /// </summary>
        public LicenseManager LicenseManager;

        /// <summary>
        /// Anonymous crash reports are posted here unless the beta channel flag is set.
        /// </summary>
        protected const string BugreportURL = "https://secure.bugreports.example/api_v1/bugreport/report";
        protected const string BugreportURLBeta = "https://secure-test.bugreports.example/api_v1/bugreport/report";

        protected const string BugreportEmail = "support@bugreports.example";

        static App()
        {
            // WPF elements default to en-US for number and date formatting in bindings; overriding
            // the Language metadata once, in the static constructor, makes every element format
            // with the user's current culture instead.
            FrameworkElement.LanguageProperty.OverrideMetadata(typeof(FrameworkElement), new FrameworkPropertyMetadata(XmlLanguage.GetLanguage(CultureInfo.CurrentCulture.IetfLanguageTag)));
        }

        protected override void OnStartup(StartupEventArgs e)
        {
            base.OnStartup(e);

            // prevents application shutdown when a new window opened
            // this property has to be set before(!) the initializecomponents is call in
            // MainWindow.xaml.cs
            Current.ShutdownMode = ShutdownMode.OnExplicitShutdown;


            // Registered before any settings, file or dialog work, so failures in the rest of
            // startup also reach the crash dialog.
            AppDomain.CurrentDomain.UnhandledException += CurrentDomain_UnhandledException;
            // This handles the settings upgrade issue of ClickOnce applications (when an upgrade moves the settings to a new folder).
            // http://connect.microsoft.com/VisualStudio/feedback/details/557930/clickonce-new-version-reset-settings
            if (Settings.Default.SettingsUpgrade)
            {
                // Copies values from the previous version's settings into the current ones;
                // SettingsUpgrade is then cleared and saved so the copy runs only once per new
                // version.
                Settings.Default.Upgrade();
                Settings.Default.SettingsUpgrade = false;
                Settings.Default.Save();
            }

            // The user directory must exist before the trace listener below opens the exceptions
            // log inside it.
            Directories.CreateUserDirectory();

            Trace.Listeners.Add(new TextWriterTraceListener(Directories.ExceptionsLog));
            Logger.Information(string.Format("Meteonorm {0} launch ({1}, {2}bit, {3}, Proxy: {4} [{5}:{6}])", 
                UpdateManager.GetApplicationVersion(), 
                Environment.OSVersion, 
                Environment.Is64BitOperatingSystem ? 64 : 32, 
                CultureInfo.CurrentCulture.Name,
                Settings.Default.proxyEnabled ? "yes" : "no",
                Settings.Default.proxyServer,
                Settings.Default.proxyPort
            ));
            //Create beta channel
            Properties.Add("BetaChannel", false);
            // Arguments are compared case-insensitively, so "/BETA" also turns on the beta
            // channel; other arguments are ignored.
            foreach (string s in e.Args)
            {
                var arg = s.ToLowerInvariant();
                if (arg == "/beta")
                {
                    Properties["BetaChannel"] = true;
                    Logger.Information("Beta channel engaged.");
                }
            }
            
            // load valid translation once
            var translationManager = TranslationManager.Instance;
            if (Settings.Default.currentLanguage.Equals(""))
            {
                // An empty setting takes the two-letter code of the thread culture, for example
                // "de" for German (Switzerland).
                Settings.Default.currentLanguage = Thread.CurrentThread.CurrentCulture.TwoLetterISOLanguageName;
            }
            var culture = new CultureInfo(Settings.Default.currentLanguage);
            // A stored or detected language with no translation falls back to English, so a
            // Japanese system with no Japanese translation gets "en".
            translationManager.CurrentLanguage = translationManager.Languages.Contains(culture) ? culture : new CultureInfo("en");
            // /load valid translation once

            if (Settings.Default.defaultOutputDirectory == "")
            {
                // An unset output directory defaults to the user's Documents folder and is saved
                // at once.
                Settings.Default.defaultOutputDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
                Settings.Default.Save();
            }

            // if there is an existing settings file that needs to be updated
            var firstLaunch = Settings.Default.firstLaunch;
            // An unset DateTime is DateTime.MinValue, whose year is 1, so this records the first
            // launch time only once.
            if (firstLaunch.Year == 1)
            {
                Settings.Default.firstLaunch = DateTime.Now;
                Settings.Default.Save();
            }

            Directories.PrepareUserAndCommenDataDirectory();

            // auto update

            var updateManager = new UpdateManager();

            UpdateInfo updateInfo;
            // If the user accepts the update dialog, the downloaded installer is opened and the
            // application shuts down before the license check or any window is created.
            if (updateManager.CheckForUpdate(out updateInfo))
            {
                Logger.Information(string.Format("Update available: {0}", updateInfo.Version));
                var updateAvailableDialog = new UpdateAvailableDialog(updateInfo);
                updateAvailableDialog.ShowDialog();
                if (updateAvailableDialog.DialogResult == true)
                {
                    Files.OpenFileInExternalApplication(updateAvailableDialog.DownloadedFile);

                    Current.Shutdown();
                    return;
                }
            }

            // InfoUrl is checked whether or not an update was offered. The page opens if the user
            // enabled it or the firstLaunchOf73 flag is still set, and that flag is then cleared
            // so it triggers only once.
            if (updateInfo.InfoUrl != null)
            {
                if (Settings.Default.openInfoUrl || Settings.Default.firstLaunchOf73)
                {
                    Files.OpenFileInExternalApplication(updateInfo.InfoUrl);
                }
                Settings.Default.firstLaunchOf73 = false;
                Settings.Default.Save();
            }
            // /auto update



            LicenseManager = new LicenseManager();
            LicenseErrorCodes licenseErrorCode;
            // An invalid license leads to the welcome dialog, and if that is accepted, to
            // registration. Cancelling either one leaves the license unchanged and startup
            // continues.
            if (!LicenseManager.LicenseIsValid(out licenseErrorCode))
            {
                if (licenseErrorCode == LicenseErrorCodes.LicenseExpired)
                {
                    CustomMessageBox.Show(StringTranslateExtension.Translate("Your tutorial license has expired."),
                        StringTranslateExtension.Translate("License expired"), MessageBoxButton.OK, MessageBoxImage.Hand);
                }
                
                var welcomeDialog = new Welcome();
                welcomeDialog.ShowDialog();
                
                if (welcomeDialog.DialogResult == true)
                {                    
                    Logger.Information("Attempting registration.");

                    var registrationDialog = new RegistrationDialog();
                    registrationDialog.ShowDialog();

                    if (registrationDialog.DialogResult == true)
                    {
                        // The new license is saved before the thank-you dialog, which reads
                        // CurrentLicense from the manager.
                        LicenseManager.SaveLicense(registrationDialog.NewLicense);
                        Logger.Information("Registration successfull.");

                        var thx = new ThankYou(LicenseManager.CurrentLicense);
                        thx.ShowDialog();
                    }
                }
            }

            // Covers both a missing license and a demo license, including the case where
            // registration above was cancelled or failed.
            if (LicenseManager.CurrentLicense == null || LicenseManager.CurrentLicense.Type == LicenseType.Demo)
            {
                CustomMessageBox.Show(StringTranslateExtension.Translate("Meteonorm 7 currently runs in demo mode, you will be unable to save output, except for the five preselected favorite locations."),
                    StringTranslateExtension.Translate("Demo mode"), MessageBoxButton.OK, MessageBoxImage.Asterisk);
            }

            // Built after license handling so the location limit reflects a license registered
            // just above.
            State = new State { MaximumNumberOfSelectedLocations = LicenseManager.GetMaximumNumberOfLocationsFromOption() };

            var mainWindow = new MainWindow();
            // Until this point the shutdown mode was explicit, so closing the startup dialogs did
            // not end the application; from here on, closing the main window does.
            Current.ShutdownMode = ShutdownMode.OnMainWindowClose;
            Current.MainWindow = mainWindow;
            mainWindow.Show();

        }


        private void CurrentDomain_UnhandledException(object sender, UnhandledExceptionEventArgs e)
        {
            // Reaching the delegate and thread information that the dialog text uses.
            var exception = (Exception)e.ExceptionObject;

            var bugMessage = exception.Message;
            // ToString includes the type, message, stack trace and inner exceptions; it goes into
            // both the mail body and the anonymous report.
            var stacktrace = exception.ToString();
            if (exception.InnerException != null)
            {
                bugMessage += " - " + exception.InnerException.Message;
            }

            Logger.Exception(exception);


            try
            {
                // The three buttons map to Yes for sending mail, No for the anonymous report, and
                // Cancel for closing the application. Cancel falls through the switch to the
                // shutdown in finally.
                var result = CustomMessageBox.ShowYesNoCancel("A problem has occured: " + bugMessage +
                    Environment.NewLine + Environment.NewLine +
                    "We're sorry about that. Contact us at support@bugreports.example if the problem persists." + Environment.NewLine + Environment.NewLine +
                    "Please attach the file 'exceptions.log' to your message. You can find it by going to the 'Help' menu and choosing 'Show error log'.",
                    "Meteonorm 7 - Problem",
                    "Send _mail", "Send anonymous _report", "_Close application", MessageBoxImage.Hand);

                switch (result)
                {
                    case MessageBoxResult.Yes:
                        // The mail body is escaped so that line breaks and spaces survive inside
                        // the mailto link; the user still has to send the message from their mail
                        // program.
                        Files.OpenFileInExternalApplication("mailto:" + BugreportEmail + "?subject=Meteonorm%207%20problem&body=" + Uri.EscapeUriString(
                            String.Format("Hello,\n\nI've encountered the following problem in Meteonorm {0} ({1}, {2}, {3}):\n\n\nPLEASE DESCRIBE HERE HOW THE PROBLEM OCCURED!\n\n\n{4}\n\n{5}\n\n",
                                UpdateManager.GetApplicationVersion(), Environment.OSVersion, Environment.Is64BitOperatingSystem ? 64 : 32, CultureInfo.CurrentCulture.Name, bugMessage, stacktrace)));
                        break;

                    case MessageBoxResult.No:
                        using (var client = new WebClient())
                        {
                            var values = new NameValueCollection
                            {
                                {"message", bugMessage},
                                {"version", UpdateManager.GetApplicationVersion().ToString()},
                                {"os", Environment.OSVersion.ToString()},
                                {"bits", Environment.Is64BitOperatingSystem ? "64" : "32"}, 
                                {"culture", CultureInfo.CurrentCulture.Name},
                                {"stacktrace", stacktrace}
                            };
                            // The flag set from the "/beta" argument routes reports to the test
                            // endpoint.
                            var reportUrl = (bool)Properties["BetaChannel"] ? BugreportURLBeta : BugreportURL;
                            // Posts the values as form fields and blocks until the upload finishes
                            // or throws.
                            client.UploadValues(new Uri(reportUrl), values);
                        }
                        break;
                }
            }
            finally
            {
                // Runs even if the dialog, mail link or upload throws, so the application always
                // ends after an unhandled exception.
                Application.Current.Shutdown();
            }
        }

        protected override void OnExit(ExitEventArgs e)
        {
            // save the application state when the application is ended graceful
            if (State != null)
            {
                // State is null when startup returned early for an update, so saving is skipped in
                // that case.
                State.SaveStateToDisk();
            }
            base.OnExit(e);
        }

        private void Application_DispatcherUnhandledException(object sender, DispatcherUnhandledExceptionEventArgs e)
        {
            // NDP45 throws this when running with NDP40 (hard-coded path is missing, this path not used for NDP45)
            // see http://stackoverflow.com/questions/17559646/visual-studio-catches-error-0x80090016-even-though-exception-is-handled
            COMException comExc = e.Exception as COMException;
            // Only a COMException with this exact error code is marked handled and suppressed.
            // Every other exception stays unhandled and continues to normal crash handling.
            if (comExc != null && comExc.ErrorCode == -2147221040)
            {
                e.Handled = true;
            }
        }
    }
}
