/*
 * Keeps an in-memory list of sign assemblies that mirrors elements in the active model tagged with
 * sign item types, and lays out an assembly's panels for placement. The import path reads assembly
 * cells and their child panels, then posts, into Assemblies. Sorting is held off and a shared post
 * cache stays active for the whole import. Other helpers find, rename, highlight, zoom to or
 * delete the related elements: panels, posts, connectors, labels and shapes.
 * UpdateSignAssemblyLayout reads panel extents, then row heights, then spacing. It passes
 * intermediate values between private helpers through static fields, so those helpers only work in
 * that order.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Xml.Linq;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.DgnPlatformNET.DgnEC;
using System.ComponentModel;
using System.Windows;
using APP.PeltelinSigns;
using System.Runtime.CompilerServices;
using APP.PeltelinSigns.Forms;
using Dralelin.Properties;
using SignsCommon;
using CustomItemHost = Bentley.DgnPlatformNET.DgnEC.CustomItemHost;
using Bentley.GeometryNET;
using Bentley.RalmeNo.GeometryModel.SDK;
using static Bentley.Interop.MicroStationDGN.ElementMembersSignPlacement;

namespace BraviLia
{
    using MS = Bentley.MstnPlatformNET;
    using MicroStationDGN = Bentley.Interop.MicroStationDGN;
    /// <summary>
    /// All state is static and shared by every instance; changes to the static properties are
    /// announced through StaticPropertyChanged rather than the instance PropertyChanged event.
    /// </summary>
    class PeltelinSigns : INotifyPropertyChanged
    {
        /// <summary>
        /// Shared alignment selection object, created once when the class is first used and
        /// replaceable through the property below.
        /// </summary>
        private static AlignmentSelection alignmentSelection = new AlignmentSelection();
        public static AlignmentSelection AlignmentSelection
        {
            get { return alignmentSelection; }
            set { alignmentSelection = value; }

        }
        /// <summary>
        /// Backing field for Mode; it starts as null and is only changed through the Mode setter,
        /// which raises StaticPropertyChanged.
        /// </summary>
        static string mode;
        static ObservableCollection<double> panelRotations;
        private static ObservableCollection<string> panelonlypayitems;
        private static ObservableCollection<SignAssembly> assemblies;
        /// <summary>
        /// Each construction replaces the shared Assemblies collection with an empty one through
        /// the property setter, so bindings are notified and earlier contents are dropped for every
        /// user of the class.
        /// </summary>
        internal PeltelinSigns()
        {
             Assemblies = new ObservableCollection<SignAssembly>();
        }

        public static string PanelLabelName { get; set; }
        public static string PanelLabelSize { get; set; }
        public static string PanelLabelState { get; set; }
        public static long PanelLabelId { get; set; }
        public static string PostLabelPayItem { get; set; }
        public static string PostLabelStation { get; set; }
        public static string PostLabelState { get; set; }
        public static long PostLabelId { get; set; }

        public static Bentley.RalmeNo.GeometryModel.SDK.Alignment m_al { get; set; }
        public static long m_alignmentElementID { get; set; }

        // The sign settings under the name 104's linked SignPanel reads them by.
        internal static ApplicationSettings appSettings => SignsApp.appSettings;

        /// <summary>
        /// While true, SortAssemblies returns at once, so the many sort calls made during a bulk
        /// import are skipped and one sort can run at the end.
        /// </summary>
        public static bool IsSortAssembliesBlocked { get; set; } = false;
        /// <summary>
        /// Returns a scope object built from two actions: the enter action sets
        /// IsSortAssembliesBlocked and the exit action clears it. ImportAssembliesFromDrawing wraps
        /// it in a using block so sorting is suppressed only inside that block.
        /// </summary>
        public static ExplicitLifeCycle CreateSortAssembliesBlocker()
        {
            Action onEnter = new Action(() => { IsSortAssembliesBlocked = true; });
            Action onExit = new Action(() => { IsSortAssembliesBlocked = false; });
            return new ExplicitLifeCycle(onEnter, onExit);
        }

        /// <summary>
        /// Post item types found in the active model, filled lazily by FindPostFromAssemblyName and
        /// read from there while a usage signal on this cache is held, so one model scan can serve
        /// many name lookups.
        /// </summary>
        private static readonly SignifiedUsageCache<List<PostItemType>> FoundPostsCache = new SignifiedUsageCache<List<PostItemType>>(null, true);

        #region SelectionCommand functions
        /// <summary>
        /// Handler hooked to the timer manager so that timing lines are shown as info messages.
        /// </summary>
        private static void WriteTimerReport(string msg)
        {
            Active.InfoMessage(msg);
        }


        /// <summary>
        /// Rebuilds Assemblies from the drawing: assembly cells first, then posts that belong to no
        /// imported assembly. It ends with a single sort once the blockers are released.
        /// </summary>
        internal static void ImportAssembliesFromDrawing()
        {
            // The timer manager is reset and its description set before timing starts, so the
            // report covers only this import.
            Common.TimerManager.Reset();
            // The handler is added on every call and never removed in this method, so each import
            // adds one more subscription.
            Common.TimerManager.WriteLine += WriteTimerReport;
            
            Common.TimerManager.Description = "PeltelinSigns.ImportFromDrawing";
            Common.TimerManager.StartTiming();
            // The scopes hold off sorting, keep the post cache and SignPost.PostDefCache active,
            // and time the whole import. They are released in reverse order when the block ends.
            using (CreateSortAssembliesBlocker())
            using (FoundPostsCache.GetDisposableUsageSignal())
            using (SignPost.PostDefCache.GetDisposableUsageSignal())
            using (Common.TimerManager.CreateTimer("PeltelinSigns.ImportFromDrawing"))
            {
                try
                {
                    // Clearing first means assemblies no longer in the drawing disappear, and the
                    // current assembly and panel are reset to empty objects.
                    Assemblies.Clear();
                    CurAssembly = new SignAssembly();
                    CurPanel = new SignPanel();

                    // Assembly cells are imported first so that the post pass below can skip posts
                    // whose assembly already exists.
                    ImportAssemblies(FindAssemblyItemTypesFromActiveDgnModel());

                    // Update the structure variable of the assemblies
                    SetStructure();

                    // Adds a post-only assembly for each post whose AssemblyName matches no
                    // assembly already imported. This pass runs after SetStructure, so these
                    // assemblies keep the "Post Only" structure set by ImportAssemblies.
                    ImportAssemblies(ElementUtility.FindPostItemTypesFromActiveDgnModel().Where((PostItemType pit) => { return !Assemblies.Any((SignAssembly a) => { return a.Name == pit.AssemblyName; }); }));
                }
                catch (Exception ex)
                {
                    Common.LogUtility.LogEx(ex);
                }
            }
            // Called outside the using block, after the blocker has cleared
            // IsSortAssembliesBlocked, so this is the sort that actually runs.
            SortAssemblies();
        }



        /// <summary>
        /// Builds or refreshes the in-memory assembly for one assembly cell: it reuses an entry
        /// with the same name or adds a new one, copies the matching post's values, then adds one
        /// panel for each id.
        /// </summary>
        private static void CreateAssembly(System.Collections.Generic.List<long> panelIds, AssemblyItemType assemblyItemType)
        {
            using (Common.TimerManager.CreateTimer("PeltelinSigns.CreateAssembly"))
            {
                try
                {
                    SignAssembly assembly = null;
                    var assemblyName = assemblyItemType.Name;
                    // The Any predicate has a side effect. On the first assembly whose Name
                    // matches, it captures it, empties its Panels and gives it a fresh SignPost
                    // before returning true. If none matches, a new assembly is created and added.
                    if (!Assemblies.Any((SignAssembly a) =>
                    {
                        if (a.Name == assemblyName)
                        {
                            assembly = a;
                            assembly.Panels.Clear();
                            assembly.Post = new SignPost();
                            return true;
                        }
                        return false;
                    }))
                    {
                        assembly = new SignAssembly();
                        assembly.Name = assemblyName;
                        Assemblies.Add(assembly);
                    }

                    // update assemblies
                    assembly.DisplayName = assemblyItemType.DisplayName;
                    // Update post
                    SignPost post = null;
                    // The post stays null when no post element carries this assembly name or the
                    // one found does not read as a valid post item type.
                    FindPostFromAssemblyName(ref post, assemblyName);
                    // Only the listed fields are copied into the assembly's own post, and pay
                    // items are appended to its PayItems collection. PayName and Units from the
                    // found post are not carried over here.
                    if (post != null)
                    {
                        assembly.Post.PayItem = post.PayItem;
                        assembly.Post.AssemblyName = post.AssemblyName;
                        assembly.Post.Installation = post.Installation;
                        assembly.Post.Mounting = post.Mounting;
                        assembly.Post.State = post.State;
                        assembly.Post.SignType = post.SignType;
                        assembly.Post.Option = post.Option;
                        assembly.Post.BlockName = post.BlockName;
                        foreach (PayItemEntry payItem in post.PayItems)
                        {
                            assembly.Post.PayItems.Add(payItem);
                        }
                    }

                    // The structure is set to combined only when the assembly cell itself also
                    // reads as a valid post item type; otherwise Structure is left as it was.
                    if (string.Equals(assemblyItemType.Structure, "Panel and Post Combined"))
                    {
                        var peltelinPost = new PostItemType(assemblyItemType.Element);
                        if (peltelinPost.IsValid)
                        {
                            assembly.Structure = assemblyItemType.Structure;
                        }
                    }

                    // Each child element id becomes one panel through UpdateAssembly, in the order
                    // GetAssemblyPanelIds returned them.
                    foreach (long id in panelIds)
                    {
                        UpdateAssembly(ref assembly, id);
                    }
                    // During ImportAssembliesFromDrawing this call returns at once because sorting
                    // is blocked.
                    SortAssemblies();
                }
                catch (Exception ex)
                {
                    Common.LogUtility.LogEx(ex);
                }
            }
        }


        /// <summary>
        /// Replaces the caller's panel with a new one holding defaults: empty strings, front side,
        /// row 1 and column 1. FieldSetters then fills in what the element with panelId holds.
        /// Because the new panel is assigned before the field setters run, an exception still
        /// leaves the caller with the partly filled panel.
        /// </summary>
        internal static void CreatePanelFromItemType(ref SignPanel panel, long panelId, string assemblyName)
        {
            using (Common.TimerManager.CreateTimer("PeltelinSigns.CreateFromItemType"))
            {
                try
                {
                    panel = new SignPanel();
                    panel.AssemblyName = assemblyName;
                    panel.Application = string.Empty;
                    panel.PanelClass = string.Empty;
                    panel.PanelName = string.Empty;
                    panel.PanelDescription = string.Empty;
                    panel.PanelSize = string.Empty;
                    panel.State = string.Empty;
                    panel.Front = true;
                    panel.Row = 1;
                    panel.Column = 1;
                    panel.Location = string.Empty;

                    FieldSetters fs = new FieldSetters();
                    fs.SetFields(panelId, ref panel);

                }
                catch (Exception ex)
                {
                    Common.LogUtility.LogEx(ex);
                }
            }
        }

        /// <summary>
        /// Leaves post unchanged when no post element or no valid post item type is found.
        /// Exceptions are logged, not thrown.
        /// </summary>
        internal static void FindPostFromAssemblyName(ref SignPost post, string assemblyName)
        {
            using (Common.TimerManager.CreateTimer("PeltelinSigns.SetPostCombined"))
            {
                try
                {
                    // Calls the string overload, which takes the cached path when
                    // FoundPostsCache's usage is signified.
                    var postelement = FindPostFromAssemblyName(assemblyName);
                    if (postelement == null)
                    {
                        return;
                    }

                    var fpost = new PostItemType(postelement);
                    if (fpost.IsValid)
                    {
                        post = CreateSignPost(fpost);
                    }
                }
                catch (Exception ex)
                {
                    Common.LogUtility.LogEx(ex);
                }
            }
        }

        /// <summary>
        /// Builds a SignPost by copying each field of the item type, including PayName and Units,
        /// and then appends every pay item from GetPayItems.
        /// </summary>
        internal static SignPost CreateSignPost(PostItemType postItemType)
        {
            var post = new SignPost()
            {
                AssemblyName = postItemType.AssemblyName,
                PayName = postItemType.PayItemNumber,
                PayItem = postItemType.PayItemDescription,
                Units = postItemType.UnitOfMeasure,
                Installation = postItemType.Installation,
                Mounting = postItemType.Mounting,
                State = postItemType.State,
                SignType = postItemType.SignType,
                Option = postItemType.Option,
                BlockName = postItemType.BlockName
            };
            
            foreach (var item in postItemType.GetPayItems())
            {
                post.PayItems.Add(item);
            }

            return post;
        }

        /// <summary>
        /// Renames an assembly by writing the new name to its cell and to every panel, connector
        /// and post linked to that cell; the in-memory assembly is renamed only if the cell is
        /// found. A name equal to the current one returns at once.
        /// </summary>
        internal static void RenameAssembly(ref SignAssembly assembly, string assemblyName)
        {
            if (assembly.Name == assemblyName)
            {
                return;
            }
            // The edits run inside a SuspendElementEventHandler scope, which is disposed when the
            // block ends.
            using (var suspender = new SuspendElementEventHandler())
            {
                // The cell is looked up by the old name, so this must happen before assembly.Name
                // is changed at the end.
                var element = FindAssemblyCellFromAssemblyName(assembly.Name);
                if (element != null)
                {
                    var assemblyItemType = new AssemblyItemType(element);
                    assemblyItemType.Name = assemblyName;
                    // Panels are found through the cell's panel id list. Connectors are those
                    // whose source id is the cell's element id. Posts are found through those
                    // connectors, or by name as a fallback in FindAllPostsFromAssemblyElement.
                    foreach (var panelItemType in FindAllPanelsFromAssemblyElement(element))
                    {
                        panelItemType.AssemblyName = assemblyName;
                    }
                    foreach (var connectorItemType in FindAllConnectorsFromAssemblyElement(element))
                    {
                        connectorItemType.AssemblyName = assemblyName;
                    }
                    foreach (var postItemType in FindAllPostsFromAssemblyElement(element))
                    {
                        postItemType.AssemblyName = assemblyName;
                    }
                    
                    // If no cell matched the old name, the in-memory name is left unchanged.
                    assembly.Name = assemblyName;
                }
            }
        }

        // use panels in the drawing to update the assemblies
        internal static void UpdateAssembly(ref SignAssembly assembly, long panelId)
        {
            // Adds one panel read from the element with panelId, attaches its block data from the
            // application's panel definitions, and stamps the assembly with the time of this call.
            // Errors are logged.
            using (Common.TimerManager.CreateTimer("PeltelinSigns.UpdateAssembly"))
            {
                try
                {
                    // name of the assembly
                    var assemblyName = assembly.Name;
                    SignPanel panel = null;
                    // Taken before the panel is read. The last panel added sets the assembly's
                    // CreatedTime, which SortAssemblies uses when not sorting by name.
                    var createdTime = DateTime.Now;

                    // CreatePanelFromItemType always assigns a new panel unless constructing it
                    // throws, so the null check below only guards that case.
                    CreatePanelFromItemType(ref panel, panelId, assemblyName);

                    if (panel != null)
                    {
                        // A definition matches only when App, ClassName and PanelName all equal
                        // the panel's Application, PanelClass and PanelName. The first match
                        // supplies the block name and library; with no match both become empty
                        // strings.
                        if (SignsApp.appSettings.panelDefs.Any((PanelDef a) => { return a.App == panel.Application && a.ClassName == panel.PanelClass && a.PanelName == panel.PanelName; }))
                        {
                            var def = SignsApp.appSettings.panelDefs.First((PanelDef a) => { return a.App == panel.Application && a.ClassName == panel.PanelClass && a.PanelName == panel.PanelName; });
                            panel.BlockName = def.PanelBlock;
                            panel.BlockLibrary = def.ClassLibrary;
                        }
                        else
                        {
                            panel.BlockName = string.Empty;
                            panel.BlockLibrary = string.Empty;
                        }
                        assembly.Panels.Add(panel);
                        // The assembly takes the panel's AssemblyName, which starts as the
                        // assembly's own name but may have been changed by the field setters.
                        assembly.Name = panel.AssemblyName;
                        assembly.CreatedTime = createdTime;
                    }
                }
                catch (Exception ex)
                {
                    Common.LogUtility.LogEx(ex);
                }
            }
        }

        /// <summary>
        /// Sets Structure on every assembly: combined assemblies first, then "Panel Only" when the
        /// post has no pay item text, and "Panel and Post" otherwise. Post-only assemblies present
        /// at this time would also be relabelled by these rules.
        /// </summary>
        public static void SetStructure()
        {

            try
            {
                foreach (SignAssembly assembly in Assemblies)
                {
                    // Combined takes precedence, so a combined assembly is labelled combined even
                    // when its post has no pay item.
                    if (assembly.Combined)
                    {
                        assembly.Structure = "Panel and Post Combined";
                        continue;
                    }
                    // Whitespace-only pay item text counts as missing, so a post with PayItem " "
                    // still gives "Panel Only".
                    if (string.IsNullOrWhiteSpace(assembly.Post.PayItem))
                    {
                        assembly.Structure = "Panel Only";
                        continue;
                    }

                    assembly.Structure = "Panel and Post";           
                }
            }
            catch (Exception ex)
            {
                Common.LogUtility.LogEx(ex);
            }
        }

        /// <summary>
        /// Same rules as the parameterless overload, applied only to the first assembly with this
        /// name. An unknown name returns without change.
        /// </summary>
        private static void SetStructure(string assemblyName)
        {
            using (Common.TimerManager.CreateTimer("PeltelinSigns.SetStructure"))
            {
                try
                {
                    if (!Assemblies.Any((SignAssembly a) => { return a.Name == assemblyName; }))
                    {
                        return;
                    }
                    var assembly = Assemblies.First((SignAssembly a) => { return a.Name == assemblyName; });

                    if (assembly.Combined)
                    {
                        assembly.Structure = "Panel and Post Combined";
                       
                    }
                    else if (string.IsNullOrWhiteSpace(assembly.Post.PayItem))
                    {
                        assembly.Structure = "Panel Only";
                    }
                    else
                    {
                        assembly.Structure = "Panel and Post";
                    }
                }
                catch (Exception ex)
                {
                    Common.LogUtility.LogEx(ex);
                }
            }
        }

        /// <summary>
        /// Adds a new "Post Only" assembly for each post item type. It does not check for existing
        /// names, so a name already in Assemblies gets a second entry.
        /// </summary>
        internal static void ImportAssemblies(IEnumerable<PostItemType> postItemTypes)
        {
            foreach (var postItemType in postItemTypes)
            {
                // Combined is false and Structure is "Post Only", and the post is built by
                // CreateSignPost, so its pay items come from the item type.
                var assembly = new SignAssembly
                {
               
                    Name = postItemType.AssemblyName,
                    Structure = "Post Only",
                    Combined = false,
                    Post = CreateSignPost(postItemType),
                    DisplayName = postItemType.AssemblyDisplayName
                };
                Assemblies.Add(assembly);
            }
            // Skipped while sorting is blocked, as during ImportAssembliesFromDrawing.
            SortAssemblies();
        }

        /// <summary>
        /// Single-item form of the post import above, with the same fields and no duplicate-name
        /// check, followed by a sort.
        /// </summary>
        internal static void ImportAssembly(PostItemType postItemType)
        {
            
            var assembly = new SignAssembly
            {
                Name = postItemType.AssemblyName,
                Structure = "Post Only",
                Combined = false,
                Post = CreateSignPost(postItemType),
                DisplayName = postItemType.AssemblyDisplayName
            };
            Assemblies.Add(assembly);
            SortAssemblies();
        }

        /// <summary>
        /// Imports assembly cells one at a time. Each cell has its own try block, so an exception
        /// on one is logged and the rest still import.
        /// </summary>
        internal static void ImportAssemblies(IEnumerable<AssemblyItemType> assemblyItemTypes)
        {
            using (Common.TimerManager.CreateTimer("PeltelinSigns.ImportAssemblies"))
            {
                foreach (var assemblyItemType in assemblyItemTypes)
                {
                    try
                    {
                        var assemblyName = assemblyItemType.Name;
                        // Every child element of the cell counts as a panel id; an invalid item
                        // type gives an empty list.
                        var panelIds = GetAssemblyPanelIds(assemblyItemType);
                        // A cell with no children is not imported, and the first assembly with its
                        // name, if any, is removed from the collection.
                        if (panelIds.Count() == 0)
                        {
                            if (Assemblies.Any((SignAssembly a) => { return a.Name == assemblyName; }))
                            {
                                Assemblies.Remove(Assemblies.First((SignAssembly a) => { return a.Name == assemblyName; }));
                            }
                            continue;
                        }

                        // Create the Assemblies
                        CreateAssembly(panelIds, assemblyItemType);

                        // Update the structure variable of the assemblies
                        SetStructure(assemblyName);
                    }
                    catch (Exception ex)
                    {
                        Common.LogUtility.LogEx(ex);
                    }
                }
                // Skipped while sorting is blocked; otherwise the collection is replaced with a
                // sorted copy.
                SortAssemblies();
            }
        }

        /// <summary>
        /// Single-cell form of ImportAssemblies: cells without children remove the first assembly
        /// of that name, otherwise the assembly is built and its structure set.
        /// </summary>
        internal static void ImportAssembly(AssemblyItemType assemblyItemType)
        {

            try
            {
                var assemblyName = assemblyItemType.Name;
                var panelIds = GetAssemblyPanelIds(assemblyItemType);
                if (panelIds.Count() == 0)
                {
                    if (Assemblies.Any((SignAssembly a) => { return a.Name == assemblyName; }))
                    {
                        Assemblies.Remove(Assemblies.First((SignAssembly a) => { return a.Name == assemblyName; }));
                    }
                    return;
                }

                // Create the Assemblies
                CreateAssembly(panelIds, assemblyItemType);

                // Update the structure variable of the assemblies
                SetStructure(assemblyName);
            }
            catch (Exception ex)
            {
                Common.LogUtility.LogEx(ex);
            }
            // Runs even after an error or the early return from the empty case.
            SortAssemblies();

        }
        /// <summary>
        /// Looks up the element with this id in the active model, then in each attached model whose
        /// file is present, stopping at the first hit. It returns the post's "PayItemNumber" value
        /// from the "SignITL"/"SignPostIT" item. If anything throws, the exception is logged and
        /// the empty string is returned.
        /// </summary>
        internal static string GetPostPayItemFromItemTypes(long id)
        {
            try
            {
                ElementId eleID = new ElementId(ref id);
                // The active model is searched first, so an id found there shadows any element
                // with the same id in an attachment.
                Bentley.DgnPlatformNET.Elements.Element element = SignsApp.GetActiveDgnModel().FindElementById(eleID);                
                if (element == null)
                {
                    foreach (DgnAttachment a in SignsApp.GetActiveDgnModel().GetDgnAttachments())
                    {
                        if (!a.IsMissingFile)
                        {
                            element = a.GetDgnModel().FindElementById(eleID);
                            if (element != null)
                            {
                                break;
                            }
                        }
                    }
                }

                // Reached with element still null when no model holds the id; any exception that
                // follows is logged by the catch below and the empty string returned.
                var itemHost = new CustomItemHost(element, false);
                IDgnECInstance cInt = itemHost.GetCustomItem("SignITL", "SignPostIT");
                if (cInt != null)
                {
                    return cInt.FindPropertyValue("PayItemNumber", false, false, false).StringValue;
                }
            }
            catch (Exception ex)
            {
                Common.LogUtility.LogEx(ex);
            }
            return string.Empty;
        }

        /// <summary>
        /// Returns the post's Station only when the "SignITL" library and its "SignPostIT" item
        /// type both exist and the element reads as a valid post; otherwise it returns the empty
        /// string.
        /// </summary>
        internal static string GetPostStationFromElement(Bentley.DgnPlatformNET.Elements.Element postElement)
        {
            using (Common.TimerManager.CreateTimer("PeltelinSigns.GetPostStationFromElement"))
            {
                string postStation = string.Empty;
                ItemTypeLibrary itl;
                ItemType cType;
                if (ItemTypeUtility.TryGetItemTypeLibrary("SignITL", out itl))
                {
                    if (ItemTypeUtility.TryGetItemType(itl, "SignPostIT", out cType))
                    {
                        if (postElement.IsValid)
                        {
                            var postItemType = new PostItemType(postElement);
                            if (postItemType.IsValid)
                            {
                                postStation = postItemType.Station;
                            }
                        }
                    }
                }
                // The library obtained by TryGetItemTypeLibrary is passed to DisposeIfValid before
                // returning, on every path.
                ObjectUtility.DisposeIfValid(itl);
                return postStation;
            }
        }

        /// <summary>
        /// Same lookup as GetPostPayItemFromItemTypes, with the same active-model-then-attachments
        /// order and the same logging on errors, but it reads the "Station" property.
        /// </summary>
        internal static string GetPostStationFromItemTypes(long id)
        {
            try
            {
                ElementId eleID = new ElementId(ref id);
                Bentley.DgnPlatformNET.Elements.Element element = SignsApp.GetActiveDgnModel().FindElementById(eleID);
                if (element == null)
                {
                    foreach (DgnAttachment a in SignsApp.GetActiveDgnModel().GetDgnAttachments())
                    {
                        if (!a.IsMissingFile)
                        {
                            element = a.GetDgnModel().FindElementById(eleID);
                            if (element != null)
                            {
                                break;
                            }
                        }
                    }
                }

                var itemHost = new CustomItemHost(element, false);
                IDgnECInstance cInt = itemHost.GetCustomItem("SignITL", "SignPostIT");
                if (cInt != null)
                {
                    return cInt.FindPropertyValue("Station", false, false, false).StringValue;
                }
            }
            catch (Exception ex)
            {
                Common.LogUtility.LogEx(ex);
            }
            return string.Empty;
        }

        /// <summary>
        /// Same lookup again, reading the "State" property; any failure gives the empty string.
        /// </summary>
        internal static string GetPostStateFromItemTypes(long id)
        {
            try
            {
                ElementId eleID = new ElementId(ref id);
                Bentley.DgnPlatformNET.Elements.Element element = SignsApp.GetActiveDgnModel().FindElementById(eleID);
                if (element == null)
                {
                    foreach (DgnAttachment a in SignsApp.GetActiveDgnModel().GetDgnAttachments())
                    {
                        if (!a.IsMissingFile)
                        {
                            element = a.GetDgnModel().FindElementById(eleID);
                            if (element != null)
                            {
                                break;
                            }
                        }
                    }
                }

                var itemHost = new CustomItemHost(element, false);
                IDgnECInstance cInt = itemHost.GetCustomItem("SignITL", "SignPostIT");
                if (cInt != null)
                {
                    return cInt.FindPropertyValue("State", false, false, false).StringValue;
                }
            }
            catch (Exception ex)
            {
                Common.LogUtility.LogEx(ex);
            }
            return string.Empty;
        }

        /// <summary>
        /// The three panel getters below read through ElementUtility.FindElementById and return the
        /// empty string when the element does not read as a valid panel item type.
        /// </summary>
        internal static string GetPanelNameFromItemTypes(long id)
        {
            PanelItemType p = new PanelItemType(ElementUtility.FindElementById(id));
            if (!p.IsValid) { return string.Empty; }

            return p.PanelName;
        }

        internal static string GetPanelSizeFromItemTypes(long id)
        {
            PanelItemType p = new PanelItemType(ElementUtility.FindElementById(id));
            if (!p.IsValid) { return string.Empty; }

            return p.PanelSize;
        }

        internal static string GetPanelStateFromItemTypes(long id)
        {
            PanelItemType p = new PanelItemType(ElementUtility.FindElementById(id));
            if (!p.IsValid) { return string.Empty; }

            return p.State;
        }
        #endregion

        #region HighlightCommand functions
        /// <summary>
        /// Deletes the first shape whose LabelId text contains the given element id's text.
        /// Matching is by substring, so a shape with LabelId "1234" matches id 23.
        /// </summary>
        private static void DeleteShapeFromDrawing(ElementId labelElementId)
        {
            // Zero is the id DeleteLabelIdsFromDrawing passes on when it deleted no label, so
            // nothing is searched.
            if ((Int64)labelElementId == 0) { return; }

            ModelElementsCollection modelElements = SignsApp.GetActiveDgnModel().GetGraphicElements();
            foreach (Element element in modelElements)
            {
                ShapeItemType sit = new ShapeItemType(element);

                if (sit.IsValid && sit.LabelId.Trim().Contains(labelElementId.ToString()))
                {
                    element.DeleteFromModel();
                    break;
                }
            }
        }
        /// <summary>
        /// Deletes the first label whose Id text contains labelId's text, then the shape tied to
        /// that label's element id. Only one label and one shape are removed per call.
        /// </summary>
        internal static void DeleteLabelIdsFromDrawing(long labelId)
        {
            // Stays default-constructed if no label matches; that value is then handed to
            // DeleteShapeFromDrawing.
            ElementId labelElementId = new ElementId();
            ModelElementsCollection modelElements = SignsApp.GetActiveDgnModel().GetGraphicElements();
            foreach (Element element in modelElements)
            {
                LabelItemType lit = new LabelItemType(element);

                // Substring match on the trimmed Id: labelId 5 matches a label with Id "15".
                if (lit.IsValid && lit.Id.Trim().Contains(labelId.ToString()))
                {
                    labelElementId = element.ElementId;
                    element.DeleteFromModel();
                    break;
                }
            }
            // Runs after the loop so the shape search uses the element id of the label just
            // deleted.
            DeleteShapeFromDrawing(labelElementId);
        }

        /// <summary>
        /// Collects the Id of every valid label in the active model. An Id that is not a whole
        /// number makes Convert.ToInt64 throw, and this method does not catch it.
        /// </summary>
        internal static List<long> GetLabelIdsFromDrawing()
        {
            List<long> idList = new List<long>();
            ModelElementsCollection modelElements = SignsApp.GetActiveDgnModel().GetGraphicElements();
            foreach (Element element in modelElements)
            {
                LabelItemType lit = new LabelItemType(element);

                if (lit.IsValid)
                {
                    idList.Add(Convert.ToInt64(lit.Id));
                }
            }
            return idList;
        }


        // if postid  was not set correctly then this may return null
        public static Element FindLabelWithPostId(long postId)
        {
            // Unlike the removal helpers, this match needs the Id text to equal the post id's
            // decimal text exactly. The first such label wins, and null is returned when none
            // matches.
            ModelElementsCollection modelElements = SignsApp.GetActiveDgnModel().GetGraphicElements();
            foreach (Element element in modelElements)
            {
                LabelItemType lit = new LabelItemType(element);
                if (lit.IsValid && lit.Id == postId.ToString())
                {
                    return element;
                }
            }
            return null;
        }
        #endregion

        #region AssemblySelectionControl functions
        /// <summary>
        /// Collects every element in the active model that reads as a valid assembly item type.
        /// Attachments are not searched.
        /// </summary>
        internal static List<AssemblyItemType> FindAssemblyItemTypesFromActiveDgnModel()
        {
            using (Common.TimerManager.CreateTimer("PeltelinSigns.GetAssemblyElementsDrawing"))
            {
                var assemblyItemTypes = new List<AssemblyItemType>();

                // The scan visits graphic elements only.
                ModelElementsCollection modelElements = SignsApp.GetActiveDgnModel().GetGraphicElements();
                foreach (Element element in modelElements)
                {
                    var assemblyItemType = new AssemblyItemType(element);

                    if (assemblyItemType.IsValid)
                    {
                        assemblyItemTypes.Add(assemblyItemType);
                    }
                }
                return assemblyItemTypes;
            }
        }
        /// <summary>
        /// Returns assembly cell names followed by post assembly names from the active model; a
        /// name on both a cell and a post appears twice. GetNextAssemblyName relies on this list to
        /// avoid suffixes already in use.
        /// </summary>
        internal static List<string> GetAssemblyNamesFromActiveDgnModel()
        {
            using (Common.TimerManager.CreateTimer("PeltelinSigns.GetAssemblyNamesDrawing"))
            {
                var assemblyNames = new List<string>();

                var assemblyItemTypes = FindAssemblyItemTypesFromActiveDgnModel();
                var postItemTypes = ElementUtility.FindPostItemTypesFromActiveDgnModel();

                assemblyNames.AddRange(assemblyItemTypes.ConvertAll((AssemblyItemType assembly) => { return assembly.Name; }));
                assemblyNames.AddRange(postItemTypes.ConvertAll((PostItemType post) => { return post.AssemblyName; }));
                return assemblyNames;
            }
        }
        /// <summary>
        /// Exact name equality, as in FindAssemblyCellFromAssemblyName. The highlight and zoom
        /// searches match by substring instead.
        /// </summary>
        internal static bool AssemblyExistsInDrawing(string assemblyName)
        {
            // Scans the active model's graphic elements and returns at the first valid assembly
            // whose Name equals assemblyName.
            ModelElementsCollection modelElements = SignsApp.GetActiveDgnModel().GetGraphicElements();
            foreach (Element element in modelElements)
            {
                AssemblyItemType assembly = new AssemblyItemType(element);

                if (assembly.IsValid && assemblyName == assembly.Name)
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Deletes only the first post found for the name. When FoundPostsCache's usage is
        /// signified, the lookup uses the cached list.
        /// </summary>
        internal static void DeletePostByAssemblyname(string assemblyName)
        {
            var element = FindPostFromAssemblyName(assemblyName);
            if (element == null)
            {
                return;
            }
            
            element.DeleteFromModel();
        }

        /// <summary>
        /// Returns the element ids of all children of the assembly cell, in GetChildren order.
        /// Every child counts, whatever its type.
        /// </summary>
        internal static List<long> GetAssemblyPanelIds(AssemblyItemType assemblyItemType)
        {
            using (Common.TimerManager.CreateTimer("PeltelinSigns.GetAssemblyElementPanelIds"))
            {
                var panelIds = new List<long>();
                if (assemblyItemType.IsValid)
                {
                    foreach(var e in assemblyItemType.Element.GetChildren())
                    {
                        panelIds.Add((long)e.ElementId);
                    } 
                }
                return panelIds;
            }
        }

        /// <summary>
        /// Returns the first valid assembly item type with this exact name in the active model, or
        /// null.
        /// </summary>
        internal static AssemblyItemType GetAssemblyItemType(string assemblyName)
        {
            ModelElementsCollection modelElements = SignsApp.GetActiveDgnModel().GetGraphicElements();
            foreach (Element element in modelElements)
            {
                AssemblyItemType item = new AssemblyItemType(element);
                if (item.IsValid && item.Name == assemblyName)
                {
                    return item;
                }
            }
            return null;
        }

        // get panel EC IDs based on name rather than element
        internal static List<long> GetAssemblyPanelIds(string assemblyName)
        {
            // Scans for the first valid assembly cell with this exact name and collects the ids of
            // its children.
            using (Common.TimerManager.CreateTimer("PeltelinSigns.GetAssemblyPanelIds"))
            {
                List<long> panelIds = new List<long>();

                ModelElementsCollection modelElements = SignsApp.GetActiveDgnModel().GetGraphicElements();
                foreach (Element element in modelElements)
                {
                    AssemblyItemType assemblyItemType = new AssemblyItemType(element);

                    // Once a matching cell is found, the loop stops even if it has no children, so
                    // a later cell with the same name is never used.
                    if (assemblyItemType.IsValid && assemblyItemType.Name == assemblyName)
                    {
                        if (element.GetChildren().Count() > 0)
                        {
                            foreach (Element childElement in element.GetChildren())
                            {
                                panelIds.Add((Int64)childElement.ElementId);
                            }
                        }
                        break;
                    }
                }
                return panelIds;
            }
        }

        /// <summary>
        /// Puts every graphic element of the active model into one agenda and clears the highlight
        /// on all of them at once; errors are logged.
        /// </summary>
        internal static void RemoveAllHighlightsFromDrawing()
        {
            try
            {
                ModelElementsCollection modelElements = SignsApp.GetActiveDgnModel().GetGraphicElements();
                using (var displayableAgenda = new ElementAgendaDisplayable())
                {
                    foreach (Element element in modelElements)
                    {
                        displayableAgenda.Insert(element, true);
                    }
                    displayableAgenda.ClearHilite();
                }
            }
            catch (Exception ex)
            {
                Common.LogUtility.LogEx(ex);
            }
        }
        #endregion
        #region AssemblyActionSelectionControl function
        /// <summary>
        /// Zooms a configured view about the centre of the first assembly cell whose name contains
        /// sAssemblyName, using the user's zoom factor. Errors, including a non-numeric view
        /// setting, are logged and no zoom happens.
        /// </summary>
        internal static void ZoomAssemblyToView(string sAssemblyName)
        {
            try
            {
                // find the assembly by name, then zoom to its location in the configured view
                int iView = 4;
                // A blank setting keeps view 4. Otherwise the setting is parsed, and a number
                // outside 1 to 8 falls back to 4; for example "9" gives 4 and "2" gives 2.
                if (!Settings.Default.userZoomView.Trim().Length.Equals(0))
                {
                    iView = Convert.ToInt32(Settings.Default.userZoomView);
                    if (iView < 1 || iView > 8)
                    {
                        iView = 4;
                    }
                }
                ModelElementsCollection modelElements = SignsApp.GetActiveDgnModel().GetGraphicElements();
                foreach (Element element in modelElements)
                {
                    // Only cell headers are tested, since the range and zoom below go through the
                    // COM cell element.
                    if (element.ElementType == MSElementType.CellHeader)
                    {
                        var assemblyItemType = new AssemblyItemType(element);
                        // Substring match: searching "SA-1" also finds a cell named "SA-10" if it
                        // comes first.
                        if (assemblyItemType.IsValid && assemblyItemType.Name.Contains(sAssemblyName))
                        {
                            var cellElement = (CellHeaderElement)element;
                            double zoomScale = Settings.Default.userZoom;
                            if (cellElement != null)
                            {
                                long elementId = (long)element.ElementId;
                                // The same element is fetched again through the COM object model
                                // by its 64-bit id, since the zoom uses COM views and ranges.
                                MicroStationDGN.Element oCell = (MicroStationDGN.Element)SignsApp.microstation.ActiveModelReference.GetElementByID(ref elementId);

                                if (oCell.IsCellElement())
                                {
                                    MicroStationDGN.CellElement cell = oCell.AsCellElement();

                                    MicroStationDGN.View view = SignsApp.microstation.ActiveDesignFile.Views[iView];
                                    MicroStationDGN.Range3d cRange = cell.Range;
                                    MicroStationDGN.Point3d pos = SignsApp.microstation.Point3dZero();
                                    // The extent is high minus low on each axis. Low (10,20,0) and
                                    // high (30,60,0) give an extent of (20,40,0).
                                    pos.X = cRange.High.X - cRange.Low.X;
                                    pos.Y = cRange.High.Y - cRange.Low.Y;
                                    pos.Z = cRange.High.Z - cRange.Low.Z;
                                    MicroStationDGN.Point3d low = cRange.Low;
                                    MicroStationDGN.Point3d extent = pos;
                                    // Centre is low plus half the extent: (10,20,0) +
                                    // 0.5*(20,40,0) = (20,40,0).
                                    pos = SignsApp.microstation.Point3dAddScaled(ref low, ref extent, 0.5);
                                    view.ZoomAboutPoint(ref pos, zoomScale);
                                    view.Redraw();
                                    // Only the first matching cell is zoomed to.
                                    break;
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Common.LogUtility.LogEx(ex);
            }
        }

        /// <summary>
        /// Highlights one element through a short-lived agenda, which is disposed when the using
        /// block ends.
        /// </summary>
        internal static void HighlightElement(Element element)
        {
            using (var displayableAgenda = new ElementAgendaDisplayable())
            {
                displayableAgenda.Insert(element, true);
                displayableAgenda.Hilite();
            }
        }

        /// <summary>
        /// Maps a COM element to the DgnPlatformNET element with the same 64-bit id in the active
        /// model only.
        /// </summary>
        internal static Element FindElement(MicroStationDGN.Element element)
        {
            Int64 eID64 = element.ID64;
            ElementId eleID = new ElementId(ref eID64);
            
            return SignsApp.GetActiveDgnModel().FindElementById(eleID); 
        }

        /// <summary>
        /// Scans the active model's graphical cache for elements in one graphic group and
        /// highlights each, mapping each COM element back through FindElement.
        /// </summary>
        internal static void HighlightGraphicGroup(uint graphicGroupNumber)
        {
            MicroStationDGN.ElementScanCriteria scanCriteria = new MicroStationDGN.ElementScanCriteriaClass();
            scanCriteria.IncludeOnlyGraphicGroup((int)graphicGroupNumber);
            MicroStationDGN.ElementEnumerator enumerator = MS.InteropServices.Utilities.ComApp.ActiveModelReference.GraphicalElementCache.Scan(scanCriteria);

            while (enumerator.MoveNext())
            {
                HighlightElement(FindElement((MicroStationDGN.Element)enumerator.Current));
            }
        }

        internal static void HighlightGraphicGroup(Element element)
        {
            HighlightGraphicGroup(ElementUtility.GetGraphicGroupNumber(element));
        }

        /// <summary>
        /// Clears every highlight first, then highlights each assembly cell whose name contains
        /// assemblyName, so all partial matches light up together.
        /// </summary>
        internal static void HighlightAssembyInDrawing(string assemblyName)
        {
            try
            {
                RemoveAllHighlightsFromDrawing();
                ModelElementsCollection modelElements = SignsApp.GetActiveDgnModel().GetGraphicElements();
                foreach (Element element in modelElements)
                {
                    AssemblyItemType aIt = new AssemblyItemType(element);

                    if (aIt.IsValid && aIt.Name.Contains(assemblyName))
                    {
                        using (var displayableAgenda = new ElementAgendaDisplayable())
                        {
                            displayableAgenda.Insert(element, true);
                            displayableAgenda.Hilite();
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Common.LogUtility.LogEx(ex);
            }
        }

        /// <summary>
        /// Resolves the element's graphic group and updates every element in that group.
        /// </summary>
        internal static void ChangeAlignment(string alignmentName, Element element)
        {
            uint groupNumber = ElementUtility.GetGraphicGroupNumber(element);
            ChangeAlignment(alignmentName, groupNumber);
        }

        /// <summary>
        /// Walks one graphic group. Assembly cells get the new alignment name. Posts get the
        /// alignment and a station recomputed against m_al. Post labels get their station line
        /// rewritten. m_al must be set before this is called.
        /// </summary>
        internal static void ChangeAlignment(string alignmentName, uint graphicGroupNumber)
        {
            MicroStationDGN.ElementScanCriteria scanCriteria = new MicroStationDGN.ElementScanCriteriaClass();
            scanCriteria.IncludeOnlyGraphicGroup((int)graphicGroupNumber);
            MicroStationDGN.ElementEnumerator enumerator = MS.InteropServices.Utilities.ComApp.ActiveModelReference.GraphicalElementCache.Scan(scanCriteria);

            // Carries the last post's station to any post label that comes after it in the scan; a
            // label reached before any post shows "STA. N/A".
            string stationString = string.Empty;
            while (enumerator.MoveNext())
            {
                Element element = FindElement((MicroStationDGN.Element)enumerator.Current);
                AssemblyItemType assemblyItemType = new AssemblyItemType(element);
                PostItemType postItemType = new PostItemType(element);
                LabelItemType labelItemType = new LabelItemType(element);

                // The item types are tested in order, assembly then post then label, so an element
                // valid as more than one kind is only handled as the first.
                if (assemblyItemType.IsValid)
                {
                    assemblyItemType.Alignment = alignmentName;
                }
                else if (postItemType.IsValid)
                {
                    postItemType.Alignment = alignmentName;
                    // The station is measured from the post's origin point against the shared
                    // alignment m_al.
                    DPoint3d pt = UpdatePost.GetPostPointOrigin(element);
                    postItemType.Station = PlacementGuide.GetStation(m_al, pt);
                    stationString = postItemType.Station;
                }
                else if (labelItemType.IsValid && labelItemType.IsPostLabel)
                {
                    // Builds the label text, for example a station "12+50.00" gives "STA.
                    // 12+50.00", and an empty station gives "STA. N/A".
                    stationString = "STA. " + (string.IsNullOrEmpty(stationString) ? "N/A" : stationString);
                    // The label is edited through the COM text node so its text lines can be read
                    // and replaced one by one.
                    MicroStationDGN.TextNodeElement textNodeElement = SignsApp.microstation.ActiveModelReference.GetElementByID64(((long)(element.ElementId))).AsTextNodeElement();
                    // Text lines are indexed from 1 up to TextLinesCount inclusive.
                    for (int ii = 1; ii <= textNodeElement.TextLinesCount; ii++)
                    {
                        // The first line holding either "STA." or "N/A" is replaced with the new
                        // text, then redrawn and rewritten to the model; later lines are left as
                        // they are.
                        if (textNodeElement.get_TextLine(ii).Contains("STA.") || textNodeElement.get_TextLine(ii).Contains("N/A"))
                        {
                            textNodeElement.set_TextLine(ii, stationString);
                            textNodeElement.Redraw(MicroStationDGN.MsdDrawingMode.msdDrawingModeNormal);
                            textNodeElement.Rewrite();
                            break;
                        }
                    }
                }
            }
        }

        #endregion

        #region AssemblySettingsControl functions
        /// <summary>
        /// Converts the COM cell's 64-bit id to an element in the active model and reads its
        /// assembly name from the assembly item type.
        /// </summary>
        internal static string GetAssemblyNameFromAssembly(MicroStationDGN.CellElement cellElement)
        {
            Int64 eID64 = cellElement.ID64;
            ElementId eleID = new ElementId(ref eID64);
            return GetAssemblyNameFromAssembly(SignsApp.GetActiveDgnModel().FindElementById(eleID));
        }
        #endregion

        /// <summary>
        /// Collects every valid connector item type in the active model. If an exception occurs, it
        /// is logged and the connectors gathered up to that point are returned.
        /// </summary>
        internal static List<ConnectorItemType> FindConnectorItemTypeInActiveDgnModel()
        {
            List<ConnectorItemType> itemTypes = new List<ConnectorItemType>();
            try
            {
                using (Common.TimerManager.CreateTimer("PeltelinSigns.FindConnectorItemTypeInActiveDgnModel"))
                {
                    ModelElementsCollection modelElements = SignsApp.GetActiveDgnModel().GetGraphicElements();
                    foreach (Element element in modelElements)
                    {
                        var connectorItemType = new ConnectorItemType(element);

                        if (connectorItemType.IsValid)
                        {
                            itemTypes.Add(connectorItemType);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Common.LogUtility.LogEx(ex);
            }
            return itemTypes;
        }

        /// <summary>
        /// Finds the assembly linked to a post through connectors: the connector whose target
        /// resolves to this post's element id gives its source, resolved by instance id.
        /// </summary>
        public static Element FindAssemblyFromPostElement(Element postElement)
        {
            foreach (ConnectorItemType cit in FindConnectorItemTypeInActiveDgnModel())
            {
                Element targetElement = ElementUtility.FindElementByInstanceId(cit.TargetItemId);
                if (targetElement == null)
                {
                    return null;
                }
                if (postElement.ElementId == targetElement.ElementId)
                {
                    return ElementUtility.FindElementByInstanceId(cit.SourceItemId);
                }
            }

            return null;
        }

        /// <summary>
        /// Returns false as soon as any connector lacks a source or target id; an empty list gives
        /// true.
        /// </summary>
        private static bool AllConnectorsHaveRelationshipProperties(List<ConnectorItemType> connectorItemTypes)
        {
            foreach (ConnectorItemType cit in connectorItemTypes)
            {
                if (string.IsNullOrEmpty(cit.SourceItemId) || string.IsNullOrEmpty(cit.TargetItemId))
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Resolves each panel id listed on the assembly element through FindElementByInstanceId
        /// and keeps only those that read as valid panel item types.
        /// </summary>
        internal static List<PanelItemType> FindAllPanelsFromAssemblyElement(Element assemblyElement)
        {
            var myList = new List<PanelItemType>();
            foreach (var s in ElementUtility.GetPanelIds(assemblyElement))
            {
                var temp = new PanelItemType(ElementUtility.FindElementByInstanceId(s));
                if (temp.IsValid)
                {
                    myList.Add(temp);
                }
            }
            return myList;
        }



        /// <summary>
        /// Keeps connectors whose SourceItemId parses as a long equal to the assembly's element id.
        /// Ids that do not parse are skipped.
        /// </summary>
        internal static List<ConnectorItemType> FindAllConnectorsFromAssemblyElement(Element assemblyElement)
        {
            var list = new List<ConnectorItemType>();
            foreach (ConnectorItemType cit in FindConnectorItemTypeInActiveDgnModel())
            {
                long sourceId;
                if (long.TryParse(cit.SourceItemId, out sourceId) && (long)assemblyElement.ElementId == sourceId)
                {
                    list.Add(cit);
                }
            }
            return list;
        }

        /// <summary>
        /// Collects posts that connectors link from this assembly. It falls back to a name search
        /// only when no linked post is found and at least one connector in the model lacks a source
        /// or target id.
        /// </summary>
        internal static List<PostItemType> FindAllPostsFromAssemblyElement(Element assemblyElement)
        {
            var list = new List<PostItemType>();
            // The connector list is kept so the same list feeds both the link search and the
            // completeness check below.
            var cnctrItems = FindConnectorItemTypeInActiveDgnModel();
            foreach( ConnectorItemType cit in cnctrItems)
            {
                long sourceId;
                // Connectors whose target cannot be resolved are skipped. Resolved targets are
                // added without checking that they read as valid posts.
                if (long.TryParse(cit.SourceItemId, out sourceId) && (long)assemblyElement.ElementId == sourceId)
                {
                    var element = ElementUtility.FindElementByInstanceId(cit.TargetItemId);
                    if (element == null)
                    {
                        continue;
                    }
                    list.Add( new PostItemType(element));
                }
            }
            // If there are no connectors at all, AllConnectorsHaveRelationshipProperties returns
            // true and no fallback runs, so the list stays empty.
            if (list.Count == 0 && !AllConnectorsHaveRelationshipProperties(cnctrItems))
            {
                // The fallback searches by the assembly cell's name in the active model and in
                // every attachment whose file is present.
                var asmbl = new AssemblyItemType(assemblyElement);
                foreach (Element post in FindAllPostsByAssemblyName(asmbl.Name))
                {
                    list.Add(new PostItemType(post));
                }
            }
            return list;
        }

        /// <summary>
        /// Returns the elements in one model that read as valid posts carrying this assembly name.
        /// A null model gives an empty list.
        /// </summary>
        private static List<Element> FindAllPostsByAssemblyName(string name, DgnModel dgnModel)
        {
            var list = new List<Element>();
            if (dgnModel == null)
            {
                return list;
            }

            ModelElementsCollection modelElements = dgnModel.GetGraphicElements();
            foreach (Element element in modelElements)
            {
                var post = new PostItemType(element);
                if (post.IsValid && post.AssemblyName == name)
                {
                    list.Add(element);
                }
            }
            return list;
        }

        /// <summary>
        /// Searches the active model first and then each attachment whose file is present, so the
        /// result lists active-model posts before attached ones.
        /// </summary>
        private static List<Element> FindAllPostsByAssemblyName(string name)
        {
            using (Common.TimerManager.CreateTimer("PeltelinSigns.FindAllPostsByAssemblyName"))
            {
                var list = FindAllPostsByAssemblyName(name, SignsApp.GetActiveDgnModel());
                foreach (var dgnAttachment in SignsApp.GetActiveDgnModel().GetDgnAttachments())
                {
                    if (!dgnAttachment.IsMissingFile)
                    {
                        list.AddRange(FindAllPostsByAssemblyName(name, dgnAttachment.GetDgnModel()));
                    }
                }
                return list;
            }
        }

        /// <summary>
        /// Two lookup paths. With the cache active, the first post whose AssemblyName equals the
        /// name exactly wins. Without it, the first post whose AssemblyName equals the name wins.
        /// </summary>
        internal static Element FindPostFromAssemblyName(string name)
        {
            // In the cached path, the first call while usage is signified fills the cache with
            // every valid post in the active model. Later calls search that list, so the model is
            // scanned once per import.
            using (Common.TimerManager.CreateTimer("PeltelinSigns.FindPostFromAssemblyName"))
            {
                Element element = null;
                // Usage is signified while a signal from GetDisposableUsageSignal is held, as in
                // ImportAssembliesFromDrawing.
                if (FoundPostsCache.IsUsageSignified)
                {

                    // The cache is filled only when empty, so posts added to the model while the
                    // signal is held are not seen by later lookups.
                    if (FoundPostsCache.Value == null)
                    {
                        FoundPostsCache.Value = new List<PostItemType>();
                        ModelElementsCollection modelElements = SignsApp.GetActiveDgnModel().GetGraphicElements();
                        foreach (Element e in modelElements)
                        {
                            var p = new PostItemType(e);
                            if (p.IsValid)
                            {
                                FoundPostsCache.Value.Add(p);
                                if (p.AssemblyName == name)
                                {
                                    FoundPostsCache.Value.Add(p);
                                    element = e;
                                }
                            }
                        }
                    }
                    // The returned element is taken from the cached item type's Element, and the
                    // first entry with an equal AssemblyName decides it.
                    int index = FoundPostsCache.Value.FindIndex((pit) => { return pit.AssemblyName == name; });
                    if (index >= 0)
                    {
                        element = FoundPostsCache.Value[index].Element;
                    }
                }
                else
                {
                    // Without the cache, each call scans the active model and stops at the first
                    // matching valid post.
                    ModelElementsCollection modelElements = SignsApp.GetActiveDgnModel().GetGraphicElements();
                    foreach (Element e in modelElements)
                    {
                        var p = new PostItemType(e);
                        if (p.IsValid && p.AssemblyName == name)
                        {
                            element = e;
                            break;
                        }
                    }
                }
                return element;
            }
        }
        /// <summary>
        /// First cell whose assembly name equals the given text.
        /// </summary>
        internal static Element FindAssemblyCellFromAssemblyName(string assemblyName)
        {
            // Returns null when no valid assembly cell in the active model has this exact name.
            using (Common.TimerManager.CreateTimer("PeltelinSigns.FindAssemblyCellFromAssemblyName"))
            {
                Element element = null;
                ModelElementsCollection modelElements = SignsApp.GetActiveDgnModel().GetGraphicElements();
                foreach (Element e in modelElements)
                {
                    var a = new AssemblyItemType(e);
                    if (a.IsValid && a.Name == assemblyName)
                    {
                        element = e;
                        break;
                    }
                }

                return element;
            }
        }

        /// <summary>
        /// Deletes every valid label whose Id text contains this id's text, not only the first; for
        /// example id 7 removes labels "7" and "17".
        /// </summary>
        internal static void RemoveLabels(Int64 Id)
        {
            ModelElementsCollection modelElements = SignsApp.GetActiveDgnModel().GetGraphicElements();
            foreach (Element e in modelElements)
            {
                var l = new LabelItemType(e);
                if (l.IsValid && l.Id.Contains(Id.ToString()))
                {
                    e.DeleteFromModel();
                }
            }
        }

        /// <summary>
        /// Deletes every valid shape whose LabelId text contains this id's text, with the same
        /// substring matching as RemoveLabels.
        /// </summary>
        internal static void RemoveShapeWithId(Int64 id)
        {
            ModelElementsCollection modelElements = SignsApp.GetActiveDgnModel().GetGraphicElements();
            foreach (Element e in modelElements)
            {
                var s = new ShapeItemType(e);
                if (s.IsValid && s.LabelId.Contains(id.ToString()))
                {
                    e.DeleteFromModel();
                }
            }
        }

        /// <summary>
        /// Deletes every connector that names this item id at either end, so both links into and
        /// out of an item are removed.
        /// </summary>
        internal static void RemoveConnectorByItemId(string itemId)
        {
            foreach (ConnectorItemType cit in FindConnectorItemTypeInActiveDgnModel())
            {
                if (cit.SourceItemId == itemId || cit.TargetItemId == itemId)
                {
                    cit.Element.DeleteFromModel();
                }
            }
        }

        /// <summary>
        /// Compares against the id's decimal text.
        /// </summary>
        internal static void RemoveConnectorByItemId(long itemId)
        {
            RemoveConnectorByItemId(itemId.ToString());
        }

        /// <summary>
        /// Expects a cell with this name to exist: with no match the lookup returns null and
        /// calling DeleteFromModel on it throws.
        /// </summary>
        internal static void RemoveAssembly(string assemblyName)
        {
            FindAssemblyCellFromAssemblyName(assemblyName).DeleteFromModel();
        }

        internal static string GetAssemblyNameFromPost(Element element)
        {
            return new PostItemType(element).AssemblyName;
        }

        internal static string GetAssemblyNameFromAssembly(Element element)
        {
            return new AssemblyItemType(element).Name;
        }

        /// <summary>
        /// Shared collection bound by the UI. SortAssemblies replaces the instance rather than
        /// reordering it, so holders of the old reference do not see the new order until they
        /// reread this property.
        /// </summary>
        public static ObservableCollection<SignAssembly> Assemblies
        {
            get { return assemblies; }
            set { assemblies = value; NotifyStaticPropertyChanged("Assemblies"); }
        }

        /// <summary>
        /// Annotation scale factor of the active model, read fresh on each access.
        /// </summary>
        public static double GetAnnoScale
        {
            get
            {

                return SignsApp.GetActiveDgnModel().GetModelInfo().AnnotationScaleFactor;
            }
        }


        /// <summary>
        /// Backing field for CurAssembly, also written directly by SetCurAssembly.
        /// </summary>
        private static SignAssembly curAssembly;
        public static SignAssembly CurAssembly
        {
            get { return curAssembly; }
            set { curAssembly = value; NotifyStaticPropertyChanged("CurAssembly"); }
        }


        /// <summary>
        /// Sets the current assembly without raising StaticPropertyChanged, unlike the CurAssembly
        /// setter.
        /// </summary>
        public static void SetCurAssembly(SignAssembly signAssembly)
        {
            curAssembly = signAssembly;
        }

        private static SignPanel curPanel;
        public static SignPanel CurPanel
        {
            get { return curPanel; }
            set { curPanel = value; NotifyStaticPropertyChanged("CurPanel"); }
        }
        public static int AttributeId => 12;
        public static bool IsPlacementCmd { get; set; }
        public static LabelSettings labelSettings { get; set; }

        /// <summary>
        /// Next free name for the user's configured prefix.
        /// </summary>
        public static string GetAssemblyNameAuto()
        {
            return GetNextAssemblyName(Settings.Default.userAssemblyNamePrefix);
        }

        /// <summary>
        /// Splits each name string into name and suffix; entries that do not parse are still in the
        /// list and are filtered out by the caller.
        /// </summary>
        internal static List<AssemblyNameAndSuffix> ConvertToAssemblyNameAndSuffixes(List<string> assemblyNameStrs)
        {
            return assemblyNameStrs.ConvertAll((assemblyNameStr) => { return AssemblyNameAndSuffix.ExtractFromString(assemblyNameStr); });
        }

        /// <summary>
        /// Returns the base name of existingOrNewName with the lowest positive suffix not used by
        /// any assembly cell or post in the active model. It returns null if the name cannot be
        /// made valid or an error occurs.
        /// </summary>
        internal static string GetNextAssemblyName(string existingOrNewName)
        {
            try
            {
                // Null or empty input falls back to the configured prefix.
                if (existingOrNewName == null || existingOrNewName == string.Empty)
                {
                    existingOrNewName = Settings.Default.userAssemblyNamePrefix;
                }

                // Only the base name of the input is kept; its own suffix plays no part in
                // choosing the next one.
                var oldNameAndSuffix = AssemblyNameAndSuffix.ExtractFromString(existingOrNewName);
                if (!oldNameAndSuffix.IsValidAssemblyNameAndSuffix())
                {
                    // A name that does not parse as name plus suffix is treated whole as the base
                    // name with suffix 1.
                    oldNameAndSuffix = new AssemblyNameAndSuffix(existingOrNewName, 1);
                }
                if (!oldNameAndSuffix.IsValidAssemblyNameAndSuffix())
                {
                    Common.LogUtility.LogError(SignsApp.GetCaller() + ": Invalid assembly name provided: " + existingOrNewName);
                    return null;
                }



                // The existing names include both assembly cell names and post assembly names, so
                // a post-only assembly also reserves its suffix.
                var currentNameAndSuffixes = ConvertToAssemblyNameAndSuffixes(GetAssemblyNamesFromActiveDgnModel());
                // Keeps only valid names with the same base name.
                currentNameAndSuffixes.RemoveAll((nameAndSuffix) => { return !nameAndSuffix.IsValidAssemblyNameAndSuffix() || nameAndSuffix.Name != oldNameAndSuffix.Name; });
                int nextSuffix = 1;

                // Finds the lowest free suffix: with existing suffixes 1, 2 and 4 the loop stops
                // at 3; with none it returns 1.
                while (currentNameAndSuffixes.FindIndex((nas) => { return nas.Suffix == nextSuffix; }) != -1)
                {
                    ++nextSuffix;
                }
                return (new AssemblyNameAndSuffix(oldNameAndSuffix.Name, nextSuffix).ToAssemblyNameString());
            }
            catch (Exception ex)
            {
                Common.LogUtility.LogEx(ex);
            }

            return null;
        }
         
             
        /// <summary>
        /// Shows the open-assembly dialog modally, then returns the chosen path and whether the
        /// settings box was checked through the ref parameters.
        /// </summary>
        internal static void ShowOpenAssembly(ref string path, ref bool loadSettings)
        {
          var openControl = new OpenAssembly();
            WindowUtility.SetWindowProperties(openControl, "Select Assembly", ResizeMode.CanResize);
            openControl.ShowDialog();
            path = openControl.path;
            loadSettings = openControl.chkSettings.IsChecked.Value;

        }


        /// <summary>
        /// Orders Assemblies by DisplayName when the sorting setting is "Name", and by CreatedTime
        /// for any other value. The result is assigned through the property, so bindings are
        /// notified.
        /// </summary>
        public static void SortAssemblies()
        {

            // Returns without sorting while the import blocker is active.
            if (IsSortAssembliesBlocked)
            {
                return;
            }
            using (Common.TimerManager.CreateTimer("PeltelinSigns.SortAssemblies"))
            {
                try
                {
                    if (Settings.Default.userSorting == "Name")
                    {
                        var s = from a in Assemblies
                                orderby a.DisplayName
                                select a;

                        // LINQ orderby keeps the existing order among equal keys, so assemblies
                        // with the same DisplayName stay in their previous relative order.
                        Assemblies = new ObservableCollection<SignAssembly>(s);
                    }
                    else
                    {
                        var s = from a in Assemblies
                                orderby a.CreatedTime
                                select a;

                        Assemblies = new ObservableCollection<SignAssembly>(s);
                    }
                }
                catch (Exception ex)
                {
                    Common.LogUtility.LogEx(ex);
                }
            }
        }
        /// <summary>
        /// Lazily filled with the four quarter-turn angles 0, 90, 180 and 270 on first read, unless
        /// a value was assigned first.
        /// </summary>
        public static ObservableCollection<double> PanelRotations
        {
            get
            {
                if (panelRotations == null)
                {
                    panelRotations = new ObservableCollection<double>();
                    panelRotations.Add(0);
                    panelRotations.Add(90);
                    panelRotations.Add(180);
                    panelRotations.Add(270);
                }
                return panelRotations;
            }
            set { panelRotations = value; NotifyStaticPropertyChanged("PanelRotations"); }
        }

        /// <summary>
        /// No default is supplied, so this is null until assigned.
        /// </summary>
        public static ObservableCollection<string> PanelOnlyPayItems
        {
            get
            {               
                return panelonlypayitems;
            }
            set { panelonlypayitems = value; NotifyStaticPropertyChanged("PanelOnlyPayItems"); }
        }

        public static string Mode
        {
            get { return mode; }
            set { mode = value; NotifyStaticPropertyChanged("Mode"); }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        private void NotifyPropertyChanged([CallerMemberName] string propertyName = "")
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        /// <summary>
        /// Starts with an empty delegate so raising it never needs a null check.
        /// </summary>
        public static event EventHandler<PropertyChangedEventArgs> StaticPropertyChanged = delegate { };
        public static void NotifyStaticPropertyChanged([CallerMemberName]string propertyName = "")
        {
            StaticPropertyChanged(null, new PropertyChangedEventArgs(propertyName));
        }

        /// <summary>
        /// Scratch values shared by the layout helpers. processFront tells
        /// GetSignPanelsInCurrentRow which side to return, heightLast holds the current row's Y,
        /// and overallWidth is the width Point0X aligns against.
        /// </summary>
        private static bool processFront { get; set; }
        private static double heightLast { get; set; }
        private static double panelWidth { get; set; }
        private static double halfHeight { get; set; }
        /// <summary>
        /// Derived from overallWidth, so it changes whenever SetPanelSpacing resets overallWidth.
        /// </summary>
        private static double halfWidth { get { return 0.5 * overallWidth; } }
        private static double overallWidth { get; set; }
        /// <summary>
        /// Justification comes from user settings at each read. Any value other than "Left",
        /// "Right" or "Center" makes all three false.
        /// </summary>
        private static bool IsLeftJustified { get { return Settings.Default.userJustification == "Left"; } }
        private static bool IsRightJustified { get { return Settings.Default.userJustification == "Right"; } }
        private static bool IsCenterJustified { get { return Settings.Default.userJustification == "Center"; } }
        /// <summary>
        /// +1 for centre or left justification and -1 otherwise, so right-justified rows are built
        /// leftwards from the right edge.
        /// </summary>
        private static double Factor { get { return (IsCenterJustified || IsLeftJustified) ? 1 : (-1); } }
        /// <summary>
        /// Each gap is the user's spacing setting divided by drawingScaleBaseline; a horizontal
        /// spacing of 24 gives 24 / 480 = 0.05.
        /// </summary>
        private static double GapWidth { get { return Settings.Default.userAssemblyLayoutSpacingHorizontal / drawingScaleBaseline; } }
        private static double GapHeight { get { return Settings.Default.userAssemblyLayoutSpacingVertical / drawingScaleBaseline; } }
        private static double GapFrontBack { get { return Settings.Default.userAssemblyLayoutSpacingFrontBack / drawingScaleBaseline; } }
        /// <summary>
        /// One entry per row 0 to 4, filled by SetMaxRowHeightBack and SetMaxRowHeightFront and
        /// read by GetAssemblyHeight and SetPanelSpacing.
        /// </summary>
        private static List<double> maxBackRowHeights { get; set; }
        private static List<double> maxFrontRowHeights { get; set; }
        private static List<SignPanel> SignPanels { get; set; }
        /// <summary>
        /// Divisor for all three layout gap settings.
        /// </summary>
        static double drawingScaleBaseline = 480;

        /// <summary>
        /// First panel's X so that its outer edge lines up with the edge of the overall width, if
        /// the placement point is the block's centre, as the half-width steps in PointBuilder treat
        /// it. With Factor 1, overall width 10 and a 4-wide block: 1 * 0.5 * (4 - 10) = -3, so the
        /// left edge falls at -5.
        /// </summary>
        private static double Point0X(SignPanel signPanel) // GetX0 find X to start building at
        {

            var blockWidth = (signPanel.BlockExtents.High.X - signPanel.BlockExtents.Low.X);
            // With Factor -1 the same numbers give +3, putting the right edge at +5 for right
            // justification.
            return (Factor * 0.5 * (blockWidth - overallWidth));

        }

        // get a list of the panels in the given row of the assembly
        private static List<SignPanel> GetSignPanelsInCurrentRow(SignAssembly assembly, int row)
        {
            // The back panels of the row are computed first and replaced by the front panels when
            // processFront is set; both lists are sorted by Column.
            var resultList = assembly.Panels
                                .Where((a) => { return a.Row == row && a.Front == false; })
                                .OrderBy((a) => { return a.Column; }).ToList();
            if (processFront)
            {
                resultList = assembly.Panels
                                .Where((a) => { return a.Row == row && a.Front == true; })
                                .OrderBy((a) => { return a.Column; }).ToList();
            }

            return resultList;
        }

        /// <summary>
        /// Right-justified layout: the last column is placed first against the right edge, then
        /// each earlier column steps left by half of each neighbouring width plus the gap. All
        /// panels in the row share heightLast as Y.
        /// </summary>
        private static void PointBuilderRight(SignAssembly assembly, int row)
        {

            var SignPanels = GetSignPanelsInCurrentRow(assembly, row);

            if (SignPanels.Count == 0)
            {
                return;
            }

            // With overall width 10 and a 4-wide last panel, Factor -1 gives X = 3.
            var pt0 = SignsApp.microstation.Point3dFromXYZ(Point0X(SignPanels[SignPanels.Count - 1]), heightLast, 0);
            SignPanels[SignPanels.Count - 1].BlockPlacementPoint = SignsApp.microstation.Point3dFromXYZ(pt0.X, pt0.Y, 0);
            SignPanels[SignPanels.Count - 1].BlockPlacementPointNet = new DPoint3d(pt0.X, pt0.Y, 0);

            for (int ii = SignPanels.Count - 2; ii >= 0; ii--)
            {
                // Continuing that example with a 2-wide previous panel and a gap of 0.05: 3 - 2 -
                // 0.05 - 1 = -0.05.
                pt0.X += (Factor * 0.5 * (SignPanels[ii + 1].BlockExtents.High.X - SignPanels[ii + 1].BlockExtents.Low.X));
                pt0.X += (Factor * GapWidth);
                pt0.X += (Factor * 0.5 * (SignPanels[ii].BlockExtents.High.X - SignPanels[ii].BlockExtents.Low.X));
                SignPanels[ii].BlockPlacementPoint = SignsApp.microstation.Point3dFromXYZ(pt0.X, pt0.Y, 0);
                SignPanels[ii].BlockPlacementPointNet = new DPoint3d(pt0.X, pt0.Y, 0);
            }
        }
        /// <summary>
        /// Left or centre layout: the first column is placed by Point0X, then each next column
        /// moves right by half the previous width, the gap and half its own width, less a
        /// correction for rotated panels. All panels in the row share heightLast as Y.
        /// </summary>
        private static void PointBuilder(SignAssembly assembly, int row)
        {

            var SignPanels = GetSignPanelsInCurrentRow(assembly, row);

            if (SignPanels.Count == 0)
            {
                return;
            }

            // For centre justification SetPanelSpacing has set overallWidth to this row's own
            // width beforehand, so Point0X centres the row about X = 0.
            var pt0 = SignsApp.microstation.Point3dFromXYZ(Point0X(SignPanels[0]), heightLast, 0);
            SignPanels[0].BlockPlacementPoint = SignsApp.microstation.Point3dFromXYZ(pt0.X, pt0.Y, 0);
            SignPanels[0].BlockPlacementPointNet = new DPoint3d(pt0.X, pt0.Y, 0);

            for (int ii = 1; ii < SignPanels.Count; ii++)
            {
                // Sum of GetRotatedGapWidth over every panel before index ii, recomputed on each
                // step and subtracted after the normal spacing.
                var rotateGapWidth = GetRotatedGapWidth(SignPanels, ii);
                pt0.X += (0.5 * (SignPanels[ii - 1].BlockExtents.High.X - SignPanels[ii - 1].BlockExtents.Low.X));
                pt0.X += GapWidth;
                pt0.X += (0.5 * (SignPanels[ii].BlockExtents.High.X - SignPanels[ii].BlockExtents.Low.X));
                // Example: panel 0 rotated 90 with extents 6 wide and 2 high gives a correction of
                // 2, so panel 1 sits 2 further left than plain spacing would place it.
                pt0.X -= rotateGapWidth;
                SignPanels[ii].BlockPlacementPoint = SignsApp.microstation.Point3dFromXYZ(pt0.X, pt0.Y, 0);
                SignPanels[ii].BlockPlacementPointNet = new DPoint3d(pt0.X, pt0.Y, 0);
            }
        }

        // Gets max height for each row for back panels and stores via argument
        private static void SetMaxRowHeightBack(ref SignAssembly assembly)
        {
            // Builds a fresh list on each call, holding back-panel heights for rows 0 to 4 at
            // indexes 0 to 4.
            maxBackRowHeights = new List<double>();

            // Only rows 0 to 4 are measured; panels in other rows add no height here.
            for (int row = 0; row < 5; row++)
            {
                var maxHeight = 0.0;

                // A row with no back panels stores 0 so that list indexes keep matching row
                // numbers.
                if (!assembly.Panels.Any((SignPanel a) => { return ((a.Row == row) && (a.Front == false)); }))
                {
                    maxBackRowHeights.Add(maxHeight);
                    continue;
                }

                foreach (SignPanel sgn_pnl in assembly.Panels.Where((SignPanel a) => { return (a.Row == row) && (a.Front == false); }).OrderBy<SignPanel, int>((p) => { return p.Column; }))
                {
                    if (maxHeight < (sgn_pnl.BlockExtents.High.Y - sgn_pnl.BlockExtents.Low.Y))
                        maxHeight = (sgn_pnl.BlockExtents.High.Y - sgn_pnl.BlockExtents.Low.Y);
                }

                maxBackRowHeights.Add(maxHeight);
            }
        }

        // Gets max height for each row for front panels and stores via argument
        private static void SetMaxRowHeightFront(ref SignAssembly assembly)
        {
            // Same as SetMaxRowHeightBack but for front panels, stored in maxFrontRowHeights at
            // the same indexes.
            maxFrontRowHeights = new List<double>();

            for (int row = 0; row < 5; row++)
            {
                var maxHeight = 0.0;

                if (!assembly.Panels.Any((SignPanel a) => { return ((a.Row == row) && (a.Front == true)); }))
                {
                    maxFrontRowHeights.Add(maxHeight);
                    continue;
                }

                foreach (SignPanel sgn_pnl in assembly.Panels.Where((SignPanel a) => { return (a.Row == row) && (a.Front == true); }).OrderBy<SignPanel, int>((p) => { return p.Column; }))
                {
                    if (maxHeight < (sgn_pnl.BlockExtents.High.Y - sgn_pnl.BlockExtents.Low.Y))
                        maxHeight = (sgn_pnl.BlockExtents.High.Y - sgn_pnl.BlockExtents.Low.Y);
                }

                maxFrontRowHeights.Add(maxHeight);
            }
        }
        // Compensate for panel rotation + 90/270 degrees for all further panels (not the last one)

        // Compares 2 doubles and returns true if they are within 0.001 of eachother
        private static bool Equals(double a, double b)
        {
            // Tolerant comparison of rotation angles, for example 89.9995 counts as 90. This
            // private static overload is the one chosen inside this class for two double
            // arguments.
            return Math.Abs(a - b) <= 0.001;
        }

        // Gets the gap width deviation from the initial width due to rotation
        private static double GetRotatedGapWidth(SignPanel panel)
        {
            var width = panel.BlockExtents.High.X - panel.BlockExtents.Low.X;
            var height = panel.BlockExtents.High.Y - panel.BlockExtents.Low.Y;

            width = Math.Abs(width);
            height = Math.Abs(height);

            // Only panels rotated by 90 or 270 degrees need a correction; all other angles give 0.
            if (!Equals(panel.PanelRotation, 90) && !Equals(panel.PanelRotation, 270)) { return 0; }

            // Half the difference between width and height: extents 6 by 2 give |6 - 2| / 2 = 2.
            return Math.Abs(width - height) / 2;
        }

        // Gets the overall gap deviation by folowing the same technique from GetRotatedGapWidth over all further panels
        // Returns a double value that shows how much gap should be taken off the centered position
        private static double GetRotatedGapWidth(List<SignPanel> signPanels, int currentPanelIndex)
        {
            var output = 0.0;
            // Covers indexes 0 to currentPanelIndex - 1, so the current panel's own rotation is
            // not included.
            for (var i = 0; i < currentPanelIndex; i++)
            {
                output += GetRotatedGapWidth(signPanels[i]);
            }

            return output;
        }

        // Sets the overall assembly width by queueing the rows and finding the maximum value
        private static double GetAssemblyWidth(SignAssembly assembly)
        {
            // The widest row wins, measured separately for the back and the front of each of rows
            // 0 to 4, as panel widths plus the gaps between them.
            double max = 0;

            for (int row = 0; row < 5; row++)
            {

                double current = 0;

                // This foreach loop makes sure to only consider back panels in the width
                foreach (SignPanel sgn_pnl in assembly.Panels.Where((SignPanel a) => { return (a.Row == row) && (a.Front == false); }).OrderBy<SignPanel, int>((p) => { return p.Column; }))
                {
                    current += Math.Abs(sgn_pnl.BlockExtents.High.X - sgn_pnl.BlockExtents.Low.X);
                    current += GapWidth;
                }

                // Removes the trailing gap: back widths 4 and 3 with a gap of 0.05 sum to 7.1 and
                // become 7.05. An empty side stays 0 because 0 is not more than the gap.
                if (current > GapWidth)
                {
                    current -= GapWidth;
                }

                if (max < current)
                {
                    max = current;
                }

                current = 0;

                // This foreach loop makes sure to only consider front panels in the width
                foreach (SignPanel sgn_pnl in assembly.Panels.Where((SignPanel a) => { return (a.Row == row) && (a.Front == true); }).OrderBy<SignPanel, int>((p) => { return p.Column; }))
                {
                    current += Math.Abs(sgn_pnl.BlockExtents.High.X - sgn_pnl.BlockExtents.Low.X);
                    current += GapWidth;
                }

                if (current > GapWidth)
                {
                    current -= GapWidth;
                }

                if (max < current)
                {
                    max = current;
                }
            }

            return max;
        }

        // Sets the overall assembly height based upon the queing of row heights for every row
        private static double GetAssemblyHeight(SignAssembly assembly)
        {
            // Adds, for each row 0 to 4, the tallest back panel and the tallest front panel. Each
            // is raised to the next row's stored maximum on the same side when that is taller.
            double height = 0;
            for (int row = 0; row < 5; row++)
            {

                double current = 0;

                // This foreach loop makes sure to only consider back panels in the height
                foreach (SignPanel sgn_pnl in assembly.Panels.Where((SignPanel a) => { return (a.Row == row) && (a.Front == false); }).OrderBy<SignPanel, int>((p) => { return p.Column; }))
                {
                    if (current < (sgn_pnl.BlockExtents.High.Y - sgn_pnl.BlockExtents.Low.Y))
                        current = (sgn_pnl.BlockExtents.High.Y - sgn_pnl.BlockExtents.Low.Y);
                }
                
                // Because the lists hold five entries, the next-row check applies only to rows 0
                // to 3. For example, a back row 1 of height 2 and a back row 2 of height 3 count
                // row 1 as 3.
                if (maxBackRowHeights.Count - 1 > row && current < maxBackRowHeights[row + 1])
                {
                    current = maxBackRowHeights[row + 1];
                }

                height += current;

                current = 0;

                // This foreach loop makes sure to only consider front panels in the height
                foreach (SignPanel sgn_pnl in assembly.Panels.Where((SignPanel a) => { return (a.Row == row) && (a.Front == true); }).OrderBy<SignPanel, int>((p) => { return p.Column; }))
                {
                    if (current < (sgn_pnl.BlockExtents.High.Y - sgn_pnl.BlockExtents.Low.Y))
                        current = (sgn_pnl.BlockExtents.High.Y - sgn_pnl.BlockExtents.Low.Y);
                }

                if (maxFrontRowHeights.Count - 1 > row && current < maxFrontRowHeights[row + 1])
                {
                    current = maxFrontRowHeights[row + 1];
                }

                height += current;

            }

            return height;
        }

        /// <summary>
        /// Counts how many of rows 0 to 4 hold at least one front panel.
        /// </summary>
        private static int GetNumberOfFrontRows(SignAssembly assembly)
        {
            int count = 0;
            for (int row = 0; row < 5; row++)
            {
                if (assembly.Panels.Where((SignPanel rOw) => { return (rOw.Row == row) && (rOw.Front == true); }).Any<SignPanel>())
                {
                    count++;
                }
            }

            return count;
        }

        /// <summary>
        /// Counts how many of rows 0 to 4 hold at least one back panel.
        /// </summary>
        private static int GetNumberOfBackRows(SignAssembly assembly)
        {
            int count = 0;
            for (int row = 0; row < 5; row++)
            {
                if (assembly.Panels.Where((SignPanel rOw) => { return (rOw.Row == row) && (rOw.Front == false); }).Any<SignPanel>())
                {
                    count++;
                }
            }

            return count;
        }

        /// <summary>
        /// Counts each side of a row separately, so a row with both front and back panels counts
        /// twice.
        /// </summary>
        private static int GetAssemblyTotalRows(SignAssembly assembly)
        {
            int numBackRows = GetNumberOfBackRows(assembly);
            int numFrontRows = GetNumberOfFrontRows(assembly);

            return (numBackRows + numFrontRows);
        }

        /// <summary>
        /// Back rows are stacked upwards from Y = 0 and front rows downwards from Y = 0, each row
        /// then placed by PointBuilder or PointBuilderRight. It needs panel extents and the max row
        /// height lists set first.
        /// </summary>
        private static void SetPanelSpacing(ref SignAssembly assembly)
        {
            // Sets the shared width Point0X aligns against. Centre justification overwrites it per
            // row below, and the last row's width is left there afterwards.
            overallWidth = GetAssemblyWidth(assembly);
            double overallHeight = GetAssemblyHeight(assembly);
            int totalrows = GetAssemblyTotalRows(assembly);

            Double xMid;
            heightLast = 0;

            for (int row = 0; row < 5; row++)
            {
                if (assembly.Panels.Where((SignPanel other) => { return (other.Row == row) && (other.Front == false); }).Any<SignPanel>())
                {
                    // For centre justification the row's own width replaces overallWidth, so each
                    // row is centred on its own. Back widths 4 and 3 with a gap of 0.05 give 7.05.
                    if (IsCenterJustified)
                    {
                        xMid = 0;
                        foreach (SignPanel panels in assembly.Panels.Where((SignPanel other) => { return (other.Row == row) && (other.Front == false); }).OrderBy<SignPanel, int>((c) => { return c.Column; }))
                        {
                            xMid += (panels.BlockExtents.High.X - panels.BlockExtents.Low.X);
                            xMid += GapWidth;
                        }
                        xMid -= GapWidth;
                        overallWidth = xMid;
                        
                    }

                    // heightLast includes this row's height before placement. A back row 0 of
                    // height 3 gives Y = 3, plus any gap added below.
                    heightLast += maxBackRowHeights[row];

                    // Row 0 adds half the front/back gap only when front rows exist; later rows
                    // add the vertical gap. With GapFrontBack 0.1, row 0 at height 3 is placed at
                    // Y = 3.05, and a row 1 of height 2 with GapHeight 0.05 at 5.1.
                    if (row == 0) { if (GetNumberOfFrontRows(assembly) > 0) { heightLast += 0.5 * GapFrontBack; } }
                    else { heightLast += GapHeight; }

                    // Tells GetSignPanelsInCurrentRow to return back panels for this pass.
                    processFront = false;

                    if (IsRightJustified)
                    {
                        PointBuilderRight(assembly, row);
                    }
                    else
                    {
                        PointBuilder(assembly, row);
                    }


                }
            }

            // Resetting yHeight here so this builds from the other end
            heightLast = 0;

            // Front pass, mirrored downwards from Y = 0 after the reset above.
            for (int row = 0; row < 5; row++)
            {
                if (assembly.Panels.Where((SignPanel other) => { return (other.Row == row) && (other.Front == true); }).Any<SignPanel>())
                {
                    if (IsCenterJustified)
                    {
                        xMid = 0;
                        foreach (SignPanel panels in assembly.Panels.Where((SignPanel other) => { return (other.Row == row) && (other.Front == true); }).OrderBy<SignPanel, int>((c) => { return c.Column; }))
                        {
                            xMid += (panels.BlockExtents.High.X - panels.BlockExtents.Low.X);
                            xMid += GapWidth;
                        }
                        xMid -= GapWidth;
                        overallWidth = xMid;
                        
                    }

                    // A front row 0 of height 2.5 with back rows present and GapFrontBack 0.1 is
                    // placed at Y = -2.5 - 0.05 = -2.55.
                    heightLast -= maxFrontRowHeights[row];

                    if (row == 0) { if (GetNumberOfBackRows(assembly) > 0) { heightLast -= 0.5 * GapFrontBack; } }
                    else { heightLast -= GapHeight; }
                    // Switches GetSignPanelsInCurrentRow to front panels.
                    processFront = true;
                    if (IsRightJustified)
                    {
                        PointBuilderRight(assembly, row);
                    }
                    else
                    {
                        PointBuilder(assembly, row);
                    }
                }
            }
        }

        // Update Assembly Layout places panels in their respective positions:
        //     sets the panel.placementpoint and panel.placementpointnet variables inside of sign panel - these are used later on

        public static void UpdateSignAssemblyLayout(SignAssembly assembly)
        {
            // Computes placement points for every panel of the assembly. Any exception, including
            // one rethrown by SetPanelExtents, is logged and stops the layout.
            try
            {
                // A null assembly or one without panels is left unchanged.
                if (assembly == null || assembly.Panels.Count == 0)
                {
                    return;
                }

                // Cell libraries are attached before extents are read, since extents come from the
                // panels' cell elements.
                var buildSignCells = new BuildSignCells();
                buildSignCells.AttachCellLibraries(assembly);

                // Each panel's extents must be set before row heights and widths are measured from
                // them.
                foreach (SignPanel signPanel in assembly.Panels)
                {
                    SetPanelExtents(signPanel, SignsApp.microstation);   // takes in panel and app
                }

                // Row heights are stored in static lists that SetPanelSpacing and
                // GetAssemblyHeight read, so these calls must come before spacing.
                SetMaxRowHeightBack(ref assembly); // takes in the entire thing by reference and sets the local maxBackRowHeights in this class
                SetMaxRowHeightFront(ref assembly); // takes in the entire thing by reference and sets the local maxFrontRowHeights in this class

                heightLast = 0;
                panelWidth = 0;

                halfHeight = 0;


                // Starts from heightLast = 0, set just above, so back and front rows stack from
                // the origin.
                SetPanelSpacing(ref assembly);// Sets the spacing between the panels based upon master spacing variable
                
            }
            catch (Exception ex)
            {
                Common.LogUtility.LogEx(ex);
            }
        }

        /// <summary>
        /// Reads the panel's range from its cached cell element into BlockExtents. Failures are
        /// logged and rethrown, so the caller's loop stops at the first panel whose cell cannot be
        /// read.
        /// </summary>
        private static bool SetPanelExtents(SignPanel panel, MicroStationDGN.Application oMSApp)
        {
            try
            {
                // The cell element is fetched by CellCache for this panel.
                var element = CellCache.GetCellElement(panel);
                panel.BlockExtents = element.Range;
                return true;
            }
            catch (Exception ex)
            {
                Common.LogUtility.LogEx(ex);
                // Rethrowing leaves panels already processed with their new extents and later
                // panels unchanged.
                throw;
            }
        }
    }
}
