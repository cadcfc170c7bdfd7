// Stand-in for the host's COM model object (Bentley.Interop.MicroStationDGN.ModelReference), a view of one model of the
// stand-in's DesignData: its name and description.
using System.Linq;
using Bentley.Host;

namespace Bentley.Interop.MicroStationDGN
{
    public class ModelReference : global::MicroStationDGN.ModelReference
    {
        internal ModelReference(ModelData data)
        {
            Data = data;
        }

        internal ModelData Data { get; }

        /// <summary>The model's last element; the host raises an error when the model has none.</summary>
        global::MicroStationDGN.Element global::MicroStationDGN.ModelReference.GetLastValidGraphicalElement()
        {
            ElementData last = Data.Elements.LastOrDefault();
            if (last == null)
                throw new System.Runtime.InteropServices.COMException("The model has no graphic element");
            return (global::MicroStationDGN.Element)Bentley.Host.Com.ElementObject.From(last);
        }

        void global::MicroStationDGN.ModelReference.AddElement(global::MicroStationDGN.Element Element)
        {
            AddElement((_Element)Element);
        }

        void global::MicroStationDGN.ModelReference.RemoveElement(global::MicroStationDGN.Element Element)
        {
            RemoveElement((_Element)Element);
        }

        global::MicroStationDGN.ElementCache global::MicroStationDGN.ModelReference.GraphicalElementCache
        {
            get { return GraphicalElementCache; }
        }

        /// <summary>The model's units of resolution to one master unit.</summary>
        public double UORsPerMasterUnit
        {
            get { return Data.UorPerMaster; }
        }

        /// <summary>The model's design file.</summary>
        public DesignFile DesignFile
        {
            get { return new DesignFile(Data.Design, Data.Design != HostRuntime.ActiveDesign); }
        }

        /// <summary>The levels of the model's design file.</summary>
        public Levels Levels
        {
            get { return new Bentley.Host.Com.LevelsObject(Data.Design); }
        }

        public string Name
        {
            get { return Data.Name; }
            set { Data.Name = value; }
        }

        public bool Is3D
        {
            get { return Data.Is3D; }
        }

        /// <summary>The model's elements in the order they were added.</summary>
        internal ElementCache GraphicalElementCache
        {
            get { return new ElementCache(Data); }
        }

        /// <summary>Adds an element made through COM to this model.</summary>
        public void AddElement(_Element Element)
        {
            Bentley.Host.Com.ElementObject element = (Bentley.Host.Com.ElementObject)Element;
            // An element already in a model is added again as a new element, as the object now stands (216's signal tool
            // adds its one cell at each data point); the object then stands for the new element.
            if (element.Data.Model != null)
                element.Rebind(element.CopyAsChanged());
            Data.Add(element.Data);
            element.AddedToModel();
        }

        /// <summary>Removes the element from this model; an element already removed (in no model) stays removed.</summary>
        public void RemoveElement(_Element Element)
        {
            Bentley.Host.Com.ElementObject element = (Bentley.Host.Com.ElementObject)Element;
            if (element.Data.Model == null)
                return;
            if (element.Data.Model != Data || !Data.Elements.Remove(element.Data))
                throw new System.ArgumentException("The element is not in model " + Data.Name);
            element.Data.Model = null;
        }

        /// <summary>The element of this id, the id passed by value.</summary>
        /// <summary>The element of this 64-bit id (as GetElementByID); a COM error when the model has none.</summary>
        internal Element GetElementByID64(long ElementId)
        {
            return GetElementByID(ElementId);
        }

        /// <summary>Clears the selection set of elements in this model.</summary>
        public void UnselectAllElements()
        {
            HostRuntime.Selection.RemoveAll(e => e.Model == Data);
        }

        /// <summary>The logical name the model is given when it is attached (the stand-in's models keep none: empty).</summary>
        public string DefaultLogicalName
        {
            get { return string.Empty; }
        }

        /// <summary>Whether this model reference is a reference attachment.</summary>
        public bool IsAttachment
        {
            get { return this is Attachment; }
        }

        /// <summary>This model reference as an attachment (null when it is a model of the file).</summary>
        public Attachment AsAttachment
        {
            get { return this as Attachment; }
        }

        internal Element GetElementByID(long ElementId)
        {
            return (Element)GetElementByID(ref ElementId);
        }

        /// <summary>A copy of the element (of any model) added to this model; the copy context is not used by the stand-in.</summary>
        internal Element CopyElement(_Element Element, object CopyContext = null)
        {
            ElementData source = ((Bentley.Host.Com.ElementObject)Element).Data;
            ElementData copy = new ElementData { Type = source.Type, Level = source.Level };
            copy.Points.AddRange(source.Points);
            foreach (System.Collections.Generic.KeyValuePair<string, string> value in source.Values)
                copy.Values[value.Key] = value.Value;
            if (Data.Design.FindLevel(copy.Level) == null)
                Data.Design.AddLevel(copy.Level);
            Data.Add(copy);
            return (Element)Bentley.Host.Com.ElementObject.From(copy);
        }

        /// <summary>Whether the model's design file is read-only on disk.</summary>
        public bool IsReadOnly
        {
            get { return Data.Design.Path != null && System.IO.File.Exists(Data.Design.Path) && new System.IO.FileInfo(Data.Design.Path).IsReadOnly; }
        }

        /// <summary>The model's sheet definition (its annotation scale).</summary>
        public SheetDefinition GetSheetDefinition()
        {
            return new SheetDefinition(Data.AnnotationScale) { SheetName = Data.SheetName ?? Data.Name, SheetNumber = (int)Data.SheetNumber, FormName = Data.SheetFormName, Width = Data.SheetWidth, Height = Data.SheetHeight };
        }

        /// <summary>Sets the model's sheet definition (a copy read by GetSheetDefinition) back.</summary>
        public void SetSheetDefinition(SheetDefinition sheetDefinition)
        {
            Data.AnnotationScale = sheetDefinition.AnnotationScaleFactor;
            Data.SheetName = sheetDefinition.SheetName;
            Data.SheetNumber = (uint)sheetDefinition.SheetNumber;
            Data.SheetFormName = sheetDefinition.FormName ?? string.Empty;
            Data.SheetWidth = sheetDefinition.Width;
            Data.SheetHeight = sheetDefinition.Height;
        }

        public _Element GetElementByID(ref long ElementId)
        {
            long id = ElementId;
            ElementData element = Data.Elements.FirstOrDefault(e => e.Id == id);
            if (element == null)
                throw new System.ArgumentException("No element " + id + " in model " + Data.Name);
            return Bentley.Host.Com.ElementObject.From(element);
        }

        /// <summary>The geographic coordinate system the model's design file was given (WriteGCS), or null.</summary>
        public GeographicCoordinateSystem GetGCS(bool Primary = true)
        {
            string keyName;
            return Data.Design.Properties.TryGetValue("GCS", out keyName) && !string.IsNullOrEmpty(keyName) ? new GeographicCoordinateSystem(keyName) : null;
        }

        /// <summary>Gives the model's design file this geographic coordinate system (written to the file when it is saved).</summary>
        public void WriteGCS(GeographicCoordinateSystem GCS, bool PrimaryCoordSys, bool ReprojectData)
        {
            Data.Design.Properties["GCS"] = GCS.KeyName;
            DesignFileFormat.Save(Data.Design, Data.Design.Path);
        }

        public MsdModelType Type
        {
            get
            {
                MsdModelType type;
                return System.Enum.TryParse("msdModelType" + Data.Type, true, out type) ? type : MsdModelType.msdModelTypeNormal;
            }
            set { Data.Type = value.ToString().Replace("msdModelType", string.Empty); }
        }

        /// <summary>The kind of cell the model is placed as.</summary>
        public MsdCellType CellType
        {
            get { MsdCellType type; return System.Enum.TryParse(Data.CellType, out type) ? type : MsdCellType.Graphic; }
            set { Data.CellType = value.ToString(); }
        }

        public string Description
        {
            get { return Data.Description; }
            set { Data.Description = value; }
        }

        /// <summary>Whether the model is offered as a cell of its file.</summary>
        public bool CanBePlacedAsCell
        {
            get { return Data.CanBePlacedAsCell; }
            set { Data.CanBePlacedAsCell = value; }
        }

        /// <summary>The model's reference attachments.</summary>
        public Attachments Attachments
        {
            get { return new Bentley.Host.Com.AttachmentsObject(Data); }
        }

        /// <summary>The model's elements that the criteria accept, in model order.</summary>
        public ElementEnumerator Scan(ElementScanCriteria ScanCriteria = null)
        {
            return new ElementEnumerator(Data.Elements.Where(e => ScanCriteria == null || (ScanCriteria.Accepts(e.Type) && ScanCriteria.AcceptsLevel(e.Level)))
                .Select(Bentley.Host.Com.ElementObject.From).ToList());
        }

        /// <summary>Makes this model the active one (its file becomes the active file).</summary>
        public void Activate()
        {
            if (HostRuntime.ActiveDesign != Data.Design)
                HostRuntime.Activate(Data.Design);
            HostRuntime.ActiveModel = Data;
            Bentley.MstnPlatformNET.AddIn.RaiseModelChanged(Data, Bentley.MstnPlatformNET.AddIn.ModelChangedEventArgs.ChangeType.Active);
        }
    }
}
