/*
 * Defines the SignITL item type library in the active DGN file, and gives checks and attach
 * helpers for the six sign item types it holds: post, assembly, panel, label, connector and
 * shapes. Create builds the whole library when it is missing, and otherwise adds any missing item
 * type and, for the label type only, any missing label property, so it can be run again on a file
 * that already has the library. Every property is a string with a default value. The Is* checks
 * come in overloads for DgnPlatformNET and interop elements, the Attach* helpers take interop
 * elements, and both leave the real work to wrapper classes such as PostItemType.
 */
using Bentley.DgnPlatformNET;
using System;
using Element = Bentley.DgnPlatformNET.Elements.Element;

namespace BraviLia
{
    internal static class SignsItemTypeLibrary
    {
        /// <summary>
        /// This is for Creating and Attaching the ItemType to incoming element;
        /// Do not add already used item types to this class.
        /// For signs this class has been simplified since signsitemtypelibrary has been created.
        /// </summary>
        public static string LibraryName { get { return "SignITL"; } }

        public static bool IsLibraryCreated()
        {
            // Only checks that a library with this name exists in the active file, not that its
            // item types or properties are complete.
            return ItemTypeLibrary.FindByName(LibraryName, SignsApp.GetActiveDgnFile()) != null;
        }

        public static void Create()
        {
            try
            {
                ItemTypeLibrary library = null;
                // An existing library leads to the branch that adds whatever is missing; a missing
                // one is created and filled from scratch.
                using (library = ItemTypeLibrary.FindByName(LibraryName, SignsApp.GetActiveDgnFile()))
                {
                    if (library == null)
                    {
                        // If Create returns null, nothing is added and no error is raised.
                        library = ItemTypeLibrary.Create(LibraryName, SignsApp.GetActiveDgnFile());
                        if (library != null)
                            CreateTypesAndProperties(library);
                    }
                    else
                    {
                        //Post
                        ItemType itemType = library.GetItemTypeByName("SignPostIT");
                        // Each item type is looked up by name and added only when absent; an
                        // existing type is left as it is, even if it lacks properties the
                        // Create*Properties methods would add.
                        if (itemType == null)
                        {
                            itemType = library.AddItemType("SignPostIT");
                            // The library is written once after the type is added and again inside
                            // the Create*Properties call once its properties are in.
                            library.Write();
                            if (itemType != null)
                                CreatePostProperties(library, itemType);
                        }

                        //Assembly
                        itemType = library.GetItemTypeByName("SignAssemblyIT");
                        if (itemType == null)
                        {
                            itemType = library.AddItemType("SignAssemblyIT");
                            library.Write();
                            if (itemType != null)
                                CreateAssemblyProperties(library, itemType);
                        }

                        //Panel
                        itemType = library.GetItemTypeByName("SignPanelIT");
                        if (itemType == null)
                        {
                            itemType = library.AddItemType("SignPanelIT");
                            library.Write();
                            if (itemType != null)
                                CreatePanelProperties(library, itemType);
                        }

                        //Label
                        itemType = library.GetItemTypeByName("SignLabelIT");
                        if (itemType == null)
                        {
                            itemType = library.AddItemType("SignLabelIT");
                            library.Write();
                            if (itemType != null)
                                CreateLabelProperties(library, itemType);
                        }
                        else
                        {
                            // The label type is the only one whose existing definition is brought
                            // up to date property by property; each missing one of Id, Type and
                            // HasShape is added with an empty default, and a single Write then
                            // saves them.
                            if (!itemType.IsPropertyNameUsed("Id"))
                            {
                                AddProperty(itemType, "Id");
                            }
                            if (!itemType.IsPropertyNameUsed("Type"))
                            {
                                AddProperty(itemType, "Type");
                            }
                            if (!itemType.IsPropertyNameUsed("HasShape"))
                            {
                                AddProperty(itemType, "HasShape");
                            }
                            library.Write();
                        }

                        //Connector
                        itemType = library.GetItemTypeByName("SignConnectorIT");
                        if (itemType == null)
                        {
                            itemType = library.AddItemType("SignConnectorIT");
                            library.Write();
                            if (itemType != null)
                                CreateConnectorProperties(library, itemType);
                        }

                        //Shapes
                        itemType = library.GetItemTypeByName("SignShapesIT");
                        if (itemType == null)
                        {
                            itemType = library.AddItemType("SignShapesIT");
                            library.Write();
                            if (itemType != null)
                                CreateShapesProperties(library, itemType);
                        }
                    }
                }
            }
            catch (System.Exception ex)
            {
                // An exception skips every item type after the one that failed and is only logged.
                Common.LogUtility.LogEx(ex);
            }
        }

        private static void CreateTypesAndProperties(ItemTypeLibrary library)
        {
            try
            {
                //ItemType
                if (library == null)
                {
                    // A null library is ignored and nothing is written.
                    return;
                }

                //Panel
                ItemType itemType = library.AddItemType("SignPanelIT");
                library.Write();
                // A null item type skips only its own properties; the later types are still added.
                if (itemType != null)
                    CreatePanelProperties(library, itemType);

                //Post
                itemType = library.AddItemType("SignPostIT");
                library.Write();
                if (itemType != null)
                    CreatePostProperties(library, itemType);

                //Assembly
                itemType = library.AddItemType("SignAssemblyIT");
                library.Write();
                if (itemType != null)
                    CreateAssemblyProperties(library, itemType);

                //Label
                itemType = library.AddItemType("SignLabelIT");
                library.Write();
                if (itemType != null)
                    CreateLabelProperties(library, itemType);

                //Connector
                itemType = library.AddItemType("SignConnectorIT");
                library.Write();
                if (itemType != null)
                    CreateConnectorProperties(library, itemType);

                //Shapes
                itemType = library.AddItemType("SignShapesIT");
                library.Write();
                if (itemType != null)
                    CreateShapesProperties(library, itemType);
            }
            catch (System.Exception ex)
            {
                // An exception here ends the sequence, so later item types are not added in this
                // call; a later Create call adds them through the branch that fills in missing
                // types.
                Common.LogUtility.LogEx(ex);
            }
        }

        private static void AddProperty(ItemType itemType, string name, string value = "")
        {
            // Every property is a string; value becomes its default, which is empty unless a
            // caller passes one, as UnitOfMeasure does with EA.
            var property = itemType.AddProperty(name);
            property.Type = CustomProperty.TypeKind.String;
            property.DefaultValue = value;
        }

        private static void CreateShapesProperties(ItemTypeLibrary library, ItemType itemType)
        {
            try
            {
                // The shapes type has this single property.
                AddProperty(itemType, "LabelId");

                // Write the ItemTypeLibrary to the file
                library.Write();
            }
            catch (System.Exception ex)
            {
                Common.LogUtility.LogEx(ex);
            }
        }

        private static void CreateConnectorProperties(ItemTypeLibrary library, ItemType itemType)
        {
            try
            {
                // Source and target item ids are stored as strings, like every other property in
                // this library.
                AddProperty(itemType, "AssemblyName");
                AddProperty(itemType, "SourceItemId");
                AddProperty(itemType, "TargetItemId");

                // Write the ItemTypeLibrary to the file
                library.Write();

            }
            catch (System.Exception ex)
            {
                Common.LogUtility.LogEx(ex);
            }
        }

        private static void CreateLabelProperties(ItemTypeLibrary library, ItemType itemType)
        {
            try
            {
                // These are the same three properties that Create adds to an existing label type;
                // keep the two lists in step.
                AddProperty(itemType, "Id");
                AddProperty(itemType, "Type");
                AddProperty(itemType, "HasShape");

                // Write the ItemTypeLibrary to the file
                library.Write();

            }
            catch (System.Exception ex)
            {
                Common.LogUtility.LogEx(ex);
            }
        }

        private static void CreateAssemblyProperties(ItemTypeLibrary library, ItemType itemType)
        {
            // Five string properties, all with empty defaults.
            try
            {
                //Name
                AddProperty(itemType, "Name");

                //Justify
                AddProperty(itemType, "Justify");

                //Structure
                AddProperty(itemType, "Structure");

                //AssemblyArea
                AddProperty(itemType, "AssemblyArea");

                //Alignment
                AddProperty(itemType, "Alignment");

                // Write the ItemTypeLibrary to the file
                library.Write();

            }
            catch (System.Exception ex)
            {
                Common.LogUtility.LogEx(ex);
            }
        }

        private static void CreatePostProperties(ItemTypeLibrary library, ItemType itemType)
        {
            // Fourteen properties, all with empty defaults except UnitOfMeasure, which defaults to
            // EA; a property added here does not reach post types already in a file, because
            // Create only fills in missing properties for labels.
            try
            {
                //1
                AddProperty(itemType, "PayItemNumber");

                //2
                AddProperty(itemType, "PayItemDescription");

                //3
                AddProperty(itemType, "UnitOfMeasure", "EA");

                //4
                AddProperty(itemType, "DesignNotes");

                //5
                AddProperty(itemType, "ConstructionRemarks");

                //12
                AddProperty(itemType, "AssemblyName");

                //13
                AddProperty(itemType, "Installation");

                //14
                AddProperty(itemType, "Mounting");

                //15
                AddProperty(itemType, "State");

                //16
                AddProperty(itemType, "SignType");

                //17
                AddProperty(itemType, "Option");

                //18
                AddProperty(itemType, "BlockName");

                //19
                AddProperty(itemType, "Station");

                //20
                AddProperty(itemType, "Alignment");

                // Write the ItemTypeLibrary to the file
                library.Write();

            }
            catch (System.Exception ex)
            {
                Common.LogUtility.LogEx(ex);
            }
        }

        private static void CreatePanelProperties(ItemTypeLibrary library, ItemType itemType)
        {
            // Eighteen properties, all with empty defaults except UnitOfMeasure; as with posts, a
            // new property here reaches only newly created panel types.
            try
            {
                //1
                AddProperty(itemType, "PayItemNumber");

                //2
                AddProperty(itemType, "PayItemDescription");

                //3
                AddProperty(itemType, "UnitOfMeasure", "EA");

                //4
                AddProperty(itemType, "DesignNotes");

                //5
                AddProperty(itemType, "ConstructionRemarks");

                //6
                AddProperty(itemType, "AssemblyName");

                //7
                AddProperty(itemType, "panelApplication");

                //8
                AddProperty(itemType, "PanelClass");

                //9
                AddProperty(itemType, "PanelName");

                //10
                AddProperty(itemType, "PanelDescription");

                //11
                AddProperty(itemType, "PanelSize");

                //12
                AddProperty(itemType, "State");

                //13
                AddProperty(itemType, "Front");

                //15
                AddProperty(itemType, "Row");

                //16
                AddProperty(itemType, "Column");

                //19
                AddProperty(itemType, "PanelArea");

                //20
                AddProperty(itemType, "Location");

                //20
                AddProperty(itemType, "PanelRotation");

                // Write the ItemTypeLibrary to the file
                library.Write();

            }
            catch (System.Exception ex)
            {
                // If AddProperty throws part way, Write is not reached, so the properties added
                // before the failure are not written by this call.
                Common.LogUtility.LogEx(ex);
            }
        }

        public static bool IsAssemblyComponent(Element element)
        {
            // The checks run in this order and stop at the first valid wrapper, so an element is
            // tested against at most six item types.
            return (IsAssemblyElement(element) || IsConnectorElement(element) || IsLabelElement(element)
                 || IsPanelElement(element) || IsPostElement(element) || IsShapeElement(element));
        }

        public static bool IsAssemblyElement(Element element)
        {
            // Each check builds a new wrapper and returns its IsValid; nothing is attached or
            // changed.
            return new AssemblyItemType(element).IsValid;
        }

        public static bool IsConnectorElement(Element element)
        {
            return new ConnectorItemType(element).IsValid;
        }

        public static bool IsLabelElement(Element element)
        {
            return new LabelItemType(element).IsValid;
        }

        public static bool IsPanelElement(Element element)
        {
            return new PanelItemType(element).IsValid;
        }

        public static bool IsPostElement(Element element)
        {
            return new PostItemType(element).IsValid;
        }

        public static bool IsShapeElement(Element element)
        {
            return new ShapeItemType(element).IsValid;
        }

        /// <summary>
        /// These interop overloads mirror the DgnPlatformNET ones above, so either kind of element
        /// can be tested without converting it.
        /// </summary>
        public static bool IsAssemblyElement(Bentley.Interop.MicroStationDGN.Element element)
        {
            return new AssemblyItemType(element).IsValid;
        }

        public static bool IsConnectorElement(Bentley.Interop.MicroStationDGN.Element element)
        {
            return new ConnectorItemType(element).IsValid;
        }

        public static bool IsLabelElement(Bentley.Interop.MicroStationDGN.Element element)
        {
            return new LabelItemType(element).IsValid;
        }

        public static bool IsPanelElement(Bentley.Interop.MicroStationDGN.Element element)
        {
            return new PanelItemType(element).IsValid;
        }

        public static bool IsPostElement(Bentley.Interop.MicroStationDGN.Element element)
        {
            return new PostItemType(element).IsValid;
        }

        public static bool IsShapeElement(Bentley.Interop.MicroStationDGN.Element element)
        {
            return new ShapeItemType(element).IsValid;
        }

        public static void AttachAssemblyItemType(Bentley.Interop.MicroStationDGN.Element element, string alignmentName)
        {
            // The Attach helpers only forward their arguments; the wrapper's Attach decides what
            // is stored.
            new AssemblyItemType(element).Attach(alignmentName);
        }

        public static void AttachShapeItemType(Bentley.Interop.MicroStationDGN.Element element, string eId)
        {
            new ShapeItemType(element).Attach(eId);
        }

        public static void AttachLabelItemType(Bentley.Interop.MicroStationDGN.Element element,
            string panelEltId, string hasshape, string type)
        {
            new LabelItemType(element).Attach(panelEltId, hasshape, type);
        }

        public static void AttachConnectorItemType(Bentley.Interop.MicroStationDGN.Element element,
            string assemblyName, string sourceItemId, string targetItemId)
        {
            new ConnectorItemType(element).Attach(assemblyName, sourceItemId, targetItemId);
        }

        public static void AttachPostItemType(Bentley.Interop.MicroStationDGN.Element element
                                               , string stationLabel, string alignmentName)
        {
            // The assembly name is read from the current assembly when the call is made, and is an
            // empty string when none is set, so a post placed with no active assembly gets an
            // empty assembly name.
            var assemblyName = PeltelinSigns.CurAssembly != null ? PeltelinSigns.CurAssembly.Name : "";
            new PostItemType(element).Attach(stationLabel, assemblyName, alignmentName);
        }
    }
}
