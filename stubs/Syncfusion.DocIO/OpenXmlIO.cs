// Stand-in for Syncfusion DocIO (not to use): reads and writes the document model as .docx with
// DocumentFormat.OpenXml (paragraphs, text runs with font and size, bookmarks, tables, pictures).
using System.Collections.Generic;
using System.IO;
using System.Linq;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using A = DocumentFormat.OpenXml.Drawing;
using DW = DocumentFormat.OpenXml.Drawing.Wordprocessing;
using PIC = DocumentFormat.OpenXml.Drawing.Pictures;
using W = DocumentFormat.OpenXml.Wordprocessing;

namespace Syncfusion.DocIO.DLS
{
    internal static class OpenXmlIO
    {
        private const long EmuPerPoint = 12700;

        public static void Load(WordDocument document, string fileName)
        {
            using (var package = WordprocessingDocument.Open(fileName, false))
            {
                var names = new Dictionary<string, string>();
                // Loading keeps only paragraphs, tables, text, font names, sizes and bookmarks.
                // Paragraph alignment, pictures, cell widths, row heights, borders and shading are
                // not read, so a load followed by a save loses them, where DocIO keeps them.
                ReadBody(package.MainDocumentPart.Document.Body, document.Body, names);
            }
        }

        private static void ReadBody(OpenXmlElement source, WTextBody body, Dictionary<string, string> names)
        {
            foreach (var element in source.Elements())
            {
                if (element is W.Paragraph p)
                    ReadParagraph(p, body.AddParagraph(), names);
                else if (element is W.Table t)
                {
                    var table = new WTable(body.Document);
                    foreach (var tr in t.Elements<W.TableRow>())
                    {
                        var row = table.AddRow(false, false);
                        foreach (var tc in tr.Elements<W.TableCell>())
                            ReadBody(tc, row.AddCell(), names);
                    }
                    body.Insert(body.Items.Count, table);
                }
            }
        }

        private static void ReadParagraph(W.Paragraph source, WParagraph paragraph, Dictionary<string, string> names)
        {
            // Each w:t becomes a text range of its own, and tabs and breaks inside runs are
            // dropped, where DocIO keeps them in its model.
            foreach (var element in source.Descendants())
            {
                if (element is W.BookmarkStart start && start.Name?.Value != null)
                {
                    names[start.Id?.Value ?? string.Empty] = start.Name.Value;
                    paragraph.Insert(paragraph.Items.Count, new BookmarkStart(start.Name.Value));
                }
                else if (element is W.BookmarkEnd end && end.Id?.Value != null && names.TryGetValue(end.Id.Value, out var name))
                    paragraph.Insert(paragraph.Items.Count, new BookmarkEnd(name));
                else if (element is W.Text text)
                {
                    var range = paragraph.AppendText(text.Text);
                    var properties = (text.Parent as W.Run)?.RunProperties;
                    range.CharacterFormat.FontName = properties?.RunFonts?.Ascii?.Value;
                    if (float.TryParse(properties?.FontSize?.Val?.Value, out var halfPoints))
                        range.CharacterFormat.FontSize = halfPoints / 2f;
                }
            }
        }

        public static void Save(WordDocument document, string fileName)
        {
            using (var package = WordprocessingDocument.Create(fileName, WordprocessingDocumentType.Document))
            {
                var main = package.AddMainDocumentPart();
                var body = new W.Body();
                var ids = new Dictionary<string, int>();
                WriteBody(document.Body, body, main, ids);
                main.Document = new W.Document(body);
                main.Document.Save();
            }
        }

        private static void WriteBody(WTextBody source, OpenXmlCompositeElement target, MainDocumentPart main, Dictionary<string, int> ids)
        {
            foreach (var item in source.Items)
            {
                if (item is WParagraph paragraph)
                    target.AppendChild(WriteParagraph(paragraph, main, ids));
                else if (item is WTable table)
                    target.AppendChild(WriteTable(table, main, ids));
            }
            if (target is W.TableCell && !target.Elements<W.Paragraph>().Any())
                target.AppendChild(new W.Paragraph());
        }

        private static W.Paragraph WriteParagraph(WParagraph source, MainDocumentPart main, Dictionary<string, int> ids)
        {
            var paragraph = new W.Paragraph();
            if (source.ParagraphFormat.HorizontalAlignment != HorizontalAlignment.Left)
            {
                var value = source.ParagraphFormat.HorizontalAlignment == HorizontalAlignment.Center ? W.JustificationValues.Center
                    : source.ParagraphFormat.HorizontalAlignment == HorizontalAlignment.Right ? W.JustificationValues.Right
                    : W.JustificationValues.Both;
                paragraph.AppendChild(new W.ParagraphProperties(new W.Justification { Val = value }));
            }
            foreach (var item in source.Items)
            {
                switch (item)
                {
                    case BookmarkStart start:
                        if (!ids.ContainsKey(start.Name))
                            ids[start.Name] = ids.Count + 1;
                        paragraph.AppendChild(new W.BookmarkStart { Id = ids[start.Name].ToString(), Name = start.Name });
                        break;
                    case BookmarkEnd end:
                        if (ids.TryGetValue(end.Name, out var id))
                            paragraph.AppendChild(new W.BookmarkEnd { Id = id.ToString() });
                        break;
                    case WTextRange range:
                        var run = new W.Run();
                        var properties = new W.RunProperties();
                        if (!string.IsNullOrEmpty(range.CharacterFormat.FontName))
                            properties.AppendChild(new W.RunFonts { Ascii = range.CharacterFormat.FontName, HighAnsi = range.CharacterFormat.FontName });
                        if (range.CharacterFormat.FontSize > 0)
                            properties.AppendChild(new W.FontSize { Val = ((int)(range.CharacterFormat.FontSize * 2)).ToString() });
                        if (properties.HasChildren)
                            run.AppendChild(properties);
                        run.AppendChild(new W.Text(range.Text) { Space = SpaceProcessingModeValues.Preserve });
                        paragraph.AppendChild(run);
                        break;
                    case WPicture picture when picture.ImageBytes != null:
                        paragraph.AppendChild(new W.Run(WritePicture(picture, main)));
                        break;
                }
            }
            return paragraph;
        }

        private static W.Table WriteTable(WTable source, MainDocumentPart main, Dictionary<string, int> ids)
        {
            var table = new W.Table();
            // Table and cell paddings, IsAutoResized, Description, ApplyStyleForHeaderRow and
            // TableFormat.IsBreakAcrossPages are never written, so they are lost on save, while
            // DocIO writes them into the .docx.
            var border = (uint)(source.TableFormat.Borders.LineWidth * 8);
            var color = string.Format("{0:X2}{1:X2}{2:X2}", source.TableFormat.Borders.Color.R, source.TableFormat.Borders.Color.G, source.TableFormat.Borders.Color.B);
            table.AppendChild(new W.TableProperties(
                new W.TableJustification { Val = source.TableFormat.HorizontalAlignment == RowAlignment.Center ? W.TableRowAlignmentValues.Center : source.TableFormat.HorizontalAlignment == RowAlignment.Right ? W.TableRowAlignmentValues.Right : W.TableRowAlignmentValues.Left },
                new W.TableBorders(
                    new W.TopBorder { Val = W.BorderValues.Single, Size = border, Color = color },
                    new W.LeftBorder { Val = W.BorderValues.Single, Size = border, Color = color },
                    new W.BottomBorder { Val = W.BorderValues.Single, Size = border, Color = color },
                    new W.RightBorder { Val = W.BorderValues.Single, Size = border, Color = color },
                    new W.InsideHorizontalBorder { Val = W.BorderValues.Single, Size = border, Color = color },
                    new W.InsideVerticalBorder { Val = W.BorderValues.Single, Size = border, Color = color })));
            foreach (var sourceRow in source.RowList)
            {
                var row = new W.TableRow();
                var rowProperties = new W.TableRowProperties();
                if (sourceRow.Height > 0)
                    rowProperties.AppendChild(new W.TableRowHeight { Val = (uint)(sourceRow.Height * 20), HeightType = sourceRow.HeightType == TableRowHeightType.Exactly ? W.HeightRuleValues.Exact : W.HeightRuleValues.AtLeast });
                if (sourceRow.IsHeader)
                    rowProperties.AppendChild(new W.TableHeader());
                if (!sourceRow.RowFormat.IsBreakAcrossPages)
                    rowProperties.AppendChild(new W.CantSplit());
                if (rowProperties.HasChildren)
                    row.AppendChild(rowProperties);
                foreach (var sourceCell in sourceRow.CellList)
                {
                    var cell = new W.TableCell();
                    var cellProperties = new W.TableCellProperties(new W.TableCellWidth { Width = ((int)(sourceCell.Width * 20)).ToString(), Type = W.TableWidthUnitValues.Dxa });
                    var back = sourceCell.CellFormat.BackColor.IsEmpty || sourceCell.CellFormat.BackColor.A == 0 ? sourceRow.RowFormat.BackColor : sourceCell.CellFormat.BackColor;
                    if (!back.IsEmpty && back.A != 0)
                        cellProperties.AppendChild(new W.Shading { Val = W.ShadingPatternValues.Clear, Fill = string.Format("{0:X2}{1:X2}{2:X2}", back.R, back.G, back.B) });
                    cellProperties.AppendChild(new W.TableCellVerticalAlignment { Val = sourceCell.CellFormat.VerticalAlignment == VerticalAlignment.Middle ? W.TableVerticalAlignmentValues.Center : sourceCell.CellFormat.VerticalAlignment == VerticalAlignment.Bottom ? W.TableVerticalAlignmentValues.Bottom : W.TableVerticalAlignmentValues.Top });
                    cell.AppendChild(cellProperties);
                    WriteBody(sourceCell, cell, main, ids);
                    row.AppendChild(cell);
                }
                table.AppendChild(row);
            }
            return table;
        }

        private static W.Drawing WritePicture(WPicture picture, MainDocumentPart main)
        {
            var part = main.AddImagePart(ImagePartType.Png);
            using (var stream = new MemoryStream(picture.ImageBytes))
                part.FeedData(stream);
            var relationshipId = main.GetIdOfPart(part);
            long cx = (long)(picture.Width * picture.WidthScale / 100f * EmuPerPoint);
            long cy = (long)(picture.Height * picture.HeightScale / 100f * EmuPerPoint);
            uint id = (uint)main.ImageParts.Count();
            return new W.Drawing(
                new DW.Inline(
                    new DW.Extent { Cx = cx, Cy = cy },
                    new DW.DocProperties { Id = id, Name = "Picture " + id },
                    new A.Graphic(new A.GraphicData(
                        new PIC.Picture(
                            new PIC.NonVisualPictureProperties(
                                new PIC.NonVisualDrawingProperties { Id = id, Name = "Picture " + id + ".png" },
                                new PIC.NonVisualPictureDrawingProperties()),
                            new PIC.BlipFill(new A.Blip { Embed = relationshipId }, new A.Stretch(new A.FillRectangle())),
                            new PIC.ShapeProperties(
                                new A.Transform2D(new A.Offset { X = 0, Y = 0 }, new A.Extents { Cx = cx, Cy = cy }),
                                new A.PresetGeometry(new A.AdjustValueList()) { Preset = A.ShapeTypeValues.Rectangle })))
                    { Uri = "http://schemas.openxmlformats.org/drawingml/2006/picture" })));
        }
    }
}
