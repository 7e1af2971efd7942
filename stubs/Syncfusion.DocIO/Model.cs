// Stand-in for Syncfusion DocIO (not to use): the Word document model the program fills (paragraphs,
// text ranges, bookmarks, pictures, tables), with find and bookmark navigation. Read and written by
// OpenXmlIO.cs through DocumentFormat.OpenXml.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

namespace Syncfusion.DocIO
{
    public enum FormatType { Automatic, Doc, Docx, Word2007, Word2010, Word2013, Rtf, Txt, Html }
}

namespace Syncfusion.DocIO.DLS
{
    public enum ParagraphItemType { TextRange, Picture, BookmarkStart, BookmarkEnd }

    public enum HorizontalAlignment { Left, Center, Right, Justify }

    public enum VerticalAlignment { Top, Middle, Bottom }

    public enum RowAlignment { Left, Center, Right }

    public enum TableRowHeightType { AtLeast, Exactly }

    public class Paddings
    {
        public float Left { get; set; }
        public float Top { get; set; }
        public float Right { get; set; }
        public float Bottom { get; set; }
        public float All { set { Left = Top = Right = Bottom = value; } }
    }

    public class Margins : Paddings
    {
    }

    public class Borders
    {
        public float LineWidth { get; set; }
        public Color Color { get; set; } = Color.Black;
    }

    public abstract class Entity
    {
        public WordDocument Document { get; internal set; }
    }

    public abstract class TextBodyItem : Entity
    {
        public WTextBody OwnerTextBody { get; internal set; }
    }

    public abstract class ParagraphItem : Entity
    {
        public WParagraph OwnerParagraph { get; internal set; }
    }

    public class CharacterFormat
    {
        public float FontSize { get; set; }
        public string FontName { get; set; }
    }

    public class WTextRange : ParagraphItem
    {
        public string Text { get; set; } = string.Empty;
        public CharacterFormat CharacterFormat { get; } = new CharacterFormat();
    }

    public class WPicture : ParagraphItem
    {
        public byte[] ImageBytes { get; private set; }
        public float Width { get; private set; }
        public float Height { get; private set; }
        public float WidthScale { get; set; } = 100f;
        public float HeightScale { get; set; } = 100f;

        public void LoadImage(Image image)
        {
            using (var stream = new MemoryStream())
            {
                image.Save(stream, System.Drawing.Imaging.ImageFormat.Png);
                ImageBytes = stream.ToArray();
            }
            Width = image.Width * 72f / image.HorizontalResolution;
            Height = image.Height * 72f / image.VerticalResolution;
        }
    }

    public class BookmarkStart : ParagraphItem
    {
        public BookmarkStart(string name) { Name = name; }
        public string Name { get; }
    }

    public class BookmarkEnd : ParagraphItem
    {
        public BookmarkEnd(string name) { Name = name; }
        public string Name { get; }
    }

    public class ParagraphFormat
    {
        public HorizontalAlignment HorizontalAlignment { get; set; }
    }

    public class WParagraph : TextBodyItem
    {
        internal readonly List<ParagraphItem> Items = new List<ParagraphItem>();

        public WParagraph(WordDocument document) { Document = document; }

        public ParagraphFormat ParagraphFormat { get; } = new ParagraphFormat();

        public IEnumerable<ParagraphItem> ChildEntities => Items.ToArray();

        public string Text => string.Concat(Items.OfType<WTextRange>().Select(t => t.Text));

        public WTextRange AppendText(string text)
        {
            var range = new WTextRange { Text = text ?? string.Empty };
            Insert(Items.Count, range);
            return range;
        }

        public BookmarkEnd AppendBookmarkEnd(string name)
        {
            var end = new BookmarkEnd(name);
            Insert(Items.Count, end);
            return end;
        }

        internal void Insert(int index, ParagraphItem item)
        {
            item.OwnerParagraph = this;
            item.Document = Document;
            Items.Insert(index, item);
        }
    }

    public class ParagraphCollection : IEnumerable<WParagraph>
    {
        private readonly WTextBody _body;

        internal ParagraphCollection(WTextBody body) { _body = body; }

        private List<WParagraph> List => _body.Items.OfType<WParagraph>().ToList();

        public int Count => List.Count;

        public WParagraph this[int index] => List[index];

        public int IndexOf(WParagraph paragraph) => List.IndexOf(paragraph);

        public void RemoveAt(int index) => _body.Items.Remove(List[index]);

        public IEnumerator<WParagraph> GetEnumerator() => List.GetEnumerator();

        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class WTextBody : Entity
    {
        internal readonly List<TextBodyItem> Items = new List<TextBodyItem>();

        public WTextBody(WordDocument document) { Document = document; }

        public ParagraphCollection Paragraphs => new ParagraphCollection(this);

        public IEnumerable<TextBodyItem> ChildEntities => Items.ToArray();

        public WParagraph AddParagraph()
        {
            var paragraph = new WParagraph(Document);
            Insert(Items.Count, paragraph);
            return paragraph;
        }

        internal void Insert(int index, TextBodyItem item)
        {
            item.OwnerTextBody = this;
            item.Document = Document;
            Items.Insert(index, item);
        }

        /// <summary>Every paragraph of the body, those in table cells included, in document order.</summary>
        internal IEnumerable<WParagraph> AllParagraphs()
        {
            foreach (var item in Items)
            {
                if (item is WParagraph paragraph)
                    yield return paragraph;
                else if (item is WTable table)
                    foreach (var row in table.Rows)
                        foreach (var cell in row.Cells)
                            foreach (var p in cell.AllParagraphs())
                                yield return p;
            }
        }
    }

    public class TableFormat
    {
        public bool IsAutoResized { get; set; } = true;
        public RowAlignment HorizontalAlignment { get; set; }
        public Paddings Paddings { get; } = new Paddings();
        public Borders Borders { get; } = new Borders();
        public bool IsBreakAcrossPages { get; set; } = true;
    }

    public class RowFormat
    {
        public Color BackColor { get; set; } = Color.Empty;
        public bool IsBreakAcrossPages { get; set; } = true;
    }

    public class CellFormat
    {
        public VerticalAlignment VerticalAlignment { get; set; }
        public Paddings Paddings { get; } = new Paddings();
        public Color BackColor { get; set; } = Color.Empty;
    }

    public class WTableCell : WTextBody
    {
        public WTableCell(WordDocument document) : base(document) { }

        public float Width { get; set; }
        public CellFormat CellFormat { get; } = new CellFormat();
    }

    public class WTableRow : Entity
    {
        internal readonly List<WTableCell> CellList = new List<WTableCell>();

        public bool IsHeader { get; set; }
        public float Height { get; set; }
        public TableRowHeightType HeightType { get; set; }
        public RowFormat RowFormat { get; } = new RowFormat();
        public IEnumerable<WTableCell> Cells => CellList.ToArray();

        public WTableCell AddCell()
        {
            var cell = new WTableCell(Document);
            CellList.Add(cell);
            return cell;
        }
    }

    public class WTable : TextBodyItem
    {
        internal readonly List<WTableRow> RowList = new List<WTableRow>();

        public WTable(WordDocument document) { Document = document; }

        public string Description { get; set; }
        public TableFormat TableFormat { get; } = new TableFormat();
        public bool ApplyStyleForHeaderRow { get; set; }
        public IEnumerable<WTableRow> Rows => RowList.ToArray();

        public WTableRow AddRow() => AddRow(true, true);

        /// <summary>Adds a row; with isCopyFormat the new row takes the previous row's height and cell widths.</summary>
        public WTableRow AddRow(bool isCopyFormat, bool autoPopulateCells)
        {
            var row = new WTableRow { Document = Document };
            var previous = RowList.LastOrDefault();
            if (previous != null && isCopyFormat)
            {
                row.Height = previous.Height;
                row.HeightType = previous.HeightType;
            }
            if (previous != null && autoPopulateCells)
                foreach (var cell in previous.CellList)
                    row.AddCell().Width = cell.Width;
            RowList.Add(row);
            return row;
        }
    }

    public class Bookmark
    {
        internal Bookmark(BookmarkStart start, BookmarkEnd end)
        {
            BookmarkStart = start;
            BookmarkEnd = end;
        }

        public string Name => BookmarkStart.Name;
        public BookmarkStart BookmarkStart { get; }
        public BookmarkEnd BookmarkEnd { get; }
    }

    public class BookmarkCollection : IEnumerable<Bookmark>
    {
        private readonly List<Bookmark> _bookmarks;

        internal BookmarkCollection(WordDocument document)
        {
            var items = document.Body.AllParagraphs().SelectMany(p => p.Items).ToList();
            _bookmarks = items.OfType<BookmarkStart>()
                .Select(s => new Bookmark(s, items.OfType<BookmarkEnd>().FirstOrDefault(e => e.Name == s.Name)))
                .ToList();
        }

        public int Count => _bookmarks.Count;

        public Bookmark FindByName(string name) => _bookmarks.FirstOrDefault(b => b.Name == name);

        public IEnumerator<Bookmark> GetEnumerator() => _bookmarks.GetEnumerator();

        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class TextSelection
    {
        private readonly WTextRange _range;

        internal TextSelection(WTextRange range) { _range = range; }

        public string SelectedText => _range.Text;

        public WTextRange GetAsOneRange() => _range;
    }

    /// <summary>The part of the document between a bookmark's start and end.</summary>
    public class TextBodyPart
    {
        internal TextBodyPart(List<ParagraphItem> items) { Items = items; }

        internal List<ParagraphItem> Items { get; }
    }

    public class WordDocument
    {
        public WordDocument()
        {
            Body = new WTextBody(this);
        }

        /// <summary>
        /// Only .docx can be read here, through OpenXmlIO, whereas DocIO's own constructor also
        /// opens Doc, Rtf, Html and text files.
        /// </summary>
        public WordDocument(string fileName) : this()
        {
            OpenXmlIO.Load(this, fileName);
        }

        /// <summary>The body of the document's single section.</summary>
        public WTextBody Body { get; }

        public BookmarkCollection Bookmarks => new BookmarkCollection(this);

        public string GetText() => string.Join(Environment.NewLine, Body.AllParagraphs().Select(p => p.Text));

        public TextSelection[] FindAll(string given, bool caseSensitive, bool wholeWord)
        {
            var pattern = Regex.Escape(given);
            if (wholeWord)
                pattern = @"(?<!\w)" + pattern + @"(?!\w)";
            return FindAll(new Regex(pattern, caseSensitive ? RegexOptions.None : RegexOptions.IgnoreCase));
        }

        /// <summary>Each match becomes one text range of its own, so that setting its Text replaces the match. Null when nothing matches.</summary>
        public TextSelection[] FindAll(Regex pattern)
        {
            var selections = new List<TextSelection>();
            foreach (var paragraph in Body.AllParagraphs().ToList())
            {
                var matches = pattern.Matches(paragraph.Text).Cast<Match>().Where(m => m.Length > 0).ToList();
                for (int i = matches.Count - 1; i >= 0; i--)
                    selections.Insert(0, new TextSelection(Isolate(paragraph, matches[i].Index, matches[i].Length)));
            }
            return selections.Count == 0 ? null : selections.ToArray();
        }

        /// <summary>Splits the paragraph's text ranges so that [start, start+length) is held by one range.</summary>
        private static WTextRange Isolate(WParagraph paragraph, int start, int length)
        {
            SplitAt(paragraph, start + length);
            SplitAt(paragraph, start);
            int position = 0;
            WTextRange first = null;
            foreach (var range in paragraph.Items.OfType<WTextRange>().ToList())
            {
                int rangeStart = position;
                position += range.Text.Length;
                if (rangeStart < start || rangeStart >= start + length)
                    continue;
                if (first == null)
                    first = range;
                else
                {
                    first.Text += range.Text;
                    paragraph.Items.Remove(range);
                }
            }
            return first;
        }

        private static void SplitAt(WParagraph paragraph, int offset)
        {
            int position = 0;
            foreach (var range in paragraph.Items.OfType<WTextRange>().ToList())
            {
                int end = position + range.Text.Length;
                if (offset > position && offset < end)
                {
                    var tail = new WTextRange { Text = range.Text.Substring(offset - position) };
                    tail.CharacterFormat.FontName = range.CharacterFormat.FontName;
                    tail.CharacterFormat.FontSize = range.CharacterFormat.FontSize;
                    range.Text = range.Text.Substring(0, offset - position);
                    paragraph.Insert(paragraph.Items.IndexOf(range) + 1, tail);
                    return;
                }
                position = end;
            }
        }

        /// <summary>No table of contents is kept by this model: nothing to refresh.</summary>
        public void UpdateTableOfContents()
        {
        }

        public void Save(string fileName) => Save(fileName, FormatType.Docx);

        /// <summary>Txt writes the text; every other format is written as .docx.</summary>
        public void Save(string fileName, FormatType formatType)
        {
            // In DocIO, Doc, Rtf and Html are written in those formats, but here they all become
            // .docx whatever the file name says.
            if (formatType == FormatType.Txt)
                File.WriteAllText(fileName, GetText(), Encoding.UTF8);
            else
                OpenXmlIO.Save(this, fileName);
        }
    }

    public class BookmarksNavigator
    {
        private readonly WordDocument _document;

        public BookmarksNavigator(WordDocument document) { _document = document; }

        public Bookmark CurrentBookmark { get; private set; }

        public void MoveToBookmark(string bookmarkName)
        {
            CurrentBookmark = _document.Bookmarks.FindByName(bookmarkName)
                ?? throw new ArgumentException("The bookmark " + bookmarkName + " does not exist.");
        }

        private void InsertAtBookmark(ParagraphItem item)
        {
            var paragraph = CurrentBookmark.BookmarkStart.OwnerParagraph;
            paragraph.Insert(paragraph.Items.IndexOf(CurrentBookmark.BookmarkStart) + 1, item);
        }

        public WTextRange InsertText(string text)
        {
            var range = new WTextRange { Text = text ?? string.Empty };
            InsertAtBookmark(range);
            return range;
        }

        public ParagraphItem InsertParagraphItem(ParagraphItemType type)
        {
            ParagraphItem item;
            switch (type)
            {
                case ParagraphItemType.Picture: item = new WPicture(); break;
                case ParagraphItemType.TextRange: item = new WTextRange(); break;
                // Bookmark starts and ends, and the many other kinds in DocIO's own
                // ParagraphItemType, throw here, while DocIO's navigator creates and inserts them.
                default: throw new NotSupportedException(type.ToString());
            }
            InsertAtBookmark(item);
            return item;
        }

        /// <summary>Puts the table in the body right after the paragraph that holds the bookmark.</summary>
        public void InsertTable(WTable table)
        {
            var paragraph = CurrentBookmark.BookmarkStart.OwnerParagraph;
            var body = paragraph.OwnerTextBody;
            body.Insert(body.Items.IndexOf(paragraph) + 1, table);
        }

        /// <summary>The items between the bookmark's start and end, or null when the bookmark has no end.</summary>
        public TextBodyPart GetBookmarkContent()
        {
            var end = CurrentBookmark.BookmarkEnd;
            if (end == null)
                return null;
            var items = _document.Body.AllParagraphs().SelectMany(p => p.Items).ToList();
            int from = items.IndexOf(CurrentBookmark.BookmarkStart) + 1;
            int to = items.IndexOf(end);
            return new TextBodyPart(to > from ? items.GetRange(from, to - from) : new List<ParagraphItem>());
        }

        /// <summary>Removes the content between the bookmark's start and end; with removeEmptyParagraph, paragraphs left empty go too.</summary>
        public void DeleteBookmarkContent(bool saveFormatting, bool removeEmptyParagraph)
        {
            // saveFormatting is never read here, whereas in DocIO it chooses whether the
            // formatting of the deleted content is kept.
            var content = GetBookmarkContent();
            if (content == null)
                return;
            var touched = content.Items.Select(i => i.OwnerParagraph).Distinct().ToList();
            foreach (var item in content.Items)
                item.OwnerParagraph.Items.Remove(item);
            if (!removeEmptyParagraph)
                return;
            foreach (var paragraph in touched)
                if (paragraph.Items.Count == 0)
                    paragraph.OwnerTextBody.Items.Remove(paragraph);
        }
    }
}
