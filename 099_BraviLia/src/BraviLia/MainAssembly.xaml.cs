/*
 * Runs a step-by-step sign assembly editor in a WPF user control. The user sets assembly details,
 * adds panels at grid locations, picks a post through chained combo boxes, then starts placement
 * commands in the CAD session. Nearly every handler reads and replaces shared static state in
 * PeltelinSigns (Mode, CurAssembly, CurPanel, Assemblies), and the Mode string ("View", "Create",
 * "Edit" or null) picks the layout method that shows or hides expanders and buttons. Each post
 * handler refills the next combo box from postDefFilter, which is narrowed by the assembly's area
 * and width. Location buttons record panel occupancy in their border colour, which GetFreePosition
 * and SetLocationButtons read back.
 */
using System;
using System.Collections.Generic;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using System.Windows.Threading;
using Bentley.RalmeNo.GeometryModel.SDK;
using Bentley.RalmeNo.SDK;
using Bentley.DgnPlatformNET;
using Cadmanage;
using Cadmanage.Properties;
using Common;
using SignsCommon;
using TextBox = System.Windows.Controls.TextBox;
using static Bentley.Interop.MicroStationDGN.CommandStateLocate;

namespace BraviLia
{
	/// <summary>
	/// Interaction logic for MainAssembly.xaml
	/// </summary>
	public partial class MainAssembly : System.Windows.Controls.UserControl
	{
		/// <summary>
		/// Location buttons whose content is the panel location string. The border brush holds
		/// state: green for an occupied slot, yellow for the current or relocating slot.
		/// GetFreePosition treats red or green as taken.
		/// </summary>
		private List<Button> btnLocations;
		/// <summary>
		/// Post definitions offered to the post combo boxes. Rebuilt from xmlPostDefs by area and
		/// width when an assembly is opened or its panels are confirmed, and reset to the
		/// unfiltered list when an assembly is loaded from the picker.
		/// </summary>
		private List<PostDef> postDefFilter;
		private PeltelinSignsXmlPosts fsp;
		/// <summary>
		/// Post definition list read once in the constructor; the area and width filters always
		/// start from it.
		/// </summary>
		private List<PostDef> xmlPostDefs;
		private string highlightedAssembly = string.Empty;
		/// <summary>
		/// Step text saved when relocation starts, put back when a relocate target is chosen or the
		/// location popup closes.
		/// </summary>
		private string lastStep = string.Empty;
		/// <summary>
		/// Name of the current assembly as it was when the edit layout was applied.
		/// </summary>
		private string oldAssemblyName = string.Empty;
		/// <summary>
		/// "Relocate" while a panel is being moved through the context menu, "Normal" after the
		/// location popup closes. SetLocationButtons and buttonLocationSelect_Click test it before
		/// they look at Mode.
		/// </summary>
		private string panelMode = string.Empty;
		/// <summary>
		/// Location of the panel being moved, taken from the content of the context menu's target
		/// button.
		/// </summary>
		private string relocateLocation = string.Empty;
		/// <summary>
		/// Copy of the current assembly taken when edit mode starts, passed by reference to
		/// RenameAssembly when the name box loses focus. It is null again after InitializeState or
		/// a new assembly.
		/// </summary>
		private SignAssembly EditAssembly;
		/// <summary>
		/// False only while buttonPanel_Click runs. In that window the post combo handlers replace
		/// their selection with the defaults for the first panel's state; the finally block in
		/// buttonPanel_Click sets it back to true.
		/// </summary>
		private bool IsAssemblyConfirmed = true;

		/// <summary>
		/// Builds all lookup data, imports assemblies from the drawing and runs the item type and
		/// connector updates before enabling modify events. The item type update has its own try
		/// block, so a failure there is logged and the connector plan still runs.
		/// </summary>
		public MainAssembly()
		{
			this.InitializeComponent();
			this.ImageAngleByTwoPoints.Visibility = Visibility.Visible;
			this.expPostPayItems.Visibility = Visibility.Visible;
			AlignmentUtility.SetAlignmentNames(this);
			this.cbSize.IsEditable = true;
			this.cbSize.IsReadOnly = false;
			// ComboBox has no TextChanged event of its own, so the handler is attached to the
			// routed TextBoxBase.TextChangedEvent raised by its editable text box. This lets typed
			// sizes reach cbSize_TextChanged.
			this.cbSize.AddHandler(TextBoxBase.TextChangedEvent, new TextChangedEventHandler(this.cbSize_TextChanged));
			SettingsUtility settingsUtility = new SettingsUtility(false);
			// Folder settings are loaded once and then flagged, so later constructions skip the
			// load.
			if (!settingsUtility.FolderSettingsWasLoaded())
			{
				settingsUtility.LoadFolderSettings();
				settingsUtility.AddDefaultsLoadedFlag();
			}
			try
			{
				btnLocations = ButtonLocations.SetPanelLocationButtons(this);
				// DisableProcessing suspends dispatcher work while items are added in bulk and
				// resumes it when the using block ends.
				using (Dispatcher.DisableProcessing())
				{
					foreach (string application in SignsApp.appSettings.GetApplications())
						cbApp.Items.Add(application);
				}
				fsp = new PeltelinSignsXmlPosts(SignsApp.appSettings.peltelinXmlDoc);
				xmlPostDefs = fsp.GetPostDefs();
				postDefFilter = fsp.GetPostDefs();
				// The panel search list starts with the first ten panel definitions, the same list
				// tbPanelFilter_TextChanged shows for an empty filter.
				lvPanels.ItemsSource = SignsApp.appSettings.panelDefs.Take(10);
				cbPanelState.ItemsSource = SignsApp.appSettings.GetStateNames();
				cbPostState.ItemsSource = SignsApp.appSettings.GetStateNames();
				// XAML bindings resolve against the shared signs object.
				DataContext = SignsApp.peltelinSigns;
				// Starts with no mode, so only the assembly picker and top buttons show.
				SetModeNull();
				PeltelinSigns.ImportAssembliesFromDrawing();
				SignsItemTypeLibrary.Create();
				new global::BraviLia.VersionTools.TransitionPlans.AN2APlan(false).ExecutePlan();
				try
				{
					ItemTypeUpdater itemTypeUpdater = new ItemTypeUpdater();
					itemTypeUpdater.UpdatePanelAndPostAttributes();
				}
				catch (Exception exc)
				{
					LogMainAssemblyCtorException(exc);
				}
				new global::BraviLia.VersionTools.TransitionPlans.ConnectorUpdaterPlan().ExecutePlan();
				// Enabled only after the import and both update steps above have run.
				SignsApp.ModifyEventEnabled = true;
				// Turns false when any of the four workspace variables below is missing.
				bool allPathsDefined = true;
				string organizationFolder = OrganizationUtility.PELTELINOrganization();
				if (SignsApp.microstation.ActiveWorkspace.IsConfigurationVariableDefined("PELTELIN_SIGNS_BROWSE_PATH"))
					Settings.Default.userBrowse = SignsApp.microstation.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_SIGNS_BROWSE_PATH", true);
				else
					allPathsDefined = false;
				if (SignsApp.microstation.ActiveWorkspace.IsConfigurationVariableDefined("PELTELIN_SIGNS_PANELCELLS_PATH"))
					Settings.Default.userPanelBlockFolder = SignsApp.microstation.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_SIGNS_PANELCELLS_PATH", true);
				else
					allPathsDefined = false;
				// The post cells and guide signs values are prefixed with the organisation folder;
				// the browse and panel cells paths above are copied as given.
				if (SignsApp.microstation.ActiveWorkspace.IsConfigurationVariableDefined("PELTELIN_SIGNS_POSTCELLS_FILE"))
					Settings.Default.userPostBlockLib = organizationFolder + SignsApp.microstation.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_SIGNS_POSTCELLS_FILE", true);
				else
					allPathsDefined = false;
				if (SignsApp.microstation.ActiveWorkspace.IsConfigurationVariableDefined("PELTELIN_SIGNS_GUIDESIGNS_FILE"))
					Settings.Default.userCustomGuide = organizationFolder + SignsApp.microstation.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_SIGNS_GUIDESIGNS_FILE", true);
				else
					allPathsDefined = false;
				if (allPathsDefined)
					return;
			}
			catch (Exception ex)
			{
				LogMainAssemblyCtorException(ex);
			}
			this.Loaded += new RoutedEventHandler(this.Form_Loaded);
		}

		/// <summary>
		/// Merges the dark theme resource dictionary into this control when Windows reports dark
		/// mode. In light mode the default resources stay as they are, and a failure loading the
		/// pack URI is only logged.
		/// </summary>
		private void Form_Loaded(object sender, RoutedEventArgs e)
		{
			try
			{
				if (!ThemeUtility.IsWindowsInDarkMode())
					return;
				this.Resources.MergedDictionaries.Add(new ResourceDictionary()
				{
					Source = new Uri("pack://application:,,,/BraviLia;component/Forms/ThemeDark.xaml", UriKind.Absolute)
				});
			}
			catch (Exception ex)
			{
				LogUtility.LogEx(ex);
			}
		}

		/// <summary>
		/// Writes the message and the stack trace as two separate error log entries.
		/// </summary>
		private void LogMainAssemblyCtorException(Exception exc)
		{
			LogUtility.LogError("MainAssembly constructor exception: " + exc.Message);
			LogUtility.LogError("MainAssembly constructor exception stacktrace: " + exc.StackTrace);
		}

		/// <summary>
		/// Starts a blank assembly in create mode. A new assembly and panel replace the shared
		/// current ones, and the assembly gets an automatic name, the panel-and-post structure and
		/// the current time.
		/// </summary>
		private void buttonNew_Click(object sender, RoutedEventArgs e)
		{
			PeltelinSigns.Mode = "Create";
			this.EditAssembly = null;
			this.expAssembly.Visibility = Visibility.Visible;
			this.expAssembly.IsExpanded = true;
			this.tbStep.Text = "Set assembly settings.";
			ToolboxCommon.HighlightStep(this.tbStep, "Foreground.Color", true);
			PeltelinSigns.CurAssembly = new SignAssembly();
			PeltelinSigns.CurPanel = new SignPanel();
			PeltelinSigns.CurAssembly.Name = PeltelinSigns.GetAssemblyNameAuto();
			PeltelinSigns.CurAssembly.Structure = "Panel and Post";
			PeltelinSigns.CurAssembly.CreatedTime = DateTime.Now;
			PeltelinSigns.Mode = "Create";
		}

		/// <summary>
		/// Selects entry in comboBox, adding it first when missing. Items.Add returns the new
		/// item's index, so both branches give the index to select. A null or whitespace entry
		/// clears the selection instead.
		/// </summary>
		private void AddAndSetToComboBox(string entry, System.Windows.Controls.ComboBox comboBox)
		{
			if (string.IsNullOrWhiteSpace(entry))
			{
				comboBox.SelectedItem = null;
			}
			else
			{
				int index = comboBox.Items.Contains(entry)
					? comboBox.Items.IndexOf(entry)
					: comboBox.Items.Add(entry);
				comboBox.SelectedIndex = index;
			}
		}

		/// <summary>
		/// Loads an assembly from the file chosen in the open dialog, gives it a fresh name and
		/// lays out every section for editing. It returns with nothing changed when the dialog
		/// gives no path or the file yields no assembly.
		/// </summary>
		private void buttonOpen_Click(object sender, RoutedEventArgs e)
		{
			try
			{
				PeltelinSigns.Mode = "Create";
				this.tbStep.Text = string.Empty;
				string strPath = string.Empty;
				bool xml = false;
				PeltelinSigns.ShowOpenAssembly(ref strPath, ref xml);
				if (string.IsNullOrWhiteSpace(strPath))
					return;
				SignAssembly signAssembly = SignAssembly.XMLOpen(strPath, xml);
				if (signAssembly == null)
					return;
				// All whitespace is stripped before the name is made unique, so "A 1" becomes "A1"
				// and then goes through GetNextAssemblyName.
				signAssembly.Name = Regex.Replace(signAssembly.Name, "\\s+", "");
				signAssembly.Name = PeltelinSigns.GetNextAssemblyName(signAssembly.Name);
				signAssembly.CreatedTime = DateTime.Now;
				PeltelinSigns.SetCurAssembly(signAssembly);
				// The first panel becomes current; an assembly without panels gets an empty panel
				// so later handlers have one to work on.
				PeltelinSigns.CurPanel = PeltelinSigns.CurAssembly.Panels.Count != 0
					? PeltelinSigns.CurAssembly.Panels[0]
					: new SignPanel();
				// Post choices are limited to definitions whose area and width ranges, checked by
				// InRange, include the loaded assembly's values.
				this.postDefFilter = this.xmlPostDefs.Where<PostDef>(a => this.InRange(PeltelinSigns.CurAssembly.Area, a.AreaMin, a.AreaMax, a.AreaMinType, a.AreaMaxType) && this.InRange(PeltelinSigns.CurAssembly.Width, a.WidthMin, a.WidthMax, a.WidthMinType, a.WidthMaxType)).ToList<PostDef>();
				using (this.Dispatcher.DisableProcessing())
				{
					// Post values are read before the combo boxes are refilled. The refill below
					// goes through AddAndSetToComboBox, so each saved value is selected even when
					// the filtered list lacks it.
					string name = PeltelinSigns.CurAssembly.Name;
					string structure = PeltelinSigns.CurAssembly.Structure;
					string installation = PeltelinSigns.CurAssembly.Post.Installation;
					string mounting = PeltelinSigns.CurAssembly.Post.Mounting;
					string signType = PeltelinSigns.CurAssembly.Post.SignType;
					string option = PeltelinSigns.CurAssembly.Post.Option;
					string blockName = PeltelinSigns.CurAssembly.Post.BlockName;
					this.cbInstallation.Items.Clear();
					// Installations are listed once each, from the freshly filtered definitions
					// only.
					foreach (string installationName in this.postDefFilter.Select<PostDef, string>(a => a.Installation).Distinct<string>().ToList<string>())
					{
						this.cbInstallation.Items.Add(installationName);
					}
					this.AddAndSetToComboBox(installation, this.cbInstallation);
					this.AddAndSetToComboBox(mounting, this.cbMounting);
					this.AddAndSetToComboBox(signType, this.cbSignType);
					this.AddAndSetToComboBox(option, this.cbOption);
					this.AddAndSetToComboBox(blockName, this.cbPostCellName);
					this.tbAssemblyName.Text = name;
					this.cbStructure.Text = structure;
				}
				this.SetPanelModeEdit(true);
				this.SetPostModeEdit(true);
				this.expAssembly.IsEnabled = true;
				this.expAssembly.IsExpanded = true;
				this.expAssembly.Visibility = Visibility.Visible;
				// Post-only assemblies hide the panel section.
				if (PeltelinSigns.CurAssembly.IsPostOnly)
				{
					this.expPanel.Visibility = Visibility.Collapsed;
				}
				else
				{
					this.expPanel.IsEnabled = true;
					this.expPanel.IsExpanded = true;
					this.expPanel.Visibility = Visibility.Visible;
				}
				this.expPost.IsEnabled = true;
				this.expPost.IsExpanded = true;
				this.expPost.Visibility = Visibility.Visible;
				this.expPostPayItems.IsEnabled = true;
				this.expPostPayItems.IsExpanded = true;
				this.expPostPayItems.Visibility = Visibility.Visible;
				// The pay item list shows the post's own collection, so edits in the list act on
				// the assembly's post.
				this.payItemsListView.ItemsSource = PeltelinSigns.CurAssembly.Post.PayItems;
				this.expPlacement.IsEnabled = true;
				this.expPlacement.IsExpanded = true;
				this.expPlacement.Visibility = Visibility.Visible;
				this.buttonSignPlacement.Visibility = Visibility.Visible;
				// Placement buttons: post-only shows only post placement, panel-and-post shows
				// both, and any other structure shows only sign placement.
				if (PeltelinSigns.CurAssembly.IsPostOnly)
				{
					this.buttonSignPlacement.Visibility = Visibility.Collapsed;
					this.buttonPostPlacement.Visibility = Visibility.Visible;
				}
				else if (PeltelinSigns.CurAssembly.IsPanelAndPost)
					this.buttonPostPlacement.Visibility = Visibility.Visible;
				else
					this.buttonPostPlacement.Visibility = Visibility.Collapsed;
				this.RefreshPreviewAssembly();
			}
			catch (Exception ex)
			{
				LogUtility.LogError("ToolboxAssembly - buttonOpen_Click: " + ex.Message);
				LogUtility.LogEx(ex);
			}
		}

		/// <summary>
		/// Writes the current assembly out through SignAssembly.XMLSave.
		/// </summary>
		private void buttonSave_Click(object sender, RoutedEventArgs e)
		{
			SignAssembly.XMLSave(PeltelinSigns.CurAssembly);
		}

		/// <summary>
		/// Duplicates the current assembly under the next free name and makes the copy the current
		/// one in create mode. The display name is set to the new name. The layout calls run before
		/// CurAssembly is replaced, so SetPostModeEdit still reads the source assembly.
		/// </summary>
		private void buttonCopy_Click(object sender, RoutedEventArgs e)
		{
			try
			{
				SignAssembly assembly = PeltelinSigns.CurAssembly.Copy();
				assembly.Name = PeltelinSigns.GetNextAssemblyName(assembly.Name);
				assembly.DisplayName = assembly.Name;
				PeltelinSigns.Mode = "Create";
				this.SetAssemblyModeEdit();
				this.SetPanelModeEdit(true);
				this.SetPostModeEdit(true);
				this.expPlacement.IsEnabled = true;
				this.expPlacement.IsExpanded = true;
				this.expPlacement.Visibility = Visibility.Visible;
				this.buttonSignPlacement.Visibility = Visibility.Visible;
				if (assembly.IsPostOnly)
				{
					this.buttonSignPlacement.Visibility = Visibility.Collapsed;
					this.buttonPostPlacement.Visibility = Visibility.Visible;
				}
				else if (assembly.IsPanelAndPost)
					this.buttonPostPlacement.Visibility = Visibility.Visible;
				else
					this.buttonPostPlacement.Visibility = Visibility.Collapsed;
				PeltelinSigns.CurAssembly = assembly;
				PeltelinSigns.CurPanel = PeltelinSigns.CurAssembly.Panels.Count != 0
					? PeltelinSigns.CurAssembly.Panels[0]
					: new SignPanel();
				// Reruns the post lookup for the combo selections already shown, now against the
				// copied assembly.
				this.cbOption_SelectionChanged();
				this.RefreshPreviewAssembly();
			}
			catch (Exception ex)
			{
				LogUtility.LogError("ToolboxAssembly - buttonCopy_Click: " + ex.Message);
			}
		}

		/// <summary>
		/// Switches to edit mode and keeps a copy of the current assembly in EditAssembly. It shows
		/// a message instead when there is no assembly or edit mode is already on.
		/// </summary>
		private void buttonEdit_Click(object sender, RoutedEventArgs e)
		{
			try
			{
				if (PeltelinSigns.CurAssembly == null)
					MessageBox.Show("No assembly selected.", "Edit Assembly", MessageBoxButton.OK, MessageBoxImage.Exclamation);
				else if (PeltelinSigns.Mode == "Edit")
				{
					MessageBox.Show("Assembly is already in edit mode.", "Edit Assembly", MessageBoxButton.OK, MessageBoxImage.Exclamation);
				}
				else
				{
					PeltelinSigns.Mode = "Edit";
					this.EditAssembly = PeltelinSigns.CurAssembly.Copy();
				}
			}
			catch (Exception ex)
			{
				LogUtility.LogError("ToolboxAssembly - buttonEdit_Click: " + ex.Message);
			}
		}

		/// <summary>
		/// Cancelling goes through ConfirmAssembly, which reloads the assembly by name. It then
		/// clears all shared state again, hides every section and resets the location buttons.
		/// </summary>
		private void buttonCancel_Click(object sender, RoutedEventArgs e)
		{
			this.ConfirmAssembly();
			this.InitializeState();
			this.SetModeNull();
			this.ClearAllPositions();
		}

		/// <summary>
		/// Handles a click in the location popup. In relocate mode the panel at relocateLocation
		/// moves to the clicked slot, and a panel already there takes the old slot, so two panels
		/// swap. For example, moving from "F(0,0)" onto an occupied slot sends that slot's panel to
		/// "F(0,0)".
		/// </summary>
		private void buttonLocationSelect_Click(object sender, RoutedEventArgs e)
		{
			try
			{
				this.popupLocation.IsOpen = false;
				Button button = (Button)sender;
				string location = button.Content.ToString();
				if (this.panelMode == "Relocate")
				{
					this.tbStep.Text = this.lastStep;
					if (PeltelinSigns.CurAssembly.Panels.Any<SignPanel>(a => a.Location == this.relocateLocation))
					{
						SignPanel movedPanel = PeltelinSigns.CurAssembly.Panels.First<SignPanel>(a => a.Location == this.relocateLocation);
						SignPanel displacedPanel = null;
						// The displaced panel is found before the moved one changes location, or
						// the search would find the moved panel itself.
						if (PeltelinSigns.CurAssembly.Panels.Any<SignPanel>(a => a.Location == location))
							displacedPanel = PeltelinSigns.CurAssembly.Panels.First<SignPanel>(a => a.Location == location);
						movedPanel.Location = location;
						if (displacedPanel != null)
							displacedPanel.Location = this.relocateLocation;
						PeltelinSigns.CurPanel = movedPanel;
						this.RefreshPreviewPanel();
						this.RefreshPreviewAssembly();
					}
				}
				else if (PeltelinSigns.Mode == "View")
				{
					// In view mode First throws when no panel holds the clicked location; the
					// catch logs it.
					PeltelinSigns.CurPanel = PeltelinSigns.CurAssembly.Panels.First<SignPanel>(a => a.Location == location);
					this.RefreshPreviewPanel();
				}
				else
				{
					// Only create and edit modes change anything past this point. An occupied slot
					// loads its panel; an empty slot is assigned to the current panel.
					if (PeltelinSigns.Mode != "Create" && PeltelinSigns.Mode != "Edit")
						return;
					if (PeltelinSigns.CurAssembly.Panels.Any<SignPanel>(a => a.Location == location))
					{
						PeltelinSigns.CurPanel = PeltelinSigns.CurAssembly.Panels.First<SignPanel>(a => a.Location == location);
					}
					else
					{
						PeltelinSigns.CurPanel.Location = location;
						this.tbLocation.Text = location;
					}
					this.RefreshPreviewPanel();
				}
			}
			catch (Exception ex)
			{
				LogUtility.LogEx(ex);
			}
		}

		/// <summary>
		/// Refills the class list for the chosen application, keeping the previous class selected
		/// when the new application also has it. Size and panel state are reset only when the box
		/// has focus or an open drop-down, so changes made from code leave them alone.
		/// </summary>
		private void cbApp_SelectionChanged(object sender, SelectionChangedEventArgs e)
		{
			if (!this.IsInitialized)
				return;
			try
			{
				// Read before Items.Clear, which drops the selection.
				string previousClass = this.cbClass.SelectedItem == null ? string.Empty : this.cbClass.SelectedItem.ToString();
				this.cbClass.Items.Clear();
				if (this.cbApp.SelectedItem == null)
					return;
				using (this.Dispatcher.DisableProcessing())
				{
					foreach (string className in SignsApp.appSettings.GetClasses(this.cbApp.SelectedItem.ToString()))
						this.cbClass.Items.Add(className);
					if (!string.IsNullOrEmpty(previousClass) && this.cbClass.Items.Contains(previousClass))
						this.cbClass.Text = previousClass;
				}
				if (!this.cbApp.IsFocused && !this.cbApp.IsDropDownOpen)
					return;
				PeltelinSigns.CurPanel.PanelSize = string.Empty;
				this.cbPanelState.SelectedItem = null;
			}
			catch (Exception ex)
			{
				LogUtility.LogEx(ex);
			}
		}

		/// <summary>
		/// Refills the panel names for the application and class. Each entry reads "name
		/// [description]" and is sorted with NaturalStringComparer, so a name ending in 2 sorts
		/// before one ending in 10. Size and state are reset under the same focus rule as
		/// cbApp_SelectionChanged.
		/// </summary>
		private void cbClass_SelectionChanged(object sender, SelectionChangedEventArgs e)
		{
			if (!this.IsInitialized)
				return;
			try
			{
				this.cbName.Items.Clear();
				if (this.cbClass.SelectedItem == null)
					return;
				using (this.Dispatcher.DisableProcessing())
				{
					List<string> panelNames = SignsApp.appSettings.GetPanelNameDefs(this.cbApp.SelectedItem.ToString(), this.cbClass.SelectedItem.ToString()).Select<PanelDef, string>(a => a.PanelName + " [" + a.PanelDesc + "]").OrderBy<string, string>(x => x, new Common.Forms.NaturalStringComparer()).ToList<string>();
					foreach (string panelName in panelNames)
						this.cbName.Items.Add(panelName);
				}
				if (!this.cbClass.IsFocused && !this.cbClass.IsDropDownOpen)
					return;
				PeltelinSigns.CurPanel.PanelSize = string.Empty;
				this.cbPanelState.SelectedItem = null;
			}
			catch (Exception ex)
			{
				LogUtility.LogEx(ex);
			}
		}

		/// <summary>
		/// Splits the selected "name [description]" entry, stores both parts on the current panel
		/// and lists the sizes of the matching panel definition. With no selection it clears the
		/// panel preview and hides its group box.
		/// </summary>
		private void cbName_SelectionChanged(object sender, SelectionChangedEventArgs e)
		{
			if (!this.IsInitialized)
				return;
			try
			{
				this.cbSize.Items.Clear();
				if (this.cbName.SelectedItem == null)
				{
					this.imgPanel.Source = null;
					this.gbPanel.Visibility = Visibility.Collapsed;
				}
				else
				{
					string cbNameText = this.cbName.SelectedItem.ToString();
					string panelDescription = string.Empty;
					// Splitting on '[' turns "P1 [Text]" into "P1" and "[Text]" after trimming and
					// re-adding the bracket. An entry without '[' keeps its whole text as the name
					// and leaves the panel's description unchanged.
					char[] separators = new char[1] { '[' };
					string[] nameParts = this.cbName.SelectedItem.ToString().Split(separators);
					if (nameParts.Length > 1)
					{
						cbNameText = nameParts[0].Trim();
						panelDescription = "[" + nameParts[1].Trim();
					}
					// The definition must match application, class and name after trimming;
					// without a match no sizes are listed.
					PanelDef panelDef = SignsApp.appSettings.panelDefs.Find(
						a => a.App.Trim() == this.cbApp.SelectedItem.ToString().Trim() 
						      && a.ClassName.Trim() == this.cbClass.SelectedItem.ToString().Trim() 
						      && a.PanelName.Trim() == cbNameText.Trim());
					PeltelinSigns.CurPanel.PanelNameDesc = this.cbName.SelectedItem.ToString();
					PeltelinSigns.CurPanel.PanelName = cbNameText;
					if (nameParts.Length > 1)
						PeltelinSigns.CurPanel.PanelDescription = panelDescription;
					if (panelDef != null)
					{
						using (this.Dispatcher.DisableProcessing())
						{
							foreach (string size in panelDef.Sizes)
								this.cbSize.Items.Add(size);
							// A definition with no sizes still gets one "N/A" entry, so there is
							// something to select.
							if (this.cbSize.Items.Count == 0)
								this.cbSize.Items.Add("N/A");
						}
					}
					// Only a user change clears size and state and resets the panel's fields
					// through FieldSetters.
					if (this.cbName.IsFocused || this.cbName.IsDropDownOpen)
					{
						PeltelinSigns.CurPanel.PanelSize = string.Empty;
						this.cbPanelState.SelectedItem = null;
						new FieldSetters().SetFields(PeltelinSigns.CurPanel);
					}
					this.RefreshPreviewPanel();
				}
			}
			catch(System.ArgumentNullException ex)
			{
				Console.WriteLine("Arg Null Exception: " + ex.Message);
			}
			catch (System.Exception ex)
			{
				Console.WriteLine("System Exception: " + ex.Message);
				LogUtility.LogEx(ex);
			}
		}

		/// <summary>
		/// Adds a back panel for each front panel whose row and column have no back panel yet.
		/// Panels are copied into a separate list first because the loop adds to
		/// CurAssembly.Panels, which cannot change while it is being enumerated.
		/// </summary>
		private void btnMirror_Click(object sender, RoutedEventArgs e)
		{
			try
			{
				List<SignPanel> signPanelList = new List<SignPanel>();
				foreach (SignPanel panel in PeltelinSigns.CurAssembly.Panels)
					signPanelList.Add(panel);
				foreach (SignPanel panel1 in signPanelList)
				{
					SignPanel panel = panel1;
					if (panel.Front && !PeltelinSigns.CurAssembly.Panels.Any<SignPanel>(
						    a => !a.Front && a.Column == panel.Column && a.Row == panel.Row))
					{
						SignPanel mirror = panel.Copy();
						// Replacing the first character with "B" names the mirrored slot, so
						// "F(0,0)" becomes "B(0,0)".
						mirror.Location = "B" + panel.Location.Substring(1);
						PeltelinSigns.CurAssembly.Panels.Add(mirror);
						// Marks the new slot as occupied. If no button has that content, Find
						// returns null and the exception ends the loop; the catch logs it.
						this.btnLocations.Find(a => a.Content.ToString() == mirror.Location)
							.BorderBrush = Brushes.Green;
					}
				}
				this.RefreshPreviewAssembly();
			}
			catch (Exception ex)
			{
				LogUtility.LogEx(ex);
			}
		}

		/// <summary>
		/// Edits to the panel fields redraw the panel preview at once.
		/// </summary>
		private void tbField_TextChanged(object sender, TextChangedEventArgs e) => this.RefreshPreviewPanel();

		/// <summary>
		/// Shows the assembly section read-only: name and structure disabled, confirm button
		/// hidden, and the second grid row collapsed to zero height.
		/// </summary>
		private void SetAssemblyModeView()
		{
			try
			{
				this.expAssembly.IsEnabled = true;
				this.expAssembly.IsExpanded = true;
				this.expAssembly.Visibility = Visibility.Visible;
				this.tbAssemblyName.IsEnabled = false;
				this.gridAssembly.RowDefinitions[1].Height = new GridLength(0.0);
				this.cbStructure.IsEnabled = false;
				this.buttonAssembly.Visibility = Visibility.Collapsed;
			}
			catch (Exception ex)
			{
				LogUtility.LogEx(ex);
			}
		}

		/// <summary>
		/// Same layout as SetAssemblyModeView, but with name, structure and confirm button usable;
		/// the second grid row also stays at zero height here.
		/// </summary>
		private void SetAssemblyModeEdit()
		{
			try
			{
				this.expAssembly.IsEnabled = true;
				this.expAssembly.IsExpanded = true;
				this.expAssembly.Visibility = Visibility.Visible;
				this.tbAssemblyName.IsEnabled = true;
				this.gridAssembly.RowDefinitions[1].Height = new GridLength(0.0);
				this.cbStructure.IsEnabled = true;
				this.buttonAssembly.Visibility = Visibility.Visible;
			}
			catch (Exception ex)
			{
				LogUtility.LogEx(ex);
			}
		}

		/// <summary>
		/// Disables every panel input and hides the mirror, state-all, add and confirm buttons,
		/// shrinking gridPanel's second row to zero. The expanded argument only decides whether the
		/// section opens.
		/// </summary>
		private void SetPanelModeView(bool expanded)
		{
			try
			{
				this.expPanel.IsEnabled = true;
				this.expPanel.IsExpanded = expanded;
				this.expPanel.Visibility = Visibility.Visible;
				this.btnMirror.Visibility = Visibility.Collapsed;
				this.gridPanel.RowDefinitions[1].Height = new GridLength(0.0);
				this.cbApp.IsEnabled = false;
				this.cbClass.IsEnabled = false;
				this.cbName.IsEnabled = false;
				this.cbSize.IsEnabled = false;
				this.cbPanelState.IsEnabled = false;
				this.cbPanelRotation.IsEnabled = false;
				this.btnStateAll.Visibility = Visibility.Collapsed;
				this.tbField1.IsEnabled = false;
				this.tbField2.IsEnabled = false;
				this.tbField3.IsEnabled = false;
				this.tbField4.IsEnabled = false;
				this.tbField5.IsEnabled = false;
				this.tbField6.IsEnabled = false;
				this.buttonAddPanel.Visibility = Visibility.Collapsed;
				this.buttonPanel.Visibility = Visibility.Collapsed;
				this.buttonLocation.IsEnabled = false;
			}
			catch (Exception ex)
			{
				LogUtility.LogEx(ex);
			}
		}

		/// <summary>
		/// Counterpart of SetPanelModeView that enables the panel inputs and gives gridPanel's
		/// second row a star height. Unlike the other layout methods it has no try block, so a
		/// failure reaches the caller.
		/// </summary>
		private void SetPanelModeEdit(bool expanded)
		{
			this.expPanel.IsEnabled = true;
			this.expPanel.IsExpanded = expanded;
			this.expPanel.Visibility = Visibility.Visible;
			this.btnMirror.Visibility = Visibility.Visible;
			this.gridPanel.RowDefinitions[1].Height = new GridLength(1.0, GridUnitType.Star);
			this.cbApp.IsEnabled = true;
			this.cbClass.IsEnabled = true;
			this.cbName.IsEnabled = true;
			this.cbSize.IsEnabled = true;
			this.cbPanelState.IsEnabled = true;
			this.cbPanelRotation.IsEnabled = true;
			this.btnStateAll.Visibility = Visibility.Visible;
			this.tbField1.IsEnabled = true;
			this.tbField2.IsEnabled = true;
			this.tbField3.IsEnabled = true;
			this.tbField4.IsEnabled = true;
			this.tbField5.IsEnabled = true;
			this.tbField6.IsEnabled = true;
			this.buttonAddPanel.Visibility = Visibility.Visible;
			this.buttonPanel.Visibility = Visibility.Visible;
			this.buttonLocation.IsEnabled = true;
		}

		/// <summary>
		/// Read-only post layout: disables the post and pay item inputs and collapses gridPost's
		/// first row. A post-only assembly also hides the panel section, so a current assembly is
		/// required.
		/// </summary>
		private void SetPostModeView(bool expanded)
		{
			try
			{
				if (PeltelinSigns.CurAssembly.IsPostOnly)
				{
					this.expPanel.Visibility = Visibility.Collapsed;
				}
				this.expPost.IsEnabled = true;
				this.expPost.IsExpanded = expanded;
				this.expPost.Visibility = Visibility.Visible;
				this.expPostPayItems.IsEnabled = true;
				this.expPostPayItems.IsExpanded = expanded;
				this.expPostPayItems.Visibility = Visibility.Visible;
				this.gridPost.RowDefinitions[0].Height = new GridLength(0.0);
				this.cbInstallation.IsEnabled = false;
				this.cbMounting.IsEnabled = false;
				this.cbPostState.IsEnabled = false;
				this.cbSignType.IsEnabled = false;
				this.cbOption.IsEnabled = false;
				this.cbPostCellName.IsEnabled = false;
				this.buttonPayItem.IsEnabled = false;
				this.tbPayItemName.IsEnabled = false;
				this.tbPayItem.IsEnabled = false;
				this.buttonPost.Visibility = Visibility.Collapsed;
			}
			catch (Exception ex)
			{
				LogUtility.LogEx(ex);
			}
		}

		/// <summary>
		/// Editable counterpart of SetPostModeView, with gridPost's first row given a star height.
		/// </summary>
		private void SetPostModeEdit(bool expanded)
		{
			try
			{
				if (PeltelinSigns.CurAssembly.IsPostOnly)
				{
					this.expPanel.Visibility = Visibility.Collapsed;
				}
				this.expPost.IsEnabled = true;
				this.expPost.IsExpanded = expanded;
				this.expPost.Visibility = Visibility.Visible;
				this.expPostPayItems.IsEnabled = true;
				this.expPostPayItems.IsExpanded = expanded;
				this.expPostPayItems.Visibility = Visibility.Visible;
				this.gridPost.RowDefinitions[0].Height = new GridLength(1.0, GridUnitType.Star);
				this.cbInstallation.IsEnabled = true;
				this.cbMounting.IsEnabled = true;
				this.cbPostState.IsEnabled = true;
				this.cbSignType.IsEnabled = true;
				this.cbOption.IsEnabled = true;
				this.cbPostCellName.IsEnabled = true;
				this.buttonPayItem.IsEnabled = true;
				this.tbPayItemName.IsEnabled = true;
				this.tbPayItem.IsEnabled = true;
				this.buttonPost.Visibility = Visibility.Visible;
			}
			catch (Exception ex)
			{
				LogUtility.LogEx(ex);
			}
		}

		/// <summary>
		/// Resting layout with no mode: assembly picker and top buttons shown, every section
		/// collapsed. Save is hidden only when there is no named current assembly; otherwise its
		/// visibility is left as it was.
		/// </summary>
		private void SetModeNull()
		{
			PeltelinSigns.Mode = null;
			this.tbAssemblies.Visibility = Visibility.Visible;
			this.cbAssemblies.Visibility = Visibility.Visible;
			this.buttonNew.Visibility = Visibility.Visible;
			this.buttonOpen.Visibility = Visibility.Visible;
			if (PeltelinSigns.CurAssembly == null || string.IsNullOrEmpty(PeltelinSigns.CurAssembly.Name))
				this.buttonSave.Visibility = Visibility.Collapsed;
			this.buttonCopy.Visibility = Visibility.Visible;
			this.buttonEdit.Visibility = Visibility.Visible;
			this.buttonCancel.Visibility = Visibility.Visible;
			this.expAssembly.IsExpanded = false;
			this.expAssembly.Visibility = Visibility.Collapsed;
			this.expPanel.Visibility = Visibility.Collapsed;
			this.expPost.Visibility = Visibility.Collapsed;
			this.expPostPayItems.Visibility = Visibility.Collapsed;
			this.expPlacement.Visibility = Visibility.Collapsed;
		}

		/// <summary>
		/// View layout. An assembly with a blank name shows only the picker and top buttons, with
		/// copy and edit hidden. A named one shows every section read-only except placement. Pay
		/// items are disabled in both cases.
		/// </summary>
		private void SetModeView()
		{
			try
			{
				if (string.IsNullOrWhiteSpace(PeltelinSigns.CurAssembly.Name))
				{
					this.tbAssemblies.Visibility = Visibility.Visible;
					this.cbAssemblies.Visibility = Visibility.Visible;
					this.buttonNew.Visibility = Visibility.Visible;
					this.buttonOpen.Visibility = Visibility.Visible;
					if (PeltelinSigns.CurAssembly == null || string.IsNullOrEmpty(PeltelinSigns.CurAssembly.Name))
						this.buttonSave.Visibility = Visibility.Collapsed;
					this.buttonCopy.Visibility = Visibility.Collapsed;
					this.buttonEdit.Visibility = Visibility.Collapsed;
					this.buttonCancel.Visibility = Visibility.Visible;
					this.expAssembly.Visibility = Visibility.Collapsed;
					this.expPanel.Visibility = Visibility.Collapsed;
					this.expPost.Visibility = Visibility.Collapsed;
					this.expPostPayItems.Visibility = Visibility.Collapsed;
					this.expPlacement.Visibility = Visibility.Collapsed;
				}
				else
				{
					this.tbAssemblies.Visibility = Visibility.Visible;
					this.cbAssemblies.Visibility = Visibility.Visible;
					this.buttonNew.Visibility = Visibility.Visible;
					this.buttonOpen.Visibility = Visibility.Visible;
					this.buttonSave.Visibility = Visibility.Visible;
					this.buttonCopy.Visibility = Visibility.Visible;
					this.buttonEdit.Visibility = Visibility.Visible;
					this.buttonCancel.Visibility = Visibility.Visible;
					this.SetAssemblyModeView();
					this.SetPanelModeView(true);
					this.SetPostModeView(true);
					this.expPlacement.Visibility = Visibility.Collapsed;
				}
				this.expPostPayItems.IsEnabled = false;
			}
			catch (Exception ex)
			{
				LogUtility.LogEx(ex);
			}
		}

		/// <summary>
		/// Create layout: hides the picker and the new, open, copy and edit buttons, and opens only
		/// the assembly section with its fields editable. It also clears the picker selection.
		/// </summary>
		private void SetModeCreate()
		{
			try
			{
				this.tbAssemblies.Visibility = Visibility.Collapsed;
				this.cbAssemblies.Visibility = Visibility.Collapsed;
				this.buttonNew.Visibility = Visibility.Collapsed;
				this.buttonOpen.Visibility = Visibility.Collapsed;
				if (PeltelinSigns.CurAssembly == null || string.IsNullOrEmpty(PeltelinSigns.CurAssembly.Name))
					this.buttonSave.Visibility = Visibility.Collapsed;
				this.buttonCopy.Visibility = Visibility.Collapsed;
				this.buttonEdit.Visibility = Visibility.Collapsed;
				this.buttonCancel.Visibility = Visibility.Visible;
				this.expAssembly.IsEnabled = true;
				this.expAssembly.IsExpanded = true;
				this.expAssembly.Visibility = Visibility.Visible;
				this.tbAssemblyName.IsEnabled = true;
				this.cbJustification.IsEnabled = true;
				this.gridAssembly.RowDefinitions[1].Height = new GridLength(1.0, GridUnitType.Star);
				this.cbStructure.IsEnabled = true;
				this.buttonAssembly.Visibility = Visibility.Visible;
				this.expPanel.Visibility = Visibility.Collapsed;
				this.expPost.Visibility = Visibility.Collapsed;
				this.expPostPayItems.Visibility = Visibility.Collapsed;
				this.expPlacement.Visibility = Visibility.Collapsed;
				this.expPostPayItems.IsEnabled = true;
				this.cbAssemblies.SelectedItem = null;
			}
			catch (Exception ex)
			{
				LogUtility.LogEx(ex);
			}
		}

		/// <summary>
		/// Edit layout: opens the assembly, panel, post and placement sections for editing and
		/// shows the finish button. Placement buttons follow the same structure rules as in
		/// buttonOpen_Click.
		/// </summary>
		private void SetModeEdit()
		{
			try
			{
				this.oldAssemblyName = PeltelinSigns.CurAssembly.Name;
				this.tbAssemblies.Visibility = Visibility.Collapsed;
				this.cbAssemblies.Visibility = Visibility.Collapsed;
				this.buttonNew.Visibility = Visibility.Collapsed;
				this.buttonOpen.Visibility = Visibility.Collapsed;
				if (PeltelinSigns.CurAssembly == null || string.IsNullOrEmpty(PeltelinSigns.CurAssembly.Name))
					this.buttonSave.Visibility = Visibility.Collapsed;
				this.buttonCopy.Visibility = Visibility.Collapsed;
				this.buttonEdit.Visibility = Visibility.Collapsed;
				this.buttonAssembly.Visibility = Visibility.Collapsed;
				this.buttonCancel.Visibility = Visibility.Visible;
				this.expAssembly.IsEnabled = true;
				this.expAssembly.IsExpanded = true;
				this.expAssembly.Visibility = Visibility.Visible;
				this.tbAssemblyName.IsEnabled = true;
				this.gridAssembly.RowDefinitions[1].Height = new GridLength(1.0, GridUnitType.Star);
				this.cbStructure.IsEnabled = true;
				this.buttonAssembly.Visibility = Visibility.Visible;
				this.SetPanelModeEdit(true);
				this.SetPostModeEdit(true);
				this.expPlacement.IsEnabled = true;
				this.expPlacement.IsExpanded = true;
				this.expPlacement.Visibility = Visibility.Visible;
				this.buttonSignPlacement.Visibility = Visibility.Visible;
				if (PeltelinSigns.CurAssembly.IsPostOnly)
				{
					this.buttonSignPlacement.Visibility = Visibility.Collapsed;
					this.buttonPostPlacement.Visibility = Visibility.Visible;
				}
				else if (PeltelinSigns.CurAssembly.IsPanelAndPost)
					this.buttonPostPlacement.Visibility = Visibility.Visible;
				else
					this.buttonPostPlacement.Visibility = Visibility.Collapsed;
				this.btnFinish.Visibility = Visibility.Visible;
				this.expPostPayItems.IsEnabled = false;
			}
			catch (Exception ex)
			{
				LogUtility.LogEx(ex);
			}
		}

		/// <summary>
		/// First step of the post chain: lists the distinct mountings of the filtered definitions
		/// for the chosen installation. During buttonPanel_Click, or when no mounting fits, the
		/// default mounting for the first panel's state is added if needed and selected.
		/// </summary>
		private void cbInstallation_SelectionChanged(object sender, SelectionChangedEventArgs e)
		{
			if (!this.IsInitialized)
				return;
			try
			{
				if (this.cbInstallation.SelectedItem == null)
				{
					LogUtility.Log("cbInstallation is Null");
				}
				else
				{
					// Installation is compared exactly here, while the later steps compare by
					// lower-case containment.
					List<string> mountings = this.postDefFilter.Where<PostDef>(
						    a => a.Installation == this.cbInstallation.SelectedItem.ToString())
						.Select<PostDef, string>(a => a.Mounting).Distinct<string>().ToList<string>();
					using (this.Dispatcher.DisableProcessing())
					{
						this.cbMounting.Items.Clear();
						foreach (string mounting in (IEnumerable<string>)mountings)
							this.cbMounting.Items.Add(mounting);
						if (!this.IsAssemblyConfirmed || this.cbMounting.Items.Count == 0)
						{
							// Like the other handlers this matches state case-insensitively by
							// containment.
							string defaultMounting = new PeltelinSignsXmlPosts().GetPostDefaults.FirstOrDefault<PostDefaults>(x => x.state.ToLower().Contains(PeltelinSigns.CurAssembly.Panels[0].State.ToLower())).mounting;
							if (!this.cbMounting.Items.Contains(defaultMounting))
								this.cbMounting.Items.Add(defaultMounting);
							this.cbMounting.SelectedItem = defaultMounting;
						}
					}
				}
			}
			catch (Exception ex)
			{
				LogUtility.LogEx(ex);
			}
		}

		/// <summary>
		/// Second step. While the assembly is unconfirmed, the post state is set to the first
		/// panel's state in upper case. The state handler is then called directly, so sign types
		/// are refreshed for the new mounting. Returns early until installation and mounting both
		/// have a selection.
		/// </summary>
		private void cbMounting_SelectionChanged(object sender, SelectionChangedEventArgs e)
		{
			if (!this.IsInitialized || this.cbInstallation.SelectedItem == null || this.cbMounting.SelectedItem == null)
				return;
			try
			{
				if (!this.IsAssemblyConfirmed)
					PeltelinSigns.CurAssembly.Post.State = PeltelinSigns.CurAssembly.Panels[0].State.ToUpper();
				this.cbPostState_SelectionChanged(sender, e);
			}
			catch (Exception ex)
			{
				LogUtility.LogEx(ex);
			}
		}

		/// <summary>
		/// Third step: lists sign types from filtered definitions whose installation, mounting and
		/// state contain the selected values, compared in lower case. Containment means a selected
		/// "a" also matches "ab". The default sign type is used the same way as in the mounting
		/// step.
		/// </summary>
		private void cbPostState_SelectionChanged(object sender, SelectionChangedEventArgs e)
		{
			if (!this.IsInitialized || this.cbInstallation.SelectedItem == null || this.cbMounting.SelectedItem == null || this.cbPostState.SelectedItem == null)
				return;
			try
			{
				List<string> signTypes = this.postDefFilter.Where<PostDef>(a => a.Installation.ToLower().Contains(this.cbInstallation.SelectedItem.ToString().ToLower()) && a.Mounting.ToLower().Contains(this.cbMounting.SelectedItem.ToString().ToLower()) && a.State.ToLower().Contains(this.cbPostState.SelectedItem.ToString().ToLower()))
					.Select<PostDef, string>(a => a.SignType).Distinct<string>().ToList<string>();
				using (this.Dispatcher.DisableProcessing())
				{
					this.cbSignType.Items.Clear();
					foreach (string signType in signTypes)
						this.cbSignType.Items.Add(signType);
					if (!this.IsAssemblyConfirmed || this.cbSignType.Items.Count == 0)
					{
						// If no defaults entry's state contains the first panel's state,
						// FirstOrDefault returns null and reading signtype throws; the catch only
						// logs it.
						string defaultSignType = new PeltelinSignsXmlPosts().GetPostDefaults.FirstOrDefault<PostDefaults>(x => x.state.ToLower().Contains(PeltelinSigns.CurAssembly.Panels[0].State.ToLower())).signtype;
						if (!this.cbSignType.Items.Contains(defaultSignType))
							this.cbSignType.Items.Add(defaultSignType);
						this.cbSignType.SelectedItem = defaultSignType;
					}
				}
			}
			catch (Exception ex)
			{
				LogUtility.LogEx(ex);
			}
		}

		/// <summary>
		/// Fourth step: lists the options that match all four earlier selections by the same
		/// containment test, with the same default fallback.
		/// </summary>
		private void cbSignType_SelectionChanged(object sender, SelectionChangedEventArgs e)
		{
			if (!this.IsInitialized)
				return;
			try
			{
				if (this.cbInstallation.SelectedItem == null || this.cbMounting.SelectedItem == null || this.cbPostState.SelectedItem == null || this.cbSignType.SelectedItem == null)
					return;
				List<string> options = this.postDefFilter.Where<PostDef>(a => a.Installation.ToLower().Contains(this.cbInstallation.SelectedItem.ToString().ToLower()) && a.Mounting.ToLower().Contains(this.cbMounting.SelectedItem.ToString().ToLower()) && a.State.ToLower().Contains(this.cbPostState.SelectedItem.ToString().ToLower()) && a.SignType.ToLower().Contains(this.cbSignType.SelectedItem.ToString().ToLower()))
					.Select<PostDef, string>(a => a.Option).Distinct<string>().ToList<string>();
				using (this.Dispatcher.DisableProcessing())
				{
					this.cbOption.Items.Clear();
					foreach (string option in options)
						this.cbOption.Items.Add(option);
					if (!this.IsAssemblyConfirmed || this.cbOption.Items.Count == 0)
					{
						string defaultOption = new PeltelinSignsXmlPosts().GetPostDefaults.FirstOrDefault<PostDefaults>(x => x.state.ToLower().Contains(PeltelinSigns.CurAssembly.Panels[0].State.ToLower())).option;
						if (!this.cbOption.Items.Contains(defaultOption))
							this.cbOption.Items.Add(defaultOption);
						this.cbOption.SelectedItem = defaultOption;
					}
				}
			}
			catch (Exception ex)
			{
				LogUtility.LogEx(ex);
			}
		}

		/// <summary>
		/// Event entry for the option box. The work is in the parameterless overload, which
		/// buttonCopy_Click calls without event arguments.
		/// </summary>
		private void cbOption_SelectionChanged(object sender, SelectionChangedEventArgs e)
		{
			if (!this.IsInitialized)
				return;
			this.cbOption_SelectionChanged();
		}

		/// <summary>
		/// Last step: finds the first filtered definition that matches every selection exactly,
		/// ignoring case, and whose area range holds the assembly area. It then copies the
		/// definition's pay data and fills the post cell list. The lower bound is excluded and the
		/// upper included: with AreaMin 10 and AreaMax 20, an area of 20 matches and 10 does not.
		/// </summary>
		private void cbOption_SelectionChanged()
		{
			try
			{
				if (this.cbOption.SelectedItem == null || this.cbInstallation.SelectedItem == null || this.cbPostState.SelectedItem == null || this.cbSignType.SelectedItem == null || this.cbOption.SelectedItem == null)
				{
					this.imgPost.Source = null;
				}
				else
				{
					PostDef postDef = null;
					string installation = this.cbInstallation.SelectedItem.ToString();
					string mounting = this.cbMounting.SelectedItem.ToString();
					// The state is upper-cased, though the comparison below ignores case anyway.
					string state = this.cbPostState.SelectedItem.ToString().ToUpper();
					string signType = this.cbSignType.SelectedItem.ToString();
					string option = this.cbOption.SelectedItem.ToString();
					foreach (PostDef candidate in this.postDefFilter)
					{
						if (candidate.Installation.Equals(installation, StringComparison.InvariantCultureIgnoreCase) 
						    && candidate.Mounting.Equals(mounting, StringComparison.InvariantCultureIgnoreCase) 
						    && candidate.State.Equals(state, StringComparison.InvariantCultureIgnoreCase) 
						    && candidate.SignType.Equals(signType, StringComparison.InvariantCultureIgnoreCase) 
						    && candidate.Option.Equals(option, StringComparison.InvariantCultureIgnoreCase) 
						    && candidate.AreaMax >= PeltelinSigns.CurAssembly.Area 
						    && candidate.AreaMin < PeltelinSigns.CurAssembly.Area)
						{
							postDef = candidate;
							break;
						}
					}
					this.cbPostCellName.Items.Clear();
					int cellIndex = -1;
					if (postDef != null)
					{
						// The definition's block name replaces the post's only in create mode. In
						// other modes the post keeps its own block name, which still goes first in
						// the list.
						if (PeltelinSigns.Mode == "Create")
							PeltelinSigns.CurAssembly.Post.BlockName = postDef.BlockName;
						PeltelinSigns.CurAssembly.Post.PayName = postDef.PayName;
						PeltelinSigns.CurAssembly.Post.PayItem = postDef.PayItem;
						this.tbPayItemName.Text = postDef.PayItem;
						this.tbPayItem.Text = postDef.PayName;
						cellIndex = this.cbPostCellName.Items.Add(PeltelinSigns.CurAssembly.Post.BlockName);
					}
					// Cell names from the XML follow, skipping duplicates. With no matching
					// definition nothing is listed first, and index 0 is selected.
					using (List<string>.Enumerator enumerator = SignsCommon.CheckCellFolderPaths.GetPostCellNamesFromXml().GetEnumerator())
					{
						while (enumerator.MoveNext())
						{
							string current = enumerator.Current;
							if (!this.cbPostCellName.Items.Contains(current))
								this.cbPostCellName.Items.Add(current);
						}
					}
					if (cellIndex == -1)
						cellIndex = 0;
					this.cbPostCellName.SelectedIndex = cellIndex;
					this.RefreshPreviewPost();
				}
			}
			catch (Exception ex)
			{
				LogUtility.LogError("ToolboxAssembly - cbOptions_SelectionChanged: " + ex.Message);
			}
		}

		/// <summary>
		/// Picks the layout for the current Mode; any mode other than "View" or "Create", null
		/// included, gets the edit layout.
		/// </summary>
		private void tbMode_TextChanged(object sender, TextChangedEventArgs e)
		{
			if (PeltelinSigns.Mode == "View")
				this.SetModeView();
			else if (PeltelinSigns.Mode == "Create")
				this.SetModeCreate();
			else
				this.SetModeEdit();
		}

		/// <summary>
		/// Validates the assembly section: the name must be present and have no inner spaces, and
		/// justification and structure must be set. Every failing label is highlighted, and the
		/// spaces message replaces the general one.
		/// </summary>
		private void buttonAssembly_Click(object sender, RoutedEventArgs e)
		{
			try
			{
				bool missingField = false;
				string stepMessage = "";
				if (string.IsNullOrWhiteSpace(this.tbAssemblyName.Text))
				{
					missingField = true;
					ToolboxCommon.HighlightStep(this.lblAssemblyName, "Foreground.Color", false);
				}
				// Trimmed first, so only spaces inside the name fail: " A1 " passes, "A 1" does
				// not.
				if (this.tbAssemblyName.Text.Trim().Contains(" "))
				{
					missingField = true;
					stepMessage = "Remove spaces from name.";
					ToolboxCommon.HighlightStep(this.lblAssemblyName, "Foreground.Color", false);
				}
				if (string.IsNullOrWhiteSpace(this.cbJustification.Text))
				{
					missingField = true;
					ToolboxCommon.HighlightStep(this.lblJustification, "Foreground.Color", false);
				}
				if (string.IsNullOrWhiteSpace(this.cbStructure.Text))
				{
					missingField = true;
					ToolboxCommon.HighlightStep(this.lblStructure, "Foreground.Color", false);
				}
				if (missingField)
				{
					this.tbStep.Text = "Set required fields before continuing.";
					if (stepMessage.Trim().Length > 0)
						this.tbStep.Text = stepMessage;
					ToolboxCommon.HighlightStep(this.tbStep, "Foreground.Color", false);
				}
				else
				{
					// Outside edit mode, a name already used by any assembly, compared
					// case-insensitively, is refused.
					if (PeltelinSigns.Mode != "Edit" && PeltelinSigns.Assemblies.Any<SignAssembly>(a => a.Name.ToLower() == this.tbAssemblyName.Text.ToLower()))
					{
						ToolboxCommon.HighlightStep(this.lblAssemblyName, "Foreground.Color", false);
						this.tbStep.Text = "Name already exists.";
						ToolboxCommon.HighlightStep(this.tbStep, "Foreground.Color", false);
					}
					else
					{
						this.expAssembly.IsEnabled = true;
						this.expAssembly.IsExpanded = false;
						this.expAssembly.Visibility = Visibility.Visible;
						// Post-only assemblies go straight to the post section, with installations
						// filled from postDefFilter. Other structures open the panel section, and
						// a panel-only assembly gets a fresh empty post.
						if (PeltelinSigns.CurAssembly.IsPostOnly)
						{
							this.SetPostModeEdit(true);
							this.cbInstallation.Items.Clear();
							foreach (string installation in this.postDefFilter.Select<PostDef, string>(a => a.Installation).Distinct<string>().ToList<string>())
								this.cbInstallation.Items.Add(installation);
						}
						else
						{
							this.SetPanelModeEdit(true);
							this.SetPostModeEdit(false);
							this.expPlacement.Visibility = Visibility.Collapsed;
							if (PeltelinSigns.CurAssembly.IsPanelOnly)
							{
								PeltelinSigns.CurAssembly.Post = new SignPost();
								this.RefreshPreviewPost();
							}
							this.tbStep.Text = PeltelinSigns.CurAssembly.Panels.Count != 0
								? "Add next panel or confirm assembly."
								: "Add first panel.";
							this.buttonAddPanel.Content = PeltelinSigns.CurAssembly.Panels.Count == 0
								? "Add First Panel"
								: "Add Next Panel";
							ToolboxCommon.HighlightStep(this.tbStep, "Foreground.Color", true);
						}
					}
				}
			}
			catch (Exception ex)
			{
				LogUtility.LogEx(ex);
			}
		}

		/// <summary>
		/// Confirms the panels and moves on to the post section. IsAssemblyConfirmed is cleared for
		/// the whole call, so each chained handler fired by the selections below applies the state
		/// defaults. The finally block restores it even on an early return or an error.
		/// </summary>
		private void buttonPanel_Click(object sender, RoutedEventArgs e)
		{
			this.IsAssemblyConfirmed = false;
			try
			{
				if (PeltelinSigns.CurAssembly.Panels.Count == 0)
				{
					this.tbStep.Text = "Add at least one panel to assembly.";
					ToolboxCommon.HighlightStep(this.tbStep, "Foreground.Color", false);
					return;
				}
				this.tbStep.Text = "Set post options.";
				ToolboxCommon.HighlightStep(this.tbStep, "Foreground.Color", true);
				// Area and width are read after all panels are added, so the post list fits the
				// finished assembly.
				this.postDefFilter = this.xmlPostDefs.Where<PostDef>(a => this.InRange(PeltelinSigns.CurAssembly.Area, a.AreaMin, a.AreaMax, a.AreaMinType, a.AreaMaxType) && this.InRange(PeltelinSigns.CurAssembly.Width, a.WidthMin, a.WidthMax, a.WidthMinType, a.WidthMaxType)).ToList<PostDef>();
				this.cbInstallation.Items.Clear();
				using (this.Dispatcher.DisableProcessing())
				{
					// This loop fills from postDefFilter, adding each installation name once.
					foreach (string installationName in this.postDefFilter.Select<PostDef, string>(a => a.Installation).Distinct<string>().ToList<string>())
						this.cbInstallation.Items.Add(installationName);
					// The default installation for the first panel's state is added when missing
					// and selected, which starts the chain through
					// cbInstallation_SelectionChanged.
					string installation1 = new PeltelinSignsXmlPosts().GetPostDefaults.FirstOrDefault<PostDefaults>(x => x.state.ToLower().Contains(PeltelinSigns.CurAssembly.Panels[0].State.ToLower())).installation;
					if (!this.cbInstallation.Items.Contains(installation1))
						this.cbInstallation.Items.Add(installation1);
					this.cbInstallation.SelectedItem = installation1;
				}
				this.expAssembly.IsEnabled = true;
				this.expAssembly.IsExpanded = false;
				this.expAssembly.Visibility = Visibility.Visible;
				this.SetPanelModeEdit(false);
				this.SetPostModeEdit(true);
				this.expPlacement.Visibility = Visibility.Collapsed;
			}
			catch (Exception ex)
			{
				LogUtility.LogEx(ex);
			}
			finally
			{
				this.IsAssemblyConfirmed = true;
			}
		}

		/// <summary>
		/// Checks value against a range whose ends are inclusive unless minType is "&gt;" or
		/// maxType is "&lt;". With min 10 and max 20, a value of 10 fails under "&gt;" and passes
		/// otherwise, and 20 fails under "&lt;" and passes otherwise.
		/// </summary>
		private bool InRange(
		double value,
		int min,
		int max,
		string minType,
		string maxType)
		{
			try
			{
				// Both limits zero means the definition sets no range, so every value passes.
				if (min == 0 && max == 0)
					return true;
				if (minType == ">")
				{
					if (value <= (double)min)
						return false;
				}
				else if (value < (double)min)
				{
					return false;
				}
				if (maxType == "<")
				{
					if (value >= (double)max)
						return false;
				}
				else if (value > (double)max)
				{
					return false;
				}
				return true;
			}
			catch (Exception ex)
			{
				LogUtility.LogEx(ex);
			}
			return false;
		}

		/// <summary>
		/// Checks that the five post combo boxes have text, then collapses the assembly, panel and
		/// post sections and opens placement. Step text and placement buttons follow the structure:
		/// post-only places only the post.
		/// </summary>
		private void buttonPost_Click(object sender, RoutedEventArgs e)
		{
			try
			{
				bool missingField = false;
				if (string.IsNullOrWhiteSpace(this.cbInstallation.Text))
				{
					missingField = true;
					ToolboxCommon.HighlightStep(this.lblInstallation, "Foreground.Color", false);
				}
				if (string.IsNullOrWhiteSpace(this.cbMounting.Text))
				{
					missingField = true;
					ToolboxCommon.HighlightStep(this.lblMounting, "Foreground.Color", false);
				}
				if (string.IsNullOrWhiteSpace(this.cbPostState.Text))
				{
					missingField = true;
					ToolboxCommon.HighlightStep(this.lblPostState, "Foreground.Color", false);
				}
				if (string.IsNullOrWhiteSpace(this.cbSignType.Text))
				{
					missingField = true;
					ToolboxCommon.HighlightStep(this.lblSignType, "Foreground.Color", false);
				}
				if (string.IsNullOrWhiteSpace(this.cbOption.Text))
				{
					missingField = true;
					ToolboxCommon.HighlightStep(this.lblOption, "Foreground.Color", false);
				}
				if (missingField)
				{
					this.tbStep.Text = "Set required fields before continuing.";
					ToolboxCommon.HighlightStep(this.tbStep, "Foreground.Color", false);
				}
				else
				{
					this.expAssembly.IsEnabled = true;
					this.expAssembly.IsExpanded = false;
					this.expAssembly.Visibility = Visibility.Visible;
					if (PeltelinSigns.CurAssembly.IsPostOnly)
					{
						this.expPanel.IsEnabled = false;
						this.expPanel.Visibility = Visibility.Collapsed;
					}
					else
					{
						this.expPanel.IsEnabled = true;
						this.expPanel.Visibility = Visibility.Visible;
					}
					this.expPanel.IsExpanded = false;
					this.expPost.IsEnabled = true;
					this.expPost.IsExpanded = false;
					this.expPost.Visibility = Visibility.Visible;
					this.expPostPayItems.IsEnabled = true;
					this.expPostPayItems.IsExpanded = false;
					this.expPostPayItems.Visibility = Visibility.Visible;
					this.expPlacement.IsEnabled = true;
					this.expPlacement.IsExpanded = true;
					this.expPlacement.Visibility = Visibility.Visible;
					this.buttonSignPlacement.Visibility = Visibility.Visible;
					if (PeltelinSigns.CurAssembly.IsPostOnly)
					{
						this.buttonSignPlacement.Visibility = Visibility.Collapsed;
						this.buttonPostPlacement.Visibility = Visibility.Visible;
						this.tbStep.Text = "Place post.";
					}
					else
					{
						if (PeltelinSigns.CurAssembly.IsPanelAndPost)
							this.buttonPostPlacement.Visibility = Visibility.Visible;
						else
							this.buttonPostPlacement.Visibility = Visibility.Collapsed;
						this.tbStep.Text = "Place panel(s) and post.";
					}
					ToolboxCommon.HighlightStep(this.tbStep, "Foreground.Color", true);
				}
			}
			catch (Exception ex)
			{
				LogUtility.LogEx(ex);
			}
		}

		/// <summary>
		/// Validates the panel inputs, stores the current panel at its location and starts a new
		/// panel in the next free slot. An existing panel at the same location is replaced, not
		/// duplicated.
		/// </summary>
		private void buttonAddPanel_Click(object sender, RoutedEventArgs e)
		{
			try
			{
				bool errorExists = false;
				Action<string, Control> errorAndHighlightIfEmptyText = (text, control) =>
				{
					if (!string.IsNullOrWhiteSpace(text))
						return;
					errorExists = true;
					ToolboxCommon.HighlightStep(control, "Foreground.Color", false);
				};
				// Flags a field only when FieldsUsed marks it as used and its text is blank;
				// fields that are not used may stay empty.
				Action<int, string, Control> highlightIfFieldNotUsedAndEmptystring = (panelField, text, control) =>
				{
					if (!PeltelinSigns.CurPanel.FieldsUsed[panelField] || !string.IsNullOrWhiteSpace(text))
						return;
					errorExists = true;
					ToolboxCommon.HighlightStep(control, "Foreground.Color", false);
				};
				
				errorAndHighlightIfEmptyText(this.tbLocation.Text, this.lblLocation);
				errorAndHighlightIfEmptyText(this.cbApp.Text, this.lblApp);
				errorAndHighlightIfEmptyText(this.cbClass.Text, this.lblClass);
				errorAndHighlightIfEmptyText(this.cbName.Text, this.lblName);
				// Size is checked on the panel itself, since typed sizes reach it through
				// cbSize_TextChanged.
				errorAndHighlightIfEmptyText(PeltelinSigns.CurPanel.PanelSize, this.lblSize);
				errorAndHighlightIfEmptyText(this.cbPanelState.Text, this.lblPanelState);
				highlightIfFieldNotUsedAndEmptystring(0, this.tbField1.Text, this.lblField1);
				highlightIfFieldNotUsedAndEmptystring(1, this.tbField2.Text, this.lblField2);
				highlightIfFieldNotUsedAndEmptystring(2, this.tbField3.Text, this.lblField3);
				highlightIfFieldNotUsedAndEmptystring(3, this.tbField4.Text, this.lblField4);
				highlightIfFieldNotUsedAndEmptystring(4, this.tbField5.Text, this.lblField5);
				highlightIfFieldNotUsedAndEmptystring(5, this.tbField6.Text, this.lblField6);
				if (errorExists)
				{
					this.tbStep.Text = "Set required fields before continuing.";
					ToolboxCommon.HighlightStep(this.tbStep, "Foreground.Color", false);
					return;
				}
				if (PeltelinSigns.CurAssembly.Panels.Any<SignPanel>(a => a.Location == PeltelinSigns.CurPanel.Location))
					PeltelinSigns.CurAssembly.Panels.Remove(PeltelinSigns.CurAssembly.Panels.First<SignPanel>(a => a.Location == PeltelinSigns.CurPanel.Location));
				// The slot is marked green before GetFreePosition runs, so the slot just filled
				// counts as taken.
				this.btnLocations.Find(a => a.Content.ToString() == this.tbLocation.Text).BorderBrush = Brushes.Green;
				PeltelinSigns.CurAssembly.Panels.Add(PeltelinSigns.CurPanel);
				string location = PeltelinSigns.CurPanel.Location;
				string panelClass = PeltelinSigns.CurPanel.PanelClass;
				PeltelinSigns.CurPanel = new SignPanel();
				// The new panel keeps the class of the one just added.
				PeltelinSigns.CurPanel.PanelClass = panelClass;
				PeltelinSigns.CurPanel.Location = this.GetFreePosition(location);
				this.tbStep.Text = PeltelinSigns.CurAssembly.Panels.Count != 0
					? "Add next panel or confirm assembly."
					: "Add first panel.";
				this.buttonAddPanel.Content = PeltelinSigns.CurAssembly.Panels.Count == 0
					? "Add First Panel"
					: "Add Next Panel";
				ToolboxCommon.HighlightStep(this.tbStep, "Foreground.Color", true);
				this.RefreshPreviewAssembly();
			}
			catch (Exception ex)
			{
				LogUtility.LogEx(ex);
			}
		}

		/// <summary>
		/// Returns the next slot whose button border is neither red nor green, or null when there
		/// is none or the lookup fails. From "F(0,0)" it takes the free button whose content has
		/// the highest first character. From any other location it scans forward in button order,
		/// starting at the current slot.
		/// </summary>
		private string GetFreePosition(string curPanelLocation)
		{
			try
			{
				if (curPanelLocation == "F(0,0)")
				{
					List<Button> freeButtons = this.btnLocations.Where<Button>(a => a.BorderBrush != Brushes.Red && a.BorderBrush != Brushes.Green).OrderByDescending<Button, char>(a => a.Content.ToString()[0]).ToList<Button>();
					if (freeButtons.Count != 0)
						return freeButtons[0].Content.ToString();
				}
				else
				{
					int locationIndex =
						this.btnLocations.FindIndex(a => a.Content.ToString() == curPanelLocation);
					
					// Slots before locationIndex are not revisited, so a free slot earlier in the
					// list is not offered.
					for (int index = locationIndex; index < this.btnLocations.Count; ++index)
					{
						if (this.btnLocations[index].BorderBrush != Brushes.Red &&
						    this.btnLocations[index].BorderBrush != Brushes.Green)
							return this.btnLocations[index].Content.ToString();
					}
				}
			}
			catch (Exception ex)
			{
				LogUtility.Log("ToolboxAssembly - GetFreeLocation: " + ex.Message);
			}
			return null;
		}

		/// <summary>
		/// ClearValue drops the local border brush so the style's value applies again, which
		/// GetFreePosition reads as free.
		/// </summary>
		private void ClearAllPositions()
		{
			foreach (Button btnLocation in this.btnLocations)
			{
				btnLocation.ClearValue(Control.BorderBrushProperty);
				btnLocation.IsEnabled = true;
			}
		}

		/// <summary>
		/// Starts the panel placement command. Outside edit mode, an assembly already in the
		/// drawing is refused. In edit mode the existing one is removed first so placement draws it
		/// again.
		/// </summary>
		private void buttonSignPlacement_Click(object sender, RoutedEventArgs e)
		{
			this.tbStep.Text = "";
			if (!PeltelinSigns.Mode.Contains("Edit"))
			{
				if (PeltelinSigns.AssemblyExistsInDrawing(PeltelinSigns.CurAssembly.Name))
				{
					this.tbStep.Text = "Assembly already exists.";
					ToolboxCommon.HighlightStep(this.tbStep, "Foreground.Color", false);
					return;
				}
			}
			else
				PeltelinSigns.RemoveAssembly(PeltelinSigns.CurAssembly.Name);
			ToolboxCommon.HighlightStep(this.tbStep, "Foreground.Color", true);
			PeltelinSigns.IsPlacementCmd = true;
			
			// An active alignment name selects the alignment command, "Absolute" rotation the
			// plain command, and anything else a locate command.
			if (Settings.Default.userActiveAlignmentName.Trim().Length > 0)
			{
				SignsApp.microstation.CommandState.StartPrimitive((Bentley.Interop.MicroStationDGN.IPrimitiveCommandEvents)new DrawSignPanelsAlignment(), false);
			}
			else if (Settings.Default.userRotation == "Absolute")
			{
				SignsApp.microstation.CommandState.StartPrimitive((Bentley.Interop.MicroStationDGN.IPrimitiveCommandEvents)new DrawSignPanels(), false);
			}
			else
			{
				SignsApp.microstation.CommandState.StartLocate((Bentley.Interop.MicroStationDGN.ILocateCommandEvents) new DSPAlignmentLocate());
			}
		}

		/// <summary>
		/// Redraws the panel, assembly and post previews in that order.
		/// </summary>
		private void RefreshPreviews()
		{
			try
			{
				this.RefreshPreviewPanel();
				this.RefreshPreviewAssembly();
				this.RefreshPreviewPost();
			}
			catch (Exception ex)
			{
				LogUtility.LogEx(ex);
			}
		}

		/// <summary>
		/// Source is cleared first, so an old image does not stay if BuildPreview throws. The group
		/// box shows only when a preview was built.
		/// </summary>
		private void RefreshPreviewPanel()
		{
			try
			{
				if (this.imgPanel == null)
					return;
				this.imgPanel.Source = null;
				this.imgPanel.Source = BuildPreviews.BuildPreview(PeltelinSigns.CurPanel);
				if (this.imgPanel.Source != null)
					this.gbPanel.Visibility = Visibility.Visible;
				else
					this.gbPanel.Visibility = Visibility.Collapsed;
			}
			catch (Exception ex)
			{
				LogUtility.LogError("MainAssembly.RefreshPreviewPanel Exception: " + ex.Message);
				LogUtility.LogEx(ex);
			}
		}

		/// <summary>
		/// The source is not cleared first, but a null result still hides the group box.
		/// </summary>
		private void RefreshPreviewAssembly()
		{
			try
			{
				if (this.imgAssembly == null)
					return;
				this.imgAssembly.Source = BuildPreviews.BuildPreview(PeltelinSigns.CurAssembly);
				if (this.imgAssembly.Source != null)
					this.gbAssembly.Visibility = Visibility.Visible;
				else
					this.gbAssembly.Visibility = Visibility.Collapsed;
			}
			catch (Exception ex)
			{
				LogUtility.LogEx(ex);
			}
		}

		/// <summary>
		/// A null preview leaves the previous post image in place; there is no group box to toggle.
		/// </summary>
		private void RefreshPreviewPost()
		{
			try
			{
				if (this.imgPost == null)
				{
					return;
				}
				if (PeltelinSigns.CurAssembly == null)
				{
					return;
				}
				if (PeltelinSigns.CurAssembly.Post == null)
				{
					return;
				}
				BitmapImage bitmapImage = BuildPreviews.BuildPreview(PeltelinSigns.CurAssembly.Post);
				if (bitmapImage != null)
					this.imgPost.Source = bitmapImage;
			}
			catch (Exception ex)
			{
				LogUtility.LogEx(ex);
			}
		}

		/// <summary>
		/// When the name box loses focus, the name is made unique through GetNextAssemblyName. In
		/// edit mode the assembly is also renamed through EditAssembly.
		/// </summary>
		private void tbAssemblyName_LostFocus(object sender, RoutedEventArgs e)
		{
			try
			{
				string name = this.tbAssemblyName.Text;
				if (string.IsNullOrWhiteSpace(name))
					return;
				this.tbAssemblyName.Text = PeltelinSigns.GetNextAssemblyName(name);
				if (!(PeltelinSigns.Mode == "Edit"))
					return;
				PeltelinSigns.RenameAssembly(ref this.EditAssembly, this.tbAssemblyName.Text);
			}
			catch (Exception ex)
			{
				LogUtility.LogEx(ex);
			}
		}

		private void cbJustification_SelectionChanged(object sender, SelectionChangedEventArgs e)
		{
			if (!this.IsInitialized)
				return;
			this.RefreshPreviewAssembly();
		}

		/// <summary>
		/// Colours the location buttons for the current mode before the popup opens.
		/// </summary>
		private void buttonLocation_Click(object sender, RoutedEventArgs e)
		{
			try
			{
				this.SetLocationButtons();
				this.popupLocation.IsOpen = true;
			}
			catch (Exception ex)
			{
				LogUtility.LogEx(ex);
			}
		}

		/// <summary>
		/// Colours and enables the location buttons by mode. Relocate disables the source slot
		/// (yellow) and leaves the others usable. View enables only occupied slots, with the
		/// current one yellow. Create and edit enable all slots, yellow for the current one and
		/// green for occupied ones. Any other mode leaves the buttons untouched.
		/// </summary>
		private void SetLocationButtons()
		{
			try
			{
				using (this.Dispatcher.DisableProcessing())
				{
					List<Button>.Enumerator enumerator;
					if (this.panelMode == "Relocate")
					{
						enumerator = this.btnLocations.GetEnumerator();
						try
						{
							while (enumerator.MoveNext())
							{
								Button btn = enumerator.Current;
								if (this.relocateLocation == btn.Content.ToString())
								{
									btn.IsEnabled = false;
									btn.BorderBrush = Brushes.Yellow;
								}
								else if (PeltelinSigns.CurAssembly.Panels.Any<SignPanel>(a => a.Location == btn.Content.ToString()))
								{
									btn.IsEnabled = true;
									btn.BorderBrush = Brushes.Green;
								}
								else
								{
									btn.IsEnabled = true;
									btn.ClearValue(Control.BorderBrushProperty);
								}
							}
						}
						finally
						{
							enumerator.Dispose();
						}
					}
					else if (PeltelinSigns.Mode == "View")
					{
						enumerator = this.btnLocations.GetEnumerator();
						try
						{
							while (enumerator.MoveNext())
							{
								Button btn = enumerator.Current;
								if (PeltelinSigns.CurPanel.Location == btn.Content.ToString())
								{
									btn.IsEnabled = true;
									btn.BorderBrush = Brushes.Yellow;
								}
								else if (PeltelinSigns.CurAssembly.Panels.Any<SignPanel>(a => a.Location == btn.Content.ToString()))
								{
									btn.IsEnabled = true;
									btn.BorderBrush = Brushes.Green;
								}
								else
								{
									btn.IsEnabled = false;
									btn.ClearValue(Control.BorderBrushProperty);
								}
							}
						}
						finally
						{
							enumerator.Dispose();
						}
					}
					else if (PeltelinSigns.Mode == "Create" || PeltelinSigns.Mode == "Edit")
					{
						enumerator = this.btnLocations.GetEnumerator();
						try
						{
							while (enumerator.MoveNext())
							{
								Button btn = enumerator.Current;
								if (PeltelinSigns.CurPanel.Location == btn.Content.ToString())
									btn.BorderBrush = Brushes.Yellow;
								else if (PeltelinSigns.CurAssembly.Panels.Any<SignPanel>(a => a.Location == btn.Content.ToString()))
								{
									btn.BorderBrush = Brushes.Green;
								}
								else
								{
									btn.ClearValue(Control.BorderBrushProperty);
								}
								btn.IsEnabled = true;
							}
						}
						finally
						{
							enumerator.Dispose();
						}
					}
				}
			}
			catch (Exception ex)
			{
				LogUtility.LogEx(ex);
			}
		}

		/// <summary>
		/// Closing the popup ends relocation and restores the saved step text.
		/// </summary>
		private void popupLocation_Closed(object sender, EventArgs e)
		{
			this.tbStep.Text = this.lastStep;
			this.panelMode = "Normal";
		}

		/// <summary>
		/// Panel-bearing assemblies must exist in the drawing, and post-bearing ones must have a
		/// post there, before finishing. The first failure shows a message and returns false.
		/// </summary>
		private bool VerifyCanFinish()
		{
			if ((PeltelinSigns.CurAssembly.IsPanelAndPost || PeltelinSigns.CurAssembly.IsPanelOnly) && !PeltelinSigns.AssemblyExistsInDrawing(PeltelinSigns.CurAssembly.Name))
			{
				System.Windows.MessageBox.Show("Assembly not found in drawing.  Please add assembly to drawing before finishing assembly.");
				return false;
			}
			if ((PeltelinSigns.CurAssembly.IsPanelAndPost || PeltelinSigns.CurAssembly.IsPostOnly) && PeltelinSigns.FindPostFromAssemblyName(PeltelinSigns.CurAssembly.Name) == null)
			{
				System.Windows.MessageBox.Show("Post not found in drawing.  Please add post to drawing before finishing assembly.");
				return false;
			}
			return true;
		}

		private void btnFinish_Click(object sender, RoutedEventArgs e)
		{
			if (!this.VerifyCanFinish())
				return;
			this.ConfirmAssembly();
		}

		/// <summary>
		/// Returns to view mode with the same assembly selected. The name is saved first because
		/// InitializeState clears CurAssembly and re-imports the list. The assembly is then matched
		/// by exact name; if it is gone, nothing is selected.
		/// </summary>
		private void ConfirmAssembly()
		{
			try
			{
				this.tbStep.Text = string.Empty;
				string assemblyName = PeltelinSigns.CurAssembly.Name;
				PeltelinSigns.Mode = "View";
				this.InitializeState();
				this.cbAssemblies.SelectedItem = null;
				if (PeltelinSigns.Assemblies.Any<SignAssembly>(a => a.Name == assemblyName))
					this.cbAssemblies.SelectedItem = PeltelinSigns.Assemblies.First<SignAssembly>(a => a.Name == assemblyName);
				this.SetAssemblyFromSelected();
			}
			catch (Exception ex)
			{
				LogUtility.LogEx(ex);
			}
		}

		/// <summary>
		/// Drops the edit copy, current assembly, panel and connect cell, re-reads the assemblies
		/// from the drawing and clears the location button colours.
		/// </summary>
		private void InitializeState()
		{
			this.EditAssembly = null;
			PeltelinSigns.CurAssembly = null;
			PeltelinSigns.CurPanel = null;
			SignsApp.Assembly2ConnectCell = null;
			PeltelinSigns.ImportAssembliesFromDrawing();
			this.ClearAllPositions();
		}

		/// <summary>
		/// Opens the panel search popup; focus goes to its filter box when it opens.
		/// </summary>
		private void buttonPanelSearch_Click(object sender, RoutedEventArgs e)
		{
			try
			{
				this.popupPanelSearch.IsOpen = true;
			}
			catch (Exception ex)
			{
				LogUtility.LogEx(ex);
			}
		}

		private void popupPanelSearch_Opened(object sender, EventArgs e)
		{
			try
			{
				FocusManager.SetFocusedElement(this, this.tbPanelFilter);
				Keyboard.Focus(this.tbPanelFilter);
			}
			catch (Exception ex)
			{
				LogUtility.LogEx(ex);
			}
		}

		/// <summary>
		/// Every space-separated term must appear, ignoring case, in the application, class, name
		/// or description, and the first ten matches are shown. Two spaces in a row give an empty
		/// term, which IndexOf finds at 0, so it matches every definition.
		/// </summary>
		private void tbPanelFilter_TextChanged(object sender, TextChangedEventArgs e)
		{
			try
			{
				string filterText = ((TextBox)sender).Text;
				if (string.IsNullOrWhiteSpace(filterText))
				{
					this.lvPanels.ItemsSource = SignsApp.appSettings.panelDefs.Take<PanelDef>(10);
				}
				else
				{
					string[] searchStrings = filterText.Split(' ');
					this.lvPanels.ItemsSource = SignsApp.appSettings.panelDefs.Where<PanelDef>(a => searchStrings.All<string>(b => a.App.IndexOf(b, StringComparison.OrdinalIgnoreCase) >= 0 || a.ClassName.IndexOf(b, StringComparison.OrdinalIgnoreCase) >= 0 || a.PanelName.IndexOf(b, StringComparison.OrdinalIgnoreCase) >= 0 || a.PanelDesc.IndexOf(b, StringComparison.OrdinalIgnoreCase) >= 0)).Take<PanelDef>(10);
					foreach (GridViewColumn column in ((GridView)this.lvPanels.View).Columns)
					{
						// Setting a fixed width and then NaN makes each GridView column size
						// itself to the new rows.
						column.Width = column.ActualWidth;
						column.Width = double.NaN;
					}
				}
			}
			catch (Exception ex)
			{
				LogUtility.LogEx(ex);
			}
		}

		/// <summary>
		/// Picking a search result sets the application and class text, which drives the chain that
		/// refills cbName. It then chooses the name item that contains the panel name. The loop
		/// does not stop at a match, so the last containing item wins.
		/// </summary>
		private void lvPanels_MouseClick(object sender, MouseButtonEventArgs e)
		{
			try
			{
				if (sender == null)
					return;
				this.popupPanelSearch.IsOpen = false;
				PanelDef content = (PanelDef)((ListViewItem)sender).Content;
				this.cbApp.Text = content.App;
				this.cbClass.Text = content.ClassName;
				for (int index = 0; index < this.cbName.Items.Count; ++index)
				{
					if (this.cbName.Items[index].ToString().Contains(content.PanelName))
						this.cbName.Text = this.cbName.Items[index].ToString();
				}
			}
			catch (Exception ex)
			{
				LogUtility.LogEx(ex);
			}
		}

		/// <summary>
		/// Opens the post search popup, which filters postDefFilter by installation, mounting,
		/// state or pay item.
		/// </summary>
		private void buttonPostSearch_Click(object sender, RoutedEventArgs e)
		{
			try
			{
				this.popupPostSearch.IsOpen = true;
			}
			catch (Exception ex)
			{
				LogUtility.LogEx(ex);
			}
		}

		private void popupPostSearch_Opened(object sender, EventArgs e)
		{
			try
			{
				FocusManager.SetFocusedElement(this, this.tbPostFilter);
				Keyboard.Focus(this.tbPostFilter);
			}
			catch (Exception ex)
			{
				LogUtility.LogEx(ex);
			}
		}

		private void tbPostFilter_TextChanged(object sender, TextChangedEventArgs e)
		{
			try
			{
				string filterText = ((TextBox)sender).Text;
				if (string.IsNullOrWhiteSpace(filterText))
				{
					// An empty filter shows the first ten of the current post definitions, not the
					// unfiltered list.
					this.lvPosts.ItemsSource = this.postDefFilter.Take<PostDef>(10);
				}
				else
				{
					string[] searchStrings = filterText.Split(' ');
					this.lvPosts.ItemsSource = this.postDefFilter.Where<PostDef>(a => searchStrings.All<string>(b => a.Installation.IndexOf(b, StringComparison.OrdinalIgnoreCase) >= 0 || a.Mounting.IndexOf(b, StringComparison.OrdinalIgnoreCase) >= 0 || a.State.IndexOf(b, StringComparison.OrdinalIgnoreCase) >= 0 || a.PayItem.IndexOf(b, StringComparison.OrdinalIgnoreCase) >= 0)).Take<PostDef>(10);
					foreach (GridViewColumn column in ((GridView)this.lvPosts.View).Columns)
					{
						column.Width = column.ActualWidth;
						column.Width = double.NaN;
					}
				}
			}
			catch (Exception ex)
			{
				LogUtility.LogEx(ex);
			}
		}

		/// <summary>
		/// Copies the chosen post definition into the post combo boxes and the pay item text.
		/// </summary>
		private void lvPosts_MouseClick(object sender, MouseButtonEventArgs e)
		{
			try
			{
				if (sender == null)
					return;
				this.popupPostSearch.IsOpen = false;
				PostDef content = (PostDef)((ListViewItem)sender).Content;
				this.cbInstallation.Text = content.Installation;
				this.cbMounting.Text = content.Mounting;
				this.cbPostState.Text = content.State;
				this.cbSignType.Text = content.SignType;
				this.cbOption.Text = content.Option;
				this.tbPayItem.Text = content.PayItem;
			}
			catch (Exception ex)
			{
				LogUtility.LogEx(ex);
			}
		}

		private void tbAngle_PreviewTextInput(object sender, TextCompositionEventArgs e)
		{
			try
			{
				double angle = 0.0;
				char[] charArray = e.Text.Where<char>(c => char.IsDigit(c) || c == '-' || c == '.').ToArray<char>();
				// angle stays 0.0, so the range test always passes; only characters other than
				// digits, '-' and '.' are rejected here.
				if (!(e.Text != new string(charArray)))
				{
					if (angle > -360.0 && angle < 360.0)
						return;
					e.Handled = true;
					return;
				}
				e.Handled = true;
			}
			catch (Exception ex)
			{
				LogUtility.LogEx(ex);
				// Any error also rejects the typed input.
				e.Handled = true;
			}
		}

		/// <summary>
		/// Loads the assembly picked in cbAssemblies, or empty objects when nothing is picked,
		/// refreshes its panels from the drawing and shows it in view mode. postDefFilter is
		/// rebuilt from fsp with no area or width filter.
		/// </summary>
		private void SetAssemblyFromSelected()
		{
			try
			{
				this.postDefFilter.Clear();
				this.postDefFilter = this.fsp.GetPostDefs();
				if (this.cbAssemblies.SelectedItem == null)
				{
					PeltelinSigns.CurAssembly = new SignAssembly();
					PeltelinSigns.CurPanel = new SignPanel();
				}
				else
				{
					SignAssembly selectedItem = (SignAssembly)this.cbAssemblies.SelectedItem;
					PeltelinSigns.CurAssembly = new SignAssembly();
					PeltelinSigns.CurPanel = new SignPanel();
					List<long> assemblyPanelIds = PeltelinSigns.GetAssemblyPanelIds(selectedItem.Name);
					int panelIndex = 0;
					// panelIndex advances only on valid panel elements, so panel data is copied in order
					// onto the first panels of the selected assembly; extra ids beyond the panel
					// count are ignored.
					foreach (long id in assemblyPanelIds)
					{
						long idValue = id;
						ElementId elementId = new ElementId(ref idValue);
						PanelItemType panelItemType = new PanelItemType(SignsApp.GetActiveDgnModel().FindElementById(elementId));
						if (panelItemType.IsValid && selectedItem.Panels.Count > panelIndex)
						{
							selectedItem.Panels[panelIndex].AssemblyName = panelItemType.AssemblyName;
							selectedItem.Panels[panelIndex].Application = panelItemType.panelApplication;
							selectedItem.Panels[panelIndex].PanelClass = panelItemType.PanelClass;
							selectedItem.Panels[panelIndex].PanelName = panelItemType.PanelName;
							selectedItem.Panels[panelIndex].PanelDescription = panelItemType.PanelDescription;
							selectedItem.Panels[panelIndex].PanelSize = panelItemType.PanelSize;
							selectedItem.Panels[panelIndex].State = panelItemType.State;
							string front = panelItemType.Front;
							// Front defaults to true and becomes false only for the text "false",
							// in any case.
							selectedItem.Panels[panelIndex].Front = true;
							if (front.ToLower() == "false")
								selectedItem.Panels[panelIndex].Front = false;
							selectedItem.Panels[panelIndex].Row = Convert.ToInt32(panelItemType.Row);
							selectedItem.Panels[panelIndex].Column = Convert.ToInt32(panelItemType.Column);
							selectedItem.Panels[panelIndex].Location = panelItemType.Location;
							selectedItem.Panels[panelIndex].PayItem = panelItemType.PayItemDescription;
							selectedItem.Panels[panelIndex].PayName = panelItemType.PayItemNumber;
							// Combined as "number - description".
							selectedItem.Panels[panelIndex].PanelOnlyPayItem = panelItemType.PayItemNumber + " - " + panelItemType.PayItemDescription;
							selectedItem.Panels[panelIndex].Units = panelItemType.UnitOfMeasure;
							selectedItem.Panels[panelIndex].PanelRotation = panelItemType.PanelRotation;
							SignPanel signPanel = new SignPanel();
							signPanel = selectedItem.Panels[panelIndex];
							// signPanel refers to the same object as the list entry, so SetFields
							// updates the assembly's panel.
							new FieldSetters().SetFields(id, ref signPanel);
							++panelIndex;
						}
					}
					PeltelinSigns.CurAssembly = selectedItem;
					if (PeltelinSigns.CurAssembly.Panels.Count != 0)
					{
						PeltelinSigns.CurPanel = PeltelinSigns.CurAssembly.Panels[0];
						// The current panel's state is stored in upper case.
						PeltelinSigns.CurPanel.State = PeltelinSigns.CurPanel.State.ToUpper();
					}
					else
					{
						PeltelinSigns.CurPanel = new SignPanel();
					}
					// Highlight and zoom depend on user settings; zooming first switches on the
					// configured view by key-in.
					if (Settings.Default.userHighlight)
						PeltelinSigns.HighlightAssembyInDrawing(PeltelinSigns.CurAssembly.Name);
					if (Settings.Default.userZoomUsed)
					{
						SignsApp.microstation.CadInputQueue.SendKeyin("view on " + Settings.Default.userZoomView);
						PeltelinSigns.ZoomAssemblyToView(PeltelinSigns.CurAssembly.Name);
					}
				}
				// Post values are saved before cbInstallation is cleared and refilled, and written
				// back afterwards. Whatever the clearing changes on the post is undone before the
				// combo boxes are set. State is kept in upper case.
				string installation = PeltelinSigns.CurAssembly.Post.Installation;
				string mounting = PeltelinSigns.CurAssembly.Post.Mounting;
				string upper = PeltelinSigns.CurAssembly.Post.State.ToUpper();
				string signType = PeltelinSigns.CurAssembly.Post.SignType;
				string option = PeltelinSigns.CurAssembly.Post.Option;
				string blockName = PeltelinSigns.CurAssembly.Post.BlockName;

				this.cbInstallation.Items.Clear();
				foreach (string installationName in this.postDefFilter.Select<PostDef, string>(a => a.Installation).Distinct<string>().ToList<string>())
				{
					this.cbInstallation.Items.Add(installationName);
				}
				
				PeltelinSigns.CurAssembly.Post.Installation = installation;
				PeltelinSigns.CurAssembly.Post.Mounting = mounting;
				PeltelinSigns.CurAssembly.Post.State = upper;
				PeltelinSigns.CurAssembly.Post.SignType = signType;
				PeltelinSigns.CurAssembly.Post.Option = option;
				PeltelinSigns.CurAssembly.Post.BlockName = blockName;
				this.AddAndSetToComboBox(installation, this.cbInstallation);
				this.AddAndSetToComboBox(mounting, this.cbMounting);
				this.AddAndSetToComboBox(signType, this.cbSignType);
				this.AddAndSetToComboBox(option, this.cbOption);
				this.AddAndSetToComboBox(blockName, this.cbPostCellName);
				this.tbPayItemName.Text = PeltelinSigns.CurAssembly.Post.PayItem;
				this.tbPayItem.Text = PeltelinSigns.CurAssembly.Post.PayName;
				// SetMode runs the view layout directly when the mode is already "View".
				this.SetMode("View");
				this.RefreshPreviews();
				this.tbStep.Text = string.Empty;
			}
			catch (Exception ex)
			{
				LogUtility.LogEx(ex);
			}
		}

		private void cbAssemblies_SelectionChanged(object sender, SelectionChangedEventArgs e)
		{
			if (!this.IsInitialized)
				return;
			this.SetAssemblyFromSelected();
		}

		/// <summary>
		/// Clears the step text and requests a mode. When the mode changes, it only assigns
		/// PeltelinSigns.Mode. The layout methods are called here only when Mode already equals
		/// mode, with the same mapping as tbMode_TextChanged.
		/// </summary>
		public void SetMode(string mode)
		{
			this.lastStep = string.Empty;
			this.tbStep.Text = string.Empty;
			if (PeltelinSigns.Mode != mode)
				PeltelinSigns.Mode = mode;
			else if (PeltelinSigns.Mode == "View")
				this.SetModeView();
			else if (PeltelinSigns.Mode == "Create")
				this.SetModeCreate();
			else
				this.SetModeEdit();
		}

		/// <summary>
		/// Hovering an assembly in the picker highlights it in the drawing when highlighting is on;
		/// other items are ignored.
		/// </summary>
		private void ComboBoxItem_MouseMove(object sender, MouseEventArgs e)
		{
			if (!(sender is ComboBoxItem comboBoxItem) || !(comboBoxItem.Content is SignAssembly content1))
				return;
			if (Settings.Default.userHighlight)
				PeltelinSigns.HighlightAssembyInDrawing(content1.Name);
		}

		/// <summary>
		/// Removes any existing post of this assembly, checks the angle text, then starts the post
		/// placement command chosen the same way as in buttonSignPlacement_Click. An empty angle
		/// becomes "0.0"; text that does not parse as a double stops with a prompt.
		/// </summary>
		private void buttonPostPlacement_Click(object sender, RoutedEventArgs e)
		{
			try
			{
				this.tbStep.Text = "";
				PeltelinSigns.DeletePostByAssemblyname(PeltelinSigns.CurAssembly.Name);
				ToolboxCommon.HighlightStep(this.tbStep, "Foreground.Color", true);
				if (string.IsNullOrWhiteSpace(this.tbAngle.Text))
					this.tbAngle.Text = "0.0";
				else if (!double.TryParse(this.tbAngle.Text, out double _))
				{
					ToolboxCommon.HighlightStep(this.lblAngle, "Foreground.Color", false);
					this.tbStep.Text = "Set angle before continuing.";
					ToolboxCommon.HighlightStep(this.tbStep, "Foreground.Color", false);
					return;
				}
				if (Settings.Default.userActiveAlignmentName.Trim().Length > 0)
					SignsApp.microstation.CommandState.StartPrimitive((Bentley.Interop.MicroStationDGN.IPrimitiveCommandEvents)new DrawPostAlignment(), false);
				else if (Settings.Default.userRotation == "Absolute")
					SignsApp.microstation.CommandState.StartPrimitive((Bentley.Interop.MicroStationDGN.IPrimitiveCommandEvents)new DrawSignPost(), false);
				else
					SignsApp.microstation.CommandState.StartLocate((Bentley.Interop.MicroStationDGN.ILocateCommandEvents) new DrawPostAlignmentLocate());
			}
			catch (Exception ex)
			{
				LogUtility.LogEx(ex);
			}
		}

		/// <summary>
		/// Starts relocation for the right-clicked location button. The context menu's
		/// PlacementTarget is that button, its content is the source location, and the current step
		/// text is kept for restoring.
		/// </summary>
		private void miRelocate_Click(object sender, RoutedEventArgs e)
		{
			try
			{
				Button placementTarget = (Button)((ContextMenu)((MenuItem)sender).Parent).PlacementTarget;
				this.relocateLocation = placementTarget.Content.ToString();
				this.lastStep = this.tbStep.Text;
				this.tbStep.Text = "Select relocate location.";
				ToolboxCommon.HighlightStep(this.tbStep, "Foreground.Color", true);
				this.panelMode = "Relocate";
				this.SetLocationButtons();
			}
			catch (Exception ex)
			{
				LogUtility.LogError("ToolboxAssembly - miRelocate_Click: " + ex.Message);
			}
		}

		/// <summary>
		/// Removes the panel at the right-clicked location and frees its button. When the location
		/// box showed the current panel's location, the first remaining panel, or a new empty one,
		/// becomes current.
		/// </summary>
		private void miRemove_Click(object sender, RoutedEventArgs e)
		{
			try
			{
				Button placementTarget = (Button)((ContextMenu)((MenuItem)sender).Parent).PlacementTarget;
				placementTarget.IsEnabled = true;
				placementTarget.ClearValue(Control.BorderBrushProperty);
				bool isShownPanel = this.tbLocation.Text == PeltelinSigns.CurPanel.Location;
				string location = placementTarget.Content.ToString();
				if (PeltelinSigns.CurAssembly.Panels.Any<SignPanel>(a => a.Location == location))
					PeltelinSigns.CurAssembly.Panels.Remove(PeltelinSigns.CurAssembly.Panels.First<SignPanel>(a => a.Location == location));
				if (isShownPanel)
					PeltelinSigns.CurPanel = PeltelinSigns.CurAssembly.Panels.Count != 0
						? PeltelinSigns.CurAssembly.Panels[0]
						: new SignPanel();
				this.RefreshPreviewAssembly();
			}
			catch (Exception ex)
			{
				LogUtility.LogError("ToolboxAssembly - miRemove_Click: " + ex.Message);
			}
		}

		/// <summary>
		/// The chosen cell name becomes the post's block name.
		/// </summary>
		private void cbPostCellName_SelectionChanged(object sender, SelectionChangedEventArgs e)
		{
			if (!this.IsInitialized || this.cbPostCellName.SelectedItem == null)
				return;
			PeltelinSigns.CurAssembly.Post.BlockName = this.cbPostCellName.SelectedItem.ToString();
			this.RefreshPreviewPost();
		}

		private void CbPanelState_SelectionChanged(object sender, SelectionChangedEventArgs e)
		{
			if (!this.IsInitialized)
				return;
			this.RefreshPreviewPanel();
		}

		/// <summary>
		/// Stores the picked angle in the user settings.
		/// </summary>
		private void OnRotationAngleSelected(double rotationAngle) => Settings.Default.userAngle = rotationAngle;

		/// <summary>
		/// Starts the two-point rotation tool; its result arrives in OnRotationAngleSelected.
		/// </summary>
		private void ImageAngleByTwoPoints_MouseDown(object sender, MouseButtonEventArgs e) => RotationAngle.InstallNewInstance(new RotationAngleSelected(this.OnRotationAngleSelected));

		/// <summary>
		/// Selects the picked alignment by name in the Alignment list. A name not in the list gives
		/// index -1, which leaves nothing selected, and a null alignment is ignored.
		/// </summary>
		private void OnAlignmentSelected(Bentley.RalmeNo.GeometryModel.SDK.Alignment alignment)
		{
			if ((ConsensusItem)alignment == (ConsensusItem)null)
				return;
			List<string> stringList = new List<string>();
			foreach (object item in this.Alignment.Items)
				stringList.Add(item.ToString());
			this.Alignment.SelectedIndex = stringList.FindIndex(x => x.Equals(alignment.Name));
		}

		private void ImageAlignment_MouseDown(object sender, MouseButtonEventArgs e) => SelectAlignment.InstallNewInstance(new AlignmentSelected(this.OnAlignmentSelected));

		private void ImageRefresh_MouseDown(object sender, MouseButtonEventArgs e) => AlignmentUtility.SetAlignmentNames(this);

		/// <summary>
		/// Selects the picked assembly by exact name, which loads it through
		/// cbAssemblies_SelectionChanged, then switches to edit mode. Clearing the selection first
		/// also fires that handler when something was selected.
		/// </summary>
		private void OnAssemblySelected(string assemblyName)
		{
			this.cbAssemblies.SelectedItem = null;
			if (PeltelinSigns.Assemblies.Any<SignAssembly>(a => a.Name == assemblyName))
				this.cbAssemblies.SelectedItem = PeltelinSigns.Assemblies.First<SignAssembly>(a => a.Name == assemblyName);
			if (this.cbAssemblies.SelectedItem == null)
				return;
			PeltelinSigns.Mode = "Edit";
			this.SetModeEdit();
		}

		private void ImageSelectAssembly_MouseDown(object sender, MouseButtonEventArgs e) => SelectAssembly.InstallNewInstance(new AssemblySelected(this.OnAssemblySelected));

		/// <summary>
		/// Applies the alignment stored in userActiveAlignmentName once the list has a non-empty
		/// selection; the selected value is only checked, not passed on.
		/// </summary>
		private void Alignment_SelectionChanged(object sender, SelectionChangedEventArgs e)
		{
			if (!this.IsInitialized)
				return;
			try
			{
				if (this.Alignment.SelectedValue == null)
				{
					LogUtility.LogError("Alignment_SelectionChanged: this.Alignment.SelectedValue");
				}
				else if (string.IsNullOrEmpty(this.Alignment.SelectedValue.ToString()))
				{
					LogUtility.LogError("Alignment_SelectionChanged: this.Alignment.SelectedValue.ToString is null or empty");
				}
				else
				{
					LogUtility.LogDebug("userActiveAlignmentName = " + Settings.Default.userActiveAlignmentName);
					AlignmentUtility.SetCurrentAlignmentFromName(Settings.Default.userActiveAlignmentName);
				}
			}
			catch (Exception ex)
			{
				LogUtility.LogEx(ex);
			}
		}

		/// <summary>
		/// Rotation can change every preview, so all three are redrawn.
		/// </summary>
		private void CbPanelRotation_SelectionChanged(object sender, SelectionChangedEventArgs e)
		{
			if (!this.IsInitialized)
				return;
			this.RefreshPreviews();
		}

		/// <summary>
		/// Removes the selected pay item by its list index.
		/// </summary>
		private void RemovePayItem_Click(object sender, RoutedEventArgs e) => PayItemSelectionEvents.RemovePayItem(this.payItemsListView.SelectedIndex);

		private void AppendPayItem_Click(object sender, RoutedEventArgs e) => PayItemSelectionEvents.AppendPayItem();

		/// <summary>
		/// Copies typed or chosen size text into the current panel; ignored when there is no
		/// current panel.
		/// </summary>
		private void cbSize_TextChanged(object sender, TextChangedEventArgs e)
		{
			if (PeltelinSigns.CurPanel == null)
				return;
			ComboBox comboBox = sender as ComboBox;
			PeltelinSigns.CurPanel.PanelSize = comboBox.Text;
		}

		/// <summary>
		/// Opens the pay item dialog for signing items. On OK, the selected item's id becomes the
		/// post's pay item and its description the pay name.
		/// </summary>
		private void ButtonPayItem_Click(object sender, RoutedEventArgs e)
		{
			PayItemDatabaseWindow payItemDatabaseWindow = new PayItemDatabaseWindow("Signing");
			payItemDatabaseWindow.ShowDialog();
			if (payItemDatabaseWindow.DialogResult != true)
				return;
			PeltelinSigns.CurAssembly.Post.PayItem = payItemDatabaseWindow.SelectedPayItem2.attributes.Id;
			PeltelinSigns.CurAssembly.Post.PayName = payItemDatabaseWindow.SelectedPayItem2.attributes.Description;
		}
	}
}
