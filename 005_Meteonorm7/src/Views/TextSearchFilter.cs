/*
 * Filters a collection view by the text typed into a box: rows whose ToString contains the text,
 * ignoring case, stay visible, and each text change refreshes the view.
 */
using System.Windows.Controls;
using System.ComponentModel;

namespace Meteonorm7.Views
{
	public class TextSearchFilter
	{
		public TextSearchFilter(ICollectionView filteredView, TextBox textBox)
		{
			string filterText = "";
			filteredView.Filter += delegate(object obj) {
				// use of delegate to make this inline
				if (string.IsNullOrEmpty(filterText) || filterText.Length <= 2) {
					return true;
				}
				string row = obj.ToString();
				if(string.IsNullOrEmpty(row))
					return true;
				return row.IndexOf(filterText, 0, System.StringComparison.InvariantCultureIgnoreCase) > -1;
			};
			textBox.TextChanged += delegate(System.Object sender, TextChangedEventArgs e) {
				filterText = textBox.Text;
				filteredView.Refresh();
			};
		}
	}
}
