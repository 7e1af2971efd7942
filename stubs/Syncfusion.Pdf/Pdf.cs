// Stand-in for Syncfusion Pdf (not to use): the PDF document, page size and margins the program uses,
// handed on to PDFsharp.
using System.Drawing;
using System.IO;

namespace Syncfusion.Pdf
{
    public enum PdfPageOrientation { Portrait, Landscape }

    /// <summary>Page sizes in points.</summary>
    public static class PdfPageSize
    {
        public static readonly SizeF A4 = new SizeF(595f, 842f);
    }

    public class PdfDocument
    {
        public PdfDocument()
            : this(new PdfSharp.Pdf.PdfDocument())
        {
        }

        /// <summary>Wraps a document built with PDFsharp (used by the HTML converter stand-in).</summary>
        public PdfDocument(PdfSharp.Pdf.PdfDocument document)
        {
            Document = document;
        }

        public PdfSharp.Pdf.PdfDocument Document { get; }

        public void Save(Stream stream)
        {
            if (Document.PageCount == 0)
                Document.AddPage();
            Document.Save(stream, false);
        }
    }
}

namespace Syncfusion.Pdf.Graphics
{
    public class PdfMargins
    {
        public float Left { get; set; }
        public float Top { get; set; }
        public float Right { get; set; }
        public float Bottom { get; set; }

        public float All
        {
            set { Left = Top = Right = Bottom = value; }
        }
    }
}
