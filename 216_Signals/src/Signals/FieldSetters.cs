/*
 * Writes a text value into the single data entry field of a cell, refusing cells whose nested
 * cells hold a grouped hole. InsertFieldData first asks EnterDataFieldCellCanBeModified, which
 * blocks a cell only when it both contains a data field and contains a nested cell in which a
 * solid closed complex shape encloses a hole shape. Enclosure is tested by vertex-in-polygon
 * checks plus an area comparison. The public Block overload loads a cell from its library to
 * report whether it has a data field.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Bentley.Interop.MicroStationDGN;
using Common;

namespace Signals
{
    internal static class FieldSetters
    {
        /// <summary>
        /// Collects the start point of each line or arc sub-element in order, giving the shape's
        /// vertices; other sub-element types add nothing.
        /// </summary>
        static Point3d[] GetVerticesFromComplextShape(ComplexShapeElement complexShape)
        {
            List<Point3d> points = new List<Point3d>();

            ElementEnumerator enumerator = complexShape.GetSubElements();
            enumerator.Reset();
            while(enumerator.MoveNext())
            {
                Element element = (Element)enumerator.Current;
                if (element.IsLineElement())
                    points.Add(element.AsLineElement().StartPoint);
                else if (element.IsArcElement())
                    points.Add(element.AsArcElement().StartPoint);
            }

            // Repeats the first vertex to close the ring, so a square of four lines yields five
            // points; a shape with no line or arc parts makes points[0] throw.
            points.Add(points[0]);
            return points.ToArray();
        }

        /// <summary>
        /// The big shape counts as enclosing when no vertex of the small one gets a negative result
        /// from Point3dInPolygonXY, which compares in XY with tolerance 0.001; the first negative
        /// result, or any exception, returns false.
        /// </summary>
        static bool CheckIfBigShapeEnclosesSmallShape(ComplexShapeElement bigComplexShape, ComplexShapeElement smallComplexShape)
        {
            try
            {
                Point3d[] vertices = GetVerticesFromComplextShape(smallComplexShape);
                Point3d[] bigVertices = GetVerticesFromComplextShape(bigComplexShape);
                for (int i = 0; i < vertices.Count(); i++)
                {
                    if (0 > Program.Microstation.Point3dInPolygonXY(vertices[i], bigVertices, 0.001))
                    {
                        return false;
                    }
                }
            }
            catch (Exception e)
            {
                Console.WriteLine("EXCEPTION - CheckIfBigShapeEnclosesSmallShape:" + e.Message);
                return false;
            }
            return true;
        }

        /// <summary>
        /// Searches the cell's direct sub-elements for a closed hole shape lying inside
        /// complexShape; the shape passed in is a non-hole, so it cannot match itself.
        /// </summary>
        static bool EnclosesShapeWithHole(CellElement cell, ComplexShapeElement complexShape)
        {
            ElementEnumerator enumerator = cell.GetSubElements();
            enumerator.Reset();
            while(enumerator.MoveNext())
            {
                Element element = (Element)enumerator.Current;
                if(element.IsComplexShapeElement())
                {
                    if (element.AsComplexShapeElement().IsClosedElement() && element.AsComplexShapeElement().IsHole)
                    {
                        // The hole's vertices must lie within the outer shape, and its area must
                        // not exceed the outer shape's.
                        if (CheckIfBigShapeEnclosesSmallShape(complexShape, element.AsComplexShapeElement()) &&
                            complexShape.Area() >= element.AsComplexShapeElement().Area())
                            return true;
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// A cell counts as a grouped hole when one of its closed, non-hole complex shapes encloses
        /// one of its hole shapes.
        /// </summary>
        static bool IsGroupedHoleElement(CellElement cell)
        {
            ElementEnumerator enumerator = cell.GetSubElements();
            enumerator.Reset();
            while (enumerator.MoveNext())
            {
                Element element = (Element)enumerator.Current;

                if (element.IsComplexShapeElement())
                {
                    if (element.AsComplexShapeElement().IsClosedElement() && element.AsComplexShapeElement().IsHole == false)
                    {
                        if (EnclosesShapeWithHole(cell, element.AsComplexShapeElement()))
                            return true;
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Only nested cells one level down are checked; shapes lying directly in cell are not
        /// tested.
        /// </summary>
        static bool CellContainsGroupedHole(CellElement cell)
        {
            ElementEnumerator enumerator = cell.GetSubElements();
            enumerator.Reset();
            while(enumerator.MoveNext())
            {
                Element element = (Element)enumerator.Current;
                if(element.IsCellElement())
                {
                    if (IsGroupedHoleElement(element.AsCellElement()))
                        return true;
                }
            }
            return false;
        }

        /// <summary>
        /// True when any direct text sub-element has at least one data entry region.
        /// </summary>
        static bool CellContainsEnterDataField(CellElement cell)
        {
            ElementEnumerator enumerator = cell.GetSubElements();
            enumerator.Reset();
            while(enumerator.MoveNext())
            {
                Element element = (Element)enumerator.Current;
                if(element.IsTextElement())
                {
                    if (element.AsTextElement().DataEntryRegionsCount > 0)
                        return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Attaches the block's library and creates its cell at the origin to inspect it; a null
        /// block, an empty path or name, or any exception returns false.
        /// </summary>
        public static bool CellContainsEnterDataField(Block block)
        {
            if (block == null)
                return false;

            if (string.IsNullOrEmpty(block.LibraryFilePath) || string.IsNullOrEmpty(block.Name))
                return false;

            try
            {
                Program.Microstation.AttachCellLibrary(block.LibraryFilePath,MsdConversionMode.msdConversionModePrompt);
                CellElement cellElemnt = Program.Microstation.CreateCellElement3(block.Name, Program.Microstation.Point3dZero(), true);
                return CellContainsEnterDataField(cellElemnt);
            }
            catch (Exception e)
            {
                Common.LogUtility.LogEx(e);
            }
            return false;
        }

        /// <summary>
        /// Cells without a data field are always modifiable; a cell with one is blocked only by a
        /// grouped hole.
        /// </summary>
        private static bool EnterDataFieldCellCanBeModified(CellElement cell)
        {
            if (CellContainsEnterDataField(cell))
                return(CellContainsGroupedHole(cell) == false);

            return true;
        }

        /// <summary>
        /// Returns the same cellElement in all cases; a null or empty field leaves it untouched,
        /// and a blocked cell only produces a message and a log entry.
        /// </summary>
        public static CellElement InsertFieldData(CellElement cellElement, string field)
        {

            if (string.IsNullOrEmpty(field))
                return cellElement;

            if (!EnterDataFieldCellCanBeModified(cellElement))
            {
                string message = "Cell contains a grouped hole. Unable to change field data.";
                Program.Microstation.MessageCenter.AddMessage(message, "", MsdMessageCenterPriority.msdMessageCenterPriorityInfo, false);
                Common.LogUtility.LogError(message);
                return cellElement;
            }

            // Erases the old display first, so the normal redraw below shows the changed text in
            // its place.
            cellElement.Redraw(MsdDrawingMode.msdDrawingModeErase);
            try
            {
                int index = 0;
                cellElement.ResetElementEnumeration();
                // Walks sub-elements with an index; each is copied, changed and written back with
                // ReplaceCurrentElement so the change lands in the cell.
                while(cellElement.MoveToNextElement(true, ref index))
                {
                    Element element = (Element)cellElement.CopyCurrentElement();
                    if(element.IsTextElement())
                    {
                        // Only the first text element with exactly one region is changed, and the
                        // loop stops after it; a text with two or more regions stops the loop with
                        // no change.
                        if(element.AsTextElement().DataEntryRegionsCount == 0)
                            continue;

                        if(element.AsTextElement().DataEntryRegionsCount > 1)
                        {
                            Common.LogUtility.LogError("Cell not supported because it contains more than one data entry region");
                            break;
                        }

                        element.AsTextElement().Text = field;
                        element.AsTextElement().set_DataEntryRegionText(1, field);
                        cellElement.ReplaceCurrentElement(element);
                        break;
                        
                    }
                }
                cellElement.Redraw(MsdDrawingMode.msdDrawingModeNormal);
                return cellElement;
            }
            catch (Exception e)
            {
                Common.LogUtility.LogEx(e);
            }
            return cellElement;
        }
    }
}
