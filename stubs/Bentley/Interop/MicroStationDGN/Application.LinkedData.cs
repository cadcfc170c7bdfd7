// Stand-in for the host's COM application (Bentley.Interop.MicroStationDGN.Application): the matrix helpers, cells made
// from elements, text nodes with a rotation and the message-centre message the linked data manager (076_App) calls.
using System.Collections.Generic;
using System.Linq;
using Bentley.Host;

namespace Bentley.Interop.MicroStationDGN
{
    public partial class Application
    {
        /// <summary>The inverse of a rotation (its transpose).</summary>
        public Matrix3d Matrix3dInverse(ref Matrix3d Matrix)
        {
            Matrix3d m = Matrix;
            return new Matrix3d
            {
                RowX = new Point3d { X = m.RowX.X, Y = m.RowY.X, Z = m.RowZ.X },
                RowY = new Point3d { X = m.RowX.Y, Y = m.RowY.Y, Z = m.RowZ.Y },
                RowZ = new Point3d { X = m.RowX.Z, Y = m.RowY.Z, Z = m.RowZ.Z },
            };
        }

        /// <summary>A transform of the matrix alone (no translation).</summary>
        public Transform3d Transform3dFromMatrix3d(ref Matrix3d Matrix)
        {
            return new Transform3d { RowX = Matrix.RowX, RowY = Matrix.RowY, RowZ = Matrix.RowZ };
        }

        public Transform3d Transform3dFromMatrix3d(Matrix3d Matrix)
        {
            return Transform3dFromMatrix3d(ref Matrix);
        }

        /// <summary>
        /// A cell (not yet in a model) named CellName holding the elements, its origin at Origin (master units) and its
        /// range the elements' range.
        /// </summary>
        internal CellElement CreateCellElement1(string CellName, ref Element[] Elements, ref Point3d Origin, bool IsPointCell = false)
        {
            double uor = HostRuntime.ActiveModel == null ? 1 : HostRuntime.ActiveModel.UorPerMaster;
            ElementData cell = new ElementData { Type = "Cell", Level = HostRuntime.ActiveLevel };
            cell.Values["name"] = CellName;
            cell.Points.Add(new Bentley.GeometryNET.DPoint3d(Origin.X * uor, Origin.Y * uor, Origin.Z * uor));
            List<_Element> components = Elements.Where(e => e != null).Cast<_Element>().ToList();
            if (components.Count > 0)
            {
                Range3d[] ranges = components.Select(e => e.Range).ToArray();
                cell.Values["range"] = string.Join(",", new[] { ranges.Min(r => r.Low.X), ranges.Min(r => r.Low.Y), ranges.Max(r => r.High.X), ranges.Max(r => r.High.Y) }
                    .Select(v => (v * uor).ToString("R", System.Globalization.CultureInfo.InvariantCulture)));
            }
            Bentley.Host.Com.CellElementObject.Made.Add(cell, components);
            return (CellElement)Bentley.Host.Com.ElementObject.From(cell);
        }

        /// <summary>An empty text node as CreateTextNodeElement1, at the origin and turned by the rotation in plan.</summary>
        public TextNodeElement CreateTextNodeElement2(_Element Template, ref Point3d Origin, ref Matrix3d Rotation, bool IsTemplate, object Reserved)
        {
            TextNodeElement node = CreateTextNodeElement1(Template, ref Origin, ref Rotation);
            double radians = System.Math.Atan2(Rotation.RowY.X, Rotation.RowX.X);
            if (radians != 0)
                node.RotateAboutZ(Origin, radians);
            return node;
        }

        /// <summary>Prints a message-centre message (and its details) as the host's message centre lists it.</summary>
        public void ShowMessage(string Message, string Details = "", MsdMessageCenterPriority Priority = MsdMessageCenterPriority.msdMessageCenterPriorityInfo, bool OpenAlertDialog = false)
        {
            System.Console.WriteLine(Message + (string.IsNullOrEmpty(Details) ? "" : " - " + Details));
        }
    }
}
