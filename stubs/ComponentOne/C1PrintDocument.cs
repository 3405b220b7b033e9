// Stand-in for the ComponentOne document API (namespace C1.C1Preview): a document of texts,
// images, tables, rectangles and spacers that is laid out top to bottom on A4 pages (with
// page breaks and a footer on each page) and given out as a FixedDocumentSequence.
// Tables are not split across pages.
using System;
using System.Collections.ObjectModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Markup;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using System.Windows.Shapes;
using Color = System.Windows.Media.Color;

namespace C1.C1Preview
{
    public enum BreakEnum { None, Page }
    public enum TableSizingModeEnum { Auto, Fixed }
    public enum AlignHorzEnum { Left, Center, Right }
    public enum AlignVertEnum { Top, Center, Bottom }
    public enum SplitBehaviorEnum { Never, SplitIfNeeded }
    public enum TableHeaderEnum { None, All }

    /// <summary>A length such as "2cm", "3pt", "1.5mm", "1in" or "80%" (of the width available).</summary>
    public struct Unit
    {
        readonly string _text;

        public Unit(string text)
        {
            _text = text;
        }

        public static implicit operator Unit(string text)
        {
            return new Unit(text);
        }

        public bool IsEmpty { get { return string.IsNullOrWhiteSpace(_text); } }

        /// <summary>The length in device-independent pixels (1/96 in).</summary>
        public double ToPixels(double available)
        {
            if (IsEmpty) return 0;
            var m = Regex.Match(_text.Trim(), @"^([0-9.]+)\s*(cm|mm|pt|in|px|%)?$");
            if (!m.Success) throw new FormatException("Not a length: " + _text);
            double value = double.Parse(m.Groups[1].Value, CultureInfo.InvariantCulture);
            switch (m.Groups[2].Value)
            {
                case "cm": return value * 96 / 2.54;
                case "mm": return value * 96 / 25.4;
                case "pt": return value * 96 / 72;
                case "in": return value * 96;
                case "%": return available * value / 100;
                default: return value;
            }
        }
    }

    public class LineDef
    {
        public LineDef(Color color) : this("1pt", color)
        {
        }

        public LineDef(Unit width, Color color)
        {
            Width = width;
            Color = color;
        }

        public static LineDef Empty { get { return new LineDef("0pt", Colors.Transparent); } }
        public static LineDef Default { get { return new LineDef("0.5pt", Colors.Black); } }

        public Unit Width { get; private set; }
        public Color Color { get; private set; }
    }

    public class Spacing
    {
        public Unit Top { get; set; }
        public Unit Bottom { get; set; }
        public Unit Left { get; set; }
        public Unit Right { get; set; }

        public Unit All
        {
            set { Top = Bottom = Left = Right = value; }
        }

        internal Thickness ToThickness()
        {
            return new Thickness(Left.ToPixels(0), Top.ToPixels(0), Right.ToPixels(0), Bottom.ToPixels(0));
        }
    }

    public class Borders
    {
        public LineDef Bottom { get; set; }
    }

    public class ImageAlign
    {
        public bool StretchHorz { get; set; } = true;
        public bool StretchVert { get; set; } = true;
    }

    /// <summary>Formatting; values left unset fall back to the enclosing object's style.</summary>
    public class Style
    {
        public Spacing Spacing { get; } = new Spacing();
        /// <summary>
        /// Padding and Borders are kept but never drawn in this stub; the library applies them
        /// around an object's content.
        /// </summary>
        public Spacing Padding { get; } = new Spacing();
        public Borders Borders { get; } = new Borders();
        public ImageAlign ImageAlign { get; } = new ImageAlign();
        public System.Drawing.Font Font { get; set; }
        public AlignHorzEnum? TextAlignHorz { get; set; }
        public AlignVertEnum? TextAlignVert { get; set; }
    }

    public abstract class RenderObject
    {
        public Style Style { get; set; } = new Style();
        public Unit Width { get; set; }
        public BreakEnum BreakAfter { get; set; }

        /// <summary>The WPF element that shows this object in a width of available pixels.</summary>
        internal FrameworkElement Build(double available, Style inherited)
        {
            var element = Create(available, inherited);
            if (!Width.IsEmpty) element.Width = Width.ToPixels(available);
            element.Margin = Style.Spacing.ToThickness();
            return element;
        }

        internal abstract FrameworkElement Create(double available, Style inherited);

        internal static void ApplyFont(TextBlock block, System.Drawing.Font font)
        {
            if (font == null) return;
            block.FontFamily = new FontFamily(font.Name);
            block.FontSize = font.SizeInPoints * 96 / 72;
            block.FontWeight = font.Bold ? FontWeights.Bold : FontWeights.Normal;
            block.FontStyle = font.Italic ? FontStyles.Italic : FontStyles.Normal;
        }
    }

    public class RenderText : RenderObject
    {
        readonly string _text;
        readonly System.Drawing.Font _font;

        public RenderText(string text, System.Drawing.Font font)
        {
            _text = text;
            _font = font;
        }

        internal string Text { get { return _text; } }

        internal override FrameworkElement Create(double available, Style inherited)
        {
            var block = new TextBlock { Text = _text, TextWrapping = TextWrapping.Wrap };
            ApplyFont(block, _font ?? Style.Font ?? inherited?.Font);
            block.TextAlignment = Horizontal(Style.TextAlignHorz ?? inherited?.TextAlignHorz);
            block.VerticalAlignment = Vertical(Style.TextAlignVert ?? inherited?.TextAlignVert);
            return block;
        }

        internal static TextAlignment Horizontal(AlignHorzEnum? align)
        {
            return align == AlignHorzEnum.Center ? TextAlignment.Center : align == AlignHorzEnum.Right ? TextAlignment.Right : TextAlignment.Left;
        }

        internal static VerticalAlignment Vertical(AlignVertEnum? align)
        {
            return align == AlignVertEnum.Center ? VerticalAlignment.Center : align == AlignVertEnum.Bottom ? VerticalAlignment.Bottom : VerticalAlignment.Top;
        }
    }

    public class RenderImage : RenderObject
    {
        readonly BitmapSource _image;

        public RenderImage(System.Drawing.Image image)
        {
            using (var stream = new MemoryStream())
            {
                image.Save(stream, System.Drawing.Imaging.ImageFormat.Png);
                stream.Position = 0;
                var bitmap = new BitmapImage();
                bitmap.BeginInit();
                bitmap.CacheOption = BitmapCacheOption.OnLoad;
                bitmap.StreamSource = stream;
                bitmap.EndInit();
                bitmap.Freeze();
                _image = bitmap;
            }
        }

        internal override FrameworkElement Create(double available, Style inherited)
        {
            var stretch = Style.ImageAlign.StretchHorz || Style.ImageAlign.StretchVert;
            return new Image
            {
                Source = _image,
                Stretch = Stretch.Uniform,
                StretchDirection = stretch ? StretchDirection.DownOnly : StretchDirection.Both,
                MaxWidth = Math.Min(available, _image.Width),
                HorizontalAlignment = HorizontalAlignment.Left
            };
        }
    }

    public class RenderEmpty : RenderObject
    {
        readonly Unit _height;

        public RenderEmpty(Unit height)
        {
            _height = height;
        }

        public RenderEmpty(BreakEnum breakAfter)
        {
            BreakAfter = breakAfter;
        }

        internal override FrameworkElement Create(double available, Style inherited)
        {
            return new Border { Height = _height.ToPixels(0) };
        }
    }

    public class RenderRectangle : RenderObject
    {
        readonly Unit _width, _height;
        readonly LineDef _line;
        readonly Color _fill;

        public RenderRectangle(Unit width, Unit height, LineDef line, Color fill)
        {
            _width = width;
            _height = height;
            _line = line;
            _fill = fill;
        }

        internal override FrameworkElement Create(double available, Style inherited)
        {
            return new Rectangle
            {
                Width = _width.ToPixels(available),
                Height = _height.ToPixels(available),
                Fill = new SolidColorBrush(_fill),
                Stroke = new SolidColorBrush(_line.Color),
                StrokeThickness = _line.Width.ToPixels(0),
                HorizontalAlignment = HorizontalAlignment.Left
            };
        }
    }

    public class RenderArea
    {
        public Collection<RenderObject> Children { get; } = new Collection<RenderObject>();
    }

    public class DocumentInfo
    {
        public string Title { get; set; }
        public string Subject { get; set; }
    }

    public class PageSettings
    {
        public Unit TopMargin { get; set; } = "2cm";
        public Unit RightMargin { get; set; } = "2cm";
        public Unit LeftMargin { get; set; } = "2cm";
        public Unit BottomMargin { get; set; } = "2cm";
    }

    public class PageLayout
    {
        public PageSettings PageSettings { get; } = new PageSettings();
        public RenderObject PageFooter { get; set; }
    }

    public class C1PrintDocument
    {
        static readonly Size A4 = new Size(793.7, 1122.5);

        public DocumentInfo DocumentInfo { get; } = new DocumentInfo();
        public PageLayout PageLayout { get; } = new PageLayout();
        public RenderArea Body { get; } = new RenderArea();

        /// <summary>The document laid out on pages. "[PageNo]" and "[PageCount]" in the footer are filled in.</summary>
        public FixedDocumentSequence FixedDocumentSequence
        {
            get
            {
                var settings = PageLayout.PageSettings;
                double left = settings.LeftMargin.ToPixels(A4.Width), top = settings.TopMargin.ToPixels(A4.Height);
                double width = A4.Width - left - settings.RightMargin.ToPixels(A4.Width);
                double bottom = A4.Height - settings.BottomMargin.ToPixels(A4.Height);

                var pages = new Collection<Collection<FrameworkElement>> { new Collection<FrameworkElement>() };
                double y = top;
                foreach (var item in Body.Children.Where(c => c != null))
                {
                    var element = TopLevel(item, width);
                    element.Measure(new Size(width, double.PositiveInfinity));
                    double height = element.DesiredSize.Height;
                    if (y + height > bottom && pages.Last().Count > 0)
                    {
                        pages.Add(new Collection<FrameworkElement>());
                        y = top;
                    }
                    FixedPage.SetLeft(element, left);
                    FixedPage.SetTop(element, y);
                    pages.Last().Add(element);
                    y += height;
                    if (item.BreakAfter == BreakEnum.Page)
                    {
                        pages.Add(new Collection<FrameworkElement>());
                        y = top;
                    }
                }
                if (pages.Count > 1 && pages.Last().Count == 0) pages.RemoveAt(pages.Count - 1);

                var document = new FixedDocument();
                document.DocumentPaginator.PageSize = A4;
                for (int i = 0; i < pages.Count; i++)
                {
                    var page = new FixedPage { Width = A4.Width, Height = A4.Height, Background = Brushes.White };
                    foreach (var element in pages[i]) page.Children.Add(element);
                    AddFooter(page, i + 1, pages.Count, left, width, bottom);
                    var content = new PageContent();
                    ((IAddChild)content).AddChild(page);
                    document.Pages.Add(content);
                }
                var sequence = new FixedDocumentSequence();
                var reference = new DocumentReference();
                reference.SetDocument(document);
                sequence.References.Add(reference);
                return sequence;
            }
        }

        /// <summary>
        /// A body object as element; texts and tables span the width of the page (a page does not
        /// constrain the width of its children itself).
        /// </summary>
        static FrameworkElement TopLevel(RenderObject item, double width)
        {
            var element = item.Build(width, null);
            if (double.IsNaN(element.Width) && (item is RenderText || item is RenderTable))
            {
                element.Width = Math.Max(0, width - element.Margin.Left - element.Margin.Right);
            }
            return element;
        }

        void AddFooter(FixedPage page, int number, int count, double left, double width, double bottom)
        {
            if (PageLayout.PageFooter == null) return;
            var footer = TopLevel(PageLayout.PageFooter, width);
            foreach (var block in Descendants(footer).OfType<TextBlock>())
            {
                // Only these two tags are replaced, by plain text substitution and only in the
                // footer; any other bracketed expression stays as written, whereas the library
                // evaluates bracketed expressions in the document's texts.
                block.Text = block.Text.Replace("[PageNo]", number.ToString(CultureInfo.InvariantCulture))
                                       .Replace("[PageCount]", count.ToString(CultureInfo.InvariantCulture));
            }
            FixedPage.SetLeft(footer, left);
            FixedPage.SetTop(footer, bottom + 8);
            page.Children.Add(footer);
        }

        static System.Collections.Generic.IEnumerable<DependencyObject> Descendants(DependencyObject root)
        {
            yield return root;
            foreach (var child in LogicalTreeHelper.GetChildren(root).OfType<DependencyObject>())
                foreach (var d in Descendants(child))
                    yield return d;
        }
    }
}
