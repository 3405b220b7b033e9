/*
 * Shows the Windows Forms folder picker from WPF code and reports the chosen folder. The modal
 * variant passes the window of the given WPF visual as the owner.
 */
using System.Windows.Forms;
using System.Windows.Media;

namespace Meteonorm7.Helpers.Misc
{
    public static class Chooser
    {
        public static bool ChooseDirectory(string description, string initialDirectory, out string newDirectory)
        {
            FolderBrowserDialog dialog = new FolderBrowserDialog
            {
                SelectedPath = initialDirectory,
                Description = description
            };

            DialogResult result = dialog.ShowDialog();
            // SelectedPath is handed out even when the dialog is cancelled; only the return value
            // shows whether the user confirmed.
            newDirectory = dialog.SelectedPath;

            return result == DialogResult.OK;
        }

        public static bool ChooseDirectoryModal(string description, string initialDirectory, out string newDirectory, Visual visual)
        {
            FolderBrowserDialog dialog = new FolderBrowserDialog
            {
                SelectedPath = initialDirectory,
                Description = description
            };

            DialogResult result = dialog.ShowDialog(WinFormsInterop.GetIWin32Window(visual));
            newDirectory = dialog.SelectedPath;

            return result == DialogResult.OK;
        }
    }
}
