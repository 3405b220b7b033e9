/*
 * Collects the user's first and last name, email and serial and registers them with a
 * LicensingService, reporting the result. TextChanged keeps the Register button disabled until
 * every field passes its check. RegisterClick then shows the progress bar and starts the call. The
 * service reports through two events: DownloadProgressChanged drives the progress bar, and
 * ServiceCallCompleted runs RegistrationComplete. On success that handler stores the license in
 * NewLicense and closes the dialog with a true result, so callers should read NewLicense only
 * after a true result.
 */
using System;
using System.ComponentModel;
using System.Net;
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Media;
using Meteonorm7.Helpers.Misc;
using Meteonorm7.Models;
using SelratorGUI.Translation;
using WPFCustomMessageBox;

namespace Meteonorm7.Windows
{
    /// <summary>
    /// Interaktionslogik für RegistrationDialog.xaml
    /// </summary>
    public partial class RegistrationDialog
    {
        /// <summary>
        /// Stays null until RegistrationComplete sees an Ok status.
        /// </summary>
        public Models.License NewLicense;
        private readonly LicensingService _service;
        private readonly SolidColorBrush _red;

        public RegistrationDialog()
        {
            InitializeComponent();

            // Wires the service's progress and completion events to this dialog's handlers before
            // any registration can start.
            using (_service = new LicensingService())
            {
                _service.DownloadProgressChanged += RegistrationProgressed;
                _service.ServiceCallCompleted += RegistrationComplete;
            }

            // Keeps the indicator's initial fill from the XAML so TextChanged can switch back to
            // it when a serial becomes invalid.
            _red = (SolidColorBrush)SerialValidity.Fill;

            Title = String.Format("{0} V{1}", Title, UpdateManager.GetApplicationVersionStringShort());
        }

        private void RegisterClick(object sender, RoutedEventArgs e)
        {
            RegistrationProgress.Visibility = Visibility.Visible;
            // Disabled so a second request cannot start while one is running. RegistrationComplete
            // re-enables it on failure.
            RegisterButton.IsEnabled = false;

            try
            {
                _service.Register(PreName.Text, LastName.Text, Email.Text, Serial.Text);
            }
            catch (Exception ex)
            {
                // Only failures thrown while starting the call land here, so the dialog is put
                // back into its ready state at once.
                Logger.Exception(ex);
                RegistrationProgress.Visibility = Visibility.Hidden;
                RegisterButton.IsEnabled = true;
                CustomMessageBox.Show("Please make sure that you are online and try again. Please also verify your proxy settings whithin the application. If the problem persists, contact our support.".Translate(), "Registration failed".Translate(), MessageBoxButton.OK, MessageBoxImage.Hand);
            }
        }

        private void RegistrationComplete(object sender, AsyncCompletedEventArgs e)
        {
            RegistrationProgress.Visibility = Visibility.Hidden;
            string errorMessage;

            // Ok is the only case that returns. Any status not listed, including codes added
            // later, falls to the default generic message.
            switch (_service.LicenseStatus)
            {
                case LicenseErrorCodes.Ok:
                    NewLicense = _service.License;
                    // Setting DialogResult on a modal WPF window closes it, which is why the
                    // return follows immediately.
                    DialogResult = true;
                    return;
                default:
                    errorMessage = "An unknown error has occured. Make sure that you're currently connected to the Internet.".Translate();
                    break;
                case LicenseErrorCodes.InvalidSerial:
                    errorMessage = "Serial number invalid.".Translate();
                    break;
                case LicenseErrorCodes.InactiveSerial:
                    errorMessage = "Serial number inactive.".Translate();
                    break;
                case LicenseErrorCodes.AlreadyInUseSerial:
                    errorMessage = "Serial number already in use. Please revoke license on other computer first.".Translate();
                    break;
                case LicenseErrorCodes.LockedSerial:
                    errorMessage = "Serial number locked.".Translate();
                    break;
                case LicenseErrorCodes.LicenseExpired:
                    errorMessage = "Your tutorial license has expired.".Translate();
                    break;
            }

            Logger.Information("Licensing service returned message: " + errorMessage);
            // Joins the specific message and the generic advice with two line breaks, leaving a
            // blank line between them.
            CustomMessageBox.Show(string.Format("{0}{1}{1}{2}", errorMessage, Environment.NewLine, "Please check your input and try again. If the problem persists, contact our support.".Translate()), "Registration failed".Translate(), MessageBoxButton.OK, MessageBoxImage.Hand);
            RegisterButton.IsEnabled = true;
        }

        private void RegistrationProgressed(object sender, DownloadProgressChangedEventArgs e)
        {
            RegistrationProgress.Value = e.ProgressPercentage;
        }

        private void TextChanged(object sender, System.Windows.Controls.TextChangedEventArgs e)
        {
            var validSerial = Models.Serial.Valid(Serial.Text);
            // Only checks for at least one character on each side of an @. For example, "a@b"
            // passes while "@b" and "ab" fail.
            bool validEmail = Regex.IsMatch(Email.Text, ".+@.+");

            // The button is enabled only when both names are non-blank, the email matches and the
            // serial is valid.
            var allFields = !string.IsNullOrWhiteSpace(PreName.Text) && !string.IsNullOrWhiteSpace(LastName.Text) && validEmail && validSerial;
            SerialValidity.Fill = validSerial ? new SolidColorBrush(Colors.Green) : _red;
            RegisterButton.IsEnabled = allFields;
        }

        private void CancelClick(object sender, RoutedEventArgs e)
        {
            // The null-conditional guards against a service that was never assigned, then the
            // dialog closes with a false result.
            _service?.CancelAsync();
            DialogResult = false;
        }
    }
}
