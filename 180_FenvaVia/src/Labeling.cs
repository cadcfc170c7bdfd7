/*
 * Attaches borehole labels from an XML borehole model to Civil 3D section-view geometry as AEC
 * property sets. Objects come from a user selection or from crossing-window selections over every
 * section view of a named alignment. Four ranking methods parse a hole number from each entity
 * name and give each qualifying object a rank. CreateLasbelPropertySet2 uses that rank to pick a
 * label from lists built from the XML (borehole ids, 0 h and 24 h water dates, stratum ids),
 * attaches it, and recolours strata cylinders. SaveCurrentZoomExtent and RestoreZoomExtent share
 * the static savedView, so a save must come before a restore.
 */
using Autodesk.Aec.DatabaseServices;
using Autodesk.Aec.PropertyData.DatabaseServices;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.AutoCAD.Runtime;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;
using PELTELIN.CADD.Common.Xml;
using System;
using System.Collections.Generic;
using System.Dynamic;
using System.Linq;
using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace FenvaVia
{
    class Labeling
    {
        /// <summary>
        /// Holds the last view captured by SaveCurrentZoomExtent; stays null until that method
        /// runs, and RestoreZoomExtent applies whatever it holds.
        /// </summary>
        static ViewTableRecord savedView;

        /// <summary>
        /// Prompts for a selection and returns the selected objects that are neither projection section labels nor on the Tables layer
        /// </summary>
        public static List<ObjectId> SelectViewForLables()
        {
            // Only the active drawing is used, so the selection and the transaction below both
            // work on it.
            Document doc = Application.DocumentManager.MdiActiveDocument;
            Database db = doc.Database;
            Editor ed = doc.Editor;
            List<ObjectId> ids = new List<ObjectId>();

            // Prompt for selection
            PromptSelectionOptions promptOptions = new PromptSelectionOptions();
            promptOptions.MessageForAdding = "\nSelect Borehole cross-sections";
            PromptSelectionResult res = ed.GetSelection(promptOptions);
            // A cancelled or empty prompt returns an empty list rather than null.
            if (res.Status != PromptStatus.OK) return ids;


            // Process the selected objects
            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                foreach (ObjectId id in res.Value.GetObjectIds())
                {
                    try
                    {
                        // The `as` cast gives null for objects that are not AEC entities. Reading
                        // DisplayName then throws, and the empty catch drops the object, so only
                        // AEC entities can reach the result.
                        Autodesk.Aec.DatabaseServices.Entity entity = tr.GetObject(id, OpenMode.ForRead) as Autodesk.Aec.DatabaseServices.Entity;
                        // Matching objects fall through the empty branch; everything else is kept
                        // in selection order. The transaction is never committed because nothing
                        // is modified.
                        if (entity.DisplayName == "Projection Section Label" || entity.Layer == "Tables")
                        {
                        }
                        else
                        {
                            ids.Add(id);
                        }
                    }
                    catch { }
                }
            }

            return ids;
        }
        /// <summary>
        /// Ranks strata cylinders by hole number. Names are split on '-' and the last piece on '('
        /// to get an integer: a name ending "-7(2)" yields 7. Only the first object seen per hole
        /// number is kept. The distinct numbers are sorted ascending and ranked from 0, so holes
        /// 12, 3 and 7 give hole 3 rank 0, hole 7 rank 1 and hole 12 rank 2. The returned
        /// dictionary maps object id to rank.
        /// </summary>
        public static System.Collections.Generic.Dictionary<ObjectId, int> SelectViewCylinderForLables(List<ObjectId> objectList)
        {
            Document doc = Application.DocumentManager.MdiActiveDocument;
            Database db = doc.Database;
            Editor ed = doc.Editor;

            System.Collections.Generic.Dictionary<int, ObjectId> Holes = new System.Collections.Generic.Dictionary<int, ObjectId>();
            System.Collections.Generic.Dictionary<ObjectId, int> HolesId = new System.Collections.Generic.Dictionary<ObjectId, int>();
            System.Collections.Generic.List<int> ints = new System.Collections.Generic.List<int>();

            // The lock is taken before the per-object transactions below.
            doc.LockDocument();

            foreach (ObjectId id in objectList)
            {
                using (Transaction tr = db.TransactionManager.StartTransaction())
                {
                    // Non-Civil objects come back as null; their Name access fails inside the try
                    // and they are skipped, as are names whose number piece does not parse as an
                    // integer.
                    Autodesk.Civil.DatabaseServices.Entity entity = tr.GetObject(id, OpenMode.ForRead) as Autodesk.Civil.DatabaseServices.Entity;
                    try
                    {
                        if (entity.Name.Contains("Cylinder") && entity.Layer == "Geotech_Strata_em")
                        {
                            string[] nameParts = entity.Name.Split('-');
                            string lastPart = nameParts[nameParts.Length - 1];
                            string[] holeNumberParts = lastPart.Split('(');
                            // A repeated hole number is ignored, so later objects for the same
                            // hole get no rank.
                            if (!ints.Contains(Int32.Parse(holeNumberParts[0])))
                            {
                                ints.Add(Int32.Parse(holeNumberParts[0]));
                                Holes.Add(Int32.Parse(holeNumberParts[0]), id);

                            }
                        }

                    }
                    catch { }
                }

            }
            // Each number in ints was added to Holes in the same step, so the TryGetValue below
            // always finds an id.
            ints.Sort();
            int count = 0;
            foreach (int i in ints)
            {
                ObjectId objectId;
                Holes.TryGetValue(i, out objectId);
                HolesId.Add(objectId, count);
                count++;
            }


            return HolesId;
        }
        /// <summary>
        /// Ranks objects the same way for point objects on GeotechMisc whose name contains
        /// "AcadPoint"; duplicates keep the first object, and ranks run ascending from 0 by hole
        /// number.
        /// </summary>
        public static System.Collections.Generic.Dictionary<ObjectId, int> SelectViewPointForLables(List<ObjectId> objectList)
        {
            Document doc = Application.DocumentManager.MdiActiveDocument;
            Database db = doc.Database;
            Editor ed = doc.Editor;

            System.Collections.Generic.Dictionary<int, ObjectId> Holes = new System.Collections.Generic.Dictionary<int, ObjectId>();
            System.Collections.Generic.Dictionary<ObjectId, int> HolesId = new System.Collections.Generic.Dictionary<ObjectId, int>();
            System.Collections.Generic.List<int> ints = new System.Collections.Generic.List<int>();

            doc.LockDocument();

            foreach (ObjectId id in objectList)
            {
                using (Transaction tr = db.TransactionManager.StartTransaction())
                {
                    Autodesk.Civil.DatabaseServices.Entity entity = tr.GetObject(id, OpenMode.ForRead) as Autodesk.Civil.DatabaseServices.Entity;
                    try
                    {
                        if (entity.Name.Contains("AcadPoint") && entity.Layer == "GeotechMisc")
                        {
                            string[] nameParts = entity.Name.Split('-');
                            string lastPart = nameParts[nameParts.Length - 1];
                            string[] holeNumberParts = lastPart.Split('(');
                            if (!ints.Contains(Int32.Parse(holeNumberParts[0])))
                            {
                                ints.Add(Int32.Parse(holeNumberParts[0]));
                                Holes.Add(Int32.Parse(holeNumberParts[0]), id);

                            }
                        }

                    }
                    catch { }
                }

            }
            // Ascending order: the smallest hole number gets rank 0.
            ints.Sort();
            ints.Distinct();

            int count = 0;
            foreach (int i in ints)
            {
                ObjectId objectId;
                Holes.TryGetValue(i, out objectId);
                HolesId.Add(objectId, count );
                count++;
            }


            return HolesId;
        }
        /// <summary>
        /// Ranks 0 h water objects on Geotech_0Water_em with the same name parsing, but counts
        /// ranks down instead of up.
        /// </summary>
        public static System.Collections.Generic.Dictionary<ObjectId, int> SelectView0hrForLables(List<ObjectId> objectList)
        {
            Document doc = Application.DocumentManager.MdiActiveDocument;
            Database db = doc.Database;
            Editor ed = doc.Editor;

            System.Collections.Generic.Dictionary<int, ObjectId> Holes = new System.Collections.Generic.Dictionary<int, ObjectId>();
            System.Collections.Generic.Dictionary<ObjectId, int> HolesId = new System.Collections.Generic.Dictionary<ObjectId, int>();
            System.Collections.Generic.List<int> ints = new System.Collections.Generic.List<int>();

            doc.LockDocument();

            foreach (ObjectId id in objectList)
            {
                using (Transaction tr = db.TransactionManager.StartTransaction())
                {
                    Autodesk.Civil.DatabaseServices.Entity entity = tr.GetObject(id, OpenMode.ForRead) as Autodesk.Civil.DatabaseServices.Entity;
                    try
                    {
                        if (entity.Name.Contains("0hrWater") && entity.Layer == "Geotech_0Water_em")
                        {
                            string[] nameParts = entity.Name.Split('-');
                            string lastPart = nameParts[nameParts.Length - 1];
                            string[] holeNumberParts = lastPart.Split('(');
                            if (!ints.Contains(Int32.Parse(holeNumberParts[0])))
                            {
                                ints.Add(Int32.Parse(holeNumberParts[0]));
                                Holes.Add(Int32.Parse(holeNumberParts[0]), id);

                            }
                        }

                    }
                    catch { }
                }

            }
            ints.Sort();
            ints.Distinct();

            // Ranks start at Count - 1 and fall, so for holes 3, 7 and 12 the smallest gets 2 and
            // the largest gets 0.
            int count = ints.Count - 1;
            foreach (int i in ints)
            {
                ObjectId objectId;
                Holes.TryGetValue(i, out objectId);
                HolesId.Add(objectId, count);
                count--;
            }

            return HolesId;
        }
        /// <summary>
        /// Ranks 24 h water objects on Geotech_24Water_em; unlike the other three ranking methods
        /// there is no sort here.
        /// </summary>
        public static System.Collections.Generic.Dictionary<ObjectId, int> SelectView24hrForLables(List<ObjectId> objectList)
        {
            Document doc = Application.DocumentManager.MdiActiveDocument;
            Database db = doc.Database;
            Editor ed = doc.Editor;

            System.Collections.Generic.Dictionary<int, ObjectId> Holes = new System.Collections.Generic.Dictionary<int, ObjectId>();
            System.Collections.Generic.Dictionary<ObjectId, int> HolesId = new System.Collections.Generic.Dictionary<ObjectId, int>();
            System.Collections.Generic.List<int> ints = new System.Collections.Generic.List<int>();

            doc.LockDocument();

            foreach (ObjectId id in objectList)
            {
                using (Transaction tr = db.TransactionManager.StartTransaction())
                {
                    Autodesk.Civil.DatabaseServices.Entity entity = tr.GetObject(id, OpenMode.ForRead) as Autodesk.Civil.DatabaseServices.Entity;
                    try
                    {
                        if (entity.Name.Contains("24hrWater") && entity.Layer == "Geotech_24Water_em")
                        {
                            string[] nameParts = entity.Name.Split('-');
                            string lastPart = nameParts[nameParts.Length - 1];
                            string[] holeNumberParts = lastPart.Split('(');
                            if (!ints.Contains(Int32.Parse(holeNumberParts[0])))
                            {
                                ints.Add(Int32.Parse(holeNumberParts[0]));
                                Holes.Add(Int32.Parse(holeNumberParts[0]), id);
                            }
                        }
                    }
                    catch { }
                }
            }

            // Ranks follow the order in which hole numbers were first met in objectList, counting
            // down: an order of 7, 3, 12 gives 7 rank 2, 3 rank 1 and 12 rank 0.
            int count = ints.Count - 1;
            foreach (int i in ints)
            {
                ObjectId objectId;
                Holes.TryGetValue(i, out objectId);
                HolesId.Add(objectId, count);
                count--;
            }


            return HolesId;
        }
        //Create lables
        internal static void CreateLasbelPropertySet2(List<ObjectId> ids, BoreHolesXMLData boreHolesXMLData)
        {

            ids.Distinct();
            // Looks up the three property set definitions by name; the water definition serves
            // both the 0 h and the 24 h objects.
            ObjectId idPropSetCylinderLable = GeoTechTools.GetPropertySetDefinitionIdByName("Geotech Label");
            ObjectId idPropSetCylinder = GeoTechTools.GetPropertySetDefinitionIdByName("Geotech Strata");
            ObjectId idPropSetWater = GeoTechTools.GetPropertySetDefinitionIdByName("Geotech Water");

            
            // Each ranking method filters on a different layer name, so an object can be ranked in
            // at most one of these dictionaries.
            Dictionary<ObjectId, int> HolesIdCyliners = SelectViewCylinderForLables(ids);
            Dictionary<ObjectId, int> HolesIdPoints = SelectViewPointForLables(ids);
            Dictionary<ObjectId, int> HolesId24hrs = SelectView24hrForLables(ids);
            Dictionary<ObjectId, int> HolesId0hrs = SelectView0hrForLables(ids);

            Document doc = Application.DocumentManager.MdiActiveDocument;
            Database db = doc.Database;

            //Labes data
            List<string> borholeids = CreateIDLablesFromBoreholes(boreHolesXMLData);
            // A rank indexes straight into these lists. The id and water lists hold one entry per
            // borehole in XML order. The strata list holds every stratum of every borehole in
            // turn, so rank n picks the n-th flattened stratum. A rank at or beyond a list's Count
            // makes the indexer throw.
            List<string> borholes0hr = Create0hrLablesFromBoreholes(boreHolesXMLData);
            List<string> borholes24hr = Create24hrLablesFromBoreholes(boreHolesXMLData);
            List<string> borholestrata = CreateStrataLablesFromBoreholes(boreHolesXMLData);
            // An empty id list does nothing.
            if (ids.Count > 0)
            {
                int HolesId = 0;
                foreach (ObjectId objectID in ids)
                {
                    using (Transaction tr = db.TransactionManager.StartTransaction())
                    {
                        // Each object gets its own transaction and document lock, so a failure
                        // after a commit leaves earlier objects labelled.
                        doc.LockDocument();
                        Color Stratacolor = new Color();

                        // Objects that are not Civil entities skip to the next id without
                        // committing.
                        Autodesk.Civil.DatabaseServices.Entity entity = tr.GetObject(objectID, OpenMode.ForRead) as Autodesk.Civil.DatabaseServices.Entity;
                        if (entity == null) continue;
                        ObjectId testid = entity.Id;

                        // The layer names here match the ranking filters; an object on one of
                        // these layers with no rank, such as a duplicate hole number, gets no
                        // label.
                        if (entity.Layer == "Geotech_24Water_em")
                        {
                            if (HolesId24hrs.ContainsKey(objectID))
                            {
                                HolesId24hrs.TryGetValue(objectID, out int rank);
                                // AttachPropertySet starts its own transaction, which runs nested
                                // inside this one.
                                AttachPropertySet(borholes24hr[rank], objectID, entity.Layer, idPropSetWater);
                            }
                        }
                        else if (entity.Layer == "Geotech_0Water_em")
                        {
                            if (HolesId0hrs.ContainsKey(objectID))
                            {
                                HolesId0hrs.TryGetValue(objectID, out int rank);
                                AttachPropertySet(borholes0hr[rank], objectID, entity.Layer, idPropSetWater);
                            }
                        }
                        else if (entity.Layer == "Geotech_Strata_em")
                        {
                            if (HolesIdCyliners.ContainsKey(objectID))
                            {
                                HolesIdCyliners.TryGetValue(objectID, out int rank);
                                AttachPropertySet(borholestrata[rank], objectID, entity.Layer, idPropSetCylinder);
                                // The colour is chosen from the same stratum label just attached;
                                // the entity was opened for read, so UpgradeOpen is needed before
                                // setting Color, and the outer commit saves it.
                                Stratacolor = GETStratumColor(borholestrata[rank]);
                                entity.UpgradeOpen();
                                entity.Color = Stratacolor;
                            }
                        }
                        else if (entity.Layer == "GeotechMisc")
                        {
                            if (HolesIdPoints.ContainsKey(objectID))
                            {
                                HolesIdPoints.TryGetValue(objectID, out int rank);
                                AttachPropertySet(borholeids[rank], objectID, entity.Layer, idPropSetCylinderLable);
                            }
                        }

                        HolesId++;
                        tr.Commit();

                    }

                }

                
                
            }
        }
        /// <summary>
        /// Collects the objects itself from the section views of the named alignment and labels
        /// them with the given XML data.
        /// </summary>
        internal static void CreateLasbelPropertySet(List<ObjectId> ids, BoreHolesXMLData boreHolesXMLData, string alignment)
        {
            CreateLasbelPropertySet2(SelectXSections(alignment), boreHolesXMLData);
        }
        /// <summary>
        /// Writes the label as the definition's default first, then attaches the property set to
        /// the object; the layer name is passed on as type. The object is opened for write because
        /// adding a property set modifies it.
        /// </summary>
        internal static void AttachPropertySet(string lable, ObjectId objectID, string type, ObjectId idPropSet)
        {

            Document doc = Application.DocumentManager.MdiActiveDocument;
            Database db = doc.Database;
            Editor ed = doc.Editor;

            ObjectId ua;
            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                Autodesk.AutoCAD.DatabaseServices.DBObject ob = tr.GetObject(objectID, OpenMode.ForWrite);
                SetPropertySetData(lable, idPropSet, type);
                PropertyDataServices.AddPropertySet(ob, idPropSet);
                tr.Commit();

            }
        }
        /// <summary>
        /// For any of the four known layer names, writes the label as DefaultData of the
        /// definition's first property. This changes the shared definition rather than one object's
        /// data, which is why AttachPropertySet calls it just before attaching. Other type values
        /// leave the definition unchanged, though the transaction still commits.
        /// </summary>
        internal static void SetPropertySetData(string lable, ObjectId propertySetId, string type)
        {
            // setup a reference to the drawing
            Document doc = Application.DocumentManager.MdiActiveDocument;
            Database db = doc.Database;
            Editor ed = doc.Editor;

            Autodesk.AutoCAD.DatabaseServices.TransactionManager tm = db.TransactionManager;

            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                // Opened for write because DefaultData is changed; the code expects the definition
                // to hold at least one property.
                PropertySetDefinition propertySetDef = tr.GetObject(propertySetId, OpenMode.ForWrite) as PropertySetDefinition;
                PropertyDefinitionCollection definitions = propertySetDef.Definitions;
                if (type == "Geotech_24Water_em")
                {
                    definitions[0].DefaultData = lable;
                }
                else if (type == "Geotech_0Water_em")
                {
                    definitions[0].DefaultData = lable;
                }
                else if (type == "Geotech_Strata_em")
                {
                    definitions[0].DefaultData = lable;

                }
                else if (type == "GeotechMisc")
                {
                    definitions[0].DefaultData = lable;
                }
                tr.Commit();
            }
        }
        /// <summary>
        /// One borehole id per borehole, in XML order, so index i is the label for point rank i.
        /// </summary>
        internal static List<string> CreateIDLablesFromBoreholes(BoreHolesXMLData boreHolesXMLData)
        {
            List<string> names = new List<string>();
            foreach (BoreHole boreHole in boreHolesXMLData.BoreHoles)
            {
                names.Add(boreHole.BoreholeId);
            }
            return names;
        }
        /// <summary>
        /// Strata are flattened across boreholes: boreholes with 2 and 3 strata give 5 entries,
        /// with the first borehole's strata at 0 and 1.
        /// </summary>
        internal static List<string> CreateStrataLablesFromBoreholes(BoreHolesXMLData boreHolesXMLData)
        {
            List<string> names = new List<string>();
            foreach (BoreHole boreHole in boreHolesXMLData.BoreHoles)
            {
                foreach (Stratum stratum in boreHole.Strata)
                {
                    names.Add(stratum.StratumId);
                }
            }
            return names;
        }
        /// <summary>
        /// One 0 h water date per borehole, in XML order, indexed by the 0 h water rank.
        /// </summary>
        internal static List<string> Create0hrLablesFromBoreholes(BoreHolesXMLData boreHolesXMLData)
        {
            List<string> names = new List<string>();
            foreach (BoreHole boreHole in boreHolesXMLData.BoreHoles)
            {
                names.Add(boreHole.Description.ZeroHourWaterDate);
            }
            return names;
        }
        /// <summary>
        /// One 24 h water date per borehole, in XML order, indexed by the 24 h water rank.
        /// </summary>
        internal static List<string> Create24hrLablesFromBoreholes(BoreHolesXMLData boreHolesXMLData)
        {
            List<string> names = new List<string>();
            foreach (BoreHole boreHole in boreHolesXMLData.BoreHoles)
            {
                names.Add(boreHole.Description.TwentyFourWaterDate);
            }
            return names;
        }
        /// <summary>
        /// Maps stratum ids "1" to "12" to fixed colours, some by AutoCAD Color Index and some by
        /// RGB. Matching is exact string comparison, so "01" or " 1" and any id above 12 return the
        /// default new Color().
        /// </summary>
        internal static Color GETStratumColor(string stratum)
        {
            Color stratacolor = new Color();


            if (stratum == "1")
            {
                stratacolor = Color.FromColorIndex(ColorMethod.ByAci, 5);
            }
            else if (stratum == "2")
            {
                stratacolor = Color.FromColorIndex(ColorMethod.ByAci, 3);
            }
            else if (stratum == "3")
            {
                stratacolor = Color.FromColorIndex(ColorMethod.ByAci, 1);
            }
            else if (stratum == "4")
            {
                stratacolor = Color.FromColorIndex(ColorMethod.ByAci, 2);
            }
            else if (stratum == "5")
            {
                stratacolor = Color.FromColorIndex(ColorMethod.ByAci, 6);
            }
            else if (stratum == "6")
            {
                stratacolor = Color.FromRgb(255, 165, 0);
            }
            else if (stratum == "7")
            {
                stratacolor = Color.FromColorIndex(ColorMethod.ByAci, 4);
            }
            else if (stratum == "8")
            {
                stratacolor = Color.FromRgb(148, 0, 211);
            }
            else if (stratum == "9")
            {
                stratacolor = Color.FromRgb(140, 88, 44);
            }
            else if (stratum == "10")
            {
                stratacolor = Color.FromRgb(200, 176, 125);
            }
            else if (stratum == "11")
            {
                stratacolor = Color.FromRgb(192, 192, 192);
            }
            else if (stratum == "12")
            {
                stratacolor = Color.FromRgb(255, 192, 203);
            }

            return stratacolor;
        }
        /// <summary>
        /// Prompts for a selection and returns the selected object ids, cylinders listed twice
        /// </summary>
        /// <returns></returns>
        public static List<ObjectId> CylinderOrder()
        {
            // Every selected object is added once, and objects whose AEC display name contains
            // "Cylinder" are added twice in a row: a selection of cylinder A then B gives [A, A,
            // B].
            Document doc = Application.DocumentManager.MdiActiveDocument;
            Database db = doc.Database;
            Editor ed = doc.Editor;
            List<ObjectId> ids = new List<ObjectId>();



            // Prompt for selection
            PromptSelectionOptions promptOptions = new PromptSelectionOptions();
            promptOptions.MessageForAdding = "\nSelect Borehole cross-sections";
            PromptSelectionResult res = ed.GetSelection(promptOptions);
            // A cancelled or empty prompt returns the empty list.
            if (res.Status != PromptStatus.OK) return ids;


            // Process the selected objects
            Transaction tr = db.TransactionManager.StartTransaction();


            foreach (ObjectId id in res.Value.GetObjectIds())
            {
                // Objects are opened for write although nothing is changed. Non-AEC objects give
                // null.
                Autodesk.Aec.DatabaseServices.Entity entity = tr.GetObject(id, OpenMode.ForWrite) as Autodesk.Aec.DatabaseServices.Entity;

                // The null check turns non-AEC objects into an empty type string, so they are
                // added once instead of throwing.
                string ttype = entity == null ? "" : entity.DisplayName.ToString();
                if (ttype.Contains("Cylinder"))
                {
                    ids.Add(id);
                }
                ids.Add(id);




            }
            // The transaction is committed and disposed by hand rather than with a using block.
            tr.Commit();
            tr.Dispose();
            return ids;
        }
        /// <summary>
        /// Collects the objects lying within the section views of the named alignment
        /// </summary>
        /// <param name="alignment"></param>
        /// <returns></returns>
        public static List<ObjectId> SelectXSections(string alignment)
        {
            // Walks alignment, then sample line groups, section view groups and section views.
            // Each view's bounds are selected with a crossing window and the results are appended,
            // so an object inside overlapping views appears once per view.
            List<ObjectId> objectIds = new List<ObjectId>();
            Alignment alignment1 = GeoTechTools.GetAlignmentByName(alignment);
            Document doc = Application.DocumentManager.MdiActiveDocument;
            Database db = doc.Database;
            Editor ed = doc.Editor;

            //select the data frame you want to label
            using (DocumentLock docLock = doc.LockDocument())
            {

                using (Transaction tr = db.TransactionManager.StartTransaction())
                {
                    // Every sample line group of the alignment is visited, not one chosen group.
                    ObjectIdCollection objIDColl = alignment1.GetSampleLineGroupIds();

                    foreach (ObjectId objID in objIDColl)
                    {
                        SampleLineGroup smpLineGp = tr.GetObject(objID, OpenMode.ForWrite) as SampleLineGroup;

                        int sectsviewgrpnum;

                        foreach (SectionViewGroup sectionViewGroup in smpLineGp.SectionViewGroups)
                        {
                            foreach (ObjectId sectionId in sectionViewGroup.GetSectionViewIds())
                            {
                                SectionView sectionView = tr.GetObject(sectionId, OpenMode.ForWrite) as SectionView;

                                List<ObjectId> selectedLables = new List<ObjectId>();

                                // Bounds is a nullable Extents3d; the cast throws when a section
                                // view has no bounds.
                                Extents3d extents = (Extents3d)sectionView.Bounds;

                                // Select objects within the extents using crossing window selection
                                selectedLables = SelectObjectsInExtentsBounds(extents);

                                foreach (ObjectId id in selectedLables)
                                {
                                    objectIds.Add(id);
                                }
                            }
                        }

                        sectsviewgrpnum = 0;
                    }
                }
            }
            return objectIds;
        }
        /// <summary>
        /// Returns the objects crossing the window given by the extents
        /// </summary>
        /// <param name="extents"></param>
        /// <returns></returns>
        public static List<ObjectId> SelectObjectsInExtentsBounds(Extents3d extents)
        {
            // Access the AutoCAD document and database
            List<ObjectId> objectIds = new List<ObjectId>();
            // Uses an editor crossing-window selection, which works on what is shown in the
            // current view, so results depend on the display. The empty filter admits every object
            // type, and only AEC entities are kept.
            Document doc = Application.DocumentManager.MdiActiveDocument;
            Editor ed = doc.Editor;
            Database db = doc.Database;

            using (Transaction tr = db.TransactionManager.StartTransaction())
            {

                // ... and the corners
                Point3d minPoint = extents.MinPoint;
                Point3d maxPoint = extents.MaxPoint;

                SelectionFilter filter = new SelectionFilter(new TypedValue[] { });
                PromptSelectionResult res = ed.SelectCrossingWindow(minPoint, maxPoint, filter);
                // No objects in the window, or a failed selection, returns an empty list.
                if (res.Status != PromptStatus.OK) return objectIds;
                SelectionSet SS = res.Value;
                ObjectId[] allobjects = SS.GetObjectIds();
                foreach (ObjectId objectid in allobjects)
                {
                    // The false argument means erased objects are not opened. Non-AEC objects cast
                    // to null and are dropped.
                    Autodesk.Aec.DatabaseServices.Entity entity = tr.GetObject(objectid, OpenMode.ForWrite, false) as Autodesk.Aec.DatabaseServices.Entity;
                    if (entity != null)
                    {
                        objectIds.Add(objectid);
                    }
                }
            }
            return objectIds;
        }
        /// <summary>
        /// Returns the names of all alignments in the drawing
        /// </summary>
        /// <returns></returns>
        public static List<string> GetAlignments()
        {
            // Reads every alignment of the active Civil document in collection order; the
            // transaction is only read, so disposing it uncommitted changes nothing.
            List<string> namesOfAlignment = new List<string>();
            Document curDoc = Application.DocumentManager.MdiActiveDocument;
            Database db = curDoc.Database;

            using (Transaction tr = db.TransactionManager.StartTransaction())
            {

                CivilDocument civilDoc = CivilApplication.ActiveDocument;

                ObjectIdCollection Alignments = civilDoc.GetAlignmentIds();
                foreach (ObjectId item in Alignments)
                {
                    Alignment polt = tr.GetObject(item, OpenMode.ForRead) as Alignment;
                    namesOfAlignment.Add(polt.Name.ToString());
                }
            }
            return namesOfAlignment;

        }
        /// <summary>
        /// Created a dictionary of objects and their index
        /// </summary>
        /// <param name="ids"></param>
        /// <returns></returns>
        public static System.Collections.Generic.Dictionary<int, ObjectId> DataDictionaryOfObjects(List<ObjectId> ids)
        {
            // Keys are list positions, so duplicate ids are kept: [A, A, B] gives {0: A, 1: A, 2:
            // B}.
            System.Collections.Generic.Dictionary<int, ObjectId> ObjectIOndex = new System.Collections.Generic.Dictionary<int, ObjectId>();
            int indexer = 0;
            foreach (ObjectId id in ids)
            {
                ObjectIOndex.Add(indexer, id);
                indexer++;
            }
            return ObjectIOndex;
        }
        /// <summary>
        /// Saves the current zoom the window is on
        /// </summary>
        public static void SaveCurrentZoomExtent()
        {
            // Copies centre, target, direction, width and height into a new ViewTableRecord that
            // is never added to the database. Each call replaces the previously saved view.
            Document doc = Application.DocumentManager.MdiActiveDocument;
            Editor editor = doc.Editor;

            using (Transaction tr = doc.TransactionManager.StartTransaction())
            {
                ViewTableRecord view = editor.GetCurrentView();

                ViewTableRecord updateView = new ViewTableRecord();
                
                updateView.CenterPoint = view.CenterPoint;
                updateView.Target = view.Target;
                updateView.ViewDirection = view.ViewDirection;
                updateView.Width = view.Width;
                updateView.Height = view.Height;

                savedView = updateView;
                tr.Commit();
            }
        }

        // Method to restore to the saved zoom extent
        public static void RestoreZoomExtent()
        {
            // Applies the view from the last SaveCurrentZoomExtent call; that call must have
            // happened first, or savedView is still null.
            Document doc = Application.DocumentManager.MdiActiveDocument;
            Editor editor = doc.Editor;

            using (Transaction tr = doc.TransactionManager.StartTransaction())
            {
                // Apply the saved view settings
                editor.SetCurrentView(savedView);

                tr.Commit();
            }
        }
    }
}
