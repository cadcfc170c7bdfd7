/*
 * Static key-in entry points: some forward straight to the borehole placement and section labeling
 * routines, while others build sample data in the active model. AttachItemType draws three lines,
 * gets or creates an item type library, adds an item type with a string property, and attaches
 * items to two of the lines. The item type lookups search the active file first and then each item
 * type DgnLib. IsPointInPolygon is a standalone even-odd crossing test. Each key-in receives the
 * raw key-in text and ignores it, and the class holds no fields, so calls share no state.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.MstnPlatformNET;
using Bentley.DgnPlatformNET.DgnEC;
using Bentley.ECObjects.Instance;
using Bentley.MstnPlatformNET.InteropServices;

using Bentley.GeometryNET;
using Bentley.GeometryNET.Structs;

using Bentley.RalmeNo;
using Bentley.RalmeNo.GeometryModel;
using Bentley.RalmeNo.GeometryModel.SDK;

using Bentley.RalmeNo.Objects;


using PELTELIN.CADD.Bentley.Connect;
using Bentley.RalmeNo.SDK;
using Bentley.RalmeNo.SDK.Edit;
using KeyStationPoint = Bentley.RalmeNo.GeometryModel.KeyStationPoint;


namespace ORDGeotechnicalTools
{
    class KeyinCommands
    {

        public static void PlaceBoreInPlan(string unparsed)
        {
            ORDGeotechnicalTools.PlaceBoreInPlan.PlaceBoreholes();
        }

        public static void PlaceBoreInModel(string unparsed)
        {
            ORDGeotechnicalTools.PlaceBoreInModel.PlaceBoreholes();
        }

        public static void SectionLabeler(string unparsed)
        {
            ORDGeotechnicalTools.SectionLabeler.GeotechSectionLabeler();
        }

        // RemoveLabels
        public static void RemoveLabels(string unparsed)
        {
            ORDGeotechnicalTools.SectionLabeler.RemoveLabels();
        }

        // AdjustGeotechNameBoundaries
        public static void AdjustGeotechNameBoundaries(string unparsed)
        {
            ORDGeotechnicalTools.SectionLabeler.AdjustGeotechNameBoundaries();
        }

        public static void Test3(string unparsed)
        {
            // Searches only the active file, unlike GetItemTypeLibrary, which falls back to
            // DgnLibs.
            ItemTypeLibrary itemTypesLib = ItemTypeLibrary.FindByName("SIgnal", Session.Instance.GetActiveDgnFile());
            if (itemTypesLib != null)
            {
            }
        }

        public static void Test(string unparsed)
        {
            // Looks up the alignment by name, opens the active model's geometric model and edit
            // object space, then adds a key station list and builds two key station points.
            var alignment = Alignments.GetAlignmentByName("CL-EventPointTest");

            var m = Session.Instance.GetActiveDgnModel();
            var connection = new ConsensusConnection(m);
            var geometricModel = connection.GetActiveGeometricModel();

            var editConnection = ConsensusConnectionEdit.GetActive();
            var objectSpace = EditItemFactory.GetObjectSpace(ConsensusConnectionEdit.GetActive());

            var kl = alignment.AddKeyStationList("MyEventPoints");
            var kp1 = new KeyStationPoint(100.0, 10.0, "Point1", KeyStationPoint.KeyStationMethod.StationOffset);
            var kp2 = new KeyStationPoint(200.0, -10.0, "Point2", KeyStationPoint.KeyStationMethod.StationOffset);


            var keyStationSets = alignment.KeyStationSetList;
        }

        public static void AttachItemType(string unparsed)
        {
            // Three parallel 10-unit segments along X at Y = 0, 10 and 20, all at Z = 0.
            DSegment3d line1 = new DSegment3d(new DPoint3d(0, 0, 0), new DPoint3d(10, 0, 0));
            DSegment3d line2 = new DSegment3d(new DPoint3d(0, 10, 0), new DPoint3d(10, 10, 0));
            DSegment3d line3 = new DSegment3d(new DPoint3d(0, 20, 0), new DPoint3d(10, 20, 0));

            LineElement lineElm1 = new LineElement(Session.Instance.GetActiveDgnModel(), null, line1);
            LineElement lineElm2 = new LineElement(Session.Instance.GetActiveDgnModel(), null, line2);
            LineElement lineElm3 = new LineElement(Session.Instance.GetActiveDgnModel(), null, line3);

            // Adding them first gives each line an element in the model for the later
            // ReplaceInModel calls to overwrite.
            lineElm1.AddToModel();
            lineElm2.AddToModel();
            lineElm3.AddToModel();

            
            Element el1 = lineElm1;
            Element el2 = lineElm2;
            Element el3 = lineElm3;

            ItemTypeLibrary itemLibW;
            
            // When no library of this name is found, a new one is created in the active file.
            itemLibW = ItemTypesHelper.GetItemTypeLibarayByName("GeotechData"); ;
            if (itemLibW == null)
            {
                itemLibW = ItemTypeLibrary.Create("GeotechData", Session.Instance.GetActiveDgnFile());
            }

            // If no library could be obtained, the null-conditional leaves itemTypeW null and the
            // whole attach block is skipped.
            ItemType itemTypeW = itemLibW?.AddItemType("ItemType");

            if (itemTypeW != null)
            {
                CustomProperty prop1 = itemTypeW.AddProperty("Name");                
                  prop1.Type = CustomProperty.TypeKind.String;
                  prop1.DefaultValue = "name";

                // Stores the library with its new Name property before any item is applied to an
                // element.
                itemLibW.Write();

                // Get-or-apply: an existing GeotechData item is reused, otherwise one is applied.
                // The first line gets no property value set here, unlike the second.
                CustomItemHost customItemHost = new CustomItemHost(el1, false);
                IDgnECInstance item = customItemHost.GetCustomItem("GeotechData", "ItemType");
                if(item == null)
                {
                    item = customItemHost.ApplyCustomItem(itemTypeW, true);
                }
                if(item != null)
                {
                    // ScheduleChanges queues the item data on the element, and ReplaceInModel
                    // writes the element back so the change takes effect.
                    item.ScheduleChanges(el1);
                    el1.ReplaceInModel(lineElm1);
                }




                // Same pattern for the second line, which also gets its Name set. The third line
                // is added to the model but receives no item.
                CustomItemHost customItemHost2 = new CustomItemHost(el2, false);
                IDgnECInstance x = customItemHost2.GetCustomItem("GeotechData", "ItemType");
                if (x == null)
                {
                    x = customItemHost2.ApplyCustomItem(itemTypeW, true);
                }
                if (x != null)
                {
                    // Depends on the item type carrying the Name property added above.
                    IECPropertyValue p2 = x.GetPropertyValue("Name");
                    p2.StringValue = "Name property 2";

                    x.ScheduleChanges(el2);
                    el2.ReplaceInModel(lineElm2);
                }

            }
        }

        /// <summary>
        /// Returns the named library from the active file. Otherwise it returns the first match
        /// among the item type DgnLibs in iteration order, or null. It does not copy the library
        /// into the active file.
        /// </summary>
        private static ItemTypeLibrary GetItemTypeLibrary(string name)
        {
            var file = Session.Instance.GetActiveDgnFile();
            ItemTypeLibrary itemLib = ItemTypeLibrary.FindByName(name, file);
            if(itemLib != null)
            {
                return itemLib;
            }
            else
            {
                var libraryFiles = new DgnLibIterator(DgnLibSelector.ItemType);
                foreach (var dgnFile in libraryFiles)
                {
                    itemLib = ItemTypeLibrary.FindByName(name, dgnFile);
                    if (itemLib != null)
                    {
                        return itemLib;
                    }
                }
                return null;
            }
        }

        /// <summary>
        /// If the library is in the active file, its item type (or null) is returned and DgnLibs
        /// are not searched, even when the type is missing there. Otherwise the loop does not stop
        /// at a match: every DgnLib holding the library is cloned and written into the active file,
        /// and the last clone that has the item type supplies the result.
        /// </summary>
        public static ItemType GetItemTypeFromLibrary(string libraryName, string itemTypeName) 
        {
            ItemType result = null;

            ItemTypeLibrary lib = null;
            // lib is not disposed here, so the returned item type stays valid for the caller.
            lib = ItemTypeLibrary.FindByName(libraryName, Session.Instance.GetActiveDgnFile());
            {
                if (lib != null) 
                {                  
                    ItemType itemType = lib.GetItemTypeByName(itemTypeName);
                    if(itemType != null)
                    {
                        result = itemType;
                    }

                }
                else
                {
                    var libraryFiles = new DgnLibIterator(DgnLibSelector.ItemType);
                    
                    foreach (var dgnFile in libraryFiles)
                    {
                        lib = ItemTypeLibrary.FindByName(libraryName, dgnFile);
                        if (lib != null)
                        {
                            // The library found in a DgnLib is cloned and written into the active
                            // file. The item type returned below comes from the clone.
                            var cloneLibrary = lib.CloneForFile(Session.Instance.GetActiveDgnFile());                           
                            cloneLibrary.Write();


                            ItemType itemType = cloneLibrary.GetItemTypeByName(itemTypeName);
                            if (itemType != null)
                            {
                                result = itemType;
                            }
                        }
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Even-odd crossing test in X/Y, ignoring Z. An empty array skips the loop and returns
        /// false. Example: for the square (0,0),(10,0),(10,10),(0,10) and the point (5,5), only the
        /// edge from (0,10) to (0,0) crosses left of the point (at X=0), so the result toggles once
        /// to true.
        /// </summary>
        public static bool IsPointInPolygon(Bentley.Interop.MicroStationDGN.Point3d testPoint, Bentley.Interop.MicroStationDGN.Point3d[] polygon)
        {
            bool result = false;
            // j trails i. It starts at the last vertex, so the first edge closes the ring, and the
            // array need not repeat its first point.
            int j = polygon.Count() - 1;
            for (int i = 0; i < polygon.Count(); i++)
            {
                // The edge must straddle the point's Y with one end strictly below and the other
                // at or above. A vertex exactly at that Y is therefore counted once, and
                // horizontal edges never qualify, so the division below never has a zero divisor.
                if (polygon[i].Y < testPoint.Y && polygon[j].Y >= testPoint.Y || polygon[j].Y < testPoint.Y && polygon[i].Y >= testPoint.Y)
                {
                    // X where the edge meets the horizontal line through the point. A crossing
                    // strictly left of the point flips the result.
                    if (polygon[i].X + (testPoint.Y - polygon[i].Y) / (polygon[j].Y - polygon[i].Y) * (polygon[j].X - polygon[i].X) < testPoint.X)
                    {
                        result = !result;
                    }
                }
                j = i;
            }
            return result;
        }
    }
}
