using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Civil.DatabaseServices;
using Common;
using SignsCommon;
using Dralelin.Properties;
using Entity = Autodesk.AutoCAD.DatabaseServices.Entity;

namespace APP.PeltelinSigns
{
    /// <summary>
    /// The sign plug-in's state (written from its ~500 calls): the open
    /// assemblies and the one being edited, the editing mode, the settings read from Peltelin.Signs.xml, the label
    /// presets, the tool windows, and the drawing helpers the commands share. A sign block carries its data in
    /// xrecords of its extension dictionary: "Panel" (assembly, application, class, code, name, size, state, front,
    /// row, column, time, pay name, pay item, area, alignment), "Post" (assembly, pay item, installation, mounting,
    /// state, sign type, option, time, block, alignment, then pay item pairs), "Alignment" (the alignment's handle)
    /// and "Connector"; a label carries "Sign" (the sign's handle) or "SignXref" (the xref's, then the sign's).
    /// The WPF windows are held as plain objects, so the class also loads where WPF does not.
    /// </summary>
    public partial class PeltelinSigns : INotifyPropertyChanged
    {
        public static ApplicationSettings appSettings;
        public static LabelSettings labelSettings;
        public static ObservableCollection<SignAssembly> Assemblies { get; set; } = new ObservableCollection<SignAssembly>();
        public static ObservableCollection<string> CbAlignmentCollection { get; set; } = new ObservableCollection<string>();
        public static List<string> PanelOnlyPayItems { get; set; } = new List<string>();
        /// <summary>The sign the context menu was opened on.</summary>
        public static ObjectId contextId = ObjectId.Null;

        private static SignAssembly curAssembly = new SignAssembly();
        public static SignAssembly CurAssembly
        {
            get => curAssembly;
            set { curAssembly = value; NotifyStaticPropertyChanged(); }
        }

        private static SignPanel curPanel;
        public static SignPanel CurPanel
        {
            get => curPanel;
            set { curPanel = value; NotifyStaticPropertyChanged(); }
        }

        private static string mode = "View";
        /// <summary>View, Create or Edit: what the assembly toolbox is doing.</summary>
        public static string Mode
        {
            get => mode;
            set { mode = value; NotifyStaticPropertyChanged(); }
        }

        public static event EventHandler<PropertyChangedEventArgs> StaticPropertyChanged = delegate { };
        public static void NotifyStaticPropertyChanged([CallerMemberName] string propertyName = "") =>
            StaticPropertyChanged(null, new PropertyChangedEventArgs(propertyName));
        public event PropertyChangedEventHandler PropertyChanged;
        private void NotifyPropertyChanged([CallerMemberName] string propertyName = "") =>
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));

        // The tool windows (WPF), made when the toolbox is first shown. They are handed out late-bound (dynamic),
        // so the document and drawing events that reach them also load where WPF can't be had.
        private object toolbox, toolboxAssemblyControl, toolboxLabelControl, windowQuickWindow, windowCleanupWindow;
        public Autodesk.AutoCAD.Windows.PaletteSet toolboxPS => (Autodesk.AutoCAD.Windows.PaletteSet)(toolbox ?? (toolbox = CreateToolbox()));
        public dynamic toolboxAssembly { get { _ = toolboxPS; return toolboxAssemblyControl; } }
        public dynamic toolboxLabel { get { _ = toolboxPS; return toolboxLabelControl; } }
        public dynamic windowQuick => windowQuickWindow ?? (windowQuickWindow = CreateWindowQuick());
        public dynamic windowCleanup => windowCleanupWindow;

        private static object CreateWindowQuick() => new Forms.WindowQuick();
        internal ToolTipExtra toolTipExtra { get; } = new ToolTipExtra();

        public PeltelinSigns()
        {
            ApplicationFolders folders = new ApplicationFolders();
            appSettings = new ApplicationSettings(folders.AppExecutable);
            labelSettings = new LabelSettings();
            new DocumentEvents();
            Forms.PeltelinSignsContextMenu.AddContextMenu();
            if (Active.Document != null) InitializeEvents();
        }

        /// <summary>Follows the active drawing's changes (copies, moves, erasures of signs and alignments).</summary>
        private static void InitializeEvents()
        {
            new CopyEvent();
            new RefreshEvent();
        }

        private object CreateToolbox()
        {
            var ps = new Autodesk.AutoCAD.Windows.PaletteSet("Peltelin Signs", new Guid("6A1B7C52-0E4B-4C8D-9C1E-5B2F3A9D8E17"));
            toolboxAssemblyControl = new Forms.ToolboxAssembly();
            toolboxLabelControl = new Forms.ToolboxLabel();
            ps.AddVisual("Assembly", (System.Windows.Media.Visual)toolboxAssemblyControl);
            ps.AddVisual("Label", new Forms.ToolboxLabel());
            ps.AddVisual("Other", new Forms.ToolboxOther());
            ps.AddVisual("Settings", new Forms.ToolboxSettings());
            return ps;
        }

        /// <summary>Brings the toolbox up for a new drawing: its assemblies are read from the drawing.</summary>
        public void InitializeDoc()
        {
            Assemblies.Clear();
            CurAssembly = new SignAssembly();
            InitializeEvents();
            ImportFromDrawing();
            toolboxPS.Visible = true;
        }

        /// <summary>Shows the assembly tab (true) or leaves the tabs as they are; the title follows the drawing.</summary>
        public void SetTabView(bool activateAssembly)
        {
            if (activateAssembly) toolboxPS.Activate(0);
            toolboxPS.Name = "Peltelin Signs - " + Path.GetFileName(Active.Document?.Name ?? string.Empty);
        }

        /// <summary>Applies the host's colour theme to the tool windows.</summary>
        public void SetTheme()
        {
            UserControlUtility.SetTheme((System.Windows.Controls.UserControl)toolboxAssembly);
            UserControlUtility.SetTheme((System.Windows.Controls.UserControl)toolboxLabel);
        }

        public static void ShowCleanUp()
        {
            var app = SignsApp.peltelinSigns;
            if (app.windowCleanupWindow == null) app.windowCleanupWindow = new Forms.WindowCleanUp();
            var window = (Forms.WindowCleanUp)app.windowCleanupWindow;
            window.GetIssues();
            Autodesk.AutoCAD.ApplicationServices.Core.Application.ShowModelessWindow(window);
        }

        /// <summary>Asks for an assembly file; path and the second flag come back from the window.</summary>
        public static void ShowOpenAssembly(ref string path, ref bool loadSettings)
        {
            var window = new OpenAssembly();
            Autodesk.AutoCAD.ApplicationServices.Core.Application.ShowModalWindow(window);
            path = window.path;
            loadSettings = window.chkSettings.IsChecked == true;
        }

        public static void DoNothing(object sender, EventArgs e) { }

        /// <summary>Writes the message on the command line (and the status bar of the toolbox when it failed).</summary>
        public static void DisplayMessage(string message, bool success)
        {
            Active.Editor?.WriteMessage("\n" + (success ? string.Empty : "Peltelin Signs: ") + message);
            LogUtility.Log(message);
        }

        public static void SetCurAssembly(SignAssembly signAssembly)
        {
            CurAssembly = signAssembly;
            CurPanel = signAssembly?.Panels.FirstOrDefault();
        }

        #region Xrecords
        public static bool ContainsXrecord(ObjectId id, string key)
        {
            if (id.IsNull || id.IsErased) return false;
            using (Transaction tr = id.Database.TransactionManager.StartOpenCloseTransaction())
            {
                var dbObject = tr.GetObject(id, OpenMode.ForRead);
                if (dbObject.ExtensionDictionary.IsNull) return false;
                var ed = (DBDictionary)tr.GetObject(dbObject.ExtensionDictionary, OpenMode.ForRead);
                return ed.Contains(key);
            }
        }

        public static TypedValue[] GetXrecordValues(ObjectId id, string key)
        {
            using (Transaction tr = id.Database.TransactionManager.StartOpenCloseTransaction())
            {
                var dbObject = tr.GetObject(id, OpenMode.ForRead);
                var ed = (DBDictionary)tr.GetObject(dbObject.ExtensionDictionary, OpenMode.ForRead);
                var xrec = (Xrecord)tr.GetObject(ed.GetAt(key), OpenMode.ForRead);
                return xrec.Data?.AsArray() ?? new TypedValue[0];
            }
        }

        /// <summary>Puts the values under the key in the object's extension dictionary (replacing what was there).</summary>
        public static void AddXrecord(ObjectId id, string key, ResultBuffer values)
        {
            using (Transaction tr = id.Database.TransactionManager.StartTransaction())
            {
                var dbObject = tr.GetObject(id, OpenMode.ForWrite);
                if (dbObject.ExtensionDictionary.IsNull) dbObject.CreateExtensionDictionary();
                var ed = (DBDictionary)tr.GetObject(dbObject.ExtensionDictionary, OpenMode.ForWrite);
                var xrec = new Xrecord { Data = values };
                ed.SetAt(key, xrec);
                tr.AddNewlyCreatedDBObject(xrec, true);
                tr.Commit();
            }
        }

        public static void AddXrecord(ObjectId id, string key, TypedValue[] values) => AddXrecord(id, key, new ResultBuffer(values));

        public static void RemoveXrecord(ObjectId id, string key)
        {
            if (!ContainsXrecord(id, key)) return;
            using (Transaction tr = id.Database.TransactionManager.StartTransaction())
            {
                var dbObject = tr.GetObject(id, OpenMode.ForRead);
                var ed = (DBDictionary)tr.GetObject(dbObject.ExtensionDictionary, OpenMode.ForWrite);
                tr.GetObject(ed.GetAt(key), OpenMode.ForWrite).Erase();
                ed.Remove(key);
                tr.Commit();
            }
        }

        /// <summary>Replaces one value of an xrecord (text).</summary>
        private static void SetXrecordValue(ObjectId id, string key, int index, string value)
        {
            var values = GetXrecordValues(id, key);
            if (values.Length <= index) return;
            values[index] = new TypedValue(values[index].TypeCode, value);
            AddXrecord(id, key, new ResultBuffer(values));
        }

        public static string GetPanelAssemblyNameXrecord(ObjectId id) =>
            ContainsXrecord(id, "Panel") ? GetXrecordValues(id, "Panel")[0].Value.ToString() : string.Empty;

        public static string GetPostAssemblyNameXrecord(ObjectId id) =>
            ContainsXrecord(id, "Post") ? GetXrecordValues(id, "Post")[0].Value.ToString() : string.Empty;

        /// <summary>The panel's place in its assembly: front or back, row and column.</summary>
        public static string GetPanelPositionXrecord(ObjectId id)
        {
            var values = GetXrecordValues(id, "Panel");
            return values[7].Value + "," + values[8].Value + "," + values[9].Value;
        }

        public static void SetPanelAssemblyNameXrecord(ObjectId id, string assemblyName) => SetXrecordValue(id, "Panel", 0, assemblyName);

        public static void SetPostCombinedAssemblyNameXrecord(ObjectId id, string assemblyName) => SetXrecordValue(id, "Post", 0, assemblyName);

        /// <summary>The assembly of a panel or post; false for any other object.</summary>
        public static bool GetAssemblyName(ObjectId id, out string assemblyName)
        {
            assemblyName = string.Empty;
            if (ContainsXrecord(id, "Panel")) assemblyName = GetPanelAssemblyNameXrecord(id);
            else if (ContainsXrecord(id, "Post")) assemblyName = GetPostAssemblyNameXrecord(id);
            else return false;
            return true;
        }
        #endregion

        #region Drawing queries
        public static Handle GetHandle(ObjectId id) => id.Handle;

        /// <summary>The model-space objects of the active drawing with the DXF name (INSERT, AECC_ALIGNMENT ...).</summary>
        public static List<ObjectId> GetIds(string dxfName)
        {
            var ids = new List<ObjectId>();
            Database db = Active.Database;
            using (Transaction tr = db.TransactionManager.StartOpenCloseTransaction())
            {
                var ms = (BlockTableRecord)tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForRead);
                foreach (ObjectId id in ms)
                {
                    if (!id.IsErased && string.Equals(id.ObjectClass.DxfName, dxfName, StringComparison.OrdinalIgnoreCase)) ids.Add(id);
                }
            }
            return ids;
        }

        /// <summary>The panels (and/or the post) of the assembly in the drawing.</summary>
        public static List<ObjectId> GetAssemblyIds(string assemblyName, bool panels, bool posts) =>
            GetIds("INSERT").Where(id => (panels && GetPanelAssemblyNameXrecord(id) == assemblyName)
                                      || (posts && GetPostAssemblyNameXrecord(id) == assemblyName)).ToList();

        public static List<ObjectId> GetAssemblyPanelIds(string assemblyName) => GetAssemblyIds(assemblyName, true, false);

        public static ObjectId GetAssemblyPostId(string assemblyName) => GetAssemblyIds(assemblyName, false, true).FirstOrDefault();

        /// <summary>The names of the assemblies placed in the drawing, sorted.</summary>
        public static List<string> GetAssemblyNamesDrawing()
        {
            var names = new List<string>();
            foreach (ObjectId id in GetIds("INSERT"))
            {
                if (GetAssemblyName(id, out string name) && !string.IsNullOrEmpty(name) && !names.Contains(name)) names.Add(name);
            }
            names.Sort(StringComparer.OrdinalIgnoreCase);
            return names;
        }

        public static string GetPostBlockNameFromAssembly(string assemblyName)
        {
            ObjectId postId = GetAssemblyPostId(assemblyName);
            return postId.IsNull ? string.Empty : GetXrecordValues(postId, "Post")[8].Value.ToString();
        }

        /// <summary>The centre of the object's extents (of all of them for a list).</summary>
        public static Point3d GetCenterPoint(ObjectId id) => GetCenterPoint(new List<ObjectId> { id });

        public static Point3d GetCenterPoint(List<ObjectId> ids)
        {
            Extents3d ext = new Extents3d();
            bool any = false;
            using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
            {
                foreach (ObjectId id in ids)
                {
                    var ent = tr.GetObject(id, OpenMode.ForRead) as Entity;
                    if (ent?.Bounds == null) continue;
                    if (any) ext.AddExtents(ent.GeometricExtents); else ext = ent.GeometricExtents;
                    any = true;
                }
            }
            return any ? ext.MinPoint + (ext.MaxPoint - ext.MinPoint) / 2.0 : Point3d.Origin;
        }

        public static void RotateBlocks(ObjectId id, Point3d basePoint, double angle) => RotateBlocks(new List<ObjectId> { id }, basePoint, angle);

        public static void RotateBlocks(List<ObjectId> ids, Point3d basePoint, double angle)
        {
            using (Transaction tr = Active.Database.TransactionManager.StartTransaction())
            {
                Matrix3d rotation = Matrix3d.Rotation(angle, Vector3d.ZAxis, basePoint);
                foreach (ObjectId id in ids)
                {
                    ((Entity)tr.GetObject(id, OpenMode.ForWrite)).TransformBy(rotation);
                }
                tr.Commit();
            }
        }

        public static void RemoveEnt(ObjectId id)
        {
            using (Transaction tr = id.Database.TransactionManager.StartTransaction())
            {
                tr.GetObject(id, OpenMode.ForWrite).Erase();
                tr.Commit();
            }
        }

        /// <summary>The names of the drawing's layers.</summary>
        public static List<string> LayersToList()
        {
            var layers = new List<string>();
            using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
            {
                var lt = (LayerTable)tr.GetObject(Active.Database.LayerTableId, OpenMode.ForRead);
                foreach (ObjectId id in lt) layers.Add(((LayerTableRecord)tr.GetObject(id, OpenMode.ForRead)).Name);
            }
            return layers;
        }
        #endregion

        #region Alignments
        public static string GetAlignmentName(ObjectId alignId)
        {
            if (alignId.IsNull) return string.Empty;
            using (Transaction tr = alignId.Database.TransactionManager.StartOpenCloseTransaction())
            {
                return (tr.GetObject(alignId, OpenMode.ForRead) as Alignment)?.Name ?? string.Empty;
            }
        }

        /// <summary>The alignment a sign's "Alignment" xrecord names (null when none or erased).</summary>
        private static ObjectId GetSignAlignmentId(ObjectId signId)
        {
            if (!ContainsXrecord(signId, "Alignment")) return ObjectId.Null;
            var values = GetXrecordValues(signId, "Alignment");
            var handle = new Handle(Convert.ToInt64(values[0].Value.ToString(), 16));
            return signId.Database.TryGetObjectId(handle, out ObjectId alignId) && !alignId.IsErased ? alignId : ObjectId.Null;
        }

        public static string GetAlignmentNameFromSign(ObjectId signId) => GetAlignmentName(GetSignAlignmentId(signId));

        /// <summary>The station of the sign's centre along its alignment (empty text when it has none).</summary>
        public static string GetStation(ObjectId signId)
        {
            ObjectId alignId = GetSignAlignmentId(signId);
            if (alignId.IsNull) return string.Empty;
            string station = string.Empty, offset = string.Empty;
            PlacementGuide.GetStationOffset(ref station, ref offset, alignId, GetCenterPoint(signId));
            return station;
        }

        /// <summary>
        /// The direction of the alignment at the point nearest it (radians from the X axis). A panel reads left to
        /// right: where the alignment runs leftwards the panel is turned half a turn.
        /// </summary>
        public static double GetAlignAngle(ObjectId alignId, bool isPanel, Point3d point)
        {
            using (Transaction tr = alignId.Database.TransactionManager.StartOpenCloseTransaction())
            {
                var align = (Alignment)tr.GetObject(alignId, OpenMode.ForRead);
                Point3d onAlign = align.GetClosestPointTo(point, false);
                Vector3d direction = align.GetFirstDerivative(align.GetParameterAtPoint(onAlign));
                double angle = Vector3d.XAxis.GetAngleTo(direction, Vector3d.ZAxis);
                if (isPanel && angle > Math.PI / 2.0 && angle <= 3.0 * Math.PI / 2.0) angle -= Math.PI;
                return angle;
            }
        }
        #endregion

        #region Labels
        /// <summary>The sign a label was made for (its "Sign" xrecord), or null.</summary>
        public static ObjectId GetLabelSign(ObjectId labelId)
        {
            if (!ContainsXrecord(labelId, "Sign")) return ObjectId.Null;
            var values = GetXrecordValues(labelId, "Sign");
            var handle = new Handle(Convert.ToInt64(values[0].Value.ToString(), 16));
            return labelId.Database.TryGetObjectId(handle, out ObjectId signId) && !signId.IsErased ? signId : ObjectId.Null;
        }

        /// <summary>The note labels of the drawing made for the sign.</summary>
        public static List<ObjectId> GetLabels(ObjectId signId)
        {
            var labels = new List<ObjectId>();
            Database db = signId.Database;
            using (Transaction tr = db.TransactionManager.StartOpenCloseTransaction())
            {
                var ms = (BlockTableRecord)tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForRead);
                foreach (ObjectId id in ms)
                {
                    if (!id.IsErased && tr.GetObject(id, OpenMode.ForRead) is NoteLabel && GetLabelSign(id) == signId) labels.Add(id);
                }
            }
            return labels;
        }
        #endregion

        #region Xrefs
        /// <summary>The block definition of an xref's block reference (null for other objects).</summary>
        public static ObjectId GetXrefBlockTableRecord(ObjectId id)
        {
            using (Transaction tr = id.Database.TransactionManager.StartOpenCloseTransaction())
            {
                if (!(tr.GetObject(id, OpenMode.ForRead) is BlockReference br)) return ObjectId.Null;
                var btr = (BlockTableRecord)tr.GetObject(br.BlockTableRecord, OpenMode.ForRead);
                return btr.IsFromExternalReference ? btr.ObjectId : ObjectId.Null;
            }
        }

        /// <summary>The object with the handle in the xref whose block reference has xrefHandle (null when not loaded).</summary>
        public static ObjectId GetXrefChildId(Handle xrefHandle, Handle childHandle)
        {
            Database db = Active.Database;
            if (!db.TryGetObjectId(xrefHandle, out ObjectId xrefId)) return ObjectId.Null;
            ObjectId btrId = GetXrefBlockTableRecord(xrefId);
            if (btrId.IsNull) return ObjectId.Null;
            using (Transaction tr = db.TransactionManager.StartOpenCloseTransaction())
            {
                Database xdb = ((BlockTableRecord)tr.GetObject(btrId, OpenMode.ForRead)).GetXrefDatabase(false);
                return xdb != null && xdb.TryGetObjectId(childHandle, out ObjectId childId) ? childId : ObjectId.Null;
            }
        }
        #endregion

        #region Assemblies
        /// <summary>The assembly name prefix and the next free number (the first of prefix1, prefix2 ...).</summary>
        public static string GetAssemblyNameAuto()
        {
            string prefix = Settings.Default.userAssemblyNamePrefix;
            if (string.IsNullOrWhiteSpace(prefix)) prefix = "Assembly";
            return GetNextAssemblyName(prefix + "1");
        }

        /// <summary>
        /// The name itself when no assembly (open or in the drawing) has it; else the name with its trailing
        /// number raised until it is free (or "-1", "-2" ... appended when it has none).
        /// </summary>
        public static string GetNextAssemblyName(string existingOrNewName)
        {
            var used = new HashSet<string>(Assemblies.Select(a => a.Name), StringComparer.OrdinalIgnoreCase);
            if (Active.Document != null) used.UnionWith(GetAssemblyNamesDrawing());
            if (!used.Contains(existingOrNewName)) return existingOrNewName;

            int end = existingOrNewName.Length;
            while (end > 0 && char.IsDigit(existingOrNewName[end - 1])) end--;
            string stem = end == existingOrNewName.Length ? existingOrNewName + "-" : existingOrNewName.Substring(0, end);
            int number = end == existingOrNewName.Length ? 1 : int.Parse(existingOrNewName.Substring(end));
            string name;
            do { name = stem + number++; } while (used.Contains(name));
            return name;
        }

        /// <summary>Sorts the open assemblies by name (numbers by value).</summary>
        public static void SortAssemblies()
        {
            var sorted = Assemblies.OrderBy(a => a.Name, new NaturalNameComparer()).ToList();
            for (int i = 0; i < sorted.Count; i++)
            {
                int old = Assemblies.IndexOf(sorted[i]);
                if (old != i) Assemblies.Move(old, i);
            }
        }

        private class NaturalNameComparer : IComparer<string>
        {
            public int Compare(string x, string y)
            {
                int i = 0, j = 0;
                x = x ?? string.Empty; y = y ?? string.Empty;
                while (i < x.Length && j < y.Length)
                {
                    if (char.IsDigit(x[i]) && char.IsDigit(y[j]))
                    {
                        int si = i, sj = j;
                        while (i < x.Length && char.IsDigit(x[i])) i++;
                        while (j < y.Length && char.IsDigit(y[j])) j++;
                        int c = decimal.Parse(x.Substring(si, i - si)).CompareTo(decimal.Parse(y.Substring(sj, j - sj)));
                        if (c != 0) return c;
                    }
                    else
                    {
                        int c = char.ToUpperInvariant(x[i]).CompareTo(char.ToUpperInvariant(y[j]));
                        if (c != 0) return c;
                        i++; j++;
                    }
                }
                return (x.Length - i).CompareTo(y.Length - j);
            }
        }

        /// <summary>Reads every assembly placed in the drawing into the open assemblies.</summary>
        public static void ImportFromDrawing()
        {
            foreach (string name in GetAssemblyNamesDrawing()) ImportAssembly(name);
            SortAssemblies();
        }

        /// <summary>Builds the assembly from its panels and post in the drawing (replacing an open one of that name).</summary>
        public static void ImportAssembly(string assemblyName)
        {
            var assembly = new SignAssembly { Name = assemblyName, DisplayName = assemblyName };
            foreach (ObjectId id in GetAssemblyPanelIds(assemblyName))
            {
                var v = GetXrecordValues(id, "Panel");
                var panel = new SignPanel
                {
                    AssemblyName = assemblyName,
                    Application = v[1].Value.ToString(),
                    PanelClass = v[2].Value.ToString(),
                    PanelName = v[3].Value.ToString(),
                };
                panel.PanelSize = v[5].Value.ToString();
                panel.State = v[6].Value.ToString();
                panel.Front = Convert.ToBoolean(v[7].Value);
                panel.Row = Convert.ToInt32(v[8].Value);
                panel.Column = Convert.ToInt32(v[9].Value);
                assembly.CreatedTime = new DateTime(Convert.ToInt64(v[10].Value));
                panel.PayName = v[11].Value.ToString();
                panel.PayItem = v[12].Value.ToString();
                assembly.Panels.Add(panel);
            }
            ObjectId postId = GetAssemblyPostId(assemblyName);
            if (!postId.IsNull)
            {
                var v = GetXrecordValues(postId, "Post");
                var post = new SignPost
                {
                    AssemblyName = assemblyName,
                    PayName = v[1].Value.ToString(),
                    Installation = v[2].Value.ToString(),
                    Mounting = v[3].Value.ToString(),
                    State = v[4].Value.ToString(),
                    SignType = v[5].Value.ToString(),
                    Option = v[6].Value.ToString(),
                    BlockName = v[8].Value.ToString(),
                };
                for (int i = 10; i + 1 < v.Length; i += 2)
                {
                    post.PayItems.Add(new PayItemEntry { PayItemNumber = v[i].Value.ToString(), PayItemDescription = v[i + 1].Value.ToString() });
                }
                assembly.Post = post;
                assembly.CreatedTime = new DateTime(Convert.ToInt64(v[7].Value));
            }
            assembly.Structure = assembly.Panels.Count == 0 ? SignAssembly.PostOnly
                : postId.IsNull ? SignAssembly.PanelOnly : SignAssembly.PanelAndPost;
            var old = Assemblies.FirstOrDefault(a => a.Name == assemblyName);
            if (old != null) Assemblies.Remove(old);
            Assemblies.Add(assembly);
        }

        /// <summary>
        /// Lays the current assembly's panels out: rows from the top (row 1 highest), each row's panels left to
        /// right in column order, centred on the assembly's axis (x = 0), and sets their placement points (the
        /// panel's lower left corner) from their block extents.
        /// </summary>
        public static void UpdateSignAssemblyLayout()
        {
            foreach (var side in CurAssembly.Panels.GroupBy(p => p.Front))
            {
                double top = 0;
                foreach (var row in side.GroupBy(p => p.Row).OrderBy(g => g.Key))
                {
                    var panels = row.OrderBy(p => p.Column).ToList();
                    double width = panels.Sum(p => PanelWidth(p));
                    double height = panels.Max(p => PanelHeight(p));
                    double x = -width / 2.0;
                    foreach (var panel in panels)
                    {
                        panel.BlockPlacementPoint = new Point3d(x, top - height, 0);
                        x += PanelWidth(panel);
                    }
                    top -= height;
                }
            }
        }

        private static double PanelWidth(SignPanel p) => p.BlockExtents.MaxPoint.X - p.BlockExtents.MinPoint.X;
        private static double PanelHeight(SignPanel p) => p.BlockExtents.MaxPoint.Y - p.BlockExtents.MinPoint.Y;

        /// <summary>A drawing of the assembly's front panels as outlines, scaled into the given size.</summary>
        public static System.Windows.Media.ImageSource BuildPreview(SignAssembly assembly, int width, int height) =>
            BuildPreview(assembly.Panels.Where(p => p.Front).ToList(), width, height);

        /// <summary>A drawing of the post block's outline.</summary>
        public static System.Windows.Media.ImageSource BuildPreview(SignPost post, int width, int height)
        {
            var e = post.BlockExtents;
            var rect = new System.Windows.Rect(e.MinPoint.X, -e.MaxPoint.Y, Math.Max(e.MaxPoint.X - e.MinPoint.X, 1), Math.Max(e.MaxPoint.Y - e.MinPoint.Y, 1));
            var image = new System.Windows.Media.DrawingImage(new System.Windows.Media.GeometryDrawing(null,
                new System.Windows.Media.Pen(System.Windows.Media.Brushes.Gray, 1), new System.Windows.Media.RectangleGeometry(rect)));
            image.Freeze();
            return image;
        }

        public static System.Windows.Media.ImageSource BuildPreview(SignPanel panel, int width, int height) =>
            BuildPreview(new List<SignPanel> { panel }, width, height);

        private static System.Windows.Media.ImageSource BuildPreview(List<SignPanel> panels, int width, int height)
        {
            var group = new System.Windows.Media.GeometryGroup();
            foreach (var panel in panels.Where(p => p != null))
            {
                group.Children.Add(new System.Windows.Media.RectangleGeometry(new System.Windows.Rect(
                    panel.BlockPlacementPoint.X, -panel.BlockPlacementPoint.Y - PanelHeight(panel), Math.Max(PanelWidth(panel), 1), Math.Max(PanelHeight(panel), 1))));
            }
            var drawing = new System.Windows.Media.GeometryDrawing(null, new System.Windows.Media.Pen(System.Windows.Media.Brushes.Gray, 1), group);
            var image = new System.Windows.Media.DrawingImage(drawing);
            image.Freeze();
            return image;
        }
        #endregion

        #region Blocks
        /// <summary>
        /// Puts a block reference of the panel's block (from its library: the guide-sign drawing or the panel block
        /// folder's file, copied into the drawing when it lacks the block) at the panel's placement point, on its
        /// class's layer (else its state's), mirrored for a back panel; the FIELD1-6 attributes take the panel's
        /// fields. Null when the block can't be had.
        /// </summary>
        public static ObjectId AddSignPanelToDatabase(SignPanel panel, bool isBack, Database db)
        {
            string library = appSettings.UseGuideSign(panel.PanelClass) ? Settings.Default.userCustomGuide
                : Settings.Default.userPanelBlockFolder + panel.BlockLibrary;
            ObjectId btrId = GetBlock(db, panel.BlockName, library);
            if (btrId.IsNull) return ObjectId.Null;
            string layer = appSettings.GetPanelClassLayer(panel.PanelClass);
            if (string.IsNullOrEmpty(layer)) layer = appSettings.GetPanelLayer(panel.State);
            ObjectId id = AddBlockReference(db, btrId, panel.BlockPlacementPoint, layer, panel.Fields);
            if (isBack)
            {
                using (Transaction tr = db.TransactionManager.StartTransaction())
                {
                    var br = (BlockReference)tr.GetObject(id, OpenMode.ForWrite);
                    br.ScaleFactors = new Scale3d(-br.ScaleFactors.X, br.ScaleFactors.Y, br.ScaleFactors.Z);
                    tr.Commit();
                }
            }
            return id;
        }

        /// <summary>Puts a block reference of the post's block (from the post block library) at the origin, on its state's layer.</summary>
        public static ObjectId AddSignPostToDatabase(SignPost post, Database db)
        {
            ObjectId btrId = GetBlock(db, post.BlockName, Settings.Default.userPostBlockLib);
            if (btrId.IsNull) return ObjectId.Null;
            return AddBlockReference(db, btrId, Point3d.Origin, appSettings.GetPostLayer(post.State), null);
        }

        private static ObjectId GetBlock(Database db, string blockName, string library)
        {
            if (string.IsNullOrWhiteSpace(blockName)) return ObjectId.Null;
            using (Transaction tr = db.TransactionManager.StartOpenCloseTransaction())
            {
                var bt = (BlockTable)tr.GetObject(db.BlockTableId, OpenMode.ForRead);
                if (bt.Has(blockName)) return bt[blockName];
            }
            if (!File.Exists(library))
            {
                DisplayMessage("The block library " + library + " was not found.", false);
                return ObjectId.Null;
            }
            using (Database source = new Database(false, true))
            {
                source.ReadDwgFile(library, FileOpenMode.OpenForReadAndReadShare, true, null);
                ObjectId sourceId;
                using (Transaction tr = source.TransactionManager.StartOpenCloseTransaction())
                {
                    var bt = (BlockTable)tr.GetObject(source.BlockTableId, OpenMode.ForRead);
                    if (!bt.Has(blockName))
                    {
                        DisplayMessage("The block " + blockName + " is not in " + library + ".", false);
                        return ObjectId.Null;
                    }
                    sourceId = bt[blockName];
                }
                var mapping = new IdMapping();
                source.WblockCloneObjects(new ObjectIdCollection(new[] { sourceId }), db.BlockTableId, mapping, DuplicateRecordCloning.Ignore, false);
                return mapping[sourceId].Value;
            }
        }

        private static ObjectId AddBlockReference(Database db, ObjectId btrId, Point3d position, string layer, IList<string> fields)
        {
            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                var ms = (BlockTableRecord)tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForWrite);
                var btr = (BlockTableRecord)tr.GetObject(btrId, OpenMode.ForRead);
                var br = new BlockReference(position, btrId);
                var layers = (LayerTable)tr.GetObject(db.LayerTableId, OpenMode.ForRead);
                if (!string.IsNullOrEmpty(layer) && layers.Has(layer)) br.Layer = layer;
                ObjectId id = ms.AppendEntity(br);
                tr.AddNewlyCreatedDBObject(br, true);
                foreach (ObjectId entId in btr)
                {
                    if (!(tr.GetObject(entId, OpenMode.ForRead) is AttributeDefinition def) || def.Constant) continue;
                    var att = new AttributeReference();
                    att.SetAttributeFromBlock(def, br.BlockTransform);
                    if (fields != null && def.Tag.StartsWith("FIELD") && int.TryParse(def.Tag.Substring(5), out int n) && n >= 1 && n <= fields.Count)
                    {
                        att.TextString = fields[n - 1] ?? string.Empty;
                    }
                    br.AttributeCollection.AppendAttribute(att);
                    tr.AddNewlyCreatedDBObject(att, true);
                }
                tr.Commit();
                return id;
            }
        }
        #endregion
    }

    /// <summary>The sign xrecord queries as the context menu calls them (on the object id).</summary>
    public static class PeltelinSignsXrecordExtensions
    {
        public static bool ContainsXrecord(this ObjectId id, string key) => PeltelinSigns.ContainsXrecord(id, key);
        public static string GetPanelAssemblyNameXrecord(this ObjectId id) => PeltelinSigns.GetPanelAssemblyNameXrecord(id);
        public static string GetPostAssemblyNameXrecord(this ObjectId id) => PeltelinSigns.GetPostAssemblyNameXrecord(id);
    }
}
