/*
 * Wraps the Signal item type in the Signals item-type library. It creates or upgrades the type
 * definition in the active DGN file, then reads and writes property values on an element carrying
 * the item, including a PayItems array of four-field structs. An instance built by CreateTemporary
 * answers getters from a SignalTemporaryProperties object and ignores every setter, so a signal
 * can be described before any element carries it. Units of measure are looked up by pay item
 * number in the AECMERGE database, which InitializeAECMergeDatabase deserializes into
 * Program.aecdb, with a fallback of "EA". Static helpers find signals on an element or across the
 * active model.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.DgnPlatformNET.DgnEC;
using Bentley.GeometryNET;
using Bentley.MstnPlatformNET;
using Common;
using Signals.AECObjects;
using System.Windows.Forms;

namespace Signals
{
    internal class SignalItemType : BaseItemType
    {
        /// <summary>
        /// Set only by CreateTemporary and null on element-backed instances, which is why each
        /// getter tests IsTemporary before reading it.
        /// </summary>
        private SignalTemporaryProperties TemporaryProperties { get; set; }

        /// <summary>
        /// Finds or creates the library. If the Signal type already exists, it only adds missing
        /// struct fields and returns. Otherwise it adds the type, writes it, builds the Struct
        /// custom type and the scalar properties, and writes again. Errors while building
        /// properties are logged rather than thrown.
        /// </summary>
        public override void CreateItemType()
        {
            ItemTypeLibrary library = null;
            using (library = ItemTypeLibrary.FindByName(this.LibraryName, Session.Instance.GetActiveDgnFile()))
            {
                if (library == null)
                    library = ItemTypeLibrary.Create(this.LibraryName, Session.Instance.GetActiveDgnFile());
                // If the library can be neither found nor created, no type is made.
                if (library == null) { return; }
                ItemType item = library.GetItemTypeByName(this.TypeName);
                if (item != null)
                {
                    AppendPayItemsProperties(library, item);
                    AttachNewAttributesToElements();

                    return;
                }

                item = library.AddItemType(this.TypeName);
                if (item == null)
                {
                    return;
                }
                // This write happens before the try block, so a failure while adding properties
                // still leaves an empty Signal type saved in the file.
                library.Write();

                // PayItems Structure
                try
                {


                    // PayItems is declared below as an array of this struct, so each array entry
                    // holds a number, a description, an integer quantity factor and an extra
                    // length in feet.
                    var pi_structId = "Struct";
                    var structType = library.AddCustomType(pi_structId);

                    var pi_pi = structType.AddProperty("PayItemNumber");
                    pi_pi.Type = CustomProperty.TypeKind.String;
                    var pi_pd = structType.AddProperty("PayItemDescription");
                    pi_pd.Type = CustomProperty.TypeKind.String;
                    var pi_qf = structType.AddProperty("QuantityFactor");
                    pi_qf.Type = CustomProperty.TypeKind.Integer;
                    var pi_el = structType.AddProperty("ExtraLength");
                    pi_el.Type = CustomProperty.TypeKind.Double;
                    pi_el.Units = new DgnECUnit("FOOT");

                    CustomProperty pipay_items = item.AddProperty("PayItems");
                    pipay_items.Type = CustomProperty.TypeKind.Struct;
                    pipay_items.CustomType = structType;
                    pipay_items.IsArray = true;

                    // UnitOfMeasure is given "EA", the same value that
                    // GetUnitOfMeasureFromAECMerge falls back to.
                    SignalItemType.AddStringProperty(item, "UnitOfMeasure", "EA", "");
                    SignalItemType.AddStringProperty(item, "Type", "", "");
                    SignalItemType.AddStringProperty(item, "Category", "", "");
                    SignalItemType.AddStringProperty(item, "SubCategory", "", "");
                    SignalItemType.AddStringProperty(item, "DesignNotes", "", "");
                    SignalItemType.AddStringProperty(item, "ConstructionRemarks", "", "");
                    SignalItemType.AddStringProperty(item, "AssemblyName", "", "");
                    SignalItemType.AddStringProperty(item, "Alignment", "", "");

                    // The second write persists the struct and the properties added after the
                    // first write.
                    library.Write();
                }
                catch (Exception e)
                {
                    Common.LogUtility.LogEx(e);
                }
            }
        }

        /// <summary>
        /// Same sequence as CreateItemType, except that any existing Struct custom type is removed
        /// before a new one is added, so a Struct left in a library without a Signal type is
        /// replaced rather than added a second time.
        /// </summary>
        public void CreateMissedItemType()
        {
            ItemTypeLibrary library = null;
            using (library = ItemTypeLibrary.FindByName(this.LibraryName, Session.Instance.GetActiveDgnFile()))
            {
                if (library == null)
                    library = ItemTypeLibrary.Create(this.LibraryName, Session.Instance.GetActiveDgnFile());
                if (library == null) { return; }
                ItemType item = library.GetItemTypeByName(this.TypeName);
                if (item != null)
                {
                    AppendPayItemsProperties(library, item);
                    AttachNewAttributesToElements();

                    return;
                }

                item = library.AddItemType(this.TypeName);
                if (item == null)
                {
                    return;
                }
                library.Write();

                // PayItems Structure
                try
                {
                    if (library.GetCustomTypeByName("Struct") != null)
                    {
                        var customType = library.GetCustomTypeByName("Struct");
                        library.RemoveCustomType(customType);
                    }
                    var pi_structId = "Struct";
                    var structType = library.AddCustomType(pi_structId);

                    var pi_pi = structType.AddProperty("PayItemNumber");
                    pi_pi.Type = CustomProperty.TypeKind.String;
                    var pi_pd = structType.AddProperty("PayItemDescription");
                    pi_pd.Type = CustomProperty.TypeKind.String;
                    var pi_qf = structType.AddProperty("QuantityFactor");
                    pi_qf.Type = CustomProperty.TypeKind.Integer;
                    var pi_el = structType.AddProperty("ExtraLength");
                    pi_el.Type = CustomProperty.TypeKind.Double;
                    pi_el.Units = new DgnECUnit("FOOT");

                    CustomProperty pipay_items = item.AddProperty("PayItems");
                    pipay_items.Type = CustomProperty.TypeKind.Struct;
                    pipay_items.CustomType = structType;
                    pipay_items.IsArray = true;

                    SignalItemType.AddStringProperty(item, "UnitOfMeasure", "EA", "");
                    SignalItemType.AddStringProperty(item, "Type", "", "");
                    SignalItemType.AddStringProperty(item, "Category", "", "");
                    SignalItemType.AddStringProperty(item, "SubCategory", "", "");
                    SignalItemType.AddStringProperty(item, "DesignNotes", "", "");
                    SignalItemType.AddStringProperty(item, "ConstructionRemarks", "", "");
                    SignalItemType.AddStringProperty(item, "AssemblyName", "", "");
                    SignalItemType.AddStringProperty(item, "Alignment", "", "");

                    library.Write();
                }
                catch (Exception e)
                {
                    Common.LogUtility.LogEx(e);
                }
            }
        }

        /// <summary>
        /// Walks every element of the active model and wraps each in a SignalItemType, skipping
        /// those that do not carry the item.
        /// </summary>
        private void AttachNewAttributesToElements()
        {
            ModelElementsCollection elements = Session.Instance.GetActiveDgnModel().GetElements();
            foreach (Element element in elements)
            {
                var signal = new SignalItemType(element);
                if (!signal.IsValid) continue;
            }
        }

        /// <summary>
        /// Temporary signals take the cell name from their properties; element-backed ones use the
        /// base lookup.
        /// </summary>
        public override string CellName
        {
            get
            {
                if (IsTemporary) return TemporaryProperties.CellName;
                return base.CellName;
            }
        }

        /// <summary>
        /// Element-backed signals derive the enum from the stored Type string through
        /// Constants.GetPayItemType, which reverses the mapping that the Type getter and Attach
        /// use.
        /// </summary>
        public PayItemType PayItemType
        {
            get
            {
                if (IsTemporary) return TemporaryProperties.PayItemType;
                
                return Constants.GetPayItemType(Type);
            }
        }

        /// <summary>
        /// Upgrades an existing Struct by adding QuantityFactor (integer, default 1) and
        /// ExtraLength (double, feet) when either is missing. The library is written only when
        /// something was added.
        /// </summary>
        public void AppendPayItemsProperties(ItemTypeLibrary library, ItemType itemType)
        {
            
            var D2QuantityFactor = 1;


            var structType = library.GetCustomTypeByName("Struct");
            var qf = structType.GetPropertyByName("QuantityFactor");
            var el = structType.GetPropertyByName("ExtraLength");

            // When both fields are already present there is nothing to change, so the library is
            // not rewritten.
            if (qf != null && el != null)
            {
                return;
            }

            // If a property doesn't exist, create it
            if (qf == null)
            {
                qf = structType.AddProperty("QuantityFactor");
                qf.Type = CustomProperty.TypeKind.Integer;
                qf.DefaultValue = D2QuantityFactor;
            }

            if (el == null)
            {
                el = structType.AddProperty("ExtraLength");
                el.Type = CustomProperty.TypeKind.Double;
                el.Units = new DgnECUnit("FOOT");
            }

            library.Write();
        }

        



        /// <summary>
        /// For temporary signals, the enum value is cast to int and indexes Constants.PayItemTypes,
        /// so the enum order and the array order must match; Attach stores the same mapped string.
        /// </summary>
        public string Type
        {
            get
            {
                if (IsTemporary) return Constants.PayItemTypes[(int)TemporaryProperties.PayItemType];

                return GetPropertyValue("Type");
            }
            set
            {
                SetPropertyValue("Type", value);
            }
        }

        public string Category
        {
            get
            {
                if (IsTemporary) return TemporaryProperties.Category;
                return GetPropertyValue("Category");
            }
            set { SetPropertyValue("Category", value); }
        }

        public string SubCategory
        {
            get
            {
                if (IsTemporary) return TemporaryProperties.SubCategory;
                return GetPropertyValue("SubCategory");
            }
            set { SetPropertyValue("SubCategory", value); }
        }

        /// <summary>
        /// Temporary signals do not store a unit; it is derived from their pay item number through
        /// the AECMERGE lookup.
        /// </summary>
        public string UnitOfMeasure
        {
            get
            {
                if (IsTemporary) return GetUnitOfMeasureFromAECMerge(TemporaryProperties.PayItemNumber);
                return GetPropertyValue("UnitOfMeasure");
            }
            set { SetPropertyValue("UnitOfMeasure", value); }
        }

        public string DesignNotes
        {
            get
            {
                if (IsTemporary) return TemporaryProperties.DesignNotes;
                return GetPropertyValue("DesignNotes");
            }
            set { SetPropertyValue("DesignNotes", value); }
        }

        public string ConstructionRemarks
        {
            get
            {
                if (IsTemporary) return TemporaryProperties.ConstructionRemarks;
                return GetPropertyValue("ConstructionRemarks");
            }
            set { SetPropertyValue("ConstructionRemarks", value); }
        }

        public string AssemblyName
        {
            get
            {
                if (IsTemporary) return TemporaryProperties.AssemblyName;
                return GetPropertyValue("AssemblyName");
            }
            set { SetPropertyValue("AssemblyName", value); }
        }

        public string Alignment
        {
            get
            {
                if (IsTemporary) return TemporaryProperties.AlignmentName;
                return GetPropertyValue("Alignment");
            }
            set { SetPropertyValue("Alignment", value); }
        }

        /// <summary>
        /// Read from the parametric cell parameter named "rotation"; temporary signals report 0.
        /// </summary>
        public double RotationBetweenArms
        {
            get
            {
                var param = 0.0;

                if (IsTemporary)
                    return param;

                ParametricCellUtility.GetParameterValue(this.Element as ParametricCellElement, "rotation", out param);

                return param;
            }
        }



        /// <summary>
        /// Adds the XY rotation of the last active view to the cell's own XY rotation and returns
        /// the sum in degrees. For example, a view at 0.5 rad and a cell at 0.25 rad give 0.75 rad,
        /// about 42.97 degrees. It returns 0 when the element cannot be found through COM or is not
        /// a cell.
        /// </summary>
        public double RotationAngle
        {
            get
            {
                if (IsTemporary) return TemporaryProperties.RotationAngle;

                double rotation_angle_rad = 0;
                Bentley.Interop.MicroStationDGN.Matrix3d viewRotation = Program.Microstation.CommandState.LastView().Rotation;
                Program.Microstation.Matrix3dIsXYRotation(ref viewRotation, ref rotation_angle_rad);

                
                // The same element is fetched through the COM interop API by its 64-bit ID,
                // because the cell rotation is read from the interop CellElement.
                Bentley.Interop.MicroStationDGN.Element microElement =
                    ElementUtility.GetElementByID64((long)this.Element.ElementId);


                if (microElement != null)
                {
                    var cellElement = microElement as Bentley.Interop.MicroStationDGN.CellElement;
                    if (cellElement != null)
                    {
                        var matrix = cellElement.Rotation;
                        double cellRotation_angle_rad = 0;
                        Program.Microstation.Matrix3dIsXYRotation(ref matrix, ref cellRotation_angle_rad);

                        var netTotalRotationRad = new Angle();

                        // combine view and cell rotations
                        netTotalRotationRad.Radians = cellRotation_angle_rad + rotation_angle_rad;
                        return (double)(netTotalRotationRad.Degrees);
                    }
                }

                return 0;
            }
        }



        public int PayItemCount
        {
            get
            {
                if (IsTemporary) return TemporaryProperties.PayItems.Count;
                return GetArrayCount("PayItems");
            }
        }

        /// <summary>
        /// For temporary signals, an index at or past the end returns an empty string; for example,
        /// with 2 pay items, index 2 gives "".
        /// </summary>
        public string GetPayItemNumber(int index)
        {
            if (IsTemporary)
            {
                if (TemporaryProperties.PayItems.Count <= index) return string.Empty;
                return TemporaryProperties.PayItems[index].PayItemNumber;
            }

            return GetStringArrayPropertyValue("PayItems", index, "PayItemNumber");
        }

        public string GetPayItemDescription(int index)
        {
            if (IsTemporary)
            {
                if (TemporaryProperties.PayItems.Count <= index) return string.Empty;
                return TemporaryProperties.PayItems[index].PayItemDescription;
            }

            return GetStringArrayPropertyValue("PayItems", index, "PayItemDescription");
        }

        /// <summary>
        /// Past-the-end indexes on temporary signals return 0 rather than throwing.
        /// </summary>
        public int GetPayItemQuantityFactor(int index)
        {
            if (IsTemporary)
            {
                if (TemporaryProperties.PayItems.Count <= index) return 0;
                return TemporaryProperties.PayItems[index].QuantityFactor;
            }

            return GetIntegerArrayPropertyValue("PayItems", index, "QuantityFactor");
        }

        /// <summary>
        /// Setters do nothing on temporary signals, because their values live only in the
        /// properties object.
        /// </summary>
        public void SetPayItemQuantityFactor(int index, int quantityFactor)
        {
            if (IsTemporary) return;
            SetIntegerArrayPropertyValue("PayItems", index, "QuantityFactor", quantityFactor);
        }

        public double GetExtraLength(int index)
        {
            if (IsTemporary)
            {
                if (TemporaryProperties.PayItems.Count <= index) return 0.0;
                return TemporaryProperties.PayItems[index].ExtraLength;
            }

            return GetDoubleArrayPropertyValue("PayItems", index, "ExtraLength");
        }

        public void SetExtraLength(int index, double length)
        {
            if (IsTemporary) return;
            SetDoubleArrayPropertyValue("PayItems", index, "ExtraLength", length);
        }

        /// <summary>
        /// Element-backed signals build a new list by reading the four struct fields of each array
        /// entry in index order.
        /// </summary>
        public List<SignalPayItem> GetPayItems()
        {
            if (IsTemporary) return TemporaryProperties.PayItems;

            var signalPayItems = new List<SignalPayItem>();
            var count = PayItemCount;
            for (int i = 0; i < count; i++)
            {
                signalPayItems.Add(new SignalPayItem()
                {
                    QuantityFactor = GetPayItemQuantityFactor(i),
                    PayItemNumber = GetPayItemNumber(i),
                    PayItemDescription = GetPayItemDescription(i),
                    ExtraLength = GetExtraLength(i),
                });
            }

            return signalPayItems;
        }

        public void AppendPayItems(List<SignalPayItem> signalPayItems)
        {
            if (IsTemporary) return;
            foreach (var postPayItem in signalPayItems)
            {
                AppendPayItem(postPayItem.PayItemNumber, postPayItem.PayItemDescription, postPayItem.QuantityFactor,
                    postPayItem.ExtraLength);
            }
        }


        public void AppendPayItem(SignalPayItem signalPayItem)
        {
            if (IsTemporary) return;
            AppendPayItem(signalPayItem.PayItemNumber, signalPayItem.PayItemDescription, signalPayItem.QuantityFactor,
                signalPayItem.ExtraLength);
        }

        /// <summary>
        /// AppendArray adds an empty entry and returns its index, and the four fields are then
        /// written at that index; the append must come first or the index would not exist.
        /// </summary>
        public void AppendPayItem(string payItemNumber, string payItemDescription, int quantityFactor, double extraLength)
        {
            if (IsTemporary) return;
            var index = AppendArray("PayItems");
            SetArrayStringPropertyValue("PayItems", index, "PayItemNumber", payItemNumber);
            SetArrayStringPropertyValue("PayItems", index, "PayItemDescription", payItemDescription);
            SetArrayIntegerPropertyValue("PayItems", index, "QuantityFactor", quantityFactor);
            SetArrayDoublePropertyValue("PayItems", index, "ExtraLength", extraLength);
        }

        /// <summary>
        /// Removing an entry shifts later indexes down, so callers removing several items should go
        /// from the highest index down.
        /// </summary>
        public void RemovePayItem(int index)
        {
            if (IsTemporary) return;
            RemoveArrayItem("PayItems", index);
        }
        public bool IsTemporary { get; private set; } = false;

        public override string LibraryName { get; set; } = "Signals";

        public override string TypeName { get; set; } = "Signal";

        public SignalItemType() : base() { }

        public SignalItemType(Element element) : base(element) { }

        public SignalItemType(Bentley.Interop.MicroStationDGN.Element element) : base(element) { }

        /// <summary>
        /// The result has no element, so IsTemporary routes every getter to the given properties.
        /// </summary>
        public static SignalItemType CreateTemporary(SignalTemporaryProperties properties)
        {
            var signalItemType = new SignalItemType()
            {
                IsTemporary = true,
                TemporaryProperties = properties
            };
            return signalItemType;
        }

        /// <summary>
        /// Attaches the item to this element and stops if that fails. It then sets the
        /// classification fields, looks up the unit from the pay item number, and adds a single pay
        /// item; DesignNotes and ConstructionRemarks keep their defaults.
        /// </summary>
        public void Attach(PayItemType payItemType, string category, string subcategory, 
            string alignmentName, string payItemDescription, string payItemNumber, 
            int quantityFactor, double extraLength)
        {
            Attach();
            if (!IsValid) return;
            Type = Constants.PayItemTypes[(int)payItemType];
            this.Category = category;
            SubCategory = subcategory;
            Alignment = alignmentName;
            UnitOfMeasure = GetUnitOfMeasureFromAECMerge(payItemNumber);
            AppendPayItem(payItemNumber, payItemDescription, quantityFactor, extraLength);
        }

        /// <summary>
        /// Returns one wrapper per custom item instance on the element, whatever its library or
        /// type.
        /// </summary>
        public static List<SignalItemType> GetSignals(Element element)
        {
            var list = new List<SignalItemType>();
            var itemHost = new CustomItemHost(element, false);
            var instances = itemHost.CustomItems;
            foreach (var instance in instances)
            {
                list.Add(new SignalItemType(instance.Element));
            }

            return list;
        }

        /// <summary>
        /// Looks only for the Signals/Signal item, reading the names from default instances, and
        /// returns null when the element does not carry it.
        /// </summary>
        public static SignalItemType GetSignal(Element element)
        {
            var itemHost = new CustomItemHost(element, false);
            var instance = itemHost.GetCustomItem(new SignalItemType().LibraryName, new SignalItemType().TypeName);
            if (instance != null)
                return new SignalItemType(instance.Element);
            return null;
        }

        /// <summary>
        /// Scans the whole active model linearly and returns the first valid signal whose ElementId
        /// matches, or null.
        /// </summary>
        public static SignalItemType Query(ElementId elementId)
        {
            ModelElementsCollection elements = Session.Instance.GetActiveDgnModel().GetElements();
            foreach (Element element in elements)
            {
                var signal = new SignalItemType(element);
                if (!signal.IsValid) continue;

                if (signal.ElementId != elementId) continue;

                return signal;
            }

            return null;
        }

        /// <summary>
        /// Compares each label's Id with this signal's ElementId and returns true at the first
        /// match.
        /// </summary>
        public bool HasLabel()
        {
            var labels = LabelItemType.Query();
            foreach (var label in labels)
                if (label.Id == ElementId) return true;
            return false;
        }

        public List<string> GetPayItemNumbers()
        {
            var list = new List<string>();
            for (int paycount = PayItemCount, i = 0; i < paycount; i++)
                list.Add(GetPayItemNumber(i));
            return list;
        }

        /// <summary>
        /// Only AssemblyName is hidden; the other Signal properties stay visible.
        /// </summary>
        public override void HideProperties()
        {
            HideProperty("AssemblyName");
        }

        /// <summary>
        /// Returns the units of the first pay item whose ID equals the number exactly, using
        /// case-sensitive ==. The braces after the catch form an ordinary block, so "EA" is
        /// returned both when there is no match and when the lookup throws, for example when
        /// Program.aecdb is null because no database was loaded.
        /// </summary>
        string GetUnitOfMeasureFromAECMerge(string payitemnumber)
        {
            try
            {

                var payitem = Program.aecdb.payItems.FirstOrDefault(pitem => pitem.payItemID.ID == payitemnumber);

                if (payitem != null)
                {
                    return payitem.unitOfMeasure.units;
                }
            }
            catch { }
            {
                return "EA";
            }



        }

        /// <summary>
        /// Signal property names in a fixed order, excluding the hidden AssemblyName.
        /// </summary>
        static readonly string[] OrderedPropertyNames =
        {
            "PayItems",
            "UnitOfMeasure",
            "Type",
            "Category",
            "SubCategory",
            "DesignNotes",
            "ConstructionRemarks",
            "Alignment",
        };

        // Uses the configured asset manager folder if defined, otherwise a saved file location if found, then the
        // organization folder, and if not found prompts the user to browse. The choice is saved for future sessions
        public static void InitializeAECMergeDatabase()
        {
            // The configuration variable takes precedence; AECMERGE.XML is expected directly
            // inside that folder.
            if (ConfigurationManager.IsVariableDefined("PELTELIN_ASSETMANAGER"))
            {
                var path = ConfigurationManager.GetVariable("PELTELIN_ASSETMANAGER");
                Properties.Settings.Default.userAECMergeDatabaseLocation = System.IO.Path.Combine(path, "AECMERGE.XML");
                Signals.SignalItemType.SetActiveAECMergeDb(Properties.Settings.Default.userAECMergeDatabaseLocation);

            }
            else
            {
                // check for saved path
                {
                    var defaultPath = Properties.Settings.Default.userAECMergeDatabaseLocation;

                    // A saved path that no longer exists is cleared and saved, so later sessions
                    // do not retry it.
                    if (System.IO.File.Exists(defaultPath))
                    {

                        SetActiveAECMergeDb(defaultPath);
                        return;
                    }
                    else
                    {
                        // clear bad default path
                        Properties.Settings.Default.userAECMergeDatabaseLocation = string.Empty;
                        Properties.Settings.Default.Save();
                    }
                }

                // try to find path in the organization folder
                {
                    // Falls back to a fixed relative path under the organization folder, and on
                    // success saves it for later sessions.
                    var oPath = Common.OrganizationUtility.PELTELINOrganization();
                    var path = System.IO.Path.Combine(oPath, @"PELTELIN\Asset Manager\AECMERGE.XML");

                    if (System.IO.File.Exists(path))
                    {
                        Properties.Settings.Default.userAECMergeDatabaseLocation = path;
                        Properties.Settings.Default.Save();
                        SetActiveAECMergeDb(path);
                        return;
                    }
                }

                // If not found, browse for file
                {
                    // If the dialog is cancelled, the empty path fails File.Exists, nothing is
                    // loaded and Program.aecdb stays as it was, so unit lookups fall back to "EA".
                    var path = BrowseForDbPath();
                    if (!System.IO.File.Exists(path)) return;
                    SetActiveAECMergeDb(path);
                    Properties.Settings.Default.userAECMergeDatabaseLocation = path;
                    Properties.Settings.Default.Save();
                }
            }



        }

        /// <summary>
        /// Deserializes the whole XML file into a new AECMergeDatabase and replaces Program.aecdb
        /// with it.
        /// </summary>
        private static void SetActiveAECMergeDb(string fullPath)
        {
            using (System.IO.TextReader reader = new System.IO.StreamReader(fullPath))
            {
                var serializer = new System.Xml.Serialization.XmlSerializer(typeof(Signals.AECObjects.AECMergeDatabase));
                Program.aecdb = (AECMergeDatabase)serializer.Deserialize(reader);
            }
        }

        /// <summary>
        /// Returns the chosen file name, or an empty string when the user does not press OK.
        /// </summary>
        private static string BrowseForDbPath()
        {
            OpenFileDialog ofd = new OpenFileDialog
            {
                Filter = "Xml file (*.xml)|*.xml|All files (*.*)|*.*",
                Multiselect = false,
                Title = "Payitem Database"
            };
            var result = ofd.ShowDialog();
            if (result == DialogResult.OK)
                return ofd.FileName;
            return string.Empty;
        }
    }
}
