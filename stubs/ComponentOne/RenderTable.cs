// Stand-in for the ComponentOne document API (namespace C1.C1Preview): the table. Cells take
// their font, alignment, padding and bottom border from the cell, its row, its column and
// the table, in that order.
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace C1.C1Preview
{
    public class TableCell
    {
        public string Text { get; set; }
        public RenderObject RenderObject { get; set; }
        public Style Style { get; } = new Style();
    }

    public class TableCells
    {
        readonly TableCell[,] _cells;

        internal TableCells(int rows, int cols)
        {
            _cells = new TableCell[rows, cols];
            for (int r = 0; r < rows; r++)
                for (int c = 0; c < cols; c++)
                    _cells[r, c] = new TableCell();
        }

        /// <summary>
        /// An index outside the size given to the constructor throws here, unlike C1, where
        /// reaching past the last row or column grows the table.
        /// </summary>
        public TableCell this[int row, int col] { get { return _cells[row, col]; } }
    }

    public class TableVector
    {
        public Unit Width { get; set; }
        public Style Style { get; } = new Style();
        public Style CellStyle { get; } = new Style();
    }

    public class TableVectorCollection
    {
        readonly TableVector[] _vectors;

        internal TableVectorCollection(int count)
        {
            _vectors = Enumerable.Range(0, count).Select(i => new TableVector()).ToArray();
        }

        public TableVector this[int index] { get { return _vectors[index]; } }

        internal int Count { get { return _vectors.Length; } }
    }

    public class TableVectorGroup
    {
        public TableHeaderEnum Header { get; set; }
    }

    public class TableVectorGroups
    {
        readonly Dictionary<int, TableVectorGroup> _groups = new Dictionary<int, TableVectorGroup>();

        /// <summary>The group of count vectors from start on.</summary>
        public TableVectorGroup this[int start, int count]
        {
            get
            {
                int key = start * 10000 + count;
                TableVectorGroup group;
                if (!_groups.TryGetValue(key, out group)) _groups[key] = group = new TableVectorGroup();
                return group;
            }
        }
    }

    public class RenderTable : RenderObject
    {
        public RenderTable(int rows, int cols)
        {
            Cells = new TableCells(rows, cols);
            Rows = new TableVectorCollection(rows);
            Cols = new TableVectorCollection(cols);
        }

        public TableCells Cells { get; private set; }
        public TableVectorCollection Rows { get; private set; }
        public TableVectorCollection Cols { get; private set; }
        /// <summary>
        /// Create never reads these groups, so a Header setting repeats nothing, unlike C1, which
        /// repeats a group marked as a page header at the top of each page.
        /// </summary>
        public TableVectorGroups RowGroups { get; } = new TableVectorGroups();
        public Style CellStyle { get; } = new Style();
        public TableSizingModeEnum ColumnSizingMode { get; set; }
        /// <summary>
        /// Kept but never read, unlike C1, where it decides how a table wider than the page is
        /// split.
        /// </summary>
        public SplitBehaviorEnum SplitHorzBehavior { get; set; }

        static Unit First(IEnumerable<Unit> units)
        {
            return units.FirstOrDefault(u => !u.IsEmpty);
        }

        internal override FrameworkElement Create(double available, Style inherited)
        {
            double width = Width.IsEmpty ? available : Width.ToPixels(available);
            var grid = new Grid();
            for (int c = 0; c < Cols.Count; c++)
            {
                var column = Cols[c];
                grid.ColumnDefinitions.Add(new ColumnDefinition
                {
                    Width = !column.Width.IsEmpty ? new GridLength(column.Width.ToPixels(width))
                          : ColumnSizingMode == TableSizingModeEnum.Auto ? GridLength.Auto : new GridLength(1, GridUnitType.Star)
                });
            }
            for (int r = 0; r < Rows.Count; r++)
            {
                grid.RowDefinitions.Add(new RowDefinition { Height = GridLength.Auto });
                for (int c = 0; c < Cols.Count; c++)
                {
                    var element = CreateCell(r, c, width, inherited);
                    Grid.SetRow(element, r);
                    Grid.SetColumn(element, c);
                    grid.Children.Add(element);
                }
            }
            return grid;
        }

        FrameworkElement CreateCell(int r, int c, double width, Style inherited)
        {
            var cell = Cells[r, c];
            // cell, row, column, table (cell style before the table's own), outer object
            var styles = new[] { cell.Style, Rows[r].CellStyle, Rows[r].Style, Cols[c].CellStyle, Cols[c].Style, CellStyle, Style, inherited }.Where(s => s != null).ToList();
            var effective = new Style
            {
                Font = styles.Select(s => s.Font).FirstOrDefault(f => f != null),
                TextAlignHorz = styles.Select(s => s.TextAlignHorz).FirstOrDefault(a => a != null),
                TextAlignVert = styles.Select(s => s.TextAlignVert).FirstOrDefault(a => a != null)
            };
            // Only the bottom border is drawn, unlike C1, which draws every side set in Borders.
            var border = styles.Select(s => s.Borders.Bottom).FirstOrDefault(b => b != null);

            FrameworkElement content;
            if (cell.RenderObject != null)
            {
                content = cell.RenderObject.Build(width, effective);
            }
            else
            {
                var block = new TextBlock { Text = cell.Text ?? string.Empty, TextWrapping = TextWrapping.Wrap };
                ApplyFont(block, effective.Font);
                block.TextAlignment = RenderText.Horizontal(effective.TextAlignHorz);
                content = block;
            }
            content.VerticalAlignment = RenderText.Vertical(effective.TextAlignVert);

            return new Border
            {
                Child = content,
                Padding = new Thickness(
                    First(styles.Select(s => s.Padding.Left)).ToPixels(0), First(styles.Select(s => s.Padding.Top)).ToPixels(0),
                    First(styles.Select(s => s.Padding.Right)).ToPixels(0), First(styles.Select(s => s.Padding.Bottom)).ToPixels(0)),
                Margin = new Thickness(0, 0, 0, First(styles.Select(s => s.Spacing.Bottom)).ToPixels(0)),
                BorderBrush = border == null ? null : new SolidColorBrush(border.Color),
                BorderThickness = new Thickness(0, 0, 0, border == null ? 0 : border.Width.ToPixels(0))
            };
        }
    }
}
