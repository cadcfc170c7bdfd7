using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Bentley.Interop.MicroStationDGN;

namespace App.LinkedFiles.TextFile
{
    /// <summary>
    /// Builds the graphics of a linked text file: its lines as text nodes of at most the record's maximum
    /// number of lines each, stacked downward, in one cell "PELTELIN.LDM.Text" carrying the link's XData.
    /// </summary>
    internal class ElementFactory
    {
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

        /// <summary>
        /// The text file's lines as a cell at (0,0) in the active text settings of the link's settings group.
        /// </summary>
        internal CellElement CreateTextCellElement(LinkedFile linkedFile)
        {
            Application.Settings.LoadProjectSettings(linkedFile);
            Application.Settings.SetTextFileActiveSettings(linkedFile);
            AddInMain.ComApp.ActiveSettings.AnnotationScaleEnabled = false;

            string[] lines = File.ReadAllLines(linkedFile.AbsolutePath);
            linkedFile.TimeStamp = File.GetLastWriteTime(linkedFile.AbsolutePath);
            int maxLines = Application.Settings.GetTextMaxLines(linkedFile);

            TextStyle style = AddInMain.ComApp.ActiveSettings.TextStyle;
            double nodeHeight = maxLines * (style.Height + style.NodeLineSpacing);

            List<Element> elements = new List<Element>();
            for (int first = 0; first < lines.Length; first += maxLines)
            {
                Point3d origin = new Point3d { X = 0, Y = -(first / maxLines) * nodeHeight, Z = 0 };
                Matrix3d rotation = AddInMain.ComApp.Matrix3dIdentity();
                TextNodeElement node = AddInMain.ComApp.CreateTextNodeElement1(null, ref origin, ref rotation);
                Application.Settings.SetTextFileElementSettings(node, linkedFile);
                foreach (string line in lines.Skip(first).Take(maxLines))
                {
                    node.AddTextLine(line);
                }
                elements.Add((Element)node);
            }

            Element[] elementArray = elements.ToArray();
            Point3d cellOrigin = new Point3d();
            CellElement cell = AddInMain.ComApp.CreateCellElement1("PELTELIN.LDM.Text", ref elementArray, ref cellOrigin);
            Application.Dgn.SetPrimaryElementXData(cell, linkedFile);
            return cell;
        }

        /// <summary>
        /// Rebuilds the placed text cell when the file changed since it was placed (or when forced), at the
        /// old cell's place and scale, and deletes the old graphics.
        /// </summary>
        internal void UpdateTextCellElement(LinkedFile linkedFile, bool forceUpdate, bool forceSave)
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

                CellElement newCell = CreateTextCellElement(linkedFile);
                Point3d origin = originalCell.Origin;
                Point3d scale = originalCell.Scale;
                Point3d fixedPoint = new Point3d();
                Transform3d rotation = AddInMain.ComApp.Transform3dFromMatrix3d(originalCell.Rotation);
                newCell.Transform(ref rotation);
                newCell.ScaleAll(ref fixedPoint, scale.X, scale.Y, scale.Z);
                newCell.Move(ref origin);

                AddGraphicsToActiveModel(newCell, linkedFile);
                Application.Dgn.DeleteGraphics(_id, secondaryElementIDs);
            }
            catch (Exception ex)
            {
                Application.ShowException(ex);
            }
        }
    }
}
