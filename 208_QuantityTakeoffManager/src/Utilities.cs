/*
 * Reads Civil 3D alignments and surfaces from the active drawing and checks pay item identifiers.
 * The list and lookup methods each start a transaction on the active document's database, open
 * each returned object id for read, commit, and return the opened objects.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using Autodesk.AECC.Interop.Land;
using Autodesk.AECC.Interop.UiLand;

using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.DatabaseServices;

using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.UserSystemProfile;

using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;

using System.Windows.Forms;

using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace QuantityTakeoffManager
{
    class Utilities
    {
        readonly static string AeccAppProgId = "AeccXUiLand.AeccApplication.13.6";

        /// <summary>
        /// Returns each alignment in the active Civil document, ordered by name; an empty id
        /// collection yields an empty list.
        /// </summary>
        internal static List<Alignment> GetAlignments()
        {
            List<Alignment> alignments = new List<Alignment>();

            Database db = Application.DocumentManager.MdiActiveDocument.Database;
            ObjectIdCollection alignmentIds =
                CivilApplication.ActiveDocument.GetAlignmentIds();

            using(Transaction tx = db.TransactionManager.StartTransaction())
            {
                foreach(ObjectId alignmentId in alignmentIds)
                {
                    Alignment alignment =
                        (Alignment)tx.GetObject(alignmentId, OpenMode.ForRead);
                    alignments.Add(alignment);
                }
                tx.Commit();
            }

            alignments = alignments.OrderBy(x => x.Name).ToList();
            return alignments;
        }

        /// <summary>
        /// Mirrors GetAlignments for surfaces: each id from the active Civil document is opened for
        /// read and cast to Surface, then the list is ordered by name.
        /// </summary>
        internal static List<Surface> GetSurfaces()
        {
            List<Surface> surfaces = new List<Surface>();

            Database db = Application.DocumentManager.MdiActiveDocument.Database;
            ObjectIdCollection surfaceIds =
                CivilApplication.ActiveDocument.GetSurfaceIds();

            using(Transaction tx = db.TransactionManager.StartTransaction())
            {
                foreach(ObjectId surfaceId in surfaceIds)
                {
                    Surface surface = (Surface)tx.GetObject(surfaceId, OpenMode.ForRead);
                    surfaces.Add(surface);
                }
                tx.Commit();
            }

            surfaces = surfaces.OrderBy(x => x.Name).ToList();
            return surfaces;
        }

        /// <summary>
        /// Scans alignments in id order and returns the first whose name equals alignmentName
        /// exactly, case included, or null when none matches.
        /// </summary>
        internal static Alignment GetAlignmentByName(string alignmentName)
        {
            Alignment alignment = null;

            Database db = Application.DocumentManager.MdiActiveDocument.Database;
            ObjectIdCollection alignmentIds =
                CivilApplication.ActiveDocument.GetAlignmentIds();

            using(Transaction tx = db.TransactionManager.StartTransaction())
            {
                foreach(ObjectId alignmentId in alignmentIds)
                {
                    Alignment a = (Alignment)tx.GetObject(alignmentId, OpenMode.ForRead);
                    if(a.Name == alignmentName)
                    {
                        alignment = a;
                        break;
                    }
                }
                tx.Commit();
            }

            return alignment;
        }

        /// <summary>
        /// Removes spaces, then requires each remaining character to be a digit: "0110 1" gives
        /// true and "0110-1" gives false. An empty or all-space id also gives true, since no
        /// character fails the test, and Char.IsDigit also accepts non-ASCII decimal digits.
        /// </summary>
        internal static bool IsNumericPayItemId(string payItemId)
        {
            bool isNumeric = true;

            string s = payItemId.Replace(" ", "");

            foreach(char c in s)
            {
                isNumeric = isNumeric && Char.IsDigit(c);
            }

            return isNumeric;
        }
    }
}
