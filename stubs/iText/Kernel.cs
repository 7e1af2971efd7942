// Stand-in for iText 7 (iText.Kernel): PdfReader, PdfDocument, PdfPage, PdfTextExtractor and
// SimpleTextExtractionStrategy as Welvovo.Shared.Utils calls them; the PDF is read by PdfPig.
using System;
using System.IO;
using System.Text;
using UglyToad.PdfPig.DocumentLayoutAnalysis.TextExtractor;
using PigDocument = UglyToad.PdfPig.PdfDocument;

namespace iText.Kernel.Pdf
{
    public class PdfReader
    {
        internal readonly Stream Stream;
        internal PigDocument Document;

        public PdfReader(string filename)
        {
            Stream = File.OpenRead(filename);
        }

        public void Close()
        {
            Document?.Dispose();
            Stream.Dispose();
        }
    }

    public class PdfDocument
    {
        private readonly PigDocument document;

        public PdfDocument(PdfReader reader)
        {
            document = PigDocument.Open(reader.Stream);
            reader.Document = document;
        }

        public int GetNumberOfPages() => document.NumberOfPages;

        public PdfPage GetPage(int pageNum) => new PdfPage(document.GetPage(pageNum));
    }

    public class PdfPage
    {
        internal readonly UglyToad.PdfPig.Content.Page Page;

        internal PdfPage(UglyToad.PdfPig.Content.Page page)
        {
            Page = page;
        }
    }
}

namespace iText.Kernel.Pdf.Canvas.Parser.Listener
{
    public interface ITextExtractionStrategy
    {
        string GetResultantText();
        void AddPage(iText.Kernel.Pdf.PdfPage page);
    }

    // Keeps the text of every page it is given, page after page, one line per text line.
    public class SimpleTextExtractionStrategy : ITextExtractionStrategy
    {
        private readonly StringBuilder result = new StringBuilder();

        public void AddPage(iText.Kernel.Pdf.PdfPage page)
        {
            if (result.Length > 0) result.Append('\n');
            // The page text comes from PdfPig's ContentOrderTextExtractor rather than iText's
            // content parser, so spacing and line order can differ from iText's output; pages
            // added to one strategy are joined by a newline.
            result.Append(ContentOrderTextExtractor.GetText(page.Page));
        }

        public string GetResultantText() => result.ToString();
    }
}

namespace iText.Kernel.Pdf.Canvas.Parser
{
    using iText.Kernel.Pdf.Canvas.Parser.Listener;

    public static class PdfTextExtractor
    {
        public static string GetTextFromPage(iText.Kernel.Pdf.PdfPage page, ITextExtractionStrategy strategy)
        {
            strategy.AddPage(page);
            return strategy.GetResultantText();
        }
    }
}
