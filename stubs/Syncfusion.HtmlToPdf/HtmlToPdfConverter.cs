// Stand-in for the Syncfusion HTML-to-PDF converter (not to use). There is no served browser engine: this
// plain converter lays out the HTML page's visible text, line by line, on pages of the chosen size,
// orientation and margins (PDFsharp). No layout, images or scripts.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Net;
using System.Text.RegularExpressions;
using PdfSharp.Drawing;
using PdfSharp.Fonts;
using Syncfusion.Pdf;
using Syncfusion.Pdf.Graphics;

namespace Syncfusion.HtmlConverter
{
    public enum HtmlRenderingEngine { Blink }

    public enum MediaType { Print, Screen }

    public class BlinkConverterSettings
    {
        public string BlinkPath { get; set; }
        public int AdditionalDelay { get; set; }
        public bool EnableOfflineMode { get; set; }
        public PdfMargins Margin { get; set; } = new PdfMargins();
        public SizeF PdfPageSize { get; set; } = Syncfusion.Pdf.PdfPageSize.A4;
        public PdfPageOrientation Orientation { get; set; } = PdfPageOrientation.Portrait;
        public MediaType MediaType { get; set; } = MediaType.Print;
        public string TempPath { get; set; }
        public string TempFileName { get; set; }
        public List<string> CommandLineArguments { get; } = new List<string>();
    }

    public class HtmlToPdfConverter
    {
        private const double FontSize = 9;

        /// <summary>
        /// The rendering engine argument is ignored; the real Syncfusion converter renders the page
        /// in a Blink browser, while this stub only draws the page's text.
        /// </summary>
        public HtmlToPdfConverter(HtmlRenderingEngine renderingEngine)
        {
        }

        public BlinkConverterSettings ConverterSettings { get; set; } = new BlinkConverterSettings();

        /// <summary>Converts the HTML file (a path or a file: URL) to a PDF document.</summary>
        public PdfDocument Convert(string url)
        {
            // Only a local path or a file: URL is read; the real converter also loads http and
            // https addresses.
            var path = url.StartsWith("file:", StringComparison.OrdinalIgnoreCase) ? new Uri(url).LocalPath : url;
            var lines = ExtractLines(File.ReadAllText(path));

            GlobalFontSettings.UseWindowsFontsUnderWindows = true;
            // Only page size, orientation and margins are read from the settings; BlinkPath,
            // AdditionalDelay, MediaType and the others have no effect here.
            var settings = ConverterSettings;
            var size = settings.PdfPageSize;
            bool landscape = settings.Orientation == PdfPageOrientation.Landscape;
            double width = landscape ? size.Height : size.Width;
            double height = landscape ? size.Width : size.Height;
            var margin = settings.Margin ?? new PdfMargins();

            var document = new PdfSharp.Pdf.PdfDocument();
            var font = new XFont("Arial", FontSize);
            double lineHeight = FontSize * 1.4;
            XGraphics graphics = null;
            double y = 0;
            foreach (var line in lines)
            {
                if (graphics == null || y + lineHeight > height - margin.Bottom)
                {
                    graphics?.Dispose();
                    var page = document.AddPage();
                    page.Width = XUnit.FromPoint(width);
                    page.Height = XUnit.FromPoint(height);
                    graphics = XGraphics.FromPdfPage(page);
                    y = margin.Top;
                }
                // Each block is drawn as one unwrapped line, and the right margin is never used.
                graphics.DrawString(line, font, XBrushes.Black, new XPoint(margin.Left, y + FontSize));
                y += lineHeight;
            }
            graphics?.Dispose();
            return new PdfDocument(document);
        }

        /// <summary>The visible text of the page: scripts, styles and tags dropped, entities decoded, one line per block.</summary>
        private static List<string> ExtractLines(string html)
        {
            var text = Regex.Replace(html, @"<(script|style|head)\b.*?</\1\s*>", " ", RegexOptions.Singleline | RegexOptions.IgnoreCase);
            text = Regex.Replace(text, @"<(br|/p|/div|/tr|/h[1-6]|/li|/table)\b[^>]*>", "\n", RegexOptions.IgnoreCase);
            text = Regex.Replace(text, @"<[^>]+>", " ");
            text = WebUtility.HtmlDecode(text);
            var lines = new List<string>();
            foreach (var raw in text.Split('\n'))
            {
                var line = Regex.Replace(raw, @"\s+", " ").Trim();
                if (line.Length > 0)
                    lines.Add(line);
            }
            return lines;
        }
    }
}
