/*
 * Places sign assemblies and sign posts in the active MicroStation model from dynamic-draw
 * callbacks. Each Draw method copies or creates a cell and applies annotation scale and rotations
 * about the origin. The rotations are the active angle, the user angle and, depending on the
 * rotation setting, the alignment tangent or the view rotation. The cell is then moved to the
 * cursor and redrawn in the given mode. Only in Normal mode does it join the model, get item types
 * and a graphic group, and optionally a connector line. SignsApp.Assembly2ConnectCell carries the
 * last placed assembly forward, so a later post placement can share its graphic group and connect
 * to it.
 */
using System;
using System.IO;
using Bentley.Interop.MicroStationDGN;
using MicroStationApp = Bentley.Interop.MicroStationDGN.Application;
using Properties = Dralelin.Properties;
using Bentley.RalmeNo.GeometryModel.SDK;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.SDK;
using Bentley.DgnPlatformNET;
using Bentley.MstnPlatformNET;
using Bentley.MstnPlatformNET.InteropServices;
using Bentley.GeometryNET;
using System.Collections.Generic;
using static Common.OrganizationUtility;
using Bentley.RalmeNo.Formatting;
using static Common.LogUtility;
using System.Linq;
using SignsCommon;
using Common;

namespace BraviLia
{
	internal static partial class PlacementGuide
	{
		/// <summary>
		/// Template cell that DrawSignPanelArray and DrawSignPanel copy on every call, so repeated
		/// dynamic frames never accumulate transforms on the template; it must be set before either
		/// method runs.
		/// </summary>
		static public CellElement AssemblyCell { get; set; }

		/// <summary>
		/// Read once when the type is first initialized, so it keeps that model even if the user
		/// later switches models; FromUor and ToUor query the active model on each call instead.
		/// </summary>
		internal static DgnModel m_activeModel = Session.Instance.GetActiveDgnModel();
		/// <summary>
		/// Also captured once at type initialization, not per call.
		/// </summary>
		internal static double m_defaultUnitsToMeters = FormatSettingsConstants.GetMasterUnitsToMeters();

		/// <summary>
		/// Copies into the active model with WriteElements off, so the copy is returned in memory
		/// and not written to the file, and with annotation scaling disabled during the copy.
		/// </summary>
		public static Bentley.DgnPlatformNET.Elements.Element Clone(this Bentley.DgnPlatformNET.Elements.Element elementToCopy)
		{
			Bentley.DgnPlatformNET.Elements.Element result;
			using (ElementCopyContext copyContext = new ElementCopyContext(SignsApp.GetActiveDgnModel()))
			{
				copyContext.WriteElements = false;
				copyContext.DisableAnnotationScaling = true;
				result = copyContext.DoCopy(elementToCopy);
				return result;
			}
		} //	Clone()
		/// <summary>
		/// Same copy as Clone, exposed as an ordinary static call rather than an extension method.
		/// </summary>
		public static Bentley.DgnPlatformNET.Elements.Element XClone(Bentley.DgnPlatformNET.Elements.Element elementToCopy)
		{
			Bentley.DgnPlatformNET.Elements.Element result;
			using (ElementCopyContext copyContext = new ElementCopyContext(SignsApp.GetActiveDgnModel()))
			{
				copyContext.WriteElements = false;
				copyContext.DisableAnnotationScaling = true;
				result = copyContext.DoCopy(elementToCopy);
				return result;
			}
		} //	XClone()

		/// <summary>
		/// Transforms run in a fixed order: annotation scale, active angle, user angle (plus the
		/// tangent term in Relative mode), then a move to the cursor. All of them except the move
		/// act about the model origin, so the move has to come last or the cursor offset would be
		/// scaled and rotated too. Unlike DrawSignPanel, the user angle is applied in every mode
		/// here, and no view rotation is used.
		/// </summary>
		public static void DrawSignPanelArray(
			ref Point3d Point,
			View View,
			MsdDrawingMode DrawMode,
			Bentley.Interop.MicroStationDGN.Application oMSApp)
		{
			try
			{
				// A fresh copy per call keeps each dynamic frame independent of the previous one.
				CellElement AssemblyCellLocal = AssemblyCell.Clone().AsCellElement();
				CellElement pcell = null;
				// Changes the active setting itself, so annotation scale stays enabled after this
				// call returns.
				oMSApp.ActiveSettings.AnnotationScaleEnabled = true;
				Matrix3d scale = oMSApp.Matrix3dFromScale(PeltelinSigns.GetAnnoScale);

				// apply scale factor of active setting (e.g., 1/480 for 40:1 scale) 
				AssemblyCellLocal.Transform(oMSApp.Transform3dFromMatrix3dAndFixedPoint3d(ref scale, oMSApp.Point3dZero()));
				// always apply active angle rotation 
				AssemblyCellLocal.Transform(oMSApp.Transform3dFromMatrix3dAndFixedPoint3d(
					oMSApp.Matrix3dFromVectorAndRotationAngle(oMSApp.Point3dFromXYZ(0, 0, 1),
					oMSApp.ActiveSettings.Angle), oMSApp.Point3dZero()));

				// Degrees to radians; for example, a user angle of 90 becomes about 1.5708.
				double angle = Properties.Settings.Default.userAngle * (Math.PI / 180);
				if (Properties.Settings.Default.userRotation == "Relative")
				{
					var dPoint3d = PointUtility.ConvertComPointToNetPoint(Point);
					// The cursor is projected perpendicularly onto the current alignment with a
					// tolerance of 0.0001, and the result is converted back to a COM point.
					Point3d projectionPoint = PointUtility.ConvertNetPointToComPoint(PeltelinSigns.m_al.LinearGeometry.ProjectPointOnPerpendicular(dPoint3d, 0.0001).Coordinates);
					// tangent angle
					double tangentAngle = Math.Atan2(projectionPoint.Y - Point.Y, projectionPoint.X - Point.X);
					// Subtracting π turns the cursor-to-alignment direction into the facing angle;
					// for example, if the projection lies straight below the cursor, the tangent
					// angle is −π/2, and a user angle of 0 gives −3π/2, which is the same as +π/2.
					angle += tangentAngle - Math.PI;
				}
				AssemblyCellLocal.Transform(oMSApp.Transform3dFromMatrix3dAndFixedPoint3d(
					oMSApp.Matrix3dFromVectorAndRotationAngle(oMSApp.Point3dFromXYZ(0, 0, 1), angle), oMSApp.Point3dZero()));

				// to reposition to origin to cursor
				Transform3d transform = oMSApp.Transform3dFromPoint3d(ref Point);
				AssemblyCellLocal.Transform(transform);
				// In dynamic modes this only draws the cell transiently; the model is untouched
				// until Normal mode.
				AssemblyCellLocal.Redraw(DrawMode);
				oMSApp.ActiveModelReference.PropagateAnnotationScale();
				// Normal mode is the accepted data point; only then is the cell persisted and
				// linked.
				if (DrawMode == MsdDrawingMode.Normal)
				{
					// Added before item types are attached, so the attachments land on the element
					// already in the model.
					oMSApp.ActiveModelReference.AddElement(AssemblyCellLocal);
					SignsItemTypeLibrary.AttachAssemblyItemType(AssemblyCellLocal, AlignmentUtility.CurrentAlignmentName);
					PlacementGuide.AttachPanelWithItemType(AssemblyCellLocal);

					// A combined assembly also carries post data, tagged with the station at the
					// cursor.
					if (PeltelinSigns.CurAssembly.Combined)
					{
						DPoint3d pt = new DPoint3d(Point.X, Point.Y, Point.Z);
						string station = PlacementGuide.GetStation(PeltelinSigns.m_al, pt);
						SignsItemTypeLibrary.AttachPostItemType(AssemblyCellLocal, station, AlignmentUtility.CurrentAlignmentName);
					}
					// A new group number is the fallback; an existing post for this assembly name
					// overrides it, so assembly and post end up in one graphic group.
					int iGraphicGroupNumber = SignsApp.microstation.UpdateGraphicGroupNumber();
					var ecPost = PeltelinSigns.FindPostFromAssemblyName(PeltelinSigns.CurAssembly.Name);
					if (ecPost != null)
					{
						var elem = SignsApp.microstation.ActiveModelReference.GetElementByID64((long)ecPost.ElementId);
						// If the found element is not a cell, pcell stays null and no connector is
						// drawn, but its graphic group is still adopted.
						if (elem.IsCellElement())
							pcell = elem.AsCellElement();
						iGraphicGroupNumber = elem.GraphicGroup;
					}
					AssemblyCellLocal.GraphicGroup = iGraphicGroupNumber;
					// Needed because GraphicGroup is changed after the element was added.
					AssemblyCellLocal.Rewrite();
					// Remembered so a following post placement can reuse its graphic group and
					// connect to it.
					SignsApp.Assembly2ConnectCell = AssemblyCellLocal;
					if (pcell != null)
					{
						// fromLocate is false, so no locate command is restarted after drawing.
						PlacementGuide.DrawConnectorLine(SignsApp.Assembly2ConnectCell, pcell, PeltelinSigns.CurAssembly.Name, false, iGraphicGroupNumber);
					}
				}
			} // try
			catch (Exception ex)
			{
				// Exceptions are logged and swallowed, so a failing frame does not end the
				// placement command.
				Common.LogUtility.LogEx(ex);
			} // catch ()
		} // DrawSignPanelArray()

		/// <summary>
		/// Differs from DrawSignPanelArray: the user angle is applied only in Absolute mode, no
		/// tangent term is used, the view rotation is added, the assembly item type gets an empty
		/// alignment name, and no connector is drawn.
		/// </summary>
		public static void DrawSignPanel(
			ref Point3d Point,
			View View,
			MsdDrawingMode DrawMode,
			Bentley.Interop.MicroStationDGN.Application oMSApp)
		{
			try
			{
				CellElement AssemblyCellLocal = AssemblyCell.Clone().AsCellElement();

				Matrix3d scale = oMSApp.Matrix3dFromScale(PeltelinSigns.GetAnnoScale);
				// apply scale factor of active setting (e.g., 1/480 for 40:1 scale) 
				AssemblyCellLocal.Transform(oMSApp.Transform3dFromMatrix3dAndFixedPoint3d(ref scale, oMSApp.Point3dZero()));

				// always apply active angle rotation 
				AssemblyCellLocal.Transform(oMSApp.Transform3dFromMatrix3dAndFixedPoint3d(
					oMSApp.Matrix3dFromVectorAndRotationAngle(oMSApp.Point3dFromXYZ(0, 0, 1),
					oMSApp.ActiveSettings.Angle), oMSApp.Point3dZero()));

				// In Relative mode, or any other value, no user angle is applied at all.
				if (Properties.Settings.Default.userRotation == "Absolute")
				{
					double angle = Properties.Settings.Default.userAngle * (Math.PI / 180);
					AssemblyCellLocal.Transform(oMSApp.Transform3dFromMatrix3dAndFixedPoint3d(
						oMSApp.Matrix3dFromVectorAndRotationAngle(oMSApp.Point3dFromXYZ(0, 0, 1),
						angle), oMSApp.Point3dZero()));
				} // if Properties.Settings.Default.UserRotation
				// Rotating by the view rotation keeps the panel oriented to the current view
				// regardless of how the view is turned.
				Transform3d vTransform = Transforms.ViewRotation(View);
				AssemblyCellLocal.Transform(vTransform);

				// reposition to origin to cursor
				Transform3d transform = oMSApp.Transform3dFromPoint3d(ref Point);
				AssemblyCellLocal.Transform(transform);

				AssemblyCellLocal.Redraw(DrawMode);
				if (DrawMode == MsdDrawingMode.Normal)
				{
					oMSApp.ActiveModelReference.AddElement(AssemblyCellLocal);
					SignsItemTypeLibrary.AttachAssemblyItemType(AssemblyCellLocal, "");
					PlacementGuide.AttachPanelWithItemType(AssemblyCellLocal);

					if (PeltelinSigns.CurAssembly.Combined)
					{
						DPoint3d pt = new DPoint3d(Point.X, Point.Y, Point.Z);
						string station = PlacementGuide.GetStation(PeltelinSigns.m_al, pt);
						SignsItemTypeLibrary.AttachPostItemType(AssemblyCellLocal, station, AlignmentUtility.CurrentAlignmentName);
					}
					int iGraphicGroupNumber = SignsApp.microstation.UpdateGraphicGroupNumber();
					var ecPost = PeltelinSigns.FindPostFromAssemblyName(PeltelinSigns.CurAssembly.Name);
					if (ecPost != null)
					{
						// Only the post's graphic group is taken; unlike the array variant, no
						// connector is drawn from here.
						iGraphicGroupNumber = SignsApp.microstation.ActiveModelReference.GetElementByID64((long)ecPost.ElementId).GraphicGroup;
					}
					AssemblyCellLocal.GraphicGroup = iGraphicGroupNumber;
					AssemblyCellLocal.Rewrite();
					SignsApp.Assembly2ConnectCell = AssemblyCellLocal;
				}
			} // try
			catch (Exception ex)
			{
				Common.LogUtility.LogEx(ex);
			} // catch ()
		} // DrawSignPanel()

		/// <summary>
		/// Stores the alignment element ID in a data block at offset 0, narrowed to a 32-bit int
		/// first, under PeltelinSigns.AttributeId; GetLocation reads the same attribute ID back as
		/// a string.
		/// </summary>
		private static void SetAlignmentID(CellElement cell)
		{
			dynamic dataBlock = (DataBlock)Utilities.ComApp.CreateObjectInMicroStation("MicroStationDGN.DataBlock");
			dataBlock.Offset = 0;

			var alignmentId = (int)PeltelinSigns.m_alignmentElementID;
			dataBlock.CopyLong(ref alignmentId, true);
			cell.AddUserAttributeData(PeltelinSigns.AttributeId, dataBlock);
		}

		/// <summary>
		/// Line from the cursor to the projected alignment point, placed on the jig label level;
		/// DrawPostAlignment shows it only during dynamics.
		/// </summary>
		public static LineElement GetJigLine(MicroStationApp oMSApp, Point3d projectionPoint, Point3d point)
		{
			LineElement jigLine = oMSApp.CreateLineElement2(null, ref point, ref projectionPoint);
			jigLine.Level = DrawingLevels.LevelFromName(Properties.Settings.Default.userLabelJigLayer);
			return jigLine;
		}

		private static TextNodeElement GetJiglabel(Point3d point, View view)
		{
			// DrawPostAlignment sets the PeltelinSigns post label values immediately before
			// calling this, then the label is turned with the view and moved to the cursor.
			TextNodeElement jigLabel = new DrawSignPostLabel().TextNodeElement;
			var viewRotation = Transforms.ViewRotation(view);
			jigLabel.Transform(viewRotation);
			var refPoint3dTransform = SignsApp.microstation.Transform3dFromPoint3d(ref point);
			jigLabel.Transform(refPoint3dTransform);
			var level = DrawingLevels.LevelFromName(Properties.Settings.Default.userLabelJigLayer);
			// Colored like the jig level so label and jig line match.
			jigLabel.Color = level.ElementColor;
			return jigLabel;
		}

		/// <summary>
		/// All four checks must pass: a current assembly, a post on it, a non-blank post library
		/// setting, and an existing library file.
		/// </summary>
		private static bool IsPostAlignmentDrawable()
		{
			if (PeltelinSigns.CurAssembly == null)
			{
				return false;
			}
			if (PeltelinSigns.CurAssembly.Post == null)
			{
				return false;
			}
			if (string.IsNullOrWhiteSpace(Properties.Settings.Default.userPostBlockLib))
			{
				return false;
			}
			// The path is plain concatenation, so any separator has to come from one of the two
			// parts.
			if (!File.Exists(PELTELINOrganization() + Properties.Settings.Default.userPostBlockLib))
			{
				return false;
			}
			return true;
		}

		public static void DrawPostAlignment(ref Point3d Point,
			View View,
			MsdDrawingMode DrawMode,
			Bentley.Interop.MicroStationDGN.Application oMSApp)
		{
			// Modify events stay disabled for the whole placement; they are re-enabled on the
			// early return and again after the try/catch.
			SignsApp.ModifyEventEnabled = false;
			try
			{
				if(!IsPostAlignmentDrawable())
				{
					SignsApp.ModifyEventEnabled = true;
					return;
				}

				// get sign post block
				var postData = PeltelinSigns.CurAssembly.Post;
				CellElement postCellElement = CellCache.GetCellElement(postData);

				// select layer
	            try
	            {
					// A missing or invalid layer is logged and skipped, leaving the cell on its
					// existing level.
					var layer = SignsApp.appSettings.GetPostLayer(postData.State);
					postCellElement.Level = SignsApp.microstation.ActiveDesignFile.Levels.Find(layer);
				}catch(Exception ex)
	            {
					LogEx(ex);
	            }

				// always apply active angle rotation 
				postCellElement.Transform(oMSApp.Transform3dFromMatrix3dAndFixedPoint3d(
					oMSApp.Matrix3dFromVectorAndRotationAngle(oMSApp.Point3dFromXYZ(0, 0, 1),
					oMSApp.ActiveSettings.Angle), oMSApp.Point3dZero()));

				// block apply roation -90 deg to be along alignment tangent
				double angle = Properties.Settings.Default.userAngle * (Math.PI / 180) - Math.PI / 2;

				//rotate with respect to tangent
				var refPoint = Point;
				// The angle starts as the user angle minus π/2 so the block lies along the
				// tangent. In Relative mode refPoint becomes the alignment projection; otherwise
				// it stays the cursor, making the jig line zero length. For example, with a user
				// angle of 0 and the projection due east (tangent angle 0), the angle becomes −π/2
				// − π = −3π/2, which is the same as π/2.
				if (Properties.Settings.Default.userRotation == "Relative")
				{
					var dPoint3d = PointUtility.ConvertComPointToNetPoint(Point);
					refPoint= PointUtility.ConvertNetPointToComPoint(PeltelinSigns.m_al.LinearGeometry.ProjectPointOnPerpendicular(dPoint3d, 0.0001).Coordinates);
					double tangentAngle = Math.Atan2(refPoint.Y - Point.Y, refPoint.X - Point.X);
					angle += tangentAngle - Math.PI;
				}
				postCellElement.Transform(oMSApp.Transform3dFromMatrix3dAndFixedPoint3d(
					oMSApp.Matrix3dFromVectorAndRotationAngle(oMSApp.Point3dFromXYZ(0, 0, 1), angle), oMSApp.Point3dZero()));

				// to reposition to origin to cursor
				Transform3d transform = oMSApp.Transform3dFromPoint3d(ref Point);
				postCellElement.Transform(transform);

				DPoint3d pt = new DPoint3d(Point.X, Point.Y, Point.Z);
				// Computed once and used by both the jig label and the post item type.
				string station = PlacementGuide.GetStation(PeltelinSigns.m_al, pt);

				postCellElement.Redraw(DrawMode);
				// Dynamics show a jig line to the alignment and a label with pay item, state and
				// station.
				if (DrawMode != MsdDrawingMode.Normal)
				{
					LineElement jigLine = PlacementGuide.GetJigLine(oMSApp, refPoint, Point);
					jigLine.Redraw(DrawMode);
					PeltelinSigns.PostLabelPayItem = postData.PayName;
					PeltelinSigns.PostLabelState = postData.State;
					PeltelinSigns.PostLabelStation = station;
					TextNodeElement jigLabel = PlacementGuide.GetJiglabel(Point, View);
					jigLabel.Redraw(DrawMode);
				}

				if (DrawMode == MsdDrawingMode.Normal)
				{
					oMSApp.ActiveModelReference.AddElement(postCellElement);
					SignsItemTypeLibrary.AttachPostItemType(postCellElement, station, AlignmentUtility.CurrentAlignmentName);

					// The post shares the last placed assembly's graphic group when one is held;
					// otherwise it takes a new number.
					int iGraphicGroupNumber = SignsApp.microstation.UpdateGraphicGroupNumber();
					if (SignsApp.Assembly2ConnectCell != null)
					{
						iGraphicGroupNumber = SignsApp.Assembly2ConnectCell.GraphicGroup;
					}
					postCellElement.GraphicGroup = iGraphicGroupNumber;
					// Written before Rewrite, so the alignment ID is saved along with the graphic
					// group change.
					SetAlignmentID(postCellElement);
					postCellElement.Rewrite();
					// A connector is drawn only when the setting is on and an assembly is waiting
					// to be connected.
					if(Properties.Settings.Default.userConnectOnPlace && SignsApp.Assembly2ConnectCell != null)
					{
						PlacementGuide.DrawConnectorLine(SignsApp.Assembly2ConnectCell, postCellElement, PeltelinSigns.CurAssembly.Name, false, iGraphicGroupNumber);
					}

					PostItemType postItem = new PostItemType(postCellElement);
					// A valid post placed with no assembly pending triggers an assembly import
					// from the post's item data.
					if (postItem.IsValid 
						&& SignsApp.Assembly2ConnectCell == null)
					{
						PeltelinSigns.ImportAssembly(postItem);
					}
					// Cleared in Normal mode only, after the post has been committed.
					PeltelinSigns.IsPlacementCmd = false;
				}
			}
			catch (Exception ex)
			{
				Common.LogUtility.LogEx(ex);
			}
			SignsApp.ModifyEventEnabled = true;
		} //	DrawPostAlignment()

		/// <summary>
		/// Attaches the post cell library and creates the block at the origin on every call,
		/// including dynamic frames. Absolute mode applies the user angle; Relative applies none;
		/// any other setting throws, and the catch logs it, so nothing is drawn. The post gets
		/// empty station and alignment item values.
		/// </summary>
		public static void DrawSignPosts(
			ref Point3d Point,
			View View,
			MsdDrawingMode DrawMode,
			Bentley.Interop.MicroStationDGN.Application oMSApp)
		{
			try
			{
				if(PeltelinSigns.CurAssembly == null)
	            {
					return;
	            }
				if (PeltelinSigns.CurAssembly.Post == null)
				{
					return;
				}
				if (string.IsNullOrWhiteSpace(Properties.Settings.Default.userPostBlockLib))
				{
					return;
				}
				var postData = PeltelinSigns.CurAssembly.Post;
				var postLibPath = PELTELINOrganization() + Properties.Settings.Default.userPostBlockLib;
				if(!File.Exists(postLibPath))
				{
					return;
				}

				oMSApp.AttachCellLibrary(postLibPath);
				CellElement postCell = oMSApp.CreateCellElement3(postData.BlockName, oMSApp.Point3dZero(), true);


				// select layer
				try
				{
					var layer = SignsApp.appSettings.GetPostLayer(postData.State);
					// Layer failures are ignored silently here, unlike DrawPostAlignment, which
					// logs them.
					postCell.Level = SignsApp.microstation.ActiveDesignFile.Levels.Find(layer);
				}
				catch
				{ }


				// always apply active angle rotation 
				postCell.Transform(oMSApp.Transform3dFromMatrix3dAndFixedPoint3d(
					oMSApp.Matrix3dFromVectorAndRotationAngle(oMSApp.Point3dFromXYZ(0, 0, 1),
					oMSApp.ActiveSettings.Angle), oMSApp.Point3dZero()));

				if (Properties.Settings.Default.userRotation == "Absolute")
				{
					double angle = Properties.Settings.Default.userAngle * (Math.PI / 180);
					postCell.Transform(oMSApp.Transform3dFromMatrix3dAndFixedPoint3d(
						oMSApp.Matrix3dFromVectorAndRotationAngle(oMSApp.Point3dFromXYZ(0, 0, 1),
						angle), oMSApp.Point3dZero()));
				} // if Properties.Settings.Default.UserRotation = Absolute
				else if (Properties.Settings.Default.userRotation != "Relative")
				{ throw new Exception("Invalid userRotation value"); }
				Transform3d vTransform = Transforms.ViewRotation(View);
				postCell.Transform(vTransform);

				// reposition to origin to cursor
				Transform3d transform = oMSApp.Transform3dFromPoint3d(ref Point);
				postCell.Transform(transform);

				postCell.Redraw(DrawMode);
				if (DrawMode == MsdDrawingMode.Normal)
				{
					oMSApp.ActiveModelReference.AddElement(postCell);
					SignsItemTypeLibrary.AttachPostItemType(postCell, "", "");

					int iGraphicGroupNumber = SignsApp.microstation.UpdateGraphicGroupNumber();
					if (SignsApp.Assembly2ConnectCell != null)
					{
						iGraphicGroupNumber = SignsApp.Assembly2ConnectCell.GraphicGroup;
					}
					postCell.GraphicGroup = iGraphicGroupNumber;
					postCell.Rewrite();

					if (Properties.Settings.Default.userConnectOnPlace)
					{
						// Called even when Assembly2ConnectCell is null; DrawConnectorLine then
						// returns without drawing.
						PlacementGuide.DrawConnectorLine(SignsApp.Assembly2ConnectCell, postCell, PeltelinSigns.CurAssembly.Name, false, iGraphicGroupNumber);
					}
					PeltelinSigns.IsPlacementCmd = false;
				}
			} // try
			catch (Exception ex)
			{
				Common.LogUtility.LogEx(ex);
			} // catch ()
		} // DrawSignPosts()

		/// <summary>
		/// Derives a rotation from the line direction. For a line from (0,0) to (1,1) the angle is
		/// π/4; a post gives −π/4 − π = −5π/4, and otherwise π/2 − π/4 = π/4. A negative XY cross
		/// product of (p − Point) and (p − line end) adds π, the result is negated, and 0 is
		/// returned if an exception is logged.
		/// </summary>
		static double RotationAngleFromLine(
			LineElement oLine,
			Point3d p,
			Point3d Point,
			MicroStationApp oMSApp,
			bool isPost)
		{
			try
			{
				double angle = Math.Atan2(oLine.EndPoint.Y - oLine.StartPoint.Y, oLine.EndPoint.X - oLine.StartPoint.X);
				if (isPost)
					angle = -angle - Math.PI;
				else
					angle = Math.PI / 2 - angle;
				var v0 = oMSApp.Point3dSubtract(p, Point);
				var v1 = oMSApp.Point3dSubtract(p, oLine.EndPoint);
				if (oMSApp.Point3dCrossProductXY(v0, v1) < 0)
					angle += Math.PI; // points are on opposite sides
				return -1 * angle;
			} // try
			catch (Exception ex)
			{
				Common.LogUtility.LogEx(ex);
			} // catch ()
			return 0;
		} // RotationAngleFromLine()

		/// <summary>
		/// Angle of the direction from p to Point, reduced by π/2 for posts; for example, p at
		/// (0,0) and Point at (0,2) give π/2, or 0 for a post. Returns 0 if an exception is logged.
		/// </summary>
		static double RotationFromProjectionsAndPoint(
			Point3d p,
			Point3d Point,
			bool isPost)
		{
			try
			{
				var oLine = SignsApp.microstation.CreateLineElement2(null, ref p, ref Point);
				var angle = Math.Atan2(oLine.EndPoint.Y - oLine.StartPoint.Y, oLine.EndPoint.X - oLine.StartPoint.X);
				if (isPost)
					angle -= Math.PI / 2;
				var v0 = SignsApp.microstation.Point3dSubtract(p, Point);
				var v1 = SignsApp.microstation.Point3dSubtract(p, oLine.EndPoint);
				if (SignsApp.microstation.Point3dCrossProductXY(v0, v1) < 0)
					angle += Math.PI; // points are on opposite sides
				return angle;
			} // try
			catch (Exception ex)
			{
				Common.LogUtility.LogEx(ex);
			} // catch ()
			return 0;
		} // RotationFromProjectionsAndPoint()

		static Point3d GetSPFromArc(CircularArc carc, MicroStationApp oMSApp)
		{
			LinearPoint lp = carc.StartPoint;
			return oMSApp.Point3dFromXYZ(lp.Coordinates.X, lp.Coordinates.Y, lp.Coordinates.Z);
		}

		static Point3d GetEPFromArc(CircularArc carc, MicroStationApp oMSApp)
		{
			LinearPoint lp = carc.EndPoint;
			return oMSApp.Point3dFromXYZ(lp.Coordinates.X, lp.Coordinates.Y, lp.Coordinates.Z);
		}

		static Point3d GetMidPtFromArc(CircularArc carc, MicroStationApp oMSApp)
		{
			// Midpoint measured along the arc at half its length, with zero offset, rather than
			// the chord midpoint.
			LinearPoint lp = carc.GetPointAtDistanceOffset(carc.Length * 0.5, 0.0);
			return oMSApp.Point3dFromXYZ(lp.Coordinates.X, lp.Coordinates.Y, lp.Coordinates.Z);
		}

		/// <summary>
		/// Converts from UORs to master units by removing the global origin and dividing by
		/// UorPerMaster; for example, with 10000 UORs per master unit and origin 0, an X of 25000
		/// becomes 2.5.
		/// </summary>
		public static DPoint3d FromUor(this DPoint3d p)
		{
			var dm = Session.Instance.GetActiveDgnModel();
			var mi = dm.GetModelInfo();
			var upm = mi.UorPerMaster;
			var go = mi.GlobalOrigin;
			return new DPoint3d((p.X - go.X) / upm, (p.Y - go.Y) / upm, (p.Z - go.Z) / upm);
		}
		/// <summary>
		/// Inverse of FromUor: a master-unit X of 2.5 with 10000 UORs per master unit and origin 0
		/// becomes 25000.
		/// </summary>
		public static DPoint3d ToUor(this DPoint3d p)
		{
			// Reads the active model on each call, as FromUor does.
			var dm = Session.Instance.GetActiveDgnModel();
			var mi = dm.GetModelInfo();
			var upm = mi.UorPerMaster;
			var go = mi.GlobalOrigin;
			return new DPoint3d(p.X * upm + go.X, p.Y * upm + go.Y, p.Z * upm + go.Z);
		}

		/// <summary>
		/// Returns an empty string when there is no alignment. Otherwise the master-unit point is
		/// converted to meters before projecting with a 0.0001 tolerance; the timer is disposed
		/// when the using block exits.
		/// </summary>
		public static string GetStation(Alignment alignment, DPoint3d point)
		{
			using (var tm = TimerManager.CreateTimer("PlacementGuide.GetStation"))

			{
				if (alignment == null) return String.Empty;
				DPoint3d meterPoint = PointUtility.ConvertNetPointMastertoMeter(point);
				Bentley.RalmeNo.LinearGeometry.LinearPoint plp = alignment.LinearGeometry.ProjectPointOnPerpendicular(meterPoint, 0.0001);
				return GetStationFromPoint(alignment, plp);
			} // using
		} // GetStation()

		/// <summary>
		/// Precision is derived from the trimmed setting's length and logged on every read. One
		/// character gives 0; otherwise it is the length minus 2, so "0.00" gives 2, and a blank
		/// setting gives −2.
		/// </summary>
		static private int stationprecision
		{
			get {
				LogError($"station precision = " + Properties.Settings.Default.userStationPrecision.Trim().Length);
				if (Properties.Settings.Default.userStationPrecision.Trim().Length==1) return 0;
				return Properties.Settings.Default.userStationPrecision.Trim().Length - 2; 
			}
		}
		/// <summary>
		/// Returns the first attribute block's string under PeltelinSigns.AttributeId, or an empty
		/// string when the cell has none.
		/// </summary>
		private static string GetLocation(CellElement cell)
		{
			string locData = "";

			var addedUserAttributeData = cell.GetUserAttributeData(PeltelinSigns.AttributeId);
			if (addedUserAttributeData != null)
			{
				addedUserAttributeData[0].CopyString(ref locData, false);
			}
			return locData;
		} // GetLocation()

		static void LogPropertyNames(Bentley.DgnPlatformNET.DgnEC.IDgnECInstance ecInstance)
		{
			// Walks every property the enumerator yields and logs each access string with its
			// running index.
			var iterator = ecInstance.GetEnumerator(true, true);
			int i = 0;
			while (iterator.MoveNext())
			{
				LogError($"property[{i}] = {iterator.Current.AccessString}");
				++i;
			}
		}

		static void SetPropertyValue(Bentley.DgnPlatformNET.DgnEC.IDgnECInstance ecInstance, string name, string value)
		{
			var property = ecInstance.GetPropertyValue(name);
			// Unknown property names are ignored; each successful set writes changes immediately.
			if (property != null)
			{
				property.StringValue = value;
				ecInstance.WriteChanges();
			}
		}
		/// <summary>
		/// Walks the cell's sub-elements from the start; each nested cell gets a panel item type
		/// tagged with the current assembly name.
		/// </summary>
		private static void AttachPanelWithItemType(CellElement assemblyCell)
		{
			var sub = assemblyCell.GetSubElements();
			sub.Reset();
			while (sub.MoveNext())
			{
				var el = (Bentley.Interop.MicroStationDGN.Element)sub.Current;
				if (el.IsCellElement())
				{
					new PanelItemType(el).Attach(PeltelinSigns.CurAssembly.Name);
				}
			}
		}
		/// <summary>
		/// Line from the post's XY range center to the assembly's; Z is left at its default.
		/// </summary>
		private static LineElement ConstructTempLine(CellElement assemblyCellElement, CellElement postCellElement)
		{
			Point3d p1Point = new Point3d()
			{
				X = (postCellElement.Range.High.X + postCellElement.Range.Low.X) / 2,
				Y = (postCellElement.Range.High.Y + postCellElement.Range.Low.Y) / 2
			};
			Point3d p0Point = new Point3d()
			{
				X = (assemblyCellElement.Range.High.X + assemblyCellElement.Range.Low.X) / 2,
				Y = (assemblyCellElement.Range.High.Y + assemblyCellElement.Range.Low.Y) / 2
			};
			return SignsApp.microstation.CreateLineElement2(null, ref p1Point, ref p0Point);
		} // ConstructTempLine()

		/// <summary>
		/// Reads the Z rotation from the cell's matrix; if the matrix is not a pure XY rotation the
		/// angle stays 0, giving −π after the offset.
		/// </summary>
		public static double GetAssemblyRotation(CellElement assemblyCellElement)
		{
			Matrix3d transform = assemblyCellElement.Rotation;
			double assemblyOrient = 0;
			// from Matrix3d to X-Y angle (rotation about Z angle)
			SignsApp.microstation.Matrix3dIsXYRotation(ref transform, ref assemblyOrient);
			// -180 deg rotation to be along tangent
			assemblyOrient -= Math.PI;
			return assemblyOrient;
		} // GetAssemblyRotation()

		/// <summary>
		/// Rotates a copy about its range center by the negated orientation and takes that copy's
		/// range box as a closed five-point outline: low, upper-left, high, lower-right, low. The
		/// outline is then rotated back, so it fits the cell tighter than its axis-aligned range
		/// would.
		/// </summary>
		public static ShapeElement GetRangeShape(CellElement cellElement)
		{
			var rotation = cellElement.Rotation;
			Point3d center = new Point3d()
			{
				X = (cellElement.Range.High.X + cellElement.Range.Low.X) / 2,
				Y = (cellElement.Range.High.Y + cellElement.Range.Low.Y) / 2
			};
			double assemblyOrient = GetAssemblyRotation(cellElement);
			var clone = cellElement.Clone().AsCellElement();
			clone.RotateAboutZ(ref center, -assemblyOrient);

			var vertice = new List<Point3d>();
			vertice.Add(clone.Range.Low);
			var p = clone.Range.Low;
			p.Y = clone.Range.High.Y;
			vertice.Add(p);
			vertice.Add(clone.Range.High);
			p = clone.Range.Low;
			p.X = clone.Range.High.X;
			vertice.Add(p);
			vertice.Add(clone.Range.Low);

			ShapeElement rangeShape =
				SignsApp.microstation.CreateShapeElement1(null, vertice.ToArray(), MsdFillMode.NotFilled);

			clone.RotateAboutZ(ref center, assemblyOrient);
			rangeShape.RotateAboutZ(ref center, assemblyOrient);
			return rangeShape;
		} // GetRangeShape()


		/// <summary>
		/// Connects the two cells at their outlines rather than their centers: the center-to-center
		/// line is cut at the first intersection with each outline, and those two points become the
		/// connector. For example, with two 2×2 boxes centered at (0,0) and (10,0), the connector
		/// runs from (1,0) to (9,0).
		/// </summary>
		public static void DrawConnectorLine(CellElement assemblyCellElement, CellElement postCellElement, string assemblyName, bool fromLocate, int graphicGroup)
		{
			if (assemblyCellElement == null || postCellElement == null)
			{
				return;
			}
			var tempLine = ConstructTempLine(assemblyCellElement, postCellElement);
			var assemblyShape = GetRangeShape(assemblyCellElement);
			var postShape = GetRangeShape(postCellElement);
			var points = assemblyShape.GetIntersectionPoints(tempLine, SignsApp.microstation.Matrix3dIdentity());
			// No intersection with the assembly outline means nothing is drawn.
			if (points.Count() == 0)
			{
				return;
			}
			var p0 = points[0];
			points = postShape.GetIntersectionPoints(tempLine, SignsApp.microstation.Matrix3dIdentity());
			// Likewise, nothing is drawn if the line misses the post outline.
			if (points.Count() == 0)
			{
				return;
			}
			var p1 = points[0];
			LineElement line = SignsApp.microstation.CreateLineElement2(null, ref p0, ref p1);
			line.Level = DrawingLevels.LevelFromName(Properties.Settings.Default.userConnectorLayer);
			line.Redraw();
			SignsApp.microstation.ActiveModelReference.AddElement(line);
			var assemblyElementInstanceId = ElementUtility.GetElementInstanceId(assemblyCellElement);
			var postElementInstanceId = ElementUtility.GetElementInstanceId(postCellElement);
			// Links the connector to both cells by their element instance IDs under the assembly
			// name.
			SignsItemTypeLibrary.AttachConnectorItemType(line, assemblyName, assemblyElementInstanceId, postElementInstanceId);
			line.GraphicGroup = graphicGroup;
			// Rewrite saves the graphic group set after AddElement.
			line.Rewrite();

			// When the connection came from a locate, the DrawConnector locate starts again so
			// another pair can be picked.
			if (fromLocate)
			{
				SignsApp.microstation.CommandState.StartLocate(new DrawConnector());
			}
		} // DrawConnectorLine()

	} //	public static partial class PlacementGuide
}
