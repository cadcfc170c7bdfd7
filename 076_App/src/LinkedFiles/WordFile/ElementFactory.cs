using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Bentley.Interop.MicroStationDGN;
using DocumentFormat.OpenXml.Packaging;
using W = DocumentFormat.OpenXml.Wordprocessing;

namespace App.LinkedFiles.WordFile
{
    /// <summary>
    /// Builds the graphics of a linked Word document (.docx, read through Open XML): each page (split at page
    /// breaks) as a text element per paragraph inside the page's margins, the pages side by side the record's
    /// page spacing apart, each with its boundary when the record asks for it, all in one cell
    /// "PELTELIN.LDM.Word" carrying the link's XData. Page sizes and margins come from the document's section
    /// (Letter with one-inch margins when it has none) and are drawn at the link's plot scale (master units a
    /// paper inch).
    /// </summary>
    internal class ElementFactory
    {
        private const double TwipsPerInch = 1440.0;

        internal ElementFactory()
        {
        }

        /// <summary>
        /// Locks the cell to match the file, adds it to the model, then stores its data, as the table
        /// factory does.
        /// </summary>
        internal void AddGraphicsToActiveModel(CellElement cellElement, LinkedFile linkedFile)
        {
            cellElement.IsLocked = linkedFile.Locked;
            AddInMain.ComApp.ActiveModelReference.AddElement(cellElement);
            var xData = Application.Dgn.GetLinkedFileFromElement(cellElement);
            var elementID = linkedFile.ElementID;
            if (elementID > 0)
            {
                Application.Data.UpdateRow(elementID, xData);
            }
            else
            {
                Application.Data.AddLinkedFile(xData);
            }
        }

        /// <summary>The document's pages as one cell at (0,0); an empty array when the document has no text.</summary>
        internal CellElement[] CreateWordElements(LinkedFile linkedFile)
        {
            Application.Settings.LoadProjectSettings(linkedFile);
            Application.Settings.SetWordFileActiveSettings(linkedFile);
            AddInMain.ComApp.ActiveSettings.AnnotationScaleEnabled = false;

            double inch = Application.Settings.GetPlotScale(linkedFile);
            double pageWidth = 8.5 * inch, pageHeight = 11 * inch, marginLeft = inch, marginTop = inch;
            List<List<string>> pages = new List<List<string>> { new List<string>() };

            using (WordprocessingDocument document = WordprocessingDocument.Open(linkedFile.AbsolutePath, false))
            {
                W.Body body = document.MainDocumentPart.Document.Body;
                W.SectionProperties section = body.Elements<W.SectionProperties>().FirstOrDefault();
                W.PageSize size = section == null ? null : section.GetFirstChild<W.PageSize>();
                W.PageMargin margin = section == null ? null : section.GetFirstChild<W.PageMargin>();
                if (size != null && size.Width != null && size.Height != null)
                {
                    pageWidth = size.Width.Value / TwipsPerInch * inch;
                    pageHeight = size.Height.Value / TwipsPerInch * inch;
                }
                if (margin != null && margin.Left != null && margin.Top != null)
                {
                    marginLeft = margin.Left.Value / TwipsPerInch * inch;
                    marginTop = margin.Top.Value / TwipsPerInch * inch;
                }

                foreach (W.Paragraph paragraph in body.Descendants<W.Paragraph>())
                {
                    bool pageBreak = paragraph.Descendants<W.Break>().Any(b => b.Type != null && b.Type.Value == W.BreakValues.Page)
                        || (paragraph.ParagraphProperties != null && paragraph.ParagraphProperties.PageBreakBefore != null);
                    if (pageBreak && pages[pages.Count - 1].Count > 0)
                    {
                        pages.Add(new List<string>());
                    }
                    pages[pages.Count - 1].Add(paragraph.InnerText);
                }
            }
            linkedFile.TimeStamp = File.GetLastWriteTime(linkedFile.AbsolutePath);

            if (pages.All(p => p.All(line => line.Trim() == "")))
            {
                return new CellElement[0];
            }

            double spacing = 0;
            double.TryParse(linkedFile.WordPageSpacing, out spacing);
            spacing *= inch;
            TextStyle style = AddInMain.ComApp.ActiveSettings.TextStyle;
            double linePitch = style.Height + style.NodeLineSpacing;

            List<Element> elements = new List<Element>();
            for (int p = 0; p < pages.Count; p++)
            {
                double left = p * (pageWidth + spacing);
                if (linkedFile.WordPageBoundary)
                {
                    Point3d[] corners =
                    {
                        new Point3d { X = left, Y = 0 }, new Point3d { X = left + pageWidth, Y = 0 },
                        new Point3d { X = left + pageWidth, Y = -pageHeight }, new Point3d { X = left, Y = -pageHeight },
                        new Point3d { X = left, Y = 0 },
                    };
                    ShapeElement boundary = AddInMain.ComApp.CreateShapeElement1(null, ref corners, MsdFillMode.msdFillModeNotFilled);
                    Application.Settings.SetWordFileElementSettings(boundary, linkedFile);
                    elements.Add(boundary);
                }

                double y = -marginTop - style.Height;
                foreach (string line in pages[p])
                {
                    if (line.Trim() != "")
                    {
                        Point3d origin = new Point3d { X = left + marginLeft, Y = y };
                        Matrix3d rotation = AddInMain.ComApp.Matrix3dIdentity();
                        TextElement text = AddInMain.ComApp.CreateTextElement1(null, line, ref origin, ref rotation);
                        Application.Settings.SetWordFileElementSettings(text, linkedFile);
                        elements.Add((Element)text);
                    }
                    y -= linePitch;
                }
            }

            Element[] elementArray = elements.ToArray();
            Point3d cellOrigin = new Point3d();
            CellElement cell = AddInMain.ComApp.CreateCellElement1("PELTELIN.LDM.Word", ref elementArray, ref cellOrigin);
            Application.Dgn.SetPrimaryElementXData(cell, linkedFile);
            return new[] { cell };
        }

        /// <summary>
        /// Rebuilds the placed document cell when the file changed since it was placed (or when forced), at the
        /// old cell's place and scale, and deletes the old graphics.
        /// </summary>
        internal void UpdateCellElements(LinkedFile linkedFile, bool forceUpdate, bool forceSave)
        {
            try
            {
                bool doUpdate = false;
                if (File.Exists(linkedFile.AbsolutePath))
                {
                    // The time is round-tripped through a string as the stored stamp was.
                    DateTime originalTimestamp = DateTime.Parse(File.GetLastWriteTime(linkedFile.AbsolutePath).ToString());
                    doUpdate = forceUpdate || DateTime.Compare(originalTimestamp, linkedFile.TimeStamp) != 0;
                }
                if (!doUpdate && !forceSave)
                {
                    return;
                }

                long _id = linkedFile.ElementID;
                string secondaryElementIDs = linkedFile.SecondaryElementIDs;
                Element found = (Element)AddInMain.ComApp.ActiveModelReference.GetElementByID(ref _id);
                if (found == null || !found.IsCellElement())
                {
                    return;
                }
                CellElement originalCell = found.AsCellElement();

                CellElement[] newCells = CreateWordElements(linkedFile);
                if (newCells.Length == 0)
                {
                    return;
                }
                Point3d origin = originalCell.Origin;
                Point3d scale = originalCell.Scale;
                Point3d fixedPoint = new Point3d();
                Transform3d rotation = AddInMain.ComApp.Transform3dFromMatrix3d(originalCell.Rotation);
                newCells[0].Transform(ref rotation);
                newCells[0].ScaleAll(ref fixedPoint, scale.X, scale.Y, scale.Z);
                newCells[0].Move(ref origin);

                AddGraphicsToActiveModel(newCells[0], linkedFile);
                Application.Dgn.DeleteGraphics(_id, secondaryElementIDs);
            }
            catch (Exception ex)
            {
                Application.ShowException(ex);
            }
        }
    }
}
