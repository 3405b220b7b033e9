// Stand-in for the maker's translation library: looks labels up in a table and
// returns the label itself where the table has no entry.
using System.Collections.Generic;

namespace SelratorGUI.Translation
{
    public class TranslationManager
    {
        public static TranslationManager Instance { get; } = new TranslationManager();

        readonly Dictionary<string, string> table = new Dictionary<string, string>();

        public string TranslateFromVbLabel(string label)
        {
            return label != null && table.TryGetValue(label, out var text) ? text : label;
        }
    }
}
