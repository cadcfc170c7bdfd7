/*
 * Drives a WPF panel in AutoCAD that builds a sign assembly step by step: assembly settings,
 * panels on a grid of front and back location buttons, a post chosen from XML post definitions,
 * then placement by posted commands. The current assembly, current panel and Mode ("View",
 * "Create", "Edit") live on PeltelinSigns; SetMode relies on a Mode change reaching
 * tbMode_TextChanged, which swaps the layout. Post combos cascade from installation through
 * mounting, state and sign type to option, each filled from postDefFilter, the definitions
 * narrowed by assembly area and width. Where a step finds nothing, XML defaults picked by the
 * first panel's state fill in.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using System.Windows.Media;

using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Civil.DatabaseServices;

using APP3 = SignsCommon;

using Common;
using Common.Forms;

namespace APP.PeltelinSigns.Forms
{
    /// <summary>
    /// Interaction logic for ToolboxAssembly.xaml
    /// </summary>
    public partial class ToolboxAssembly : UserControl
    {

        /// <summary>
        /// Alignment picked in the drawing by ImageAlignment_MouseDown. That handler starts from
        /// null, so this is null after a pick that was cancelled, was not a curve, or was a curve
        /// that is not an alignment.
        /// </summary>
        public Alignment selAlignment;

        /// <summary>
        /// One-shot flag read by cbAssemblies_DropDownClosed: cbAssemblies_SelectionChanged sets it
        /// false so the highlight of a chosen assembly survives the next close, and the close
        /// handler then sets it back to true.
        /// </summary>
        bool clearHighlight = true;
        /// <summary>
        /// Name of the assembly last highlighted while hovering the assemblies dropdown, so
        /// repeated mouse moves over the same item do not highlight it again; emptied when the
        /// dropdown closes.
        /// </summary>
        string highlightedAssembly = string.Empty;
        /// <summary>
        /// Step text saved by miRelocate_Click before it shows the relocate prompt, put back into
        /// tbStep when a relocate target is picked or the location popup closes.
        /// </summary>
        string lastStep = string.Empty;
        /// <summary>
        /// Preview size in pixels, passed as both width and height to BuildPreview; it stays 0
        /// until spAll_SizeChanged first sees a width above 10.
        /// </summary>
        int imageWidth = 0;
        /// <summary>
        /// Either "Relocate", set by miRelocate_Click, or "Normal", set when the location popup
        /// closes. It starts empty, which every check here treats like "Normal", since only
        /// "Relocate" is tested.
        /// </summary>
        string panelMode = string.Empty;
        /// <summary>
        /// Location text of the panel being moved while panelMode is "Relocate".
        /// </summary>
        string relocateLocation = string.Empty;
        /// <summary>
        /// The 40 location buttons, all front ones then all back ones. This order is the search
        /// order of GetFreePosition, and each button's border brush records its state: green for an
        /// occupied location, yellow for the current or relocating one, and red or green makes
        /// GetFreePosition skip it.
        /// </summary>
        List<Button> btnLocations = null;

        /// <summary>
        /// Working subset of post definitions behind the post cascade and the post search list.
        /// buttonPanel_Click, buttonOpen_Click and cbAssemblies_SelectionChanged narrow it to the
        /// definitions whose area and width ranges hold the current assembly;
        /// cbAssemblies_SelectionChanged first reloads the full set.
        /// </summary>
        List<APP3.PostDef> postDefFilter = null;
        /// <summary>
        /// Reader over the loaded XML document; its GetPostDefs fills both the full list and the
        /// working subset.
        /// </summary>
        APP3.PeltelinSignsXmlPosts fsp;
        /// <summary>
        /// Full list of post definitions, read once in the constructor and never narrowed; every
        /// narrowing of postDefFilter starts from it.
        /// </summary>
        List<APP3.PostDef> xmlPostDefs;
        /// <summary>
        /// Set true when a cascade step finds no matching definition, meaning values came from the
        /// state defaults. Reset at the start of cbInstallation_SelectionChanged and recomputed
        /// when an assembly is opened from the list.
        /// </summary>
        bool usingDefaultPostSettings = false;
        /// <summary>
        /// False only while buttonPanel_Click runs. The selection handlers it sets off then select
        /// the XML defaults of the first panel's state for mounting, sign type and option, even
        /// when the cascade found values of its own.
        /// </summary>
        bool IsAssemblyConfirmed = true;

        /// <summary>
        /// Wires the location grid, fills the app, state and alignment lists, loads folder settings
        /// once, reads the post definitions, and binds the control to the shared signs object
        /// before setting the mode. Any exception is only logged, and the control keeps whatever
        /// was set up before it.
        /// </summary>
        public ToolboxAssembly()
        {
            try
            {
                InitializeComponent();

                // create list of buttons
                btnLocations = new List<Button>();
                // Order matters: GetFreePosition walks this list from the current location
                // forward, so locations are offered in the order they are added here, every front
                // button before any back button.
                btnLocations.Add(btnF00);
                btnLocations.Add(btnF01);
                btnLocations.Add(btnF02);
                btnLocations.Add(btnF03);

                btnLocations.Add(btnF10);
                btnLocations.Add(btnF11);
                btnLocations.Add(btnF12);
                btnLocations.Add(btnF13);

                btnLocations.Add(btnF20);
                btnLocations.Add(btnF21);
                btnLocations.Add(btnF22);
                btnLocations.Add(btnF23);

                btnLocations.Add(btnF30);
                btnLocations.Add(btnF31);
                btnLocations.Add(btnF32);
                btnLocations.Add(btnF33);

                btnLocations.Add(btnF40);
                btnLocations.Add(btnF41);
                btnLocations.Add(btnF42);
                btnLocations.Add(btnF43);

                btnLocations.Add(btnB00);
                btnLocations.Add(btnB01);
                btnLocations.Add(btnB02);
                btnLocations.Add(btnB03);

                btnLocations.Add(btnB10);
                btnLocations.Add(btnB11);
                btnLocations.Add(btnB12);
                btnLocations.Add(btnB13);

                btnLocations.Add(btnB20);
                btnLocations.Add(btnB21);
                btnLocations.Add(btnB22);
                btnLocations.Add(btnB23);

                btnLocations.Add(btnB30);
                btnLocations.Add(btnB31);
                btnLocations.Add(btnB32);
                btnLocations.Add(btnB33);

                btnLocations.Add(btnB40);
                btnLocations.Add(btnB41);
                btnLocations.Add(btnB42);
                btnLocations.Add(btnB43);

                // DisableProcessing suspends dispatcher processing, such as layout and rendering,
                // while the items are added; processing resumes when the using block ends.
                using (this.Dispatcher.DisableProcessing())
                {
                    // build list of Apps
                    foreach (string app in PeltelinSigns.appSettings.GetApplications())
                    {
                        cbApp.Items.Add(app);
                    }
                }

                // allow custom panel size
                cbSize.IsEditable = true;
                cbSize.IsReadOnly = false;
                // The editable combo hosts an inner text box whose TextChanged bubbles up as
                // TextBoxBase.TextChangedEvent; cbSize_TextChanged copies the text into the
                // current panel, so a typed size not in the list is kept too.
                cbSize.AddHandler(TextBoxBase.TextChangedEvent, new TextChangedEventHandler(cbSize_TextChanged));

                SettingsUtility Settings = new SettingsUtility(false);

                // Folder settings are loaded only when not yet flagged as loaded, and the flag is
                // added right after, so later constructions skip the load.
                if (!Settings.FolderSettingsWasLoaded())
                {
                    Settings.LoadFolderSettings();
                    Settings.AddDefaultsLoadedFlag();
                }

                fsp = new APP3.PeltelinSignsXmlPosts(PeltelinSigns.appSettings.peltelinXmlDoc);
                xmlPostDefs = fsp.GetPostDefs();
                postDefFilter = fsp.GetPostDefs();

                // populate two listviews
                lvPanels.ItemsSource = PeltelinSigns.appSettings.panelDefs.Take(10);
                // Both search lists start with only the first 10 definitions; the filter handlers
                // keep the same limit.
                lvPosts.ItemsSource = postDefFilter.Take(10);

                // populate panel state combobox
                cbPanelState.ItemsSource = PeltelinSigns.appSettings.GetStateNames();

                // populate post state combobox
                cbPostState.ItemsSource = PeltelinSigns.appSettings.GetStateNames();

                // populate alignment combo
                AlignmentUtility.SetAlignmentNames(this);

                this.DataContext = SignsApp.peltelinSigns;

                // udpate mode after DataContext
                PeltelinSigns.Mode = "View";

                // The updateCellPaths user setting is refreshed from CheckCellFolderPaths each
                // time this control is constructed.
                Dralelin.Properties.Settings.Default.updateCellPaths = new APP3.CheckCellFolderPaths().GetUpdateCellPathsValue;

                if (Dralelin.Properties.Settings.Default.updateCellPaths)
                {
                    bool needsAdjustment = false;
                    // Check if either is not default
                    if (!new APP3.CheckCellFolderPaths().IsCustomGuidePathDefault || !new APP3.CheckCellFolderPaths().IsPanelBlockPathDefault || !new APP3.CheckCellFolderPaths().IsPostBlockPathDefault)
                    {
                        needsAdjustment = true;
                    }
                }
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - ToolboxAssembly: " + ex.Message);
            }
        }

        /// <summary>
        /// Lets the user pick an assembly in the drawing; when its name matches an assembly in the
        /// list it is selected in cbAssemblies and the edit layout is shown. The selection is
        /// cleared first, so a name missing from the list leaves nothing selected and the layout
        /// unchanged.
        /// </summary>
        private void ImageSelectAssembly_MouseDown(object sender, RoutedEventArgs e)
        {
            if (PromptUserForAssembly(out string assemblyName))
            {
                cbAssemblies.SelectedItem = null;

                if (PeltelinSigns.Assemblies.Any(a => a.Name == assemblyName))
                {
                    cbAssemblies.SelectedItem = PeltelinSigns.Assemblies.First(a => a.Name == assemblyName);
                }

                if (cbAssemblies.SelectedItem != null)
                {
                    SetModeEdit();
                }
            }
        }

        /// <summary>
        /// Prompts for one entity inside a document lock and transaction, and reports whether it
        /// belongs to an assembly, returning that assembly's name. A cancelled or unreadable pick
        /// returns false with an empty name.
        /// </summary>
        public bool PromptUserForAssembly(out string assemblyName)
        {
            assemblyName = string.Empty;
            Document doc = Active.Document;

            using (doc.LockDocument())
            {
                using (Transaction tr = Active.Document.TransactionManager.StartTransaction())
                {
                    string entMessage = "Select an assembly";
                    SelectedEntity se = PromptForEntityEndingEventHandler.GetEntity(doc, tr, entMessage);

                    // no selected entity
                    if (se == null)
                    {
                        Active.InfoMessage("No entity selected, or selected entity could not be processed.");
                        return false;
                    }

                    ObjectId entId = se.SelectedObject.Id;

                    // get assembly name, check if this is an assembly
                    if (PeltelinSigns.GetAssemblyName(entId, out assemblyName))
                    {
                        Active.InfoMessage(string.Format("Selected assembly: {0}", assemblyName));
                        return true;
                    }
                    else
                    {
                        Active.InfoMessage("Selected entity is not an assembly.");
                    }
                    tr.Commit();
                }
            }

            // Reached only when GetAssemblyName reported false; the result then depends on whether
            // it still left a non-empty name.
            return !string.IsNullOrEmpty(assemblyName);
        }

        /// <summary>
        /// Starts a new assembly: fresh assembly and panel objects, Mode "Create", an automatic
        /// name, the default structure and the creation time, then all previews are redrawn.
        /// </summary>
        private void buttonNew_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Check fields
                tbStep.Text = "Set assembly settings.";
                ToolboxCommon.HighlightStep(tbStep, "Foreground.Color", true);

                // Reset values
                PeltelinSigns.CurAssembly = new APP3.SignAssembly();
                PeltelinSigns.CurPanel = new APP3.SignPanel();
                // The create layout comes from this Mode change rather than from a direct call;
                // SetMode relies on the same path through tbMode_TextChanged.
                PeltelinSigns.Mode = "Create";

                // Add default values
                PeltelinSigns.CurAssembly.Name = PeltelinSigns.GetAssemblyNameAuto();
                PeltelinSigns.CurAssembly.Structure = "Panel and Post"; // default structure type
                PeltelinSigns.CurAssembly.CreatedTime = DateTime.Now;
                // SetTabView(false) here pairs with SetTabView(true) in ConfirmAssembly, which
                // ends the session.
                SignsApp.peltelinSigns.SetTabView(false);

                RefreshPreviews();
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - buttonNew_Click: " + ex.Message);
            }
        }

        /// <summary>
        /// Validates the assembly step and moves on to the panel step, or straight to the post step
        /// for a post-only structure. Every failing field is marked before the method returns, so
        /// the user sees all problems at once.
        /// </summary>
        private void buttonAssembly_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Check fields
                bool error = false;
                string addError = "";

                if (string.IsNullOrWhiteSpace(tbAssemblyName.Text))
                {
                    error = true;
                    ToolboxCommon.HighlightStep(lblAssemblyName, "Foreground.Color", false);
                }
                // Only inner spaces are rejected: the text is trimmed first, so "Sign1 " passes
                // while "Sign 1" sets the error and the specific message.
                if (tbAssemblyName.Text.Trim().Contains(" "))
                {
                    error = true;
                    addError = "Remove spaces from name.";
                    ToolboxCommon.HighlightStep(lblAssemblyName, "Foreground.Color", false);
                }
                if (string.IsNullOrWhiteSpace(cbJustification.Text))
                {
                    error = true;
                    ToolboxCommon.HighlightStep(lblJustification, "Foreground.Color", false);
                }
                if (string.IsNullOrWhiteSpace(cbStructure.Text))
                {
                    error = true;
                    ToolboxCommon.HighlightStep(lblStructure, "Foreground.Color", false);
                }

                // When the space check failed, its message replaces the general one in the step
                // text.
                if (error)
                {
                    tbStep.Text = "Set required fields before continuing.";
                    if (addError.Trim().Length > 0) tbStep.Text = addError;
                    ToolboxCommon.HighlightStep(tbStep, "Foreground.Color", false);
                    return;
                }

                // check for duplicate name
                if (PeltelinSigns.Mode != "Edit" && PeltelinSigns.Assemblies.Any(a => a.Name.ToLower() == tbAssemblyName.Text.ToLower()))
                {
                    ToolboxCommon.HighlightStep(lblAssemblyName, "Foreground.Color", false);
                    tbStep.Text = "Name already exists.";
                    ToolboxCommon.HighlightStep(tbStep, "Foreground.Color", false);
                    return;
                }

                // A post-only assembly skips the panel step: the panel section is hidden, the post
                // section opens for editing, only the post placement button shows, and the
                // installation list is filled from postDefFilter, each installation once.
                if (PeltelinSigns.CurAssembly.IsPostOnly)
                {
                    // Set edit mode
                    SetPanelModeEdit(false);
                    SetPostModeEdit(true);
                    expPanel.Visibility = Visibility.Collapsed;
                    buttonSignPlacement.Visibility = Visibility.Collapsed;
                    buttonPostPlacement.Visibility = Visibility.Visible;

                    cbInstallation.Items.Clear();
                    List<string> items = postDefFilter.Select(a => a.Installation).Distinct().ToList();
                    foreach (string item in items)
                    {
                        cbInstallation.Items.Add(item);
                    }

                }
                else
                {
                    // Set edit mode
                    expAssembly.IsEnabled = true;
                    expAssembly.IsExpanded = false;
                    expAssembly.Visibility = Visibility.Visible;

                    SetPanelModeEdit(true);
                    SetPostModeEdit(false);
                    expPlacement.Visibility = Visibility.Collapsed;

                    // need default panel and assembly
                    if (PeltelinSigns.CurAssembly.IsPanelOnly)
                    {
                        // A panel-only assembly still gets an empty post object, so
                        // RefreshPreviewPost has a post to draw from.
                        PeltelinSigns.CurAssembly.Post = new APP3.SignPost();
                        RefreshPreviewPost();
                    }

                    // The add button caption and step text follow the panel count, so returning to
                    // this step on an assembly that already has panels asks for the next one.
                    if (PeltelinSigns.CurAssembly.Panels.Count == 0)
                    {
                        tbStep.Text = "Add first panel.";
                        buttonAddPanel.Content = "Add First Panel";
                    }
                    else
                    {
                        tbStep.Text = "Add next panel or confirm assembly.";
                        buttonAddPanel.Content = "Add Next Panel";
                    }
                    ToolboxCommon.HighlightStep(tbStep, "Foreground.Color", true);
                }
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - buttonAssembly_Click: " + ex.Message);
            }
        }

        /// <summary>
        /// Confirms the panel list and opens the post step. The post definitions are narrowed to
        /// the assembly's area and width, and the installation default, and through it mounting,
        /// sign type and option, come from the XML defaults matched by the first panel's state.
        /// </summary>
        private void buttonPanel_Click(object sender, RoutedEventArgs e)
        {
            // While this is false, the selection handlers raised by setting
            // cbInstallation.SelectedItem below take the XML defaults; the finally block restores
            // true even when the method returns early or fails.
            IsAssemblyConfirmed = false;
            try
            {
                // Check fields
                if (PeltelinSigns.CurAssembly.Panels.Count == 0)
                {
                    // At least one panel is required, which also keeps the Panels[0] reads below
                    // in range.
                    tbStep.Text = "Add at least one panel to assembly.";
                    ToolboxCommon.HighlightStep(tbStep, "Foreground.Color", false);
                    return;
                }

                // populate alignment combo
                AlignmentUtility.SetAlignmentNames(this);

                // Default post options
                tbStep.Text = "Set post options.";
                ToolboxCommon.HighlightStep(tbStep, "Foreground.Color", true);
                // A definition stays only when both checks pass; for example area 12 against an
                // area range 10 to 20 and width 4 against a width range of 0 and 0, which InRange
                // treats as no limit.
                postDefFilter = xmlPostDefs.Where(a => InRange(PeltelinSigns.CurAssembly.Area, a.AreaMin, a.AreaMax, a.AreaMinType, a.AreaMaxType) &&
                    InRange(PeltelinSigns.CurAssembly.Width, a.WidthMin, a.WidthMax, a.WidthMinType, a.WidthMaxType)).ToList();

                cbInstallation.Items.Clear();
                using (this.Dispatcher.DisableProcessing())
                {
                    // The Installation list is filled from postDefFilter, each name once.
                    foreach (string item in postDefFilter.Select(a => a.Installation).Distinct())
                    {
                        cbInstallation.Items.Add(item);
                    }

                    // Set default Installation dropdown based on the first panel state
                    APP3.PeltelinSignsXmlPosts peltelinSigns = new APP3.PeltelinSignsXmlPosts();
                    // Picks the first default whose state contains the first panel's state,
                    // ignoring case; a panel state "Red" would match a default state "Red Sky". If
                    // none contains it, FirstOrDefault gives null and reading installation throws,
                    // which the catch logs.
                    string installation = peltelinSigns.GetPostDefaults.FirstOrDefault(x => x.state.ToLower()
                         .Contains(PeltelinSigns.CurAssembly.Panels[0].State.ToLower())).installation;
                    // The default is added when the narrowed list lacks it, so it can always be
                    // selected.
                    if (!cbInstallation.Items.Contains(installation))
                    {
                        cbInstallation.Items.Add(installation);
                    }
                    // Setting SelectedItem raises cbInstallation_SelectionChanged right away,
                    // while IsAssemblyConfirmed is still false.
                    cbInstallation.SelectedItem = installation;
                }

                // Set edit mode
                expAssembly.IsEnabled = true;
                expAssembly.IsExpanded = false;
                expAssembly.Visibility = Visibility.Visible;

                SetPanelModeEdit(false);
                SetPostModeEdit(true);
                expPlacement.Visibility = Visibility.Collapsed;
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - buttonPanel_Click: " + ex.Message);
            }
            finally
            {
                IsAssemblyConfirmed = true;
            }
        }

        /// <summary>
        /// Selects entry in the combo, adding it first when missing; Items.Add returns the new
        /// item's index, so either branch yields a valid index. A blank entry clears the selection
        /// instead.
        /// </summary>
        private void AddAndSetToComboBox(string entry, ComboBox comboBox)
        {
            if (string.IsNullOrWhiteSpace(entry))
            {
                comboBox.SelectedItem = null;
            }
            else
            {
                comboBox.SelectedIndex = comboBox.Items.Contains(entry) ? comboBox.Items.IndexOf(entry) : comboBox.Items.Add(entry);
            }
        }

        /// <summary>
        /// Tests a value against one range of a post definition. min and max both 0 mean no limit.
        /// A minType of "&gt;" makes the lower bound strict and any other type inclusive; a maxType
        /// of "&lt;" makes the upper bound strict. Example: value 12 with min 12 and max 20 fails
        /// with "&gt;" but passes with "&gt;="; value 20 fails with "&lt;" but passes with "&lt;=".
        /// </summary>
        private bool InRange(double value, int min, int max, string minType, string maxType)
        {
            try
            {
                if (min == 0 && max == 0)
                {
                    return true;
                }

                if (minType == ">")
                {
                    if (value <= min) return false;
                }
                else
                {
                    if (value < min) return false;
                }

                if (maxType == "<")
                {
                    if (value >= max) return false;
                }
                else
                {
                    if (value > max) return false;
                }

                return true;
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - InRange: " + ex.Message);
            }
            return false;
        }

        // This is the continue button from the ToolboxAssembly/Post section
        // This transitions a user from the "Post" section of the plugin to the placement section
        private void buttonPost_Click(object sender, RoutedEventArgs e)
        {
            // Checks the five post choices, then opens the placement step with every other section
            // shown but collapsed.
            try
            {
                // Assume all good values in combobox because they are not editable
                //Check fields
                bool error = false;

                if (string.IsNullOrWhiteSpace(cbInstallation.Text))
                {
                    error = true;
                    ToolboxCommon.HighlightStep(lblInstallation, "Foreground.Color", false);
                }
                if (string.IsNullOrWhiteSpace(cbMounting.Text))
                {
                    error = true;
                    ToolboxCommon.HighlightStep(lblMounting, "Foreground.Color", false);
                }
                if (string.IsNullOrWhiteSpace(cbPostState.Text))
                {
                    error = true;
                    ToolboxCommon.HighlightStep(lblPostState, "Foreground.Color", false);
                }
                if (string.IsNullOrWhiteSpace(cbSignType.Text))
                {
                    error = true;
                    ToolboxCommon.HighlightStep(lblSignType, "Foreground.Color", false);
                }
                if (string.IsNullOrWhiteSpace(cbOption.Text))
                {
                    error = true;
                    ToolboxCommon.HighlightStep(lblOption, "Foreground.Color", false);
                }

                if (error)
                {
                    tbStep.Text = "Set required fields before continuing.";
                    ToolboxCommon.HighlightStep(tbStep, "Foreground.Color", false);
                    return;
                }

                // populate alignment combo
                AlignmentUtility.SetAlignmentNames(this);

                // Set edit mode
                expAssembly.IsEnabled = true;
                expAssembly.IsExpanded = false;
                expAssembly.Visibility = Visibility.Visible;

                expPanel.IsEnabled = true;
                expPanel.IsExpanded = false;
                expPanel.Visibility = Visibility.Visible;

                expPost.IsEnabled = true;
                expPost.IsExpanded = false;
                expPost.Visibility = Visibility.Visible;

                expPostPayItems.IsEnabled = true;
                expPostPayItems.IsExpanded = false;
                expPostPayItems.Visibility = Visibility.Visible;

                expPlacement.IsEnabled = true;
                expPlacement.IsExpanded = true;
                expPlacement.Visibility = Visibility.Visible;

                // Placement buttons follow the structure: post-only shows only the post button,
                // panel-and-post shows both, and any other structure shows only the sign button.
                if (PeltelinSigns.CurAssembly.IsPostOnly)
                {
                    buttonSignPlacement.Visibility = Visibility.Collapsed;
                    buttonPostPlacement.Visibility = Visibility.Visible;
                    tbStep.Text = "Place post.";
                }
                else
                {
                    buttonSignPlacement.Visibility = Visibility.Visible;
                    if (PeltelinSigns.CurAssembly.IsPanelAndPost)
                        buttonPostPlacement.Visibility = Visibility.Visible;
                    else
                        buttonPostPlacement.Visibility = Visibility.Collapsed;
                    tbStep.Text = "Place panel(s) and post.";
                }
                ToolboxCommon.HighlightStep(tbStep, "Foreground.Color", true);
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - buttonPost_Click: " + ex.Message);
            }
        }

        // This is the Place Assembly/Place Panels button in the placement section
        private void buttonSignPlacement_Click(object sender, RoutedEventArgs e)
        {
            // A blank angle becomes "0.0"; any other text must parse as a double, or the step
            // stops with the angle label marked.
            try
            {
                // Check fields
                if (string.IsNullOrWhiteSpace(tbAngle.Text))
                {
                    tbAngle.Text = "0.0";
                }
                else
                {
                    double angle;
                    if (!double.TryParse(tbAngle.Text, out angle))
                    {
                        ToolboxCommon.HighlightStep(lblAngle, "Foreground.Color", false);
                        tbStep.Text = "Set angle before continuing.";
                        ToolboxCommon.HighlightStep(tbStep, "Foreground.Color", false);
                        return;
                    }
                }

                // DisplayName falls back to Name, and each panel is stamped with the assembly name
                // before the draw command runs.
                if (string.IsNullOrWhiteSpace(PeltelinSigns.CurAssembly.DisplayName))
                {
                    PeltelinSigns.CurAssembly.DisplayName = PeltelinSigns.CurAssembly.Name;
                }

                foreach (APP3.SignPanel panel in PeltelinSigns.CurAssembly.Panels)
                {
                    panel.AssemblyName = PeltelinSigns.CurAssembly.Name;
                }

                // Any running placement guide is cleared before the draw command is queued; the
                // trailing newline ends the command name as Enter would.
                PlacementGuide.ClearCommand();

                Active.AcadDocument.PostCommand("FDOTDRAWPANELENT\n");

            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - buttonSignPlacement_Click: " + ex.Message);
            }
        }

        // This is the place post button in the Placetment wizard itself.
        private void buttonPostPlacement_Click(object sender, RoutedEventArgs e)
        {
            // Same angle check as buttonSignPlacement_Click; the post command needs no panel
            // preparation.
            try
            {
                if (string.IsNullOrWhiteSpace(tbAngle.Text))
                {
                    tbAngle.Text = "0.0";
                }
                else
                {
                    double angle;
                    if (!double.TryParse(tbAngle.Text, out angle))
                    {
                        ToolboxCommon.HighlightStep(lblAngle, "Foreground.Color", false);
                        tbStep.Text = "Set angle before continuing.";
                        ToolboxCommon.HighlightStep(tbStep, "Foreground.Color", false);
                        return;
                    }
                }

                PlacementGuide.ClearCommand();

                Active.AcadDocument.PostCommand("FDOTDRAWPOSTENT\n");

            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - buttonPostPlacement_Click: " + ex.Message);
            }
        }

        /// <summary>
        /// Handles a click on a location button in the popup. While relocating, the moving panel
        /// takes the clicked location and swaps with any panel already there. In View mode it shows
        /// the panel at that location. In Create or Edit mode it opens the panel already there, or
        /// moves the current, not yet added panel to that location.
        /// </summary>
        private void buttonLocationSelect_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                popupLocation.IsOpen = false;

                Button btn = (Button)sender;
                // The button's Content is its location text, the same text stored in
                // SignPanel.Location and tbLocation.
                string location = btn.Content.ToString();

                if (panelMode == "Relocate")
                {
                    tbStep.Text = lastStep;
                    // The move happens only if a panel still sits at the saved location. Example:
                    // relocating from F(0,0) to an occupied F(1,0) gives the first panel F(1,0)
                    // and the other panel F(0,0).
                    if (PeltelinSigns.CurAssembly.Panels.Any(a => a.Location == relocateLocation))
                    {
                        APP3.SignPanel relocatePanel = PeltelinSigns.CurAssembly.Panels.First(a => a.Location == relocateLocation);
                        APP3.SignPanel currentPanel = null;

                        if (PeltelinSigns.CurAssembly.Panels.Any(a => a.Location == location))
                        {
                            currentPanel = PeltelinSigns.CurAssembly.Panels.First(a => a.Location == location);
                        }

                        // update locations
                        relocatePanel.Location = location;

                        if (currentPanel != null)
                        {
                            currentPanel.Location = relocateLocation;
                        }

                        // The moved panel becomes current so the panel preview shows it.
                        PeltelinSigns.CurPanel = relocatePanel;

                        RefreshPreviewPanel();
                        RefreshPreviewAssembly();
                    }
                }
                else if (PeltelinSigns.Mode == "View")
                {
                    // SetLocationButtons leaves only occupied buttons enabled in View mode, so
                    // First finds a panel here.
                    PeltelinSigns.CurPanel = PeltelinSigns.CurAssembly.Panels.First(a => a.Location == location);
                    RefreshPreviewPanel();
                }
                else if (PeltelinSigns.Mode == "Create" || PeltelinSigns.Mode == "Edit")
                {
                    if (PeltelinSigns.CurAssembly.Panels.Any(a => a.Location == location))
                    {
                        PeltelinSigns.CurPanel = PeltelinSigns.CurAssembly.Panels.First(a => a.Location == location);
                    }
                    else
                    {
                        // The current panel gets the location before it is added, and tbLocation
                        // mirrors it because buttonAddPanel_Click validates and marks the button
                        // by that text.
                        PeltelinSigns.CurPanel.Location = location;
                        tbLocation.Text = location;
                    }
                    RefreshPreviewPanel();
                }
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - buttonLocationSelect_Click: " + ex.Message);
            }
        }

        private void buttonPanelSearch_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                popupPanelSearch.IsOpen = true;
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - buttonPanelSearch_Click: " + ex.Message);
            }
        }

        /// <summary>
        /// Filters the panel search list: the text is split on spaces and a definition stays only
        /// when every word appears, ignoring case, in its App, ClassName, PanelName or PanelDesc.
        /// For example "alu 42" keeps a definition whose description holds both words. At most 10
        /// results are shown.
        /// </summary>
        private void tbPanelFilter_TextChanged(object sender, TextChangedEventArgs e)
        {
            try
            {
                string filter = ((TextBox)sender).Text;

                if (string.IsNullOrWhiteSpace(filter))
                {
                    lvPanels.ItemsSource = PeltelinSigns.appSettings.panelDefs.Take(10);// Only select first 10 items
                    return;
                }

                // Generic Panel - G - SINGLE - 42 x 108 - Aluminum - Shop

                // Split into words
                string[] searchStrings = filter.Split(' ');

                lvPanels.ItemsSource = PeltelinSigns.appSettings.panelDefs.Where(a =>
                searchStrings.All(b => a.App.IndexOf(b, StringComparison.OrdinalIgnoreCase) >= 0 ||
                    a.ClassName.IndexOf(b, StringComparison.OrdinalIgnoreCase) >= 0 ||
                    a.PanelName.IndexOf(b, StringComparison.OrdinalIgnoreCase) >= 0 ||
                    a.PanelDesc.IndexOf(b, StringComparison.OrdinalIgnoreCase) >= 0)
                ).Take(10); // Only select first 10 items

                // Setting each column to its actual width and then to NaN, which means auto width,
                // makes the GridView measure the columns again for the new rows.
                foreach (GridViewColumn col in ((GridView)lvPanels.View).Columns)
                {
                    col.Width = col.ActualWidth;
                    col.Width = double.NaN;
                }
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - tbPanelFilter_TextChanged: " + ex.Message);
            }
        }

        /// <summary>
        /// Copies a picked panel definition into the app and class combos, then selects the name
        /// entry whose text before "[" matches the definition's name.
        /// </summary>
        private void lvPanels_MouseClick(object sender, MouseButtonEventArgs e)
        {
            try
            {
                if (sender != null)
                {
                    popupPanelSearch.IsOpen = false;
                    ListViewItem lvi = (ListViewItem)sender;
                    APP3.PanelDef panel = (APP3.PanelDef)lvi.Content;

                    cbApp.Text = panel.App;
                    cbClass.Text = panel.ClassName;
                    for (int i = 0; i < cbName.Items.Count; i++)
                    {
                        // Items carry the description suffix, so the name part before it is
                        // compared, and the first equal one is taken.
                        if (cbName.Items[i].ToString().Split('[')[0].Trim() == panel.PanelName.Trim())
                        {
                            cbName.Text = cbName.Items[i].ToString();
                            break;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - lvPanels_MouseClick: " + ex.Message);
            }
        }

        /// <summary>
        /// Validates the panel fields and adds the current panel to the assembly. A panel already
        /// at the same location is replaced. Afterwards a new current panel keeps the last panel
        /// class and starts at the next free location.
        /// </summary>
        private void buttonAddPanel_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                bool error = false;

                // Check fields
                if (string.IsNullOrWhiteSpace(tbLocation.Text))
                {
                    error = true;
                    ToolboxCommon.HighlightStep(lblLocation, "Foreground.Color", false);
                }
                if (string.IsNullOrWhiteSpace(cbApp.Text))
                {
                    error = true;
                    ToolboxCommon.HighlightStep(lblApp, "Foreground.Color", false);
                }
                if (string.IsNullOrWhiteSpace(cbClass.Text))
                {
                    error = true;
                    ToolboxCommon.HighlightStep(lblClass, "Foreground.Color", false);
                }
                if (string.IsNullOrWhiteSpace(cbName.Text))
                {
                    error = true;
                    ToolboxCommon.HighlightStep(lblName, "Foreground.Color", false);
                }
                if (string.IsNullOrWhiteSpace(cbPanelState.Text))
                {
                    error = true;
                    ToolboxCommon.HighlightStep(lblPanelState, "Foreground.Color", false);
                }
                // Each of the six field boxes is required only when the matching FieldsUsed flag
                // of the current panel is set.
                if (PeltelinSigns.CurPanel.FieldsUsed[0] && string.IsNullOrWhiteSpace(tbField1.Text))
                {
                    error = true;
                    ToolboxCommon.HighlightStep(lblField1, "Foreground.Color", false);
                }
                if (PeltelinSigns.CurPanel.FieldsUsed[1] && string.IsNullOrWhiteSpace(tbField2.Text))
                {
                    error = true;
                    ToolboxCommon.HighlightStep(lblField2, "Foreground.Color", false);
                }
                if (PeltelinSigns.CurPanel.FieldsUsed[2] && string.IsNullOrWhiteSpace(tbField3.Text))
                {
                    error = true;
                    ToolboxCommon.HighlightStep(lblField3, "Foreground.Color", false);
                }
                if (PeltelinSigns.CurPanel.FieldsUsed[3] && string.IsNullOrWhiteSpace(tbField4.Text))
                {
                    error = true;
                    ToolboxCommon.HighlightStep(lblField4, "Foreground.Color", false);
                }
                if (PeltelinSigns.CurPanel.FieldsUsed[4] && string.IsNullOrWhiteSpace(tbField5.Text))
                {
                    error = true;
                    ToolboxCommon.HighlightStep(lblField5, "Foreground.Color", false);
                }
                if (PeltelinSigns.CurPanel.FieldsUsed[5] && string.IsNullOrWhiteSpace(tbField6.Text))
                {
                    error = true;
                    ToolboxCommon.HighlightStep(lblField6, "Foreground.Color", false);
                }

                if (error)
                {
                    tbStep.Text = "Set required fields before continuing.";
                    ToolboxCommon.HighlightStep(tbStep, "Foreground.Color", false);
                    return;
                }

                // check if this panels location is already assigned
                if (PeltelinSigns.CurAssembly.Panels.Any(a => a.Location == PeltelinSigns.CurPanel.Location))
                {
                    // Removing the panel at the same location first keeps one panel per location,
                    // so adding again at a location replaces it.
                    PeltelinSigns.CurAssembly.Panels.Remove(PeltelinSigns.CurAssembly.Panels.First(a => a.Location == PeltelinSigns.CurPanel.Location));
                }

                // add the panel to the panel list
                btnLocations.Find(a => a.Content.ToString() == tbLocation.Text).BorderBrush = Brushes.Green;
                // The location's button is green by now, so GetFreePosition below treats it as
                // taken.
                PeltelinSigns.CurAssembly.Panels.Add(PeltelinSigns.CurPanel);

                // Location and class are read before CurPanel is replaced, since the new panel
                // starts from them.
                string lastPanelLocation = PeltelinSigns.CurPanel.Location;
                string lastPanelClass = PeltelinSigns.CurPanel.PanelClass;

                // reset current panel
                PeltelinSigns.CurPanel = new APP3.SignPanel();
                PeltelinSigns.CurPanel.PanelClass = lastPanelClass;
                // GetFreePosition returns null when no later free location exists, leaving the new
                // panel without one.
                PeltelinSigns.CurPanel.Location = GetFreePosition(lastPanelLocation);

                // toggle panel buttons
                if (PeltelinSigns.CurAssembly.Panels.Count == 0)
                {
                    tbStep.Text = "Add first panel.";
                    buttonAddPanel.Content = "Add First Panel";
                }
                else
                {
                    tbStep.Text = "Add next panel or confirm assembly.";
                    buttonAddPanel.Content = "Add Next Panel";
                }
                ToolboxCommon.HighlightStep(tbStep, "Foreground.Color", true);

                // update the preview
                RefreshPreviewAssembly();
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - buttonAddPanel_Click: " + ex.Message);
            }
        }

        /// <summary>
        /// Rebuilds the class list for the chosen app and keeps the previous class when the new app
        /// has it too. Size and panel state are reset only when the change came from the user,
        /// which the focus and open-dropdown checks detect; changes made by code keep them.
        /// </summary>
        private void cbApp_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            try
            {
                // Read before Clear, which drops the selection.
                string cbClassSelectedItem = cbClass.SelectedItem == null ? string.Empty : cbClass.SelectedItem.ToString();

                    cbClass.Items.Clear();

                    if (cbApp.SelectedItem == null) return;

                    using (this.Dispatcher.DisableProcessing())
                    {
                        // build list of classes
                        foreach (string cls in PeltelinSigns.appSettings.GetClasses(cbApp.SelectedItem.ToString()))
                        {
                            cbClass.Items.Add(cls);
                        }

                        if (!string.IsNullOrEmpty(cbClassSelectedItem))
                        {
                            if (cbClass.Items.Contains(cbClassSelectedItem))
                            {
                                cbClass.Text = cbClassSelectedItem;
                            }
                        }
                    }

                    if (cbApp.IsFocused ||
                        cbApp.IsDropDownOpen)
                    {
                        PeltelinSigns.CurPanel.PanelSize = string.Empty;
                        cbPanelState.SelectedItem = null;
                    }
            }
            catch (Exception ex)
            {
                LogUtility.LogEx(ex);
            }
        }

        /// <summary>
        /// Fills the name list for the chosen app and class with entries of the form "PanelName
        /// [PanelDesc]", sorted with NaturalStringComparer; cbName_SelectionChanged and
        /// lvPanels_MouseClick split on "[" to get the name back. As with the app list, user
        /// changes also reset size and state.
        /// </summary>
        private void cbClass_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            try
            {
                cbName.Items.Clear();

                if (cbClass.SelectedItem == null) return;

                using (this.Dispatcher.DisableProcessing())
                {
                    List<string> lstPanelNames = new List<string>();
                    foreach (APP3.PanelDef def in PeltelinSigns.appSettings.GetPanelNameDefs(cbApp.SelectedItem.ToString(), cbClass.SelectedItem.ToString()))
                    {
                        lstPanelNames.Add(def.PanelName + " [" + def.PanelDesc + "]");
                    }
                    lstPanelNames = lstPanelNames.OrderBy(x => x, new NaturalStringComparer()).ToList();
                    foreach(string panelName in lstPanelNames)
                    {
                        cbName.Items.Add(panelName);
                    }
                }

                if (cbClass.IsFocused ||
                    cbClass.IsDropDownOpen)
                {
                    PeltelinSigns.CurPanel.PanelSize = string.Empty;
                    cbPanelState.SelectedItem = null;
                }
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - cbClass_SelectionChanged: " + ex.Message);
            }
        }

        /// <summary>
        /// Parses the chosen "Name [Desc]" entry into the current panel, looks up its definition by
        /// trimmed app, class and name, and lists its sizes, or "N/A" when it has none. A cleared
        /// selection hides the panel preview and returns.
        /// </summary>
        private void cbName_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (!IsInitialized)
                return;

            try
            {
                cbSize.Items.Clear();

                if (cbName.SelectedItem == null)
                {
                    imgPanel.Source = null;
                    gbPanel.Visibility = Visibility.Collapsed;
                    return;
                }

                string cbNameText = cbName.SelectedItem.ToString();

                string cbNameDescription = string.Empty;
                // Example: "P1 [Large]" splits into name "P1" and description "[Large]"; an entry
                // without "[" is used whole as the name and leaves the description as it was.
                string[] arrSplits = cbName.SelectedItem.ToString().Split('[');
                if (arrSplits.Length > 1)
                {
                    cbNameText = arrSplits[0].Trim();
                    cbNameDescription = "[" + arrSplits[1].Trim();
                }

                APP3.PanelDef panelDef = PeltelinSigns.appSettings.panelDefs.Find(a => a.App.Trim() == cbApp.SelectedItem.ToString().Trim()
                && a.ClassName.Trim() == cbClass.SelectedItem.ToString().Trim() && a.PanelName.Trim() == cbNameText.Trim());

                PeltelinSigns.CurPanel.PanelNameDesc = cbName.SelectedItem.ToString();
                PeltelinSigns.CurPanel.PanelName = cbNameText;
                if (arrSplits.Length > 1)
                {
                    PeltelinSigns.CurPanel.PanelDescription = cbNameDescription;
                }

                // When no definition matches, the size list stays empty.
                if (panelDef != null)
                {
                    // build list of sizes
                    using (this.Dispatcher.DisableProcessing())
                    {
                        foreach (string size in panelDef.Sizes)
                        {
                            cbSize.Items.Add(size);
                        }
                        if (cbSize.Items.Count == 0)
                        {
                            cbSize.Items.Add("N/A");
                        }
                    }
                }

                if (cbName.IsFocused ||
                    cbName.IsDropDownOpen)
                {
                    PeltelinSigns.CurPanel.PanelSize = string.Empty;
                    cbPanelState.SelectedItem = null;
                }

                RefreshPreviewPanel();
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - cbName_SelectionChanged: " + ex.Message);
            }
        }
        
        /// <summary>
        /// Copies typed or chosen size text into the current panel; wired in the constructor
        /// through TextBoxBase.TextChangedEvent.
        /// </summary>
        private void cbSize_TextChanged(object sender, TextChangedEventArgs e)
        {
            ComboBox cb = sender as ComboBox;
            PeltelinSigns.CurPanel.PanelSize = cb.Text;
        }

        /// <summary>
        /// Same word filter as tbPanelFilter_TextChanged, over postDefFilter's Installation,
        /// Mounting, State and PayItem, so only posts allowed by the current narrowing can be
        /// found.
        /// </summary>
        private void tbPostFilter_TextChanged(object sender, TextChangedEventArgs e)
        {
            try
            {
                string filter = ((TextBox)sender).Text;

                if (string.IsNullOrWhiteSpace(filter))
                {
                    lvPosts.ItemsSource = postDefFilter.Take(10);// Only select first 10 items
                    return;
                }

                // Split into words
                string[] searchStrings = filter.Split(' ');

                lvPosts.ItemsSource = postDefFilter.Where(a =>
                    searchStrings.All(b => a.Installation.IndexOf(b, StringComparison.OrdinalIgnoreCase) >= 0 ||
                        a.Mounting.IndexOf(b, StringComparison.OrdinalIgnoreCase) >= 0 ||
                        a.State.IndexOf(b, StringComparison.OrdinalIgnoreCase) >= 0 ||
                        a.PayItem.IndexOf(b, StringComparison.OrdinalIgnoreCase) >= 0)
                ).Take(10); // Only select first 10 items

                foreach (GridViewColumn col in ((GridView)lvPosts.View).Columns)
                {
                    col.Width = col.ActualWidth;
                    col.Width = double.NaN;
                }
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - tbPostFilter_TextChanged: " + ex.Message);
            }
        }

        private void buttonPostSearch_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                popupPostSearch.IsOpen = true;
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - buttonPostSearch_Click: " + ex.Message);
            }
        }

        /// <summary>
        /// Copies a picked post definition into the five post combos and the pay item box.
        /// </summary>
        private void lvPosts_MouseClick(object sender, MouseButtonEventArgs e)
        {
            try
            {
                if (sender != null)
                {
                    popupPostSearch.IsOpen = false;
                    ListViewItem lvi = (ListViewItem)sender;
                    APP3.PostDef post = (APP3.PostDef)lvi.Content;

                    cbInstallation.Text = post.Installation;
                    cbMounting.Text = post.Mounting;
                    cbPostState.Text = post.State;
                    cbSignType.Text = post.SignType;
                    cbOption.Text = post.Option;
                    tbPayItem.Text = post.PayItem;

                }
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - lvPanels_MouseClick: " + ex.Message);
            }
        }

        /// <summary>
        /// First step of the post cascade: lists the distinct mountings postDefFilter has for the
        /// chosen installation. When there are none, or while IsAssemblyConfirmed is false, the
        /// default mounting of the first panel's state is added if needed and selected.
        /// </summary>
        private void cbInstallation_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (!IsInitialized)
                return;

            usingDefaultPostSettings = false;

            try
            {
                cbMounting.Items.Clear();

                if (cbInstallation.SelectedItem == null)
                {
                    LogUtility.Log("cbInstallation is Null");
                    return;
                }

                // Installation is matched exactly and case-sensitively here, while the later
                // cascade steps match by substring ignoring case.
                List<string> items = postDefFilter.Where(a => a.Installation == cbInstallation.SelectedItem.ToString()).Select(a => a.Mounting).Distinct().ToList();

                if (items.Count == 0)
                {
                    usingDefaultPostSettings = true;
                }

                using (this.Dispatcher.DisableProcessing())
                {
                    cbMounting.Items.Clear();
                    foreach (string item in items)
                    {
                        cbMounting.Items.Add(item);
                    }

                    if (!IsAssemblyConfirmed || cbMounting.Items.Count == 0)
                    {
                        // fill mounting from xml
                        APP3.PeltelinSignsXmlPosts peltelinSigns = new APP3.PeltelinSignsXmlPosts();
                        // Like the other default lookups, this one matches when the default's
                        // state contains the panel state, ignoring case. If no default entry
                        // matches, FirstOrDefault yields null and reading .mounting throws, which
                        // the catch logs.
                        string mounting = peltelinSigns.GetPostDefaults.FirstOrDefault(x => x.state.ToLower()
                            .Contains(PeltelinSigns.CurAssembly.Panels[0].State.ToLower())).mounting;
                        if (!cbMounting.Items.Contains(mounting))
                        {
                            cbMounting.Items.Add(mounting);
                        }
                        cbMounting.SelectedItem = mounting;
                    }
                }
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - cbInstallation_SelectionChanged: " + ex.Message);
                LogUtility.LogEx(ex);
            }
        }

        /// <summary>
        /// Fills a combo from options and selects the one equal to selectedOption ignoring case;
        /// when none is equal, an error box names the XML file and the freshly cleared combo keeps
        /// no selection.
        /// </summary>
        private void InitializeComboBox(ComboBox comboBox, List<string> options, string selectedOption)
        {
            comboBox.Items.Clear();

            foreach (var option in options)
            {
                comboBox.Items.Add(option);
            }

            // Find the default option in xml and set as selected index. To keep track due to changes in xml due to REOQ or new installs.
            string defaultOption = options.FirstOrDefault(a => a.Equals(selectedOption, StringComparison.OrdinalIgnoreCase));
            if (defaultOption != null)
            {
                comboBox.SelectedItem = defaultOption;
            }
            else
            {
                System.Windows.MessageBox.Show(
                $"Invalid default option: \"{selectedOption}\" in Peltelin.Signs.xml",
                "Error",
                System.Windows.MessageBoxButton.OK,
                System.Windows.MessageBoxImage.Error);
            }
        }

        /// <summary>
        /// While IsAssemblyConfirmed is false, the post state is taken from the first panel's state
        /// in upper case. The sign type list is then rebuilt by calling the post state handler
        /// directly, since the mounting decides which sign types apply.
        /// </summary>
        private void cbMounting_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (!IsInitialized)
                return;
            if (cbInstallation.SelectedItem == null)
                return;

            try
            {
                if (!IsAssemblyConfirmed)
                {
                    PeltelinSigns.CurAssembly.Post.State = PeltelinSigns.CurAssembly.Panels[0].State.ToUpper();
                }

                cbPostState_SelectionChanged(sender, e);

            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - cbMounting_SelectionChanged: " + ex.Message);
                LogUtility.LogEx(ex);
            }
        }

        /// <summary>
        /// Lists the distinct sign types of definitions whose installation, mounting and state each
        /// contain the chosen text, ignoring case; a chosen mounting "Base" also matches "Base
        /// Plate". Falls back to the first panel's default sign type like the step before.
        /// </summary>
        private void cbPostState_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (!IsInitialized)
                return;
            if (cbInstallation.SelectedItem == null || cbMounting.SelectedItem == null || cbPostState.SelectedItem == null)
                return;

            try
            {
                List<string> items = postDefFilter.Where(a => a.Installation.ToLower().Contains(cbInstallation.SelectedItem.ToString().ToLower()) &&
                a.Mounting.ToLower().Contains(cbMounting.SelectedItem.ToString().ToLower()) && a.State.ToLower().Contains(cbPostState.SelectedItem.ToString().ToLower()))
                    .Select(a => a.SignType).Distinct().ToList();

                if (items.Count == 0)
                {
                    usingDefaultPostSettings = true;
                }

                using (this.Dispatcher.DisableProcessing())
                {
                    cbSignType.Items.Clear();
                    foreach (string item in items)
                    {
                        cbSignType.Items.Add(item);
                    }

                    if (!IsAssemblyConfirmed || cbSignType.Items.Count == 0)
                    {
                        // fill sign type from xml
                        APP3.PeltelinSignsXmlPosts peltelinSigns = new APP3.PeltelinSignsXmlPosts();
                        IEnumerable<APP3.PostDefaults> postDefaults = peltelinSigns.GetPostDefaults;
                        // Without panels there is no state to pick a default from, so nothing is
                        // selected.
                        if (PeltelinSigns.CurAssembly.Panels.Count > 0)
                        {
                            string signType = postDefaults.FirstOrDefault(x => x.state.ToLower()
                                .Contains(PeltelinSigns.CurAssembly.Panels[0].State.ToLower())).signtype;
                            if (!cbSignType.Items.Contains(signType))
                            {
                                cbSignType.Items.Add(signType);
                            }
                            cbSignType.SelectedItem = signType;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - cbPostState_SelectionChanged: " + ex.Message);
                LogUtility.LogEx(ex);
            }
        }

        /// <summary>
        /// Lists the distinct options for the four earlier choices, matched by substring like the
        /// step before, and falls back to the default option of the first panel's state.
        /// </summary>
        private void cbSignType_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            try
            {
                if (cbInstallation.SelectedItem == null || cbMounting.SelectedItem == null || cbPostState.SelectedItem == null || cbSignType.SelectedItem == null)
                {
                    return;
                }

                List<string> items = postDefFilter.Where(a => a.Installation.ToLower().Contains(cbInstallation.SelectedItem.ToString().ToLower()) &&
                a.Mounting.ToLower().Contains(cbMounting.SelectedItem.ToString().ToLower()) && a.State.ToLower().Contains(cbPostState.SelectedItem.ToString().ToLower())
                && a.SignType.ToLower().Contains(cbSignType.SelectedItem.ToString().ToLower()))
                    .Select(a => a.Option).Distinct().ToList();

                if (items.Count == 0)
                {
                    usingDefaultPostSettings = true;
                }

                using (this.Dispatcher.DisableProcessing())
                {
                    cbOption.Items.Clear();
                    foreach (string item in items)
                    {
                        cbOption.Items.Add(item);
                    }

                    if (!IsAssemblyConfirmed || items.Count == 0)
                    {
                        // fill Option from xml
                        APP3.PeltelinSignsXmlPosts peltelinSigns = new APP3.PeltelinSignsXmlPosts();
                        IEnumerable<APP3.PostDefaults> postDefaults = peltelinSigns.GetPostDefaults;
                        if (PeltelinSigns.CurAssembly.Panels.Count > 0)
                        {
                            string option = postDefaults.FirstOrDefault(x => x.state.ToLower()
                                .Contains(PeltelinSigns.CurAssembly.Panels[0].State.ToLower())).option;
                            if (!cbOption.Items.Contains(option))
                            {
                                cbOption.Items.Add(option);
                            }
                            cbOption.SelectedItem = option;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - cbSignType_SelectionChanged: " + ex.Message);
            }
        }

        /// <summary>
        /// Event entry; the parameterless overload does the work and is also called by
        /// buttonCopy_Click.
        /// </summary>
        private void cbOptions_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (!IsInitialized)
                return;

            cbOptions_SelectionChanged();
        }

        /// <summary>
        /// Resolves the final post definition: the first in postDefFilter whose five fields equal
        /// the combos ignoring case and whose area range holds the assembly's area. A match sets
        /// pay name and item, and in Create mode the block name; no match takes sign type and pay
        /// values from the first panel's state defaults. The cell list then gets the chosen block
        /// first, followed by the XML cell names not already present.
        /// </summary>
        private void cbOptions_SelectionChanged()
        {
            try
            {
                if (cbOption.SelectedItem == null || cbInstallation.SelectedItem == null || cbPostState.SelectedItem == null || cbSignType.SelectedItem == null || cbOption.SelectedItem == null)
                {
                    imgPost.Source = null;
                    return;
                }
                APP3.PostDef postDef = null;
                string installation = cbInstallation.SelectedItem.ToString();
                string cbMountingText = cbMounting.SelectedItem.ToString();
                string cbPostStateText = cbPostState.SelectedItem.ToString();
                string cbSignTypeText = cbSignType.SelectedItem.ToString();
                string cbOptionText = cbOption.SelectedItem.ToString();

                // get post information, this information uses the post option data
                foreach (APP3.PostDef postDefItem in postDefFilter)
                {
                    int max = postDefItem.AreaMax;
                    int min = postDefItem.AreaMin;
                    double area = PeltelinSigns.CurAssembly.Area;

                    // Equality here is exact apart from case, stricter than the substring matching
                    // that filled the combos, so a value that only partly matches a definition
                    // finds none and the defaults are used.
                    if (postDefItem.Installation.Equals(installation, StringComparison.InvariantCultureIgnoreCase) &&
                        postDefItem.Mounting.Equals(cbMountingText, StringComparison.InvariantCultureIgnoreCase) &&
                        postDefItem.State.Equals(cbPostStateText, StringComparison.InvariantCultureIgnoreCase) &&
                        postDefItem.SignType.Equals(cbSignTypeText, StringComparison.InvariantCultureIgnoreCase) &&
                        postDefItem.Option.Equals(cbOptionText, StringComparison.InvariantCultureIgnoreCase) &&
                        InRange(PeltelinSigns.CurAssembly.Area, postDefItem.AreaMin, postDefItem.AreaMax, postDefItem.AreaMinType, postDefItem.AreaMaxType))
                    {
                        postDef = postDefItem;
                        break;
                    }
                }

                cbPostCellName.Items.Clear();
                int postNameIndex = -1;

                if (postDef != null)
                {
                    // Outside Create mode the post keeps its block name, so a loaded or edited
                    // assembly does not take the definition's block.
                    if (PeltelinSigns.Mode == "Create")
                    {
                        PeltelinSigns.CurAssembly.Post.BlockName = postDef.BlockName;
                    }
                    PeltelinSigns.CurAssembly.Post.PayName = postDef.PayName;
                    PeltelinSigns.CurAssembly.Post.PayItem = postDef.PayItem;
                    tbPayItemName.Text = postDef.PayName;
                    tbPayItem.Text = postDef.PayItem;
                    // The list was just cleared, so Add returns 0 and the post's block name is the
                    // first item.
                    postNameIndex = cbPostCellName.Items.Add(PeltelinSigns.CurAssembly.Post.BlockName);
                }
                else
                {
                    usingDefaultPostSettings = true;

                    // fill sign type from xml
                    APP3.PeltelinSignsXmlPosts peltelinSigns = new APP3.PeltelinSignsXmlPosts();
                    IEnumerable<APP3.PostDefaults> postDefaults = peltelinSigns.GetPostDefaults;
                    if (PeltelinSigns.CurAssembly.Panels.Count > 0)
                    {
                        string signType = postDefaults.FirstOrDefault(x => x.state.ToLower()
                            .Contains(PeltelinSigns.CurAssembly.Panels[0].State.ToLower())).signtype;
                        string payItemName = postDefaults.FirstOrDefault(x => x.state.ToLower()
                            .Contains(PeltelinSigns.CurAssembly.Panels[0].State.ToLower())).payitemname;
                        string payItemDesc = postDefaults.FirstOrDefault(x => x.state.ToLower()
                            .Contains(PeltelinSigns.CurAssembly.Panels[0].State.ToLower())).payitemdesc;
                        PeltelinSigns.CurAssembly.Post.SignType = signType;
                        PeltelinSigns.CurAssembly.Post.PayName = payItemName;
                        PeltelinSigns.CurAssembly.Post.PayItem = payItemDesc;
                    }
                }

                var postCellNames = APP3.CheckCellFolderPaths.GetPostCellNamesFromXml();

                foreach (var cell in postCellNames)
                {
                    if (!cbPostCellName.Items.Contains(cell))
                    {
                        cbPostCellName.Items.Add(cell);
                    }
                }

                // With no matching definition, index 0 is the first XML cell name.
                if (postNameIndex == -1)
                {
                    postNameIndex = 0;
                }

                // Always set the cell to fist item in list when this function is called.
                cbPostCellName.SelectedIndex = postNameIndex;

                RefreshPreviewPost();
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - cbOptions_SelectionChanged: " + ex.Message);
                LogUtility.LogEx(ex);
            }
        }

        /// <summary>
        /// Removes the panel at the location of the button whose context menu was used and resets
        /// that button's border. If tbLocation agreed with the current panel's location before the
        /// removal, the current panel becomes the first remaining panel or a new one.
        /// </summary>
        private void miRemove_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                var menuItem = (MenuItem)sender;
                // The menu item's parent is the context menu, and its PlacementTarget is the
                // location button it opened on.
                var contextMenu = (ContextMenu)menuItem.Parent;
                Button btn = (Button)contextMenu.PlacementTarget;

                btn.IsEnabled = true;
                btn.ClearValue(Button.BorderBrushProperty);

                bool sameLocation = tbLocation.Text == PeltelinSigns.CurPanel.Location;
                string location = btn.Content.ToString();

                if (PeltelinSigns.CurAssembly.Panels.Any(a => a.Location == location))
                {
                    PeltelinSigns.CurAssembly.Panels.Remove(PeltelinSigns.CurAssembly.Panels.First(a => a.Location == location));
                }

                if (sameLocation)
                {
                    if (PeltelinSigns.CurAssembly.Panels.Count != 0)
                        PeltelinSigns.CurPanel = PeltelinSigns.CurAssembly.Panels[0];
                    else PeltelinSigns.CurPanel = new APP3.SignPanel();
                }

                RefreshPreviewAssembly();
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - miRemove_Click: " + ex.Message);
            }
        }

        // obtain next free position in type sequence
        private string GetFreePosition(string curPanelLocation)
        {
            try
            {
                // After F(0,0), the free buttons are sorted by first letter descending; the sort
                // is stable and 'F' sorts above 'B', so front buttons stay first in list order and
                // the first free front location is returned, or the first free back one when no
                // front location is left.
                if (curPanelLocation == "F(0,0)")
                {
                    // Reverse, B(0,3) first then F(0,0)
                    List<Button> btnLocationsFree = btnLocations.Where(a => a.BorderBrush !=
                        Brushes.Red && a.BorderBrush != Brushes.Green).OrderByDescending(a => a.Content.ToString()[0]).ToList();
                    if (btnLocationsFree.Count != 0)
                    {
                        return btnLocationsFree[0].Content.ToString();
                    }
                }
                else
                {
                    // Otherwise the list is walked from the current location onward, so only
                    // locations at or after it in list order are offered. A location not in the
                    // list gives index -1, the first read throws, the catch logs, and null is
                    // returned; null also comes back when every later button is taken.
                    int currentIndex = btnLocations.FindIndex(a => a.Content.ToString() == curPanelLocation);
                    for (int i = currentIndex; i < btnLocations.Count; i++)
                    {
                        if (btnLocations[i].BorderBrush != Brushes.Red &&
                            btnLocations[i].BorderBrush != Brushes.Green)
                        {
                            return btnLocations[i].Content.ToString();
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - GetFreeLocation: " + ex.Message);
            }
            return null;
        }

        private void cbPanelState_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {

            RefreshPreviewPanel();
        }

        /// <summary>
        /// Redraws the previews only when the panel width has moved at least 50 pixels from the
        /// stored preview width. Example: width 400 from a start of 0 gives imageWidth 390; 430
        /// then differs by 40 and is ignored; 445 differs by 55 and gives 435.
        /// </summary>
        private void spAll_SizeChanged(object sender, SizeChangedEventArgs e)
        {
            try
            {
                // every change could redraw lower panels, so only do it at a certain width
                int width = (int)spAll.ActualWidth;
                if (width <= 10) return;
                if (Math.Abs(imageWidth - width) < 50) return;
                imageWidth = width - 10; //10px margin for preview
                RefreshPreviews();
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - StackPanel_SizeChanged: " + ex.Message);
            }
        }

        /// <summary>
        /// Redraws all three previews; each refresh catches and logs its own errors, so one failing
        /// does not stop the others.
        /// </summary>
        private void RefreshPreviews()
        {
            try
            {
                RefreshPreviewPanel();
                RefreshPreviewAssembly();
                RefreshPreviewPost();
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - RefreshPreviews: " + ex.Message);
            }
        }

        /// <summary>
        /// Renders the current panel as an imageWidth square and hides its group box when
        /// BuildPreview returns null.
        /// </summary>
        private void RefreshPreviewPanel()
        {
            try
            {
                // The image can be null when this runs from an event raised before
                // InitializeComponent has created it.
                if (imgPanel == null) return;

                // panel
                imgPanel.Source = PeltelinSigns.BuildPreview(PeltelinSigns.CurPanel, imageWidth, imageWidth);
                if (imgPanel.Source != null)
                {
                    gbPanel.Visibility = Visibility.Visible;
                }
                else gbPanel.Visibility = Visibility.Collapsed;
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - RefreshPreviewPanel: " + ex.Message);
            }
        }

        private void RefreshPreviewAssembly()
        {
            try
            {
                if (imgAssembly == null) return;

                // assembly
                imgAssembly.Source = PeltelinSigns.BuildPreview(PeltelinSigns.CurAssembly, imageWidth, imageWidth);
                if (imgAssembly.Source != null)
                {
                    gbAssembly.Visibility = Visibility.Visible;
                }
                else gbAssembly.Visibility = Visibility.Collapsed;
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - RefreshPreviewAssembly: " + ex.Message);
            }
        }

        /// <summary>
        /// Renders the post preview, and does nothing without a named current assembly. In View
        /// mode a non-blank block name from GetPostBlockNameFromAssembly replaces the post's block
        /// name before drawing.
        /// </summary>
        private void RefreshPreviewPost()
        {
            try
            {
                if (imgPost == null) return;

                if (PeltelinSigns.CurAssembly == null)
                {
                    return;
                }

                if (string.IsNullOrEmpty(PeltelinSigns.CurAssembly.Name))
                {
                    return;
                }

                string blockName = PeltelinSigns.GetPostBlockNameFromAssembly(PeltelinSigns.CurAssembly.Name);

                if (PeltelinSigns.Mode == "View" && blockName.Trim() != string.Empty)
                {
                    PeltelinSigns.CurAssembly.Post.BlockName = blockName;
                }

                // post
                imgPost.Source = PeltelinSigns.BuildPreview(PeltelinSigns.CurAssembly.Post, imageWidth, imageWidth);
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - RefreshPreviewPost: " + ex.Message);
            }
        }

        /// <summary>
        /// Adds a back copy of each front panel that has no back panel in the same row and column;
        /// a front panel at "F(1,2)" gets a copy at "B(1,2)", and that button turns green.
        /// </summary>
        private void btnMirror_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // The loop below adds to Panels, so it walks a snapshot; adding to a List while
                // enumerating it would throw.
                List<APP3.SignPanel> panelsCopy = new List<APP3.SignPanel>();
                foreach (APP3.SignPanel panel in PeltelinSigns.CurAssembly.Panels)
                {
                    panelsCopy.Add(panel);
                }

                foreach (APP3.SignPanel panel in panelsCopy)
                {
                    if (!panel.Front) continue;

                    if (PeltelinSigns.CurAssembly.Panels.Any(a => !a.Front &&
                        a.Column == panel.Column && a.Row == panel.Row))
                    {
                        // already mirrored already
                        continue;
                    }

                    APP3.SignPanel mirror = panel.Copy();
                    mirror.Location = "B" + panel.Location.Substring(1);

                    // the new panel is a back panel
                    PeltelinSigns.CurAssembly.Panels.Add(mirror);
                    btnLocations.Find(a => a.Content.ToString() == mirror.Location).BorderBrush = Brushes.Green;
                }

                RefreshPreviewAssembly();
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - btnMirror_Click: " + ex.Message);
            }
        }

        private void tbField_LostFocus(object sender, RoutedEventArgs e)
        {
        }

        /// <summary>
        /// Each edit to a field box redraws the panel preview.
        /// </summary>
        private void tbField_TextChanged(object sender, TextChangedEventArgs e)
        {
            RefreshPreviewPanel();
        }

        // set whole form to view only
        private void SetAssemblyModeView()
        {
            try
            {
                // Read-only assembly section: name and structure disabled, row 1 of gridAssembly
                // at zero height, and the continue button hidden.
                expAssembly.IsEnabled = true;
                expAssembly.IsExpanded = true;
                expAssembly.Visibility = Visibility.Visible;
                tbAssemblyName.IsEnabled = false;
                gridAssembly.RowDefinitions[1].Height = new GridLength(0);
                cbStructure.IsEnabled = false;
                buttonAssembly.Visibility = Visibility.Collapsed;
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - SetAssemblyModeEdit: " + ex.Message);
            }
        }

        /// <summary>
        /// Same section opened for editing; row 1 of gridAssembly stays at zero height as in the
        /// view layout.
        /// </summary>
        private void SetAssemblyModeEdit()
        {
            try
            {
                expAssembly.IsEnabled = true;
                expAssembly.IsExpanded = true;
                expAssembly.Visibility = Visibility.Visible;
                tbAssemblyName.IsEnabled = true;
                gridAssembly.RowDefinitions[1].Height = new GridLength(0);
                cbStructure.IsEnabled = true;
                buttonAssembly.Visibility = Visibility.Visible;
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - SetAssemblyModeEdit: " + ex.Message);
            }
        }
        /// <summary>
        /// Shows the panel section read-only: every panel input is disabled, mirror, set-all-states
        /// and both panel buttons are hidden, row 1 of gridPanel gets zero height, and the location
        /// button is disabled. SetPanelModeEdit reverses each of these.
        /// </summary>
        private void SetPanelModeView(bool expanded)
        {
            try
            {
                expPanel.IsEnabled = true;
                expPanel.IsExpanded = expanded;
                expPanel.Visibility = Visibility.Visible;
                btnMirror.Visibility = Visibility.Collapsed;
                gridPanel.RowDefinitions[1].Height = new GridLength(0);
                cbApp.IsEnabled = false;
                cbClass.IsEnabled = false;
                cbName.IsEnabled = false;
                cbSize.IsEnabled = false;
                cbPanelState.IsEnabled = false;
                btnStateAll.Visibility = Visibility.Collapsed;
                tbField1.IsEnabled = false;
                tbField2.IsEnabled = false;
                tbField3.IsEnabled = false;
                tbField4.IsEnabled = false;
                tbField5.IsEnabled = false;
                tbField6.IsEnabled = false;
                buttonAddPanel.Visibility = Visibility.Collapsed;
                buttonPanel.Visibility = Visibility.Collapsed;
                buttonLocation.IsEnabled = false;
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - SetPanelModeView: " + ex.Message);
            }
        }

        private void SetPanelModeEdit(bool expanded)
        {
            try
            {
                expPanel.IsEnabled = true;
                expPanel.IsExpanded = expanded;
                expPanel.Visibility = Visibility.Visible;
                btnMirror.Visibility = Visibility.Visible;
                gridPanel.RowDefinitions[1].Height = new GridLength(1, GridUnitType.Star);
                cbApp.IsEnabled = true;
                cbClass.IsEnabled = true;
                cbName.IsEnabled = true;
                cbSize.IsEnabled = true;
                cbPanelState.IsEnabled = true;
                btnStateAll.Visibility = Visibility.Visible;
                tbField1.IsEnabled = true;
                tbField2.IsEnabled = true;
                tbField3.IsEnabled = true;
                tbField4.IsEnabled = true;
                tbField5.IsEnabled = true;
                tbField6.IsEnabled = true;
                buttonAddPanel.Visibility = Visibility.Visible;
                buttonPanel.Visibility = Visibility.Visible;
                buttonLocation.IsEnabled = true;
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - SetPanelModeEdit: " + ex.Message);
            }
        }

        /// <summary>
        /// Post section read-only, with the pay items section expanded the same way; row 0 of
        /// gridPost collapses to zero height and the continue button is hidden. SetPostModeEdit
        /// reverses each of these.
        /// </summary>
        private void SetPostModeView(bool expanded)
        {
            try
            {
                expPost.IsEnabled = true;
                expPost.IsExpanded = expanded;
                expPost.Visibility = Visibility.Visible;
                expPostPayItems.IsEnabled = true;
                expPostPayItems.IsExpanded = expanded;
                expPostPayItems.Visibility = Visibility.Visible;
                gridPost.RowDefinitions[0].Height = new GridLength(0);
                cbInstallation.IsEnabled = false;
                cbMounting.IsEnabled = false;
                cbPostState.IsEnabled = false;
                cbSignType.IsEnabled = false;
                cbOption.IsEnabled = false;
                cbPostCellName.IsEnabled = false;
                buttonPost.Visibility = Visibility.Collapsed;
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - SetPostModeView: " + ex.Message);
            }
        }

        private void SetPostModeEdit(bool expanded)
        {
            try
            {
                expPost.IsEnabled = true;
                expPost.IsExpanded = expanded;
                expPost.Visibility = Visibility.Visible;
                expPostPayItems.IsEnabled = true;
                expPostPayItems.IsExpanded = expanded;
                expPostPayItems.Visibility = Visibility.Visible;
                gridPost.RowDefinitions[0].Height = new GridLength(1, GridUnitType.Star);
                cbInstallation.IsEnabled = true;
                cbMounting.IsEnabled = true;
                cbPostState.IsEnabled = true;
                cbSignType.IsEnabled = true;
                cbOption.IsEnabled = true;
                cbPostCellName.IsEnabled = true;
                buttonPost.Visibility = Visibility.Visible;
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - SetPostModeEdit: " + ex.Message);
            }
        }

        // state of xaml panel upon home screen
        private void SetModeView()
        {
            // With no assembly loaded only the picker, New and Open show; with one loaded the
            // sections appear read-only along with Save, Copy and Edit. The pay items section is
            // disabled in both cases.
            try
            {
                if (string.IsNullOrWhiteSpace(PeltelinSigns.CurAssembly.Name))
                {
                    tbAssemblies.Visibility = Visibility.Visible;
                    cbAssemblies.Visibility = Visibility.Visible;
                    buttonNew.Visibility = Visibility.Visible;
                    buttonOpen.Visibility = Visibility.Visible;
                    buttonSave.Visibility = Visibility.Collapsed;
                    buttonCopy.Visibility = Visibility.Collapsed;
                    buttonEdit.Visibility = Visibility.Collapsed;
                    buttonCancel.Visibility = Visibility.Collapsed;
                    expAssembly.Visibility = Visibility.Collapsed;
                    expPanel.Visibility = Visibility.Collapsed;
                    expPost.Visibility = Visibility.Collapsed;
                    expPostPayItems.Visibility = Visibility.Collapsed;
                    expPlacement.Visibility = Visibility.Collapsed;
                }
                else
                {
                    tbAssemblies.Visibility = Visibility.Visible;
                    cbAssemblies.Visibility = Visibility.Visible;
                    buttonNew.Visibility = Visibility.Visible;
                    buttonOpen.Visibility = Visibility.Visible;
                    buttonSave.Visibility = Visibility.Visible;
                    buttonCopy.Visibility = Visibility.Visible;
                    buttonEdit.Visibility = Visibility.Visible;
                    buttonCancel.Visibility = Visibility.Collapsed;
                    SetAssemblyModeView();
                    SetPanelModeView(true);
                    SetPostModeView(true);
                    expPlacement.Visibility = Visibility.Collapsed;
                }
                expPostPayItems.IsEnabled = false;
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - SetModeView: " + ex.Message);
            }
        }

        /// <summary>
        /// Create layout: the picker and file buttons are hidden behind Cancel, only the assembly
        /// section is open, and the other sections wait for buttonAssembly_Click.
        /// </summary>
        private void SetModeCreate()
        {
            try
            {
                tbAssemblies.Visibility = Visibility.Collapsed;
                cbAssemblies.Visibility = Visibility.Collapsed;
                buttonNew.Visibility = Visibility.Collapsed;
                buttonOpen.Visibility = Visibility.Collapsed;
                buttonSave.Visibility = Visibility.Collapsed;
                buttonCopy.Visibility = Visibility.Collapsed;
                buttonEdit.Visibility = Visibility.Collapsed;
                buttonCancel.Visibility = Visibility.Visible;
                expAssembly.IsEnabled = true;
                expAssembly.IsExpanded = true;
                expAssembly.Visibility = Visibility.Visible;
                tbAssemblyName.IsEnabled = true;
                cbJustification.IsEnabled = true;
                gridAssembly.RowDefinitions[1].Height = new GridLength(1, GridUnitType.Star);
                cbStructure.IsEnabled = true;
                buttonAssembly.Visibility = Visibility.Visible;

                expPanel.Visibility = Visibility.Collapsed;
                expPost.Visibility = Visibility.Collapsed;
                expPlacement.Visibility = Visibility.Collapsed;

                expPostPayItems.IsEnabled = true;
                expPostPayItems.IsExpanded = true;
                expPostPayItems.Visibility = Visibility.Collapsed;

                // cbAssemblies_SelectionChanged returns at once outside View mode, so clearing the
                // picker here does not replace the new assembly.
                cbAssemblies.SelectedItem = null;

                // refresh previews
                RefreshPreviews();
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - SetModeCreate: " + ex.Message);
            }
        }

        /// <summary>
        /// Edit layout: every section editable, placement open with the sign button and, for
        /// panel-and-post, the post button, plus Finish.
        /// </summary>
        private void SetModeEdit()
        {
            try
            {
                tbAssemblies.Visibility = Visibility.Collapsed;
                cbAssemblies.Visibility = Visibility.Collapsed;
                buttonNew.Visibility = Visibility.Collapsed;
                buttonOpen.Visibility = Visibility.Collapsed;
                buttonSave.Visibility = Visibility.Collapsed;
                buttonCopy.Visibility = Visibility.Collapsed;
                buttonEdit.Visibility = Visibility.Collapsed;
                buttonAssembly.Visibility = Visibility.Collapsed;
                buttonCancel.Visibility = Visibility.Visible;
                expAssembly.IsEnabled = true;
                expAssembly.IsExpanded = true;
                expAssembly.Visibility = Visibility.Visible;
                tbAssemblyName.IsEnabled = true;
                gridAssembly.RowDefinitions[1].Height = new GridLength(1, GridUnitType.Star);
                cbStructure.IsEnabled = true;
                buttonAssembly.Visibility = Visibility.Visible;
                SetPanelModeEdit(true);
                SetPostModeEdit(true);
                expPlacement.IsEnabled = true;
                expPlacement.IsExpanded = true;
                expPlacement.Visibility = Visibility.Visible;
                expPostPayItems.IsEnabled = false;
                expPostPayItems.IsExpanded = false;
                expPostPayItems.Visibility = Visibility.Collapsed;

                buttonSignPlacement.Visibility = Visibility.Visible;
                if (PeltelinSigns.CurAssembly.IsPanelAndPost)
                    buttonPostPlacement.Visibility = Visibility.Visible;
                else
                    buttonPostPlacement.Visibility = Visibility.Collapsed;
                btnFinish.Visibility = Visibility.Visible;
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - SetModeEdit: " + ex.Message);
            }
        }

        // This is super important - if the user selects an assembly from the cbb in the active peltelin signs tab
        private void cbAssemblies_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            try
            {
                // Loads the assembly chosen in the picker, but only in View mode; in other modes
                // the transaction is committed and nothing changes. A cleared selection resets to
                // empty objects. Otherwise the assembly is zoomed to and highlighted, its post
                // values are matched against the definitions, and the post combos are set by
                // substring through SetComboBoxText.
                using (Transaction tr = Active.Database.TransactionManager.StartTransaction())
                {
                    if (PeltelinSigns.Mode != "View")
                    {
                        tr.Commit();
                        return;
                    }

                    // The full definition list is reloaded first, so the post of an assembly of
                    // any size can be matched; it is narrowed to the assembly's area and width
                    // only after the combos are set.
                    postDefFilter.Clear();
                    postDefFilter = fsp.GetPostDefs();

                    if (cbAssemblies.SelectedItem == null)
                    {
                        PeltelinSigns.CurAssembly = new APP3.SignAssembly();
                        PeltelinSigns.CurPanel = new APP3.SignPanel();
                    }
                    else
                    {
                        PeltelinSigns.CurAssembly = (APP3.SignAssembly)cbAssemblies.SelectedItem;

                        if (PeltelinSigns.CurAssembly.Panels.Count != 0)
                            PeltelinSigns.CurPanel = PeltelinSigns.CurAssembly.Panels[0];
                        else PeltelinSigns.CurPanel = new APP3.SignPanel();

                        // find cad object, zoom and highlight
                        ZoomAndHighlight.ZoomAndHighlightAssembly(PeltelinSigns.CurAssembly.Name);
                    }

                    // Post values are copied out before any combo changes, since the defaults
                    // below may replace them.
                    string cbInstallationText = PeltelinSigns.CurAssembly.Post.Installation;
                    string cbMountingText = PeltelinSigns.CurAssembly.Post.Mounting;
                    string cbPostStateText = PeltelinSigns.CurAssembly.Post.State;
                    string cbSignTypeText = PeltelinSigns.CurAssembly.Post.SignType;
                    string cbOptionText = PeltelinSigns.CurAssembly.Post.Option;
                    string cbPostCellNameText = PeltelinSigns.CurAssembly.Post.BlockName;
                    string payname = PeltelinSigns.CurAssembly.Post.PayName;
                    string payitem = PeltelinSigns.CurAssembly.Post.PayItem;

                    // The defaults are used when the opened assembly's post matches no post
                    // definition; they need a panel, whose state picks them.
                    usingDefaultPostSettings = PeltelinSigns.CurAssembly.Panels.Count > 0 && !postDefFilter.Any(a => string.Equals(a.Installation, cbInstallationText, StringComparison.OrdinalIgnoreCase) && string.Equals(a.Mounting, cbMountingText, StringComparison.OrdinalIgnoreCase) && string.Equals(a.SignType, cbSignTypeText, StringComparison.OrdinalIgnoreCase) && string.Equals(a.Option, cbOptionText, StringComparison.OrdinalIgnoreCase));
                    if (usingDefaultPostSettings)
                    {
                        
                        // fill first panel state data with default post xml data
                        // fill sign type from xml
                        APP3.PeltelinSignsXmlPosts peltelinSigns = new APP3.PeltelinSignsXmlPosts();
                        IEnumerable<APP3.PostDefaults> postDefaults = peltelinSigns.GetPostDefaults;
                        // Each default is looked up again with the same test, the first default
                        // whose state contains the first panel's state ignoring case; installation
                        // keeps the assembly's own value.
                        cbMountingText = postDefaults.FirstOrDefault(x => x.state.ToLower()
                            .Contains(PeltelinSigns.CurAssembly.Panels[0].State.ToLower())).mounting;
                        cbPostStateText = postDefaults.FirstOrDefault(x => x.state.ToLower()
                            .Contains(PeltelinSigns.CurAssembly.Panels[0].State.ToLower())).state;
                        cbSignTypeText = postDefaults.FirstOrDefault(x => x.state.ToLower()
                            .Contains(PeltelinSigns.CurAssembly.Panels[0].State.ToLower())).signtype;
                        cbOptionText = postDefaults.FirstOrDefault(x => x.state.ToLower()
                            .Contains(PeltelinSigns.CurAssembly.Panels[0].State.ToLower())).option;
                        cbPostCellNameText = PeltelinSigns.CurAssembly.Post.BlockName;
                        payname = postDefaults.FirstOrDefault(x => x.state.ToLower()
                            .Contains(PeltelinSigns.CurAssembly.Panels[0].State.ToLower())).payitemname;
                        payitem = postDefaults.FirstOrDefault(x => x.state.ToLower()
                            .Contains(PeltelinSigns.CurAssembly.Panels[0].State.ToLower())).payitemdesc;


                        // Each value is added to its combo when missing so SetComboBoxText can
                        // find it; for post state an existing lower- or upper-case form counts as
                        // present.
                        if (!cbInstallation.Items.Contains(cbInstallationText)) { cbInstallation.Items.Add(cbInstallationText); }
                        if (!cbMounting.Items.Contains(cbMountingText)) { cbMounting.Items.Add(cbMountingText); }
                        if (!cbPostState.Items.Contains(cbPostStateText.ToLower()) && !cbPostState.Items.Contains(cbPostStateText.ToUpper()))
                            cbPostState.Items.Add(cbPostStateText);
                        if (!cbSignType.Items.Contains(cbSignTypeText)) { cbSignType.Items.Add(cbSignTypeText); }
                        if (!cbOption.Items.Contains(cbOptionText)) { cbOption.Items.Add(cbOptionText); }
                        if (!cbPostCellName.Items.Contains(cbPostCellNameText)) { cbPostCellName.Items.Add(cbPostCellNameText); }

                        PeltelinSigns.CurAssembly.Post.SignType = cbSignTypeText;
                        PeltelinSigns.CurAssembly.Post.PayName = payname;
                        PeltelinSigns.CurAssembly.Post.PayItem = payitem;
                    }
                    else
                    {

                        // fill combo boxes with data in xml - incase the json settings or post section fell off
                        cbInstallation.Items.Clear();
                        // Without defaults the installation list is rebuilt from all definitions,
                        // while the other combos keep their items.
                        List<string> items = postDefFilter.Select(a => a.Installation).Distinct().ToList();
                        foreach (string item in items)
                        {
                            cbInstallation.Items.Add(item);
                        }
                    }

                    // Each combo shows the first item containing the saved value, ignoring case,
                    // or empty text when none does.
                    cbInstallation.Text = SetComboBoxText(cbInstallation, cbInstallationText);
                    cbMounting.Text = SetComboBoxText(cbMounting, cbMountingText);
                    cbPostState.Text = SetComboBoxText(cbPostState, cbPostStateText);
                    cbSignType.Text = SetComboBoxText(cbSignType, cbSignTypeText);
                    cbOption.Text = SetComboBoxText(cbOption, cbOptionText);
                    cbPostCellName.Text = SetComboBoxText(cbPostCellName, cbPostCellNameText);

                    postDefFilter = xmlPostDefs.Where(a => InRange(PeltelinSigns.CurAssembly.Area, a.AreaMin, a.AreaMax, a.AreaMinType, a.AreaMaxType) &&
                        InRange(PeltelinSigns.CurAssembly.Width, a.WidthMin, a.WidthMax, a.WidthMinType, a.WidthMaxType)).ToList();

                    // SetMode("View") redraws the view layout even when Mode is already View, and
                    // clearHighlight false keeps the chosen assembly highlighted when the dropdown
                    // closes.
                    SetMode("View");
                    RefreshPreviews();
                    clearHighlight = false;
                    tbStep.Text = string.Empty;
                    tr.Commit();
                }
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - cbAssemblies_SelectionChanged: " + ex.Message);
            }
        }

        /// <summary>
        /// This function allows the combo boxes to be set via xml settings (Peltelin.Signs.xml) that 
        /// specialized shops can change depending on frequency of signs or other balancing reasons. 
        /// For example, with this is change, fixed/flat on ground reduced cell name to "SPBDO" whereas 
        /// before it was the much more long name "SPBFOGDO".
        /// prevents like example above
        /// </summary>
        /// <param name="cb"></param>
        /// <param name="currentValue"></param>
        /// <returns></returns>
        private string SetComboBoxText(ComboBox cb, string currentValue)
        {
            // Items are tested in list order, so with items "ABC" and "XABCD" a value "bcd"
            // returns "XABCD" and a value "ab" returns "ABC". A null value throws once there is an
            // item to test.
            foreach (var val in cb.Items)
            {
                // Finds where the current value contains, not equals, so a more in RAM shorter name can hold onto 
                // its old bigger name if the value is different in xml. 
                if (val.ToString().ToLower().Contains(currentValue.ToLower()))
                {
                    return val.ToString();
                }
            }

            return "";
        }

        /// <summary>
        /// Selects an assembly by exact name from outside this control, or clears the selection
        /// when the name is unknown. ZoomAndHighlight is switched off around the change and back on
        /// afterwards.
        /// </summary>
        public void SelectAssembly(string assemblyName)
        {
            try
            {
                ZoomAndHighlight.Enabled = false;
                if (PeltelinSigns.Assemblies.Any(a => a.Name == assemblyName))
                    cbAssemblies.SelectedItem = PeltelinSigns.Assemblies.First(a => a.Name == assemblyName);
                else cbAssemblies.SelectedItem = null;
                ZoomAndHighlight.Enabled = true;
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - SelectAssembly: " + ex.Message);
            }
        }

        /// <summary>
        /// Finish and Cancel both run ConfirmAssembly and then reset every location button.
        /// </summary>
        private void btnFinish_Click(object sender, RoutedEventArgs e)
        {
            ConfirmAssembly();
            ClearAllPositions();
        }

        /// <summary>
        /// Ends a create or edit session: the assembly is imported into the drawing by name, the
        /// list is sorted and re-read from the drawing, and the same assembly is selected again in
        /// View mode with the sections shown read-only.
        /// </summary>
        private void ConfirmAssembly()
        {
            try
            {
                using (Transaction tr = Active.Database.TransactionManager.StartTransaction())
                {
                    // Set default view to home screen with empty settings
                    tbStep.Text = string.Empty;

                    // The name is kept before CurAssembly is replaced, and Mode must be "View"
                    // before the picker is set below, since cbAssemblies_SelectionChanged ignores
                    // changes in other modes.
                    string CurAssemblyName = PeltelinSigns.CurAssembly.Name;
                    PeltelinSigns.CurAssembly = new APP3.SignAssembly();
                    PeltelinSigns.CurPanel = new APP3.SignPanel();
                    PeltelinSigns.Mode = "View";

                    // Save to drawing
                    PeltelinSigns.ImportAssembly(CurAssemblyName);
                    PeltelinSigns.SortAssemblies();

                    ZoomAndHighlight.Enabled = false;
                    PeltelinSigns.ImportFromDrawing();
                    Active.InfoMessage("After importing from drawing : " + PeltelinSigns.CurAssembly.Post.BlockName);

                    // The picker is cleared first, so the assembly is loaded again through
                    // cbAssemblies_SelectionChanged even if it was already selected.
                    cbAssemblies.SelectedItem = null;
                    if (PeltelinSigns.Assemblies.Any(a => a.Name == CurAssemblyName))
                    {
                        APP3.SignAssembly assembly = PeltelinSigns.Assemblies.First(a => a.Name == CurAssemblyName);
                        cbAssemblies.SelectedItem = assembly;
                    }
                    Active.InfoMessage("Automatically selected assembly we just added: " + PeltelinSigns.CurAssembly.Post.BlockName);
                    ZoomAndHighlight.Enabled = true;

                    // Then update preview data
                    RefreshPreviews();

                    SignsApp.peltelinSigns.SetTabView(true);

                    SetPanelModeView(true);
                    SetPostModeView(true);
                    expAssembly.IsEnabled = true;
                    expAssembly.IsExpanded = true;
                    expAssembly.Visibility = Visibility.Visible;
                    expPanel.IsEnabled = true;
                    expPanel.IsExpanded = true;
                    expPanel.Visibility = Visibility.Visible;
                    expPost.IsEnabled = true;
                    expPost.IsExpanded = true;
                    expPost.Visibility = Visibility.Visible;
                    expPostPayItems.IsEnabled = true;
                    expPostPayItems.IsExpanded = true;
                    expPostPayItems.Visibility = Visibility.Collapsed;

                    tr.Commit();
                }
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - SelectAssembly: " + ex.Message);
            }
        }

        /// <summary>
        /// Opens a saved assembly file as a new assembly under an unused name, narrows the post
        /// definitions to its size, fills the post and assembly fields from it, and switches to
        /// Create mode with every section editable and placement open.
        /// </summary>
        private void buttonOpen_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                tbStep.Text = string.Empty;
                string filePath = string.Empty;
                bool copyFiles = false;

                // open Assembly file - from new file dialog
                PeltelinSigns.ShowOpenAssembly(ref filePath, ref copyFiles);

                if (string.IsNullOrWhiteSpace(filePath)) return;

                // open the assembly file
                APP3.SignAssembly openAssembly = APP3.SignAssembly.XMLOpen(filePath, copyFiles);

                if (openAssembly == null) return;

                // update the assembly name to unused name
                openAssembly.Name += "-";
                openAssembly.Name = PeltelinSigns.GetNextAssemblyName(openAssembly.Name);
                openAssembly.CreatedTime = DateTime.Now;

                // change the current assembly
                PeltelinSigns.SetCurAssembly(openAssembly);

                // set the current panel
                if (PeltelinSigns.CurAssembly.Panels.Count != 0)
                    PeltelinSigns.CurPanel = PeltelinSigns.CurAssembly.Panels[0];
                else PeltelinSigns.CurPanel = new APP3.SignPanel();

                postDefFilter = xmlPostDefs.Where(a => InRange(PeltelinSigns.CurAssembly.Area, a.AreaMin, a.AreaMax, a.AreaMinType, a.AreaMaxType) &&
                        InRange(PeltelinSigns.CurAssembly.Width, a.WidthMin, a.WidthMax, a.WidthMinType, a.WidthMaxType)).ToList();

                // update ui
                using (this.Dispatcher.DisableProcessing())
                {
                    string name = PeltelinSigns.CurAssembly.Name;
                    string structure = PeltelinSigns.CurAssembly.Structure;

                    string Installation = PeltelinSigns.CurAssembly.Post.Installation;
                    string Mounting = PeltelinSigns.CurAssembly.Post.Mounting;
                    string State = PeltelinSigns.CurAssembly.Post.State;
                    string SignType = PeltelinSigns.CurAssembly.Post.SignType;
                    string Option = PeltelinSigns.CurAssembly.Post.Option;
                    string BlockName = PeltelinSigns.CurAssembly.Post.BlockName;

                    cbInstallation.Items.Clear();
                    List<string> items = postDefFilter.Select(a => a.Installation).Distinct().ToList();
                    foreach (string item in items)
                    {
                        cbInstallation.Items.Add(item);
                    }

                    AddAndSetToComboBox(Installation, cbInstallation);
                    AddAndSetToComboBox(Mounting, cbMounting);
                    AddAndSetToComboBox(SignType, cbSignType);
                    AddAndSetToComboBox(Option, cbOption);
                    AddAndSetToComboBox(BlockName, cbPostCellName);

                    // Structure items are ComboBoxItems, so their Content is compared; a structure
                    // not in the list leaves the combo as it was.
                    if (cbStructure.Items.Cast<ComboBoxItem>().Any(cbi => cbi.Content.Equals(structure)))
                    {
                        cbStructure.Text = structure;
                    }

                    tbAssemblyName.Text = name;
                }

                // set to create mode
                PeltelinSigns.Mode = "Create";

                // expand edit sections
                SetPanelModeEdit(true);
                SetPostModeEdit(true);
                expAssembly.IsEnabled = true;
                expAssembly.IsExpanded = true;
                expAssembly.Visibility = Visibility.Visible;
                expPanel.IsEnabled = true;
                expPanel.IsExpanded = true;
                expPanel.Visibility = Visibility.Visible;
                expPost.IsEnabled = true;
                expPost.IsExpanded = true;
                expPost.Visibility = Visibility.Visible;
                expPostPayItems.IsEnabled = true;
                expPostPayItems.IsExpanded = true;
                expPostPayItems.Visibility = Visibility.Collapsed;
                expPlacement.IsEnabled = true;
                expPlacement.IsExpanded = true;
                expPlacement.Visibility = Visibility.Visible;
                buttonSignPlacement.Visibility = Visibility.Visible;
                if (PeltelinSigns.CurAssembly.IsPanelAndPost)
                    buttonPostPlacement.Visibility = Visibility.Visible;
                else
                    buttonPostPlacement.Visibility = Visibility.Collapsed;
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - buttonOpen_Click: " + ex.Message);
            }
        }

        /// <summary>
        /// Writes the current assembly to a file through SignAssembly.XMLSave.
        /// </summary>
        private void buttonSave_Click(object sender, RoutedEventArgs e)
        {
            APP3.SignAssembly.XMLSave(PeltelinSigns.CurAssembly);
        }

        /// <summary>
        /// Copies the current assembly under the next free name, makes it current in Create mode
        /// with every section editable, and resolves the post again through
        /// cbOptions_SelectionChanged, which in Create mode also takes the block name from the
        /// matching definition.
        /// </summary>
        private void buttonCopy_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // update assembly name, duplicate name will be used
                APP3.SignAssembly newAssembly = PeltelinSigns.CurAssembly.Copy();
                newAssembly.Name = PeltelinSigns.GetNextAssemblyName(newAssembly.Name);
                newAssembly.DisplayName = newAssembly.Name;

                // copy existing assembly
                PeltelinSigns.CurAssembly = newAssembly;

                if (PeltelinSigns.CurAssembly.Panels.Count != 0)
                    PeltelinSigns.CurPanel = PeltelinSigns.CurAssembly.Panels[0];
                else PeltelinSigns.CurPanel = new APP3.SignPanel();

                // set to create mode
                PeltelinSigns.Mode = "Create";

                // expand edit sections
                SetAssemblyModeEdit();
                SetPanelModeEdit(true);
                SetPostModeEdit(true);
                expPlacement.IsEnabled = true;
                expPlacement.IsExpanded = true;
                expPlacement.Visibility = Visibility.Visible;
                buttonSignPlacement.Visibility = Visibility.Visible;
                if (PeltelinSigns.CurAssembly.IsPanelAndPost)
                    buttonPostPlacement.Visibility = Visibility.Visible;
                else
                    buttonPostPlacement.Visibility = Visibility.Collapsed;

                // update combo boxes
                cbOptions_SelectionChanged();
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - buttonCopy_Click: " + ex.Message);
            }
        }

        /// <summary>
        /// After a confirmation dialog, sets the state of every panel in the assembly to the panel
        /// state combo's text; a blank state does nothing.
        /// </summary>
        private void btnStateAll_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                if (string.IsNullOrWhiteSpace(cbPanelState.Text))
                {
                    return;
                }

                if (MessageBox.Show($"Set all states to \"{cbPanelState.Text}\" ?", "Set States", MessageBoxButton.OKCancel) != MessageBoxResult.OK)
                {
                    return;
                }

                foreach (APP3.SignPanel panel in PeltelinSigns.CurAssembly.Panels)
                {
                    panel.State = cbPanelState.Text;
                }
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - btnStateAll_Click: " + ex.Message);
            }
        }

        /// <summary>
        /// Only sets Mode; the edit layout follows from the Mode change.
        /// </summary>
        private void buttonEdit_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                PeltelinSigns.Mode = "Edit";
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - buttonEdit_Click: " + ex.Message);
            }
        }

        /// <summary>
        /// Focus goes to the filter box both as the logical focus of this scope and as keyboard
        /// focus, so typing filters at once.
        /// </summary>
        private void popupPanelSearch_Opened(object sender, EventArgs e)
        {
            try
            {
                FocusManager.SetFocusedElement(this, tbPanelFilter);
                Keyboard.Focus(tbPanelFilter);
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - popupPanelSearch_Opened: " + ex.Message);
            }
        }

        private void popupPostSearch_Opened(object sender, EventArgs e)
        {
            try
            {
                FocusManager.SetFocusedElement(this, tbPostFilter);
                Keyboard.Focus(tbPostFilter);
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - popupPostSearch_Opened: " + ex.Message);
            }
        }

        /// <summary>
        /// Colours and enables the location buttons. Relocating: the source is yellow and disabled,
        /// occupied ones green. View: the current panel's button yellow, other occupied ones green,
        /// empty ones disabled. Create or Edit: the same colours with every button enabled.
        /// </summary>
        private void SetLocationButtons()
        {
            try
            {
                using (this.Dispatcher.DisableProcessing())
                {
                    if (panelMode == "Relocate")
                    {
                        foreach (Button btn in btnLocations)
                        {
                            if (relocateLocation == btn.Content.ToString())
                            {
                                btn.IsEnabled = false;
                                btn.BorderBrush = Brushes.Yellow;
                            }
                            else if (PeltelinSigns.CurAssembly.Panels.Any(a => a.Location == btn.Content.ToString()))
                            {
                                btn.IsEnabled = true;
                                btn.BorderBrush = Brushes.Green;
                            }
                            else
                            {
                                btn.IsEnabled = true;
                                btn.ClearValue(Button.BorderBrushProperty);
                            }
                        }
                    }
                    else if (PeltelinSigns.Mode == "View")
                    {
                        foreach (Button btn in btnLocations)
                        {
                            if (PeltelinSigns.CurPanel.Location == btn.Content.ToString())
                            {
                                btn.IsEnabled = true;
                                btn.BorderBrush = Brushes.Yellow;
                            }
                            else if (PeltelinSigns.CurAssembly.Panels.Any(a => a.Location == btn.Content.ToString()))
                            {
                                btn.IsEnabled = true;
                                btn.BorderBrush = Brushes.Green;
                            }
                            else
                            {
                                btn.IsEnabled = false;
                                btn.ClearValue(Button.BorderBrushProperty);
                            }
                        }
                    }
                    else if (PeltelinSigns.Mode == "Create" || PeltelinSigns.Mode == "Edit")
                    {
                        foreach (Button btn in btnLocations)
                        {
                            if (PeltelinSigns.CurPanel.Location == btn.Content.ToString())
                            {
                                btn.BorderBrush = Brushes.Yellow;
                            }
                            else if (PeltelinSigns.CurAssembly.Panels.Any(a => a.Location == btn.Content.ToString()))
                            {
                                btn.BorderBrush = Brushes.Green;
                            }
                            else
                            {
                                btn.ClearValue(Button.BorderBrushProperty);
                            }
                            btn.IsEnabled = true;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - SetLocationButtons: " + ex.Message);
            }
        }

        /// <summary>
        /// Cancel also goes through ConfirmAssembly, so the assembly is imported by name as on
        /// Finish, and then the drawing highlights are cleared.
        /// </summary>
        private void buttonCancel_Click(object sender, RoutedEventArgs e)
        {
            ConfirmAssembly();
            ClearAllPositions();
            ZoomAndHighlight.ClearHighlights();
        }

        private void ClearAllPositions()
        {
            foreach (Button btn in btnLocations)
            {
                btn.ClearValue(Button.BorderBrushProperty);
                btn.IsEnabled = true;
            }
        }

        private void cbJustification_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            RefreshPreviewAssembly();
        }

        /// <summary>
        /// Suppresses the location context menu in View mode, during a relocate, and on an empty
        /// location; setting Handled stops the menu from opening.
        /// </summary>
        private void btn_ContextMenuOpening(object sender, ContextMenuEventArgs e)
        {
            try
            {
                if (PeltelinSigns.Mode == "View" || panelMode == "Relocate")
                {
                    e.Handled = true;
                    return;
                }

                Button btn = (Button)e.Source;
                string location = btn.Content.ToString();

                if (!PeltelinSigns.CurAssembly.Panels.Any(a => a.Location == location))
                {
                    e.Handled = true;
                    return;
                }
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - btn_ContextMenuOpening: " + ex.Message);
            }
        }

        /// <summary>
        /// Switches the layout to match Mode; any value other than "View" or "Create" gets the edit
        /// layout.
        /// </summary>
        private void tbMode_TextChanged(object sender, TextChangedEventArgs e)
        {
            if (PeltelinSigns.Mode == "View")
                SetModeView();
            else if (PeltelinSigns.Mode == "Create")
                SetModeCreate();
            else SetModeEdit();
        }

        /// <summary>
        /// Clears step text and applies a mode. Assigning a different Mode leaves the layout to
        /// tbMode_TextChanged; an unchanged Mode raises no change, so the layout method is called
        /// directly.
        /// </summary>
        public void SetMode(string mode)
        {
            lastStep = string.Empty;
            tbStep.Text = string.Empty;

            // set text to trigger autocad object state
            if (PeltelinSigns.Mode != mode)
                PeltelinSigns.Mode = mode;
            else
            // call method to set form view because the mode didn't change
            {
                if (PeltelinSigns.Mode == "View")
                    SetModeView();
                else if (PeltelinSigns.Mode == "Create")
                    SetModeCreate();
                else SetModeEdit();
            }
        }

        /// <summary>
        /// Hovering an item in the assemblies dropdown highlights that assembly in the drawing,
        /// once per item until another one is hovered.
        /// </summary>
        private void cbAssemblies_MouseMove(object sender, MouseEventArgs e)
        {
            try
            {
                ComboBoxItem comboBoxItem = (ComboBoxItem)sender;
                APP3.SignAssembly sa = (APP3.SignAssembly)comboBoxItem.Content;

                if (sa.Name == highlightedAssembly)
                    return;

                ZoomAndHighlight.ProcessHighlight(sa.Name);
                highlightedAssembly = sa.Name;
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - cbAssemblies_MouseMove: " + ex.Message);
            }
        }

        /// <summary>
        /// Closing the dropdown clears the hover highlights unless a selection just set
        /// clearHighlight false, then rearms the flag.
        /// </summary>
        private void cbAssemblies_DropDownClosed(object sender, EventArgs e)
        {
            highlightedAssembly = string.Empty;
            if (clearHighlight)
            {
                ZoomAndHighlight.ClearHighlights();
            }
            clearHighlight = true;
        }

        /// <summary>
        /// Rejects typed text holding any character other than a digit, '-' or '.' by marking the
        /// event handled.
        /// </summary>
        private void tbAngle_PreviewTextInput(object sender, TextCompositionEventArgs e)
        {
            try
            {
                double value = 0.0;
                String text = e.Text;
                String onlyNumbers = new String((from c in text
                                                 where Char.IsDigit(c) || c == '-' || c == '.'
                                                 select c).ToArray());

                if (text != onlyNumbers)
                {
                    e.Handled = true;
                    return;
                }

                if (value <= -360 || value >= 360)
                {
                    e.Handled = true;
                }
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - cbAssemblies_MouseMove: " + ex.Message);
                e.Handled = true;
            }
        }

        /// <summary>
        /// On leaving the name box, a non-blank name is replaced by what GetNextAssemblyName
        /// returns for it.
        /// </summary>
        private void tbAssemblyName_LostFocus(object sender, RoutedEventArgs e)
        {
            try
            {
                string text = tbAssemblyName.Text;
                if (string.IsNullOrWhiteSpace(text)) return;
                tbAssemblyName.Text = PeltelinSigns.GetNextAssemblyName(text);
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - tbAssemblyName_LostFocus: " + ex.Message);
            }
        }

        /// <summary>
        /// Starts a relocate: remembers the source location and the step text, prompts for a
        /// target, and recolours the buttons so the source is yellow and disabled. The next
        /// location click performs the move.
        /// </summary>
        private void miRelocate_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                var menuItem = (MenuItem)sender;
                var contextMenu = (ContextMenu)menuItem.Parent;
                Button btn = (Button)contextMenu.PlacementTarget;

                relocateLocation = btn.Content.ToString();
                lastStep = tbStep.Text;
                tbStep.Text = "Select relocate location.";
                ToolboxCommon.HighlightStep(tbStep, "Foreground.Color", true);
                panelMode = "Relocate";
                SetLocationButtons();
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - miRelocate_Click: " + ex.Message);
            }
        }

        /// <summary>
        /// Restores the step text and leaves relocate mode however the popup was closed.
        /// </summary>
        private void popupLocation_Closed(object sender, EventArgs e)
        {
            tbStep.Text = lastStep;
            panelMode = "Normal";
        }

        /// <summary>
        /// Keeps a "Spec" class in the class list in step with the classes of the chosen app,
        /// inserting it at its alphabetical place or removing it. When it is selected the name list
        /// is refilled from GetPanelNames, without the "[description]" suffix. Removing a selected
        /// Spec or refilling its names clears size and panel state.
        /// </summary>
        public void RefreshPanelDefs()
        {
            try
            {
                List<string> lstSelApp = new List<string>();
                if (cbApp.SelectedItem != null)
                {
                    foreach (string apps in PeltelinSigns.appSettings.GetClasses(cbApp.SelectedItem.ToString()))
                    {
                        lstSelApp.Add(apps);
                    }
                }

                using (this.Dispatcher.DisableProcessing())
                {
                    if (lstSelApp.Contains("Spec") && !cbClass.Items.Contains("Spec"))
                    {
                        // Insert this spec class where it goes in the alphabet
                        int alphaIndex = 0;
                        // Insertion keeps order only when the items are sorted already. Example:
                        // items "Guide" and "Warning": "Guide" compares below "Spec", "Warning"
                        // above, so the insert index is 1.
                        foreach (string className in cbClass.Items)
                        {
                            if (className.CompareTo("Spec") == 1)
                            {
                                break;
                            }

                            alphaIndex++;
                        }

                        cbClass.Items.Insert(alphaIndex, "Spec");
                    }
                    else if (!lstSelApp.Contains("Spec") && cbClass.Items.Contains("Spec"))
                    {
                        if (cbClass.SelectedItem != null && cbClass.SelectedItem.ToString() == "Spec")
                        {
                            cbClass.SelectedItem = null;
                            PeltelinSigns.CurPanel.PanelSize = string.Empty;
                            cbPanelState.SelectedItem = null;
                        }
                        cbClass.Items.Remove("Spec");
                    }

                    if (cbClass.SelectedItem != null && cbClass.SelectedItem.ToString() == "Spec")
                    {
                        cbName.Items.Clear();
                        foreach (string names in PeltelinSigns.appSettings.GetPanelNames(cbApp.SelectedItem.ToString(), cbClass.SelectedItem.ToString()))
                        {
                            cbName.Items.Add(names);
                        }

                        PeltelinSigns.CurPanel.PanelSize = string.Empty;
                        cbPanelState.SelectedItem = null;
                    }
                }
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - RefreshPanelDefs: " + ex.Message);
            }
        }

        /// <summary>
        /// Colours the buttons for the current mode before the popup opens.
        /// </summary>
        private void buttonLocation_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                SetLocationButtons();
                popupLocation.IsOpen = true;
            }
            catch (Exception ex)
            {
                LogUtility.Log("ToolboxAssembly - buttonLocation_Click: " + ex.Message);
            }
        }

        /// <summary>
        /// Stores the chosen cell name as the post's block and redraws the post preview.
        /// </summary>
        private void cbPostCellName_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (!IsInitialized)
                return;
            if (cbPostCellName.SelectedItem == null) return;

            PeltelinSigns.CurAssembly.Post.BlockName = cbPostCellName.SelectedItem.ToString();
            RefreshPreviewPost();
        }

        /// <summary>
        /// Measures an angle from two picked points: Atan2 gives radians counterclockwise from the
        /// X axis, converted to whole degrees by truncation and wrapped into 0 to 359. Example:
        /// from (0,0) to (-1,-1) gives -135, shown as 225. Tag keeps the unwrapped radians.
        /// </summary>
        private void ImageAngleByTwoPoints_MouseDown(object sender, MouseButtonEventArgs e)
        {
            using (Transaction tran = Active.Database.TransactionManager.StartTransaction())
            {
                Point3d p1 = GetPoint(tran,"Select first point");
                Point3d p2 = GetPoint(tran, "Select second point");
                int degrees = (int)(Math.Atan2(p2.Y - p1.Y, p2.X - p1.X) * 180 / Math.PI);

                if (degrees < 0)
                {
                    degrees = 360 + degrees;
                }
                tbAngle.Text = degrees.ToString();
                tbAngle.Tag = Math.Atan2(p2.Y - p1.Y, p2.X - p1.X);

            }
        }

        /// <summary>
        /// Asks the editor for a point and returns its Value.
        /// </summary>
        private Point3d GetPoint(Transaction tran, String message)
        {
            PromptPointOptions ppo = new PromptPointOptions(message);
            return (Point3d)Active.Editor.GetPoint(ppo).Value;
        }

        /// <summary>
        /// Stores the alignment picked in the drawing in selAlignment; a pick that is not an
        /// alignment stores null.
        /// </summary>
        private void ImageAlignment_MouseDown(object sender, MouseButtonEventArgs e)
        {
            Curve curve = null;
            Alignment alignment = null;
            string message = "";
            PomptUserForEntity(ref curve, ref alignment, ref message);

            selAlignment = alignment;
        }

        private void ImageRefresh_MouseDown(object sender, MouseButtonEventArgs e)
        {
            AlignmentUtility.SetAlignmentNames(this);
        }

        /// <summary>
        /// Prompts for one entity and returns it as a curve through the ref parameters, with the
        /// selection's message. A curve whose type name contains ".alignment" is also returned as
        /// an Alignment and chosen in the alignment combo by name. The curve is highlighted before
        /// the transaction commits. Early returns leave the ref values as they came in.
        /// </summary>
        public void PomptUserForEntity(ref Curve curve, ref Alignment selAlignment, ref string entMessage)
        {
            Document doc = Active.Document;

            using (doc.LockDocument())
            {
                using (Transaction tr = Active.Document.TransactionManager.StartTransaction())
                {
                    string entMessage2 = "Select an object";
                    SelectedEntity se = PromptForEntityEndingEventHandler.GetEntity(doc, tr, entMessage2); // Select an object from Model Space

                    // no selected entity
                    if (se == null)
                    {
                        Active.InfoMessage("No entity selected, or selected entity could not be processed.");
                        tr.Dispose();
                        return;
                    }
                    else
                    {
                        entMessage = se.Message;
                    }

                    curve = se.SelectedObject as Curve;
                    if (curve == null)
                    {
                        Active.InfoMessage("Selected entity could not be converted to curve.");
                        tr.Dispose();
                        return;
                    }

                    Active.InfoMessage("Curve Type = " + curve.GetType().ToString());

                    // The test uses the runtime type's full name in lower case, so Civil 3D's
                    // Alignment class, whose full name ends in ".Alignment", matches.
                    if (curve.GetType().ToString().ToLower().Contains(".alignment"))
                    {
                        selAlignment = curve as Alignment;
                        cbAlignment.SelectedItem = selAlignment.Name;
                    }

                    Active.InfoMessage("Selected " + entMessage);
                    curve.Highlight();
                    tr.Commit();
                }
            }
        }

        /// <summary>
        /// Saves the chosen alignment name to the user settings at once.
        /// </summary>
        private void Alignment_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (!IsInitialized) return;
            if (cbAlignment.SelectedItem != null)
            {
                Dralelin.Properties.Settings.Default.userActiveAlignmentName = cbAlignment.SelectedItem.ToString();
                Dralelin.Properties.Settings.Default.Save();
            }
        }

        /// <summary>
        /// Opens the pay item database with "Signing"; on OK the post stores the item's description
        /// as PayItem and its Id as PayName, the same split cbOptions_SelectionChanged uses for
        /// payitemdesc and payitemname.
        /// </summary>
        private void buttonPayItem_Click(object sender, RoutedEventArgs e)
        {
            PayItemDatabaseWindow payItemDatabase = new PayItemDatabaseWindow("Signing");
            payItemDatabase.ShowDialog();
            if (payItemDatabase.DialogResult == true)
            {
                PeltelinSigns.CurAssembly.Post.PayItem = payItemDatabase.SelectedPayItem2.attributes.Description;
                PeltelinSigns.CurAssembly.Post.PayName = payItemDatabase.SelectedPayItem2.attributes.Id;
            }
        }

        // Using this to remove selected pay item from perminant list -
        private void RemovePayItem_Click(object sender, RoutedEventArgs e)
        {
            // SelectedIndex is -1 when no row is selected.
            APP3.PayItemSelectionEvents.RemovePayItem(payItemsListView.SelectedIndex);
        }

        // This appends the saved selected pay item just like the payItemDbWindow did
        private void AppendPayItem_Click(object sender, RoutedEventArgs e)
        {
            APP3.PayItemSelectionEvents.AppendPayItem();
        }
    }
}
