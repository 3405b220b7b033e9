/*
 * Exposes the translation manager's languages as a view whose selection sets the current
 * translation language.
 */
using System.ComponentModel;
using System.Globalization;
using System.Windows.Data;
using SelratorGUI.Translation;

namespace Meteonorm7.Views
{
    public class MainWindowViewModel
    {
        public ICollectionView Languages { get; private set; }

        public MainWindowViewModel()
        {
            Languages = CollectionViewSource.GetDefaultView(TranslationManager.Instance.Languages);
            // CurrentItem is cast to CultureInfo, so the language list must hold CultureInfo
            // items.
            Languages.CurrentChanged += (s, e) => { TranslationManager.Instance.CurrentLanguage = (CultureInfo)Languages.CurrentItem; };
        }
    }
}
