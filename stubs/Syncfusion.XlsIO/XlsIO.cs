// Stand-in for Syncfusion XlsIO (not to use): the workbook, worksheet, range and style members the
// program calls, handed on to ClosedXML. Worksheet columns and rows are 1-based, as in XlsIO.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using ClosedXML.Excel;

namespace Syncfusion.XlsIO
{
    /// <summary>
    /// Everything is handed on to ClosedXML. The engine keeps each workbook it creates and closes
    /// them all on Dispose. Worksheet, range and range-style objects are new wrappers over
    /// ClosedXML objects on every access, so only a named style holds values of its own.
    /// </summary>
    public enum ExcelVersion { Excel97to2003, Excel2007, Excel2010, Excel2013, Excel2016, Xlsx }

    public enum ExcelHAlign { HAlignGeneral, HAlignLeft, HAlignCenter, HAlignRight, HAlignFill, HAlignJustify, HAlignCenterAcrossSelection, HAlignDistributed }

    public enum ExcelVAlign { VAlignTop, VAlignCenter, VAlignBottom, VAlignJustify, VAlignDistributed }

    public enum ExcelInsertOptions { FormatAsBefore = 1, FormatAsAfter = 2, FormatDefault = 4 }

    public interface IStyle
    {
        bool Locked { get; set; }
        ExcelHAlign HorizontalAlignment { get; set; }
        ExcelVAlign VerticalAlignment { get; set; }
        string NumberFormat { get; set; }
    }

    public interface IRange
    {
        string Text { get; set; }
        double Number { get; set; }
        string NumberFormat { get; set; }
        IStyle CellStyle { get; set; }
        void AutofitColumns();
    }

    public interface IStyles
    {
        IStyle Add(string name);
    }

    public interface IWorksheet
    {
        string Name { get; }
        IRanges Range { get; }
        IRange UsedRange { get; }
        IRange[] Columns { get; }
        void DeleteColumn(int index, int count);
        void InsertColumn(int index, int count = 1, ExcelInsertOptions options = ExcelInsertOptions.FormatAsBefore);
    }

    public interface IRanges
    {
        IRange this[string address] { get; }
    }

    public interface IWorksheets
    {
        int Count { get; }
        IWorksheet this[int index] { get; }
        IWorksheet Create(string name);
    }

    public interface IWorkbook
    {
        IWorksheets Worksheets { get; }
        IStyles Styles { get; }
        ExcelVersion Version { get; set; }
        void SaveAs(string fileName, string separator);
        void SaveAs(Stream stream);
        void Close();
    }

    public interface IWorkbooks
    {
        int Count { get; }
        IWorkbook this[int index] { get; }
        IWorkbook Create(int worksheetCount);
    }

    public interface IApplication
    {
        IWorkbooks Workbooks { get; }
    }

    public class ExcelEngine : IDisposable
    {
        public ExcelEngine()
        {
            Excel = new Application();
        }

        public IApplication Excel { get; }

        public void Dispose()
        {
            foreach (var workbook in ((Workbooks)Excel.Workbooks).Items)
                workbook.Close();
        }

        private class Application : IApplication
        {
            public IWorkbooks Workbooks { get; } = new Workbooks();
        }
    }

    internal class Workbooks : IWorkbooks
    {
        internal readonly List<Workbook> Items = new List<Workbook>();

        public int Count => Items.Count;

        public IWorkbook this[int index] => Items[index];

        public IWorkbook Create(int worksheetCount)
        {
            var workbook = new Workbook();
            for (int i = 1; i <= worksheetCount; i++)
                workbook.Worksheets.Create("Sheet" + i);
            Items.Add(workbook);
            return workbook;
        }
    }

    internal class Workbook : IWorkbook, IWorksheets, IStyles
    {
        internal readonly XLWorkbook Book = new XLWorkbook();
        private readonly Dictionary<string, Style> _styles = new Dictionary<string, Style>();

        public IWorksheets Worksheets => this;
        public IStyles Styles => this;
        /// <summary>
        /// This is only stored: SaveAs(Stream) always writes an .xlsx package through ClosedXML,
        /// whereas XlsIO picks the file format from Version, such as the older binary format for
        /// Excel97to2003.
        /// </summary>
        public ExcelVersion Version { get; set; } = ExcelVersion.Excel2013;

        int IWorksheets.Count => Book.Worksheets.Count;

        IWorksheet IWorksheets.this[int index] => new Worksheet(Book.Worksheet(index + 1));

        IWorksheet IWorksheets.Create(string name) => new Worksheet(Book.Worksheets.Add(name));

        /// <summary>
        /// The named style lives only in this dictionary, not among the workbook's styles as in
        /// XlsIO. Its values reach cells only when it is assigned to a range's CellStyle, which
        /// copies them through ApplyTo.
        /// </summary>
        IStyle IStyles.Add(string name)
        {
            var style = new Style();
            _styles[name] = style;
            return style;
        }

        /// <summary>Writes the first worksheet's used cells as text, one line a row, cells joined by the separator.</summary>
        public void SaveAs(string fileName, string separator)
        {
            var sheet = Book.Worksheet(1);
            var used = sheet.RangeUsed();
            var text = new StringBuilder();
            if (used != null)
            {
                foreach (var row in used.Rows())
                    text.AppendLine(string.Join(separator, row.Cells().Select(c => c.GetFormattedString())));
            }
            File.WriteAllText(fileName, text.ToString(), Encoding.UTF8);
        }

        public void SaveAs(Stream stream) => Book.SaveAs(stream);

        public void Close() => Book.Dispose();
    }

    /// <summary>A named style or the style of a range: values set on a range's style go to its cells.</summary>
    internal class Style : IStyle
    {
        private readonly IXLRange _range;
        private bool _locked = true;
        private ExcelHAlign _horizontal;
        private ExcelVAlign _vertical = ExcelVAlign.VAlignBottom;
        private string _numberFormat = "General";

        internal Style(IXLRange range = null)
        {
            _range = range;
        }

        public bool Locked
        {
            get => _range?.Style.Protection.Locked ?? _locked;
            set { _locked = value; if (_range != null) _range.Style.Protection.Locked = value; }
        }

        public ExcelHAlign HorizontalAlignment
        {
            // For a range's style this returns the value last set on this wrapper, not the cells'
            // alignment. Because CellStyle builds a new wrapper on each read, it gives
            // HAlignGeneral even for centred cells (and VerticalAlignment gives VAlignBottom),
            // where XlsIO reports the cells' real alignment.
            get => _horizontal;
            set { _horizontal = value; if (_range != null) _range.Style.Alignment.Horizontal = ToXL(value); }
        }

        public ExcelVAlign VerticalAlignment
        {
            get => _vertical;
            set { _vertical = value; if (_range != null) _range.Style.Alignment.Vertical = ToXL(value); }
        }

        public string NumberFormat
        {
            get => _range?.Style.NumberFormat.Format ?? _numberFormat;
            set { _numberFormat = value; if (_range != null) _range.Style.NumberFormat.Format = value; }
        }

        internal void ApplyTo(IXLRange range)
        {
            range.Style.Protection.Locked = Locked;
            range.Style.Alignment.Horizontal = ToXL(HorizontalAlignment);
            range.Style.Alignment.Vertical = ToXL(VerticalAlignment);
            range.Style.NumberFormat.Format = NumberFormat;
        }

        private static XLAlignmentHorizontalValues ToXL(ExcelHAlign value)
        {
            switch (value)
            {
                case ExcelHAlign.HAlignLeft: return XLAlignmentHorizontalValues.Left;
                case ExcelHAlign.HAlignCenter: return XLAlignmentHorizontalValues.Center;
                case ExcelHAlign.HAlignRight: return XLAlignmentHorizontalValues.Right;
                case ExcelHAlign.HAlignFill: return XLAlignmentHorizontalValues.Fill;
                case ExcelHAlign.HAlignJustify: return XLAlignmentHorizontalValues.Justify;
                case ExcelHAlign.HAlignCenterAcrossSelection: return XLAlignmentHorizontalValues.CenterContinuous;
                case ExcelHAlign.HAlignDistributed: return XLAlignmentHorizontalValues.Distributed;
                default: return XLAlignmentHorizontalValues.General;
            }
        }

        private static XLAlignmentVerticalValues ToXL(ExcelVAlign value)
        {
            switch (value)
            {
                case ExcelVAlign.VAlignTop: return XLAlignmentVerticalValues.Top;
                case ExcelVAlign.VAlignCenter: return XLAlignmentVerticalValues.Center;
                case ExcelVAlign.VAlignJustify: return XLAlignmentVerticalValues.Justify;
                case ExcelVAlign.VAlignDistributed: return XLAlignmentVerticalValues.Distributed;
                default: return XLAlignmentVerticalValues.Bottom;
            }
        }
    }

    internal class Range : IRange
    {
        private readonly IXLRange _range;

        internal Range(IXLRange range)
        {
            _range = range;
        }

        public string Text
        {
            get => _range.FirstCell().GetString();
            set => _range.Value = value;
        }

        public double Number
        {
            get => _range.FirstCell().GetDouble();
            set => _range.Value = value;
        }

        public string NumberFormat
        {
            get => _range.Style.NumberFormat.Format;
            set => _range.Style.NumberFormat.Format = value;
        }

        public IStyle CellStyle
        {
            get => new Style(_range);
            set => ((Style)value).ApplyTo(_range);
        }

        public void AutofitColumns() => _range.Worksheet.Columns(_range.RangeAddress.FirstAddress.ColumnNumber, _range.RangeAddress.LastAddress.ColumnNumber).AdjustToContents();
    }

    internal class Worksheet : IWorksheet, IRanges
    {
        private readonly IXLWorksheet _sheet;

        internal Worksheet(IXLWorksheet sheet)
        {
            _sheet = sheet;
        }

        public string Name => _sheet.Name;

        public IRange this[string address] => new Range(_sheet.Range(address.ToUpperInvariant()));

        public IRanges Range => this;

        public IRange UsedRange => new Range(_sheet.RangeUsed() ?? _sheet.Range("A1"));

        /// <summary>The used columns, 0-based as an array.</summary>
        public IRange[] Columns
        {
            get
            {
                var used = _sheet.RangeUsed();
                if (used == null)
                    return new IRange[0];
                return used.Columns().Select(c => (IRange)new Range(c.AsRange())).ToArray();
            }
        }

        public void DeleteColumn(int index, int count) => _sheet.Columns(index, index + count - 1).Delete();

        /// <summary>
        /// The options argument is ignored: whatever formatting the new columns get comes from
        /// ClosedXML's InsertColumnsBefore, not from the chosen option as in XlsIO.
        /// </summary>
        public void InsertColumn(int index, int count = 1, ExcelInsertOptions options = ExcelInsertOptions.FormatAsBefore) => _sheet.Column(index).InsertColumnsBefore(count);
    }
}
