/*
 * Writes a text value into a cell's enter-data field, but refuses when the cell both has such a
 * field and contains a grouped hole. A grouped hole is a nested cell in which a closed, non-hole
 * complex shape encloses a hole shape of the same cell. Enclosure is tested by checking every
 * vertex of the hole against the outer shape's vertex polygon in XY and comparing areas. A public
 * overload attaches a block's cell library and creates the cell only to check whether it has an
 * enter-data field.
 */
using Bentley.Interop.MicroStationDGN;
using System;
using System.Collections.Generic;
using System.Linq;
using Common;

namespace PlaceBlockGroup
{
    internal static class FieldSetters
    {
        /// <summary>
        /// Collects the start point of each line or arc segment in order, then repeats the first
        /// point to close the polygon; a four-line square gives five points, and arcs count only as
        /// their start point, so curves become chords.
        /// </summary>
        private static Point3d[] GetVerticesFromComplextShape(ComplexShapeElement complexShape)
        {
            List<Point3d> points = new List<Point3d>();
            ElementEnumerator complexComponents = complexShape.GetSubElements();
            complexComponents.Reset();
            while(complexComponents.MoveNext())
            {
                Element subelement = (Element)complexComponents.Current;
                if(subelement.IsLineElement())
                {
                    points.Add(subelement.AsLineElement().StartPoint);
                }
                else if(subelement.IsArcElement())
                {
                    points.Add(subelement.AsArcElement().StartPoint);
                }
            }
            // A shape with no line or arc segments makes points[0] throw;
            // CheckIfBigShapeEnclosesSmallShape catches this and returns false.
            points.Add(points[0]);
            return points.ToArray();
        }

        private static bool CheckIfBigShapeEnclosesSmallShape(ComplexShapeElement bigComplexShape, ComplexShapeElement smallComplexShape)
        {
            try
            {
                Point3d[] vertices = GetVerticesFromComplextShape(smallComplexShape);
                Point3d[] frame = GetVerticesFromComplextShape(bigComplexShape);
                for (int i = 0; i < vertices.Count(); i++)
                {
                    // A negative result is treated as outside the frame, within a tolerance of
                    // 0.001; one outside vertex is enough to reject the enclosure.
                    if(0 > Program.microstation.Point3dInPolygonXY(ref vertices[i], ref frame, 0.001))
                    {
                        return false;
                    }
                }
                return true;
            }
            catch(Exception exception)
            {
                // Errors only go to the console and give false, so a failed check counts as not
                // enclosed.
                Console.WriteLine("EXCEPTION - CheckIfBigShapeEnclosesSmallShape:" + exception.Message);
            }
            return false;
        }

        /// <summary>
        /// Compares the given outer shape with every closed hole shape in the same cell; the first
        /// one that passes both the vertex test and the area test returns true.
        /// </summary>
        private static bool EnclosesShapeWithHole(CellElement cell, ComplexShapeElement complexShape)
        {
            ElementEnumerator subelements = cell.GetSubElements();
            subelements.Reset();
            while(subelements.MoveNext())
            {
                Element subelement = (Element)subelements.Current;
                if (subelement.IsComplexShapeElement() && subelement.AsComplexShapeElement().IsClosedElement() && subelement.AsComplexShapeElement().IsHole)
                {
                    // A hole counts as enclosed when the outer shape's area is at least the hole's
                    // area. The hole's vertices must also lie within the outer shape.
                    if (CheckIfBigShapeEnclosesSmallShape(complexShape, subelement.AsComplexShapeElement()) &&
                        complexShape.Area() >= subelement.AsComplexShapeElement().Area())
                    {
                        return true;
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Only closed complex shapes that are not holes are tried as outer shapes.
        /// </summary>
        private static bool IsGroupedHoleElement(CellElement cell)
        {
            ElementEnumerator subelements = cell.GetSubElements();
            subelements.Reset();
            while (subelements.MoveNext())
            {
                Element subelement = (Element)subelements.Current;
                if (subelement.IsComplexShapeElement() &&
                    subelement.AsComplexShapeElement().IsClosedElement() &&
                    !subelement.AsComplexShapeElement().IsHole &&
                    EnclosesShapeWithHole(cell, subelement.AsComplexShapeElement()))
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Only nested cells are examined, so shapes lying directly in this cell never make it
        /// count as having a grouped hole.
        /// </summary>
        private static bool CellContainsGroupedHole(CellElement cell)
        {
            ElementEnumerator subelements = cell.GetSubElements();
            subelements.Reset();
            while (subelements.MoveNext())
            {
                Element subelement = (Element)subelements.Current;
                if (subelement.IsCellElement() && IsGroupedHoleElement(subelement.AsCellElement()))
                {
                    return true;
                }
            }
            return false;
        }

        private static bool CellContainsEnterDataField(CellElement cell)
        {
            ElementEnumerator subelements = cell.GetSubElements();
            subelements.Reset();
            while (subelements.MoveNext())
            {
                Element subelement = (Element)subelements.Current;
                // Any text element with at least one data entry region counts as an enter-data
                // field.
                if (subelement.IsTextElement() && subelement.AsTextElement().DataEntryRegionsCount > 0)
                {
                    return true;
                }
            }
            return false;
        }

        public static bool CellContainsEnterDataField(Block block)
        {
            // A null block, or a blank library path or name, gives false without attaching any
            // library.
            if (block == null)
                return false;
            if (string.IsNullOrWhiteSpace(block.LibraryFilePath) || string.IsNullOrWhiteSpace(block.Name))
                return false;

            try
            {
                // attach the library
                Program.microstation.AttachCellLibrary(block.LibraryFilePath, MsdConversionMode.MsdConversionModePrompt);

                // create the CellElement
                Point3d origin = Program.microstation.Point3dZero();
                // The cell is created at the zero origin only to inspect its subelements; it is
                // never added to the model.
                return CellContainsEnterDataField(Program.microstation.CreateCellElement3(block.Name, ref origin, true));
            }
            catch (Exception ex)
            {
                Program.LogEx(ex);
            }
            return false;
        }

        private static bool EnterDataFieldCellCanBeModified(CellElement cell)
        {
            // This is false only when both conditions hold: a data field together with a grouped
            // hole gives false, while a data field without a grouped hole, or no data field at
            // all, gives true.
            return !CellContainsEnterDataField(cell) || !CellContainsGroupedHole(cell);
        }

        public static CellElement InsertFieldData(CellElement cellElement, string field)
        {
            // A blank field returns the cell unchanged without erasing or redrawing it.
            if(string.IsNullOrWhiteSpace(field))
                return cellElement;

            if (!EnterDataFieldCellCanBeModified(cellElement))
            {
                string messageText = "Cell contains a grouped hole. Unable to change field data.";
                Program.microstation.MessageCenter.AddMessage(messageText, "", MsdMessageCenterPriority.MsdMessageCenterPriorityInfo, false);
                Program.Log(messageText);
                return cellElement;
            }

            // The cell is erased before editing and redrawn in normal mode after the loop, so the
            // display shows the new text.
            cellElement.Redraw(MsdDrawingMode.msdDrawingModeErase);

            try
            {
                int ptr = 0;
                cellElement.ResetElementEnumeration();
                while (cellElement.MoveToNextElement(true, ref ptr))
                {
                    // A copy of the current subelement is edited and then written back with
                    // ReplaceCurrentElement.
                    Element subElement = (Element)cellElement.CopyCurrentElement();
                    if (subElement.IsTextElement() && subElement.AsTextElement().DataEntryRegionsCount != 0)
                    {
                        if (subElement.AsTextElement().DataEntryRegionsCount > 1)
                        {
                            // A text element with more than one region leaves the cell unedited,
                            // but the cell is still redrawn and returned.
                            Program.Log("Cell not supported because it contains more than one data entry region");
                            break;
                        }
                        subElement.AsTextElement().Text = field;
                        // Region index 1 is set to the same value as the element's Text.
                        subElement.AsTextElement().set_DataEntryRegionText(1, field);
                        cellElement.ReplaceCurrentElement(subElement);
                        // The loop stops after the first matching text element, so at most one
                        // field is changed.
                        break;
                    }
                }
                cellElement.Redraw(MsdDrawingMode.msdDrawingModeNormal);
                return cellElement;
            }
            catch (Exception exception)
            {
                // After an exception the cell is returned as it stands and may be left without its
                // normal redraw.
                Program.LogEx(exception);
            }
            return cellElement;
        }
    }
}
