using System;
using System.Collections.Generic;
using Bentley.Interop.MicroStationDGN;
using System.Linq;
using Common;

namespace PlaceBlockGroup
{
	/// <summary>
	/// Pairs a built cell with its position in the group, so the matching pay-item data can be
	/// attached once the cell is written.
	/// </summary>
	internal class PlaceElement
	{
		public PlaceElement(Element element, CellJustification.CellPosition cellPosition)
		{
			Element = element;
			CellPosition = cellPosition;
		}

		public Element Element { get; set; }
		public CellJustification.CellPosition CellPosition { get; set; }
	}

	/// <summary>
	/// This class contains methods used to determine the correct placemnet of a cell element, along with methods to attach
	/// the pay item data of the placed cells.
	/// </summary>
	internal class ElementBuilders
	{
		/// <summary>
		/// This list is shared with the caller. Cells are added here during CellGenerator and are
		/// written out by ProcessElements.
		/// </summary>
		private List<PlaceElement> PlaceElements;
		private Matrix3d ViewRotation;
		#region Properties
		/// <summary>
		/// Name of the cell to place.
		/// </summary>
		public string CellName { get; set; }
		/// <summary>
		/// Converts angle from degrees to radians.
		/// </summary>
		private double RotationAngle
		{
			get
			{
				// Converts the degrees in the settings to radians. For example, 90 becomes PI/2 ≈
				// 1.5708.
				return ((Math.PI / 180) * Properties.Settings.Default.userAngle);
			}
		}
		/// <summary>
		/// Takes a point and finds minimum distance from this point perpendicular to the element.
		/// Used for Chain Lines and Complex String cells. Returns the resulting point.
		/// </summary>
		/// <param name="element"></param>
		/// <param name="pointOnLine"></param>
		/// <returns></returns>
		private Point3d GetStartPoint(Element element, Point3d pointOnLine)
		{
			if (element.IsLineElement() || element.IsComplexStringElement())
				return LineStrings.FindClosestLine2Point(element.AsLineElement(), pointOnLine).StartPoint;
			return pointOnLine;
		}
		/// <summary>
		/// Takes a point and finds minimum distance from this point perpindicular to the element.
		/// Used for Chain Lines and Complex String cells. Returns the resulting point.
		/// </summary>
		/// <param name="element"></param>
		/// <param name="pointOnLine"></param>
		/// <returns></returns>
		private Point3d GetEndPoint(Element element, Point3d pointOnLine)
		{
			if (element.IsLineElement() || element.IsComplexStringElement())
				return LineStrings.FindClosestLine2Point(element.AsLineElement(), pointOnLine).EndPoint;
			return pointOnLine;
		}
		#endregion

		private Element ActiveElement { get; set; }

		/// <summary>
		/// Builds one cell at offsetPoint, fills its data field for the given position and rotates
		/// it according to the active angle type. The cell is then queued in PlaceElements. Any
		/// exception is logged, and the cell is not queued.
		/// </summary>
		public void CellGenerator(CellJustification.CellPosition cellPosition, Element element, Point3d offsetPoint, Point3d pointOnLine)
		{
			try
			{
				// reassines the element if it is a complex string element of closest element
				ActiveElement = element;
				if (ActiveElement.IsComplexStringElement())
				{
					// For a complex string, the nearest component is used, so that tangent angles
					// follow the local line or arc segment and not the string as a whole.
					ActiveElement = ElementUtility.GetClosestElementToPoint(ActiveElement.AsComplexStringElement(), offsetPoint);
				}

				double radianAngle = 0;
				CellElement newCell = Program.microstation.CreateCellElement3(CellName, ref offsetPoint, true);

				// populate the cell matching the CellPositionEnum
				if (cellPosition == CellJustification.CellPosition.Upstream)
				{
					newCell = FieldSetters.InsertFieldData(newCell, Properties.Settings.Default.userUpstreamField);
				}
				else if (cellPosition == CellJustification.CellPosition.Center)
				{
					newCell = FieldSetters.InsertFieldData(newCell, Properties.Settings.Default.userCenterField);
				}
				else if (cellPosition == CellJustification.CellPosition.Downstream)
				{
					newCell = FieldSetters.InsertFieldData(newCell, Properties.Settings.Default.userDownstreamField);
				}

				Transform.Rotation(ref newCell, offsetPoint);

				// The absolute branch returns early, so the tangent and perpendicular steps below
				// never apply to it.
				if (AngleType.IsAbsolute) // absolute, model angle
				{
					// radians rotation from ui
					double rotationAngle = RotationAngle;

					// ui reverse direction sums this method PI value
					if (Properties.Settings.Default.userReverseDirection)
						rotationAngle += Math.PI;

					// z view rotation, to align each cell
					Transform.ViewRotation(ref newCell, offsetPoint, ViewRotation);

					// ui angle value
					Transform.RotationByRadianAngle(ref newCell, offsetPoint, rotationAngle);

					// add to collection
					PlaceElements.Add(new PlaceElement(newCell, cellPosition));
					return;
				}
				else if (AngleType.IsRelative)// tangent, element relative
				{
					if (ActiveElement.IsArcElement())
					{
						var arcCenter = offsetPoint;
						// When the cell sits on the arc itself, the offset point cannot give a
						// direction, so the arc center is used to project the tangent.
						if (Program.microstation.Point3dEqualTolerance(ref offsetPoint, ref pointOnLine, 0.0001))
						{
							arcCenter = ActiveElement.AsArcElement().CenterPoint;
						}

						radianAngle = Transform.AngleFromPointsRelative(
							Transform.GetTangentProjection(ActiveElement.AsArcElement(), arcCenter, pointOnLine),
							pointOnLine,
							offsetPoint,
							pointOnLine);
					}
					else
					{
						radianAngle = Transform.AngleFromPointsRelative(
							GetStartPoint(ActiveElement, pointOnLine),
							GetEndPoint(ActiveElement, pointOnLine),
							offsetPoint, pointOnLine);
					}
					// Reversing adds PI, which turns the cell 180 degrees along the same line.
					if (Properties.Settings.Default.userReverseDirection)
						radianAngle += Math.PI;
				}
				// This is not an else branch, so when the perpendicular flag is set its angle
				// replaces any tangent angle computed above.
				if (AngleType.IsPerpendicular) // perpendicular, element relative
				{
					radianAngle = Transform.AngleFromPointsPerpendicular(offsetPoint, pointOnLine);
				}

				// do the rotation
				Transform.RotationByRadianAngle(ref newCell, offsetPoint, radianAngle);

				// add to collection
				PlaceElements.Add(new PlaceElement(newCell, cellPosition));
			}
			catch (Exception exception)
			{
				Program.LogEx(exception);
			}
		}

		public void ProcessElements(int graphicGroup, ref Point3d Point, MsdDrawingMode DrawMode)
		{
            // Each cell is redrawn in the given mode, but it is only added to the model and given
            // pay-item data when the mode is Normal, so dynamic previews write nothing.
            if (PlaceElements.Count == 0)
            {
                return;
            }
            foreach (PlaceElement placeElement in PlaceElements)
			{
				placeElement.Element.Redraw(DrawMode);
				
				if (DrawMode == MsdDrawingMode.msdDrawingModeNormal)
				{
                    Program.microstation.ActiveModelReference.AddElement(placeElement.Element);
                    // The graphic group is set after AddElement, and Rewrite is needed to store
                    // the change on the element that is already in the model.
                    placeElement.Element.GraphicGroup = graphicGroup;
					placeElement.Element.Rewrite();

					PayItemItemTypes attacher = new PayItemItemTypes(placeElement.CellPosition);
					attacher.Attach(placeElement.Element);

					if (IsLightPoleCell(placeElement.Element))
					{
						attacher.AttachLightPole(placeElement.Element);
					}

					if (IsLoadCenterCell(placeElement.Element)) {
						attacher.AttachLoadCenter(placeElement.Element);
					}
				}
			}
        }



		string[] lightpolecells = { "PoleLum", "PoleLumSolid", "PoleLumRel", "EPoleLumRmv", "HighMastPole", "EHighMastPole", "LumUndrDeck"};
		private bool IsLightPoleCell(Element element)
		{
			if (element.IsCellElement())
			{
				foreach (string lightpolecell in lightpolecells)
				{
					// The test checks whether the list entry contains the cell name, not whether
					// they are equal. So a cell named "Pole" would also match "PoleLum".
					if (lightpolecell.Contains(element.AsCellElement().Name))
					{
						return true;
					}
				}
			}
			return false;
		}

		string[] loadcentercells = { "LoadCenter", "ELoadCenter" };
		private bool IsLoadCenterCell(Element element)
		{
			if (element.IsCellElement())
			{
				foreach (string loadcentercell in loadcentercells)
				{
					if (loadcentercell.Contains(element.AsCellElement().Name))
					{
						return true;
					}
				}
			}
			return false;
		}

		/// <summary>
		/// The view rotation is captured once here, so every cell in one placement uses the same
		/// view orientation.
		/// </summary>
		public ElementBuilders(List<PlaceElement> elements, View View)
		{
			PlaceElements = elements;
			ViewRotation = View.Rotation;
		}
	}
}
