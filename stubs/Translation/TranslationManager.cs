// Stand-in for the maker's translation libraries (namespaces SelratorGUI.Translation and
// MeteotestGUI.Translation): looks labels up in a table and returns the label itself where
// the table has no entry. The table (English.txt, embedded) holds the English texts of the
// labels that parts 001 and 003 translate, so English is the one language it offers.
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using System.IO;

namespace SelratorGUI.Translation
{
    public class TranslationManager
    {
        public static TranslationManager Instance { get; } = new TranslationManager();

        readonly Dictionary<string, string> table = Load();

        /// <summary>Reads the embedded table: one label, a tab and its text per line.</summary>
        static Dictionary<string, string> Load()
        {
            var table = new Dictionary<string, string>();
            using (var reader = new StreamReader(typeof(TranslationManager).Assembly.GetManifestResourceStream("English.txt")))
            {
                string line;
                while ((line = reader.ReadLine()) != null)
                {
                    var tab = line.IndexOf('\t');
                    if (tab > 0 && !line.StartsWith("#"))
                        table[line.Substring(0, tab)] = line.Substring(tab + 1);
                }
            }
            return table;
        }

        /// <summary>The languages that have a table.</summary>
        public ObservableCollection<CultureInfo> Languages { get; } = new ObservableCollection<CultureInfo> { new CultureInfo("en") };

        public CultureInfo CurrentLanguage { get; set; } = new CultureInfo("en");

        public string TranslateFromVbLabel(string label)
        {
            return Translate(label);
        }

        public string Translate(string label)
        {
            return label != null && table.TryGetValue(label, out var text) ? text : label;
        }
    }

    /// <summary>Translation of a text, called as a plain static method.</summary>
    public static class StringTranslateExtension
    {
        public static string Translate(string text)
        {
            return TranslationManager.Instance.Translate(text);
        }
    }

    public static class TranslateStringExtensions
    {
        public static string Translate(this string text)
        {
            return TranslationManager.Instance.Translate(text);
        }
    }
}

namespace MeteotestGUI.Translation
{
    public static class TranslateExtensions
    {
        public static string Translate(this string text)
        {
            return SelratorGUI.Translation.TranslationManager.Instance.Translate(text);
        }
    }
}
