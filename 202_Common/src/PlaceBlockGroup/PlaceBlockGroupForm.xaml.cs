/*
 * Collects the settings for placing a group of up to three blocks (upstream, center and
 * downstream) along an alignment, and starts the interactive placement command.
 * Properties.Settings.Default is the shared state: every picker, drop-down, pattern load and
 * validation step reads or writes the same per-slot keys (cell name, display member, library,
 * offsets, custom-cell fields and enable flags). For each slot, a choice resolves its category in
 * the flattened category list and its pay item, stores that pay item on PayItemUtility and
 * refreshes the preview image. Patterns copy these settings to and from a Pattern object.
 * ButtonPlacePattern_Click validates the settings, copies the extra pay items into the Program
 * lists and hands control to PlaceCellsAtCursor.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media.Imaging;
using System.Text.RegularExpressions;
using System.IO;
using System.Windows.Media;
using Common;
using CSBentley = Bentley.Interop.MicroStationDGN;
using RalmeNoAlignment = Bentley.RalmeNo.GeometryModel.SDK.Alignment;
using Microsoft.Win32;
using SelectAlignment = Common.SelectAlignment;
using PlaceBlockGroup.ProjectWise;
using static Bentley.Interop.MicroStationDGN.CommandStateLocate;

namespace PlaceBlockGroup
{
	/// <summary>
	/// Interaction logic for PlaceBlockGroupForm.xaml
	/// </summary>
	public partial class PlaceBlockGroupForm : UserControl, INotifyPropertyChanged
	{
		/// <summary>
		/// Set to true only at the end of a constructor run that succeeds. An early return for a
		/// missing database, or any exception, leaves it false, and then the drop-down LostFocus
		/// handlers do nothing.
		/// </summary>
		private bool isinitialized = false;

		/// <summary>
		/// Pay item database loaded in the constructor. When it is null, the Fill*CellCombo methods
		/// and OpenPID return early, so no database-backed blocks can be chosen.
		/// </summary>
		public PayitemDatabase pid;

		/// <summary>
		/// Last alignment resolved by AlignmentCombo_SelectionChanged. It is kept in step with
		/// Alignment and passed to OnAlignmentSelected.
		/// </summary>
		private RalmeNoAlignment selAlignment;

		/// <summary>
		/// Passed by ref as the starting value to AlignmentUtility.SetCurrentAlignmentFromName, and
		/// replaced only when that lookup succeeds.
		/// </summary>
		public RalmeNoAlignment Alignment { get; set; }

		/// <summary>
		/// Working list for the center slot. ButtonPlacePattern_Click fills it with the drop-down
		/// selection plus the extra list-view items, and clears it after the placement command
		/// starts.
		/// </summary>
		private ObservableCollection<Block> payItemsList;
		public ObservableCollection<Block> PayItemsList { get => payItemsList; set { payItemsList = value; NotifyPropertyChanged(); } }

		/// <summary>
		/// Working list for the upstream slot. It follows the same fill-then-clear cycle as
		/// payItemsList, driven by payItemsListView1.
		/// </summary>
		private ObservableCollection<Block> payItemsList1;
		public ObservableCollection<Block> PayItemsList1 { get => payItemsList1; set { payItemsList1 = value; NotifyPropertyChanged(); } }

		/// <summary>
		/// Working list for the downstream slot. It follows the same fill-then-clear cycle as
		/// payItemsList, driven by payItemsListView2.
		/// </summary>
		private ObservableCollection<Block> payItemsList2;
		public ObservableCollection<Block> PayItemsList2 { get => payItemsList2; set { payItemsList2 = value; NotifyPropertyChanged(); } }

		/// <summary>
		/// Justification choices, rebuilt by UpdateJustificationCellItems whenever the end-cell
		/// checkboxes change. The constructor assigns the field directly, so no PropertyChanged is
		/// raised for that first instance.
		/// </summary>
		private ObservableCollection<string> justificationCellItems;
		public ObservableCollection<string> JustificationCellItems { get => justificationCellItems; set { justificationCellItems = value; NotifyPropertyChanged(); } }

		/// <summary>
		/// Edge justification choices, cleared and refilled by UpdateJustificationEdgeItems.
		/// </summary>
		private ObservableCollection<string> justificationEdgeItems;
		public ObservableCollection<string> JustificationEdgeItems { get => justificationEdgeItems; set { justificationEdgeItems = value; NotifyPropertyChanged(); } }

		/// <summary>
		/// Blocks offered in the upstream drop-down. When it is filled by FillUpstreamCellCombo or
		/// BrowseUpstreamCell_Click, its first entry is the empty block from
		/// Block.CreateEmptyBlock.
		/// </summary>
		private ObservableCollection<Block> upstreamBlockCollection;
		public ObservableCollection<Block> UpStreamBlockCollection { get => upstreamBlockCollection; set { upstreamBlockCollection = value; NotifyPropertyChanged(); } }

		/// <summary>
		/// Blocks offered in the center drop-down, filled in the same way: an empty block first,
		/// then blocks from one category or from the database window.
		/// </summary>
		private ObservableCollection<Block> centerBlockCollection;
		public ObservableCollection<Block> CenterBlockCollection { get => centerBlockCollection; set { centerBlockCollection = value; NotifyPropertyChanged(); } }

		/// <summary>
		/// Blocks offered in the downstream drop-down. Its placeholder-first layout matches the
		/// other two slots.
		/// </summary>
		private ObservableCollection<Block> downstreamBlockCollection;
		public ObservableCollection<Block> DownStreamBlockCollection { get => downstreamBlockCollection; set { downstreamBlockCollection = value; NotifyPropertyChanged(); } }

		/// <summary>
		/// Spacing style names shown in SpacingStyleORD. Their order must match SpacingStyleName,
		/// because EnableControlsBySpacingStyle compares SelectedIndex against the enum values.
		/// </summary>
		private ObservableCollection<string> spacingStyleItems;
		public ObservableCollection<string> SpacingStyleItems { get => spacingStyleItems; set { spacingStyleItems = value; NotifyPropertyChanged(); } }

		/// <summary>
		/// Loads an image from the Properties/images folder of the PlaceCellGroupORD assembly
		/// through a pack URI. On any failure it logs the exception and returns null, so the target
		/// Image simply shows nothing.
		/// </summary>
		private ImageSource GetImageSourceFromResource(string psResourceName)
		{
			ImageSource lImageSource = null;
			try
			{
				lImageSource = BitmapFrame.Create(new Uri($"pack://application:,,,/PlaceCellGroupORD;component/Properties/images/{psResourceName}", UriKind.RelativeOrAbsolute));
			}
			catch (Exception loEx)
			{
				LogUtility.LogEx(loEx);
			}
			return lImageSource;
		}

		/// <summary>
		/// Indexes into spacingStyleItems. With no end cell enabled, the six entries line up in
		/// order from Increment (0) to Each Vertex (5). With an end cell enabled, only Increment
		/// (0) and Once (1) exist, and those two indices still match.
		/// </summary>
		enum SpacingStyleName : int
		{
			INCREMENT,
			ONCE,
			EVEN,
			MAXSPACING,
			ENDPOINTS,
			VERTICES
		}

		/// <summary>
		/// Every category and subcategory of the database in depth-first order, built once by
		/// GetCategories. Every category lookup in this form scans this list.
		/// </summary>
		List<Category> masterListOfCategories = new List<Category>();

		/// <summary>
		/// When payItemNumber is given, the center slot starts with that pay item's block through
		/// InitFromPayItemNumber; null means no preselection.
		/// </summary>
		public PlaceBlockGroupForm(string? payItemNumber = null)
		{
			try
			{
				isinitialized = false;

				InitializeComponent();
				setFormTheme();

				// Clearing the custom-draw flags makes validation and pattern saving treat all
				// three slots as database blocks until a custom/pay item toggle button is clicked.
				Properties.Settings.Default.userCustomDownstreamDraw = false;
				Properties.Settings.Default.userCustomUpstreamDraw = false;
				Properties.Settings.Default.userCustomCenterDraw = false;

				ImageAlignmentC3d.Source =
					GetImageSourceFromResource(@"alignment.png");

				ImageAlignment.Source =
					GetImageSourceFromResource(@"alignment.png");

				ImageRefreshC3d.Source =
					GetImageSourceFromResource(@"Refresh.png");

				ImageRefresh.Source =
					GetImageSourceFromResource(@"Refresh.png");

				// Only the ORD location panel is shown; the C3D panel is hidden but still
				// populated by the alignment handlers.
				ExpanderLocationORD.Visibility = Visibility.Visible;
				ExpanderLocationC3D.Visibility = Visibility.Hidden;
				// Alignment names must be loaded into the combo before the stored alignment can be
				// selected in it.
				AlignmentUtility.SetAlignmentNames(AlignmentCombo);
				AlignmentUtility.SetAlignmentComboboxSelection(AlignmentCombo, Properties.Settings.Default.userSelectedAlignment);

				// PayItemItemTypes setup runs against the active design file before any blocks are
				// built from the database.
				PayItemItemTypes pi = new PayItemItemTypes();
				pi.Create();
				pi.CreateLightPole();
				pi.CreateLoadCenter();
				pi.AlignmentPropertyUpdater(Program.ActiveDgnFile);

				DataContext = this;   // Instance must be a DependencyObject, e.g. the UserControl
				// These fields are assigned directly rather than through their properties, so no
				// change notification fires. They must exist before UpdateSpacingStyle and
				// UpdateJustificationCellItems call Clear on them below.
				justificationCellItems = new ObservableCollection<string>();
				spacingStyleItems = new ObservableCollection<string>();
				payItemsList = new ObservableCollection<Block>();
				payItemsList1 = new ObservableCollection<Block>();
				payItemsList2 = new ObservableCollection<Block>();
				upstreamBlockCollection = new ObservableCollection<Block>();
				centerBlockCollection = new ObservableCollection<Block>();
				downstreamBlockCollection = new ObservableCollection<Block>();

				pid = PayItemDBUtility.InitializePayItemDatabase();
				// Without a database the constructor stops here. The settings reset, the list
				// building and isinitialized = true are all skipped, which leaves the guarded
				// handlers inactive.
				if (pid == null)
				{
					string emessage = "Could not find the pay item database. Check that the pay item database exists and running program again.";
					System.Windows.Forms.MessageBox.Show(emessage);
					LogUtility.LogError("PBG - PlaceBlockGroupForm(): " + emessage);
					return;
				}

				PayItemDBUtility.InitializeAECMergeDatabase();
				// Flattens the database's category tree into masterListOfCategories, which must
				// happen before any Find* lookup.
				GetCategories(pid.Categories);

				// Wipes every stored slot selection, library and custom-cell value so the form
				// opens empty. These are in-memory changes; they are written to disk only by a
				// later Settings.Save call.
				Properties.Settings.Default.userUpstreamCell = "";
				Properties.Settings.Default.userUpstreamDisplayMember = "";
				Properties.Settings.Default.userUpstreamLibrary = "";

				Properties.Settings.Default.userCenterCell = "";
				Properties.Settings.Default.userCenterDisplayMember = "";
				Properties.Settings.Default.userCenterLibrary = "";

				Properties.Settings.Default.userDownstreamCell = "";
				Properties.Settings.Default.userDownstreamDisplayMember = "";
				Properties.Settings.Default.userDownStreamLibrary = "";

				Properties.Settings.Default.userCenterLib = "";
				Properties.Settings.Default.userUpstreamLib = "";
				Properties.Settings.Default.userDownstreamLib = "";

				Properties.Settings.Default.userCustomDownstreamCellName = "";
				Properties.Settings.Default.userCustomCenterCellName = "";
				Properties.Settings.Default.userCustomUpstreamCellName = "";

				Properties.Settings.Default.userCustomUpstreamPayItemNumber = "";
				Properties.Settings.Default.userCustomUpstreamPayItemDesc = "";

				Properties.Settings.Default.userCustomCenterPayItemNumber = "";
				Properties.Settings.Default.userCustomCenterPayItemDesc = "";

				Properties.Settings.Default.userCustomDownstreamPayItemNumber = "";
				Properties.Settings.Default.userCustomDownstreamPayItemDesc = "";

				Properties.Settings.Default.userCustomUpstreamUOM = "";
				Properties.Settings.Default.userCustomCenterUOM = "";
				Properties.Settings.Default.userCustomDownstreamUOM = "";

				Properties.Settings.Default.userCustomCenterLib = "";
				Properties.Settings.Default.userCustomUpstreamLib = "";
				Properties.Settings.Default.userCustomDownstreamLib = "";

				// These lists depend on the end-cell checkboxes, so they are rebuilt here from
				// whatever state the checkboxes have at this point.
				UpdateSpacingStyle();
				UpdateJustificationCellItems();
				UpdateBufferDistancesIsEnabled();

				UpstreamImage.Source = null;
				CenterImage.Source = null;
				DownstreamImage.Source = null;

				// Both end slots start disabled. This is the state the validation and
				// pattern-saving code sees until the user enables them.
				Properties.Settings.Default.userEnableUpstreamCell = false;
				Properties.Settings.Default.userEnableDownstreamCell = false;

				// Runs last so the preselected center block is not wiped by the reset above.
				InitFromPayItemNumber(payItemNumber);

				isinitialized = true;
			}
			catch (Exception ex)
			{
				LogUtility.LogEx(ex);
			}

            // Subscribed outside the try block, so the additional-pay-items control gets themed on
            // every Loaded event even if setup failed. setPayItemTheme clears that control's
            // dictionaries first, so repeated loads do not stack themes.
            Loaded += (s, e) => { setPayItemTheme(PBGPayItemsControl);  };

		}



		/// <summary>
		/// Chooses the light or dark theme dictionary from the MicroStation dark-theme preference,
		/// where 0 means light. Clearing MergedDictionaries first guarantees a single theme is
		/// merged. In dark mode the three unit-of-measure controls also get a white foreground.
		/// </summary>
		public void setFormTheme()
		{
			try
			{
				this.Resources.MergedDictionaries.Clear();

				// GetCExpressionValue returns an object, which is cast to int for the comparison
				// with 0.
				var themeColor = Program.microstation.GetCExpressionValue("userPrefsP->flags.useDarkTheme", null);
				string resourceLocater = (int)themeColor == 0 ? @"pack://application:,,,/PlaceCellGroupORD;component/Forms/ThemeLightMS.xaml" :
																@"pack://application:,,,/PlaceCellGroupORD;component/Forms/ThemeDark.xaml";
				ResourceDictionary theme = new ResourceDictionary() { Source = new Uri(resourceLocater, UriKind.Absolute) };
				this.Resources.MergedDictionaries.Add(theme);

                if ((int)themeColor != 0)
                {
					this.CustomUnitOfMeasureUpstream.Foreground = Brushes.White;
					this.CustomUnitOfMeasureDownstream.Foreground = Brushes.White;
					this.CustomUnitOfMeasure.Foreground = Brushes.White;
				}
			}
			catch (Exception e)
			{
				Program.LogEx(e);
			}
		}

        /// <summary>
        /// Applies the same light or dark dictionary to the additional-pay-items control. In dark
        /// mode it also builds one GridViewColumnHeader style and stores it under that type key in
        /// each of the three list views, so it acts as their implicit header style.
        /// </summary>
        public void setPayItemTheme(AdditionalPayItems payItems)
        {
			payItems.Resources.MergedDictionaries.Clear();

			var themeColor = Program.microstation.GetCExpressionValue("userPrefsP->flags.useDarkTheme", null);
			string resourceLocater = (int)themeColor == 0 ? @"pack://application:,,,/PlaceCellGroupORD;component/Forms/ThemeLightMS.xaml" :
															@"pack://application:,,,/PlaceCellGroupORD;component/Forms/ThemeDark.xaml";
			ResourceDictionary theme = new ResourceDictionary() { Source = new Uri(resourceLocater, UriKind.Absolute) };
			payItems.Resources.MergedDictionaries.Add(theme);

			if ((int)themeColor != 0)
			{
				// A single Style instance is shared by all three list views; changing its setters
				// here changes every header.
				System.Windows.Style GridViewColumnHeaderStyle = new System.Windows.Style(typeof(GridViewColumnHeader));
				GridViewColumnHeaderStyle.Setters.Add(
					new Setter(BackgroundProperty, new SolidColorBrush(Color.FromRgb(68, 68, 68))));
				GridViewColumnHeaderStyle.Setters.Add(
					new Setter(ForegroundProperty, Brushes.White));
				GridViewColumnHeaderStyle.Setters.Add(
					new Setter(FontWeightProperty, FontWeights.Bold));
				GridViewColumnHeaderStyle.Setters.Add(
					new Setter(HorizontalContentAlignmentProperty, System.Windows.HorizontalAlignment.Left));
				payItems.payItemsListView.Resources[typeof(GridViewColumnHeader)] = GridViewColumnHeaderStyle;
				payItems.payItemsListView1.Resources[typeof(GridViewColumnHeader)] = GridViewColumnHeaderStyle;
				payItems.payItemsListView2.Resources[typeof(GridViewColumnHeader)] = GridViewColumnHeaderStyle;
			}
		}

		/// <summary>
		/// Adds the dark dictionary when Windows is in dark mode, without clearing first. Later
		/// merged dictionaries win for duplicate keys, so this overrides the MicroStation-based
		/// theme, and each Loaded event adds another copy.
		/// </summary>
		private void Form_Loaded(object sender, System.Windows.RoutedEventArgs e)
		{
			try
			{
				if (ThemeUtility.IsWindowsInDarkMode())
				{
					this.Resources.MergedDictionaries.Add(new ResourceDictionary() { Source = new Uri("pack://application:,,,/PlaceCellGroupORD;component/Forms/ThemeDark.xaml", UriKind.Absolute) });
				}
			}
			catch (Exception ex)
			{
				LogUtility.LogEx(ex);
			}
		}

		/// <summary>
		/// Preselects the center slot from a pay item number. A missing number shows a message and
		/// leaves the slot empty. Otherwise it stores the block's name, display member and library
		/// and saves the settings. If the category is found, the drop-down is refilled with that
		/// category's blocks and the preview is drawn.
		/// </summary>
		private void InitFromPayItemNumber(string? payItemNumber)
		{
			if (payItemNumber == null)
			{
				return;
			}

			PayItem pi = pid.GetPayItem(payItemNumber);
			if (pi == null)
			{
				MessageBox.Show(string.Format("InitFromPayItemNumber() PayItem Number {0} not found in the Pay Item Database.", payItemNumber));
				return;
			}

			centerBlockCollection.Clear();
			// If no category is found below, this placeholder is all the center drop-down holds.
			centerBlockCollection.Add(Block.CreateEmptyBlock(Properties.Settings.Default.userSelectedAlignment));

			Block b = Block.BuildPIBlock(pi, Properties.Settings.Default.userSelectedAlignment);
			Properties.Settings.Default.userCenterCell = b.Name;
			Properties.Settings.Default.userCenterDisplayMember = b.BlockDisplayMember;
			Properties.Settings.Default.userCenterLibrary = b.LibraryFilePath;
			// Persisted before the category lookup, so the chosen center block survives even when
			// the lookup below returns early.
			Properties.Settings.Default.Save();

			Category? category = FindCategoryFromBlockMemberDisplay(Properties.Settings.Default.userCenterDisplayMember, Properties.Settings.Default.userCenterCell);
			if (category == null)
				return;

			PayItemUtility.CenterPayItem = FindPayItemFromCellNameAndCategory(category, Properties.Settings.Default.userCenterCell, Properties.Settings.Default.userCenterDisplayMember);

			// Guards against being called before the XAML element exists.
			if (CenterImage == null)
				return;

			CenterImage.Source = null;
			FillCenterCellCombo();
			PopulateActiveCenterCellImage();

		}

		/// <summary>
		/// Redraws the upstream preview from the stored library, cell and field values, then
		/// re-resolves the upstream pay item. If no category matches,
		/// PayItemUtility.UpstreamPayItem keeps its previous value.
		/// </summary>
		private void PopulateActiveUpStreamCellImage()
		{
			if (UpstreamImage == null)
				return;

			UpstreamImage.Source = null;
			// A null result leaves the image blank rather than showing a stale preview.
			BitmapImage? cellimage = PreviewUtility.Cell(Properties.Settings.Default.userUpstreamLibrary,
														Properties.Settings.Default.userUpstreamCell,
														Properties.Settings.Default.userUpstreamField);
			if (cellimage != null)
				UpstreamImage.Source = cellimage;

			Category? category = FindCategoryFromBlockMemberDisplay(Properties.Settings.Default.userUpstreamDisplayMember, Properties.Settings.Default.userUpstreamCell);
			if (category == null)
				return;

			PayItemUtility.UpstreamPayItem = FindPayItemFromCellNameAndCategory(category, Properties.Settings.Default.userUpstreamCell, Properties.Settings.Default.userUpstreamDisplayMember);
		}

		/// <summary>
		/// Previews the custom upstream cell from the custom library path.
		/// AdjustCustomLibraryPathForPW may rewrite the userCustomLibrary setting as a side effect.
		/// </summary>
		private void PopulateActiveUpStreamCustomCellImage()
		{
			ImageCustomUpstream.Source = null;
			BitmapImage? cellimage = null;
			cellimage = PreviewUtility.Cell(AdjustCustomLibraryPathForPW(),
												Properties.Settings.Default.userCustomUpstreamCellName,
												"");
			if (cellimage != null)
				ImageCustomUpstream.Source = cellimage;
		}

		/// <summary>
		/// Sets a zero-degree rotation inside a new TransformGroup, which replaces any
		/// RenderTransform already on the image with an identity transform.
		/// </summary>
		private void RotateImageForC3D(Image imageControl)
        {
			var rotateTransform = new RotateTransform();
			rotateTransform.Angle = 0;

			var transformGroup = new TransformGroup();
			transformGroup.Children.Add(rotateTransform);

			imageControl.RenderTransform = transformGroup;
		}

		/// <summary>
		/// Redraws the center preview and re-resolves PayItemUtility.CenterPayItem the same way as
		/// the upstream version. The pay item is unchanged when no category matches.
		/// </summary>
		private void PopulateActiveCenterCellImage()
		{
            if (CenterImage == null)
            {
				return;
			}

			CenterImage.Source = null;
			BitmapImage? cellimage = PreviewUtility.Cell(Properties.Settings.Default.userCenterLibrary,
														Properties.Settings.Default.userCenterCell,
														Properties.Settings.Default.userCenterField);
			if (cellimage != null)
				CenterImage.Source = cellimage;

			Category? category = FindCategoryFromBlockMemberDisplay(Properties.Settings.Default.userCenterDisplayMember, Properties.Settings.Default.userCenterCell);
			if (category == null)
				return;

			PayItemUtility.CenterPayItem = FindPayItemFromCellNameAndCategory(category, Properties.Settings.Default.userCenterCell, Properties.Settings.Default.userCenterDisplayMember);
		}

		/// <summary>
		/// Previews the custom center cell, with the same ProjectWise-adjusted library path as the
		/// other custom previews.
		/// </summary>
		private void PopulateActiveCenterCustomCellImage()
		{
			CenterImageCustom.Source = null;
			BitmapImage? cellimage = null;
			cellimage = PreviewUtility.Cell(AdjustCustomLibraryPathForPW(),
													 Properties.Settings.Default.userCustomCenterCellName,
													 "");
			if (cellimage != null)
				CenterImageCustom.Source = cellimage;
		}

		/// <summary>
		/// Redraws the downstream preview and re-resolves PayItemUtility.DownstreamPayItem. The
		/// stored library key here is userDownStreamLibrary, with a capital S.
		/// </summary>
		private void PopulateActiveDownStreamCellImage()
		{
			if (DownstreamImage == null)
				return;

			DownstreamImage.Source = null;
			BitmapImage? cellimage = PreviewUtility.Cell(Properties.Settings.Default.userDownStreamLibrary,
														Properties.Settings.Default.userDownstreamCell,
														Properties.Settings.Default.userDownstreamField);
			if (cellimage != null)
				DownstreamImage.Source = cellimage;

			Category? category = FindCategoryFromBlockMemberDisplay(Properties.Settings.Default.userDownstreamDisplayMember, Properties.Settings.Default.userDownstreamCell);
			if (category == null)
				return;

			PayItemUtility.DownstreamPayItem = FindPayItemFromCellNameAndCategory(category, Properties.Settings.Default.userDownstreamCell, Properties.Settings.Default.userDownstreamDisplayMember);
		}

		/// <summary>
		/// Previews the custom downstream cell from the adjusted custom library path.
		/// </summary>
		private void PopulateActiveDownstreamCustomCellImage()
		{
			DownstreamImageCustom.Source = null;
			BitmapImage? cellimage = null;
			cellimage = PreviewUtility.Cell(AdjustCustomLibraryPathForPW(),
													 Properties.Settings.Default.userCustomDownstreamCellName,
													 "");
			if (cellimage != null)
				DownstreamImageCustom.Source = cellimage;
		}

		/// <summary>
		/// Loads a saved pattern into the settings slot by slot; a null result from Pattern.Open
		/// ends the handler with nothing changed. For each active slot it writes the stored values,
		/// refills the drop-down from the block's category and redraws the preview. Inactive end
		/// slots are disabled and their preview is cleared. The custom-cell loaders then run, and
		/// all settings are saved once at the end.
		/// </summary>
		private void ButtonLoadPattern_Click(object sender, RoutedEventArgs e)
		{
			Pattern? pat = Pattern.Open();
			if (pat == null)
				return;

			// Upstream Cell
			if (pat.UpstreamChecked)
			{
				upstreamBlockCollection.Clear();
				Properties.Settings.Default.userEnableUpstreamCell = true;
				Properties.Settings.Default.userUpstreamCell = pat.UpstreamBlock.Name;
				Properties.Settings.Default.userUpstreamOffset = pat.UpstreamOffset;
				Properties.Settings.Default.userUpstreamSpacing = pat.UpstreamSpacing;
				Properties.Settings.Default.userUpstreamCellPlacement = pat.UpstreamPlacement;
				Properties.Settings.Default.userUpstreamDisplayMember = pat.UpstreamBlock.BlockDisplayMember;
				Properties.Settings.Default.userUpstreamLib = pat.UpstreamCellLibrary;
				Properties.Settings.Default.userUpstreamLibrary = pat.UpstreamBlockLibrary;

				// The fill and preview read the settings just written, so they must come after the
				// assignments above.
				FillUpstreamCellCombo();
				PopulateActiveUpStreamCellImage();
			}
			else
			{
				Properties.Settings.Default.userEnableUpstreamCell = false;
				UpstreamImage.Source = null;
			}

			// Center Cell
			if (pat.CenterBlock != null)
			{
				// When the pattern has a center block, its settings replace the current center
				// values; when it has none, only the preview is cleared and the previous center
				// settings remain.
				centerBlockCollection.Clear();
				Block b = pat.CenterBlock;
				Properties.Settings.Default.userCenterCell = b.Name;
				Properties.Settings.Default.userCenterDisplayMember = pat.CenterBlock.BlockDisplayMember;
				Properties.Settings.Default.userCenterOffset = pat.CenterOffset;
				Properties.Settings.Default.userCenterLib = pat.CenterCellLibrary;
				Properties.Settings.Default.userCenterLibrary = pat.CenterBlockLibrary;

				FillCenterCellCombo();
				PopulateActiveCenterCellImage();
			}
			else
			{
				CenterImage.Source = null;
			}

			// Downstream Cell
			if (pat.DownstreamChecked)
			{
				downstreamBlockCollection.Clear();
				Properties.Settings.Default.userEnableDownstreamCell = true;
				Properties.Settings.Default.userDownstreamCell = pat.DownstreamBlock.Name;
				Properties.Settings.Default.userDownstreamOffset = pat.DownstreamOffset;
				Properties.Settings.Default.userDownstreamSpacing = pat.DownstreamSpacing;
				Properties.Settings.Default.userDownstreamCellPlacement = pat.DownstreamPlacement;
				Properties.Settings.Default.userDownstreamDisplayMember = pat.DownstreamBlock.BlockDisplayMember;
				Properties.Settings.Default.userDownstreamLib = pat.DownstreamCellLibrary;
				Properties.Settings.Default.userDownStreamLibrary = pat.DownstreamBlockLibrary;

				FillDownstreamCellCombo();
				PopulateActiveDownStreamCellImage();
			}
			else
			{
				Properties.Settings.Default.userEnableDownstreamCell = false;
				DownstreamImage.Source = null;
			}

			// Because they run last, the custom loaders can set the end-slot enable flags back to
			// true and swap the panels to the custom view.
			loadCustomUpstreamCell(ref pat);
			loadCustomCenterCell(ref pat);
			loadCustomDownstreamCell(ref pat);

			Properties.Settings.Default.Save();
		}

		/// <summary>
		/// Copies the pattern's custom upstream fields into the settings and previews the cell from
		/// the stored library path, without the ProjectWise adjustment. When the cell name is
		/// non-null, it enables the upstream slot and shows the custom panel in place of the pay
		/// item panel.
		/// </summary>
		private void loadCustomUpstreamCell(ref Pattern pat)
		{
			//Custom Block Upstream
			Properties.Settings.Default.userCustomUpstreamCellName = pat.CustomUpStreamCellName;
			Properties.Settings.Default.userCustomUpstreamPayItemNumber = pat.CustomUpStreamCellPayItemNum;
			Properties.Settings.Default.userCustomUpstreamPayItemDesc = pat.CustomUpStreamCellPayItemDesc;
			Properties.Settings.Default.userCustomUpstreamUOM = pat.CustomUpStreamCellUOM;
			Properties.Settings.Default.customUpstreamOffset = pat.CustomUpStreamCellOffset;
			Properties.Settings.Default.customUpstreamSpacing = pat.CustomUpStreamCellSpacing;
			Properties.Settings.Default.userCustomUpstreamLib = pat.CustomUpstreamCellLibrary;
			Properties.Settings.Default.userCustomUpstreamLibPath = pat.CustomUpstreamCellLibraryPath;

			ImageCustomUpstream.Source = null;
			var cellimage = PreviewUtility.Cell(Properties.Settings.Default.userCustomUpstreamLibPath,
													 Properties.Settings.Default.userCustomUpstreamCellName,
													 "");
			if (cellimage != null)
				ImageCustomUpstream.Source = cellimage;

			if (Properties.Settings.Default.userCustomUpstreamCellName != null)
			{
				Properties.Settings.Default.userEnableUpstreamCell = true;
				CenterPayItemUpstream.Visibility = Visibility.Collapsed;
				UpstreamCustom.Visibility = Visibility.Visible;
			}

			Category? category = FindCategoryFromBlockMemberDisplay("", Properties.Settings.Default.userCustomUpstreamCellName);
			if (category == null)
				return;

			PayItemUtility.UpstreamPayItem = FindPayItemFromCellNameAndCategory(category, Properties.Settings.Default.userCustomUpstreamCellName, "");
		}

		/// <summary>
		/// Same as the upstream loader, but it never changes an enable flag or panel visibility.
		/// Its library path goes into userCustomLibPath, the key that CellSelectorCenter_Click also
		/// writes.
		/// </summary>
		private void loadCustomCenterCell(ref Pattern pat)
		{
			//Custom Block Center
			Properties.Settings.Default.userCustomCenterCellName = pat.CustomCenterCellName;
			Properties.Settings.Default.userCustomCenterPayItemNumber = pat.CustomCenterCellPayItemNum;
			Properties.Settings.Default.userCustomCenterPayItemDesc = pat.CustomCenterCellPayItemDesc;
			Properties.Settings.Default.customCenterOffset = pat.CustomCenterCellOffset;
			Properties.Settings.Default.userCustomCenterUOM = pat.CustomCenterCellUOM;
			Properties.Settings.Default.userCustomCenterLib = pat.CustomCenterCellLibrary;
			Properties.Settings.Default.userCustomLibPath = pat.CustomCenterCellLibraryPath;

			CenterImageCustom.Source = null;
			var cellimage = PreviewUtility.Cell(Properties.Settings.Default.userCustomLibPath,
													 Properties.Settings.Default.userCustomCenterCellName,
													 "");
			if (cellimage != null)
				CenterImageCustom.Source = cellimage;

			Category? category = FindCategoryFromBlockMemberDisplay("", Properties.Settings.Default.userCustomCenterCellName);
			if (category == null)
				return;

			PayItemUtility.CenterPayItem = FindPayItemFromCellNameAndCategory(category, Properties.Settings.Default.userCustomCenterCellName, "");
		}

		/// <summary>
		/// Mirrors loadCustomUpstreamCell for the downstream slot, including enabling the slot and
		/// switching to the custom panel when a name is present.
		/// </summary>
		private void loadCustomDownstreamCell(ref Pattern pat)
		{
			//Custom Block Downstream
			Properties.Settings.Default.userCustomDownstreamCellName = pat.CustomDownStreamCellName;
			Properties.Settings.Default.userCustomDownstreamPayItemNumber = pat.CustomDownStreamCellPayItemNum;
			Properties.Settings.Default.userCustomDownstreamPayItemDesc = pat.CustomDownStreamCellPayItemDesc;
			Properties.Settings.Default.userCustomDownstreamUOM = pat.CustomDownStreamCellUOM;
			Properties.Settings.Default.customDownstreamOffset = pat.CustomDownStreamCellOffset;
			Properties.Settings.Default.customDownstreamSpacing = pat.CustomDownStreamCellSpacing;
			Properties.Settings.Default.userCustomDownstreamLib = pat.CustomDownstreamCellLibrary;
			Properties.Settings.Default.userCustomDownstreamLibpath = pat.CustomDownstreamCellLibraryPath;

			DownstreamImageCustom.Source = null;
			var cellimage = PreviewUtility.Cell(Properties.Settings.Default.userCustomDownstreamLibpath,
													 Properties.Settings.Default.userCustomDownstreamCellName,
													 "");
			if (cellimage != null)
				DownstreamImageCustom.Source = cellimage;

			if (Properties.Settings.Default.userCustomDownstreamCellName != null)
			{
				Properties.Settings.Default.userEnableDownstreamCell = true;
				CenterPayItemDownstream.Visibility = Visibility.Collapsed;
				DownstreamCustom.Visibility = Visibility.Visible;
			}

			Category? category = FindCategoryFromBlockMemberDisplay("", Properties.Settings.Default.userCustomDownstreamCellName);
			if (category == null)
				return;

			PayItemUtility.DownstreamPayItem = FindPayItemFromCellNameAndCategory(category, Properties.Settings.Default.userCustomDownstreamCellName, "");
		}

		/// <summary>
		/// UpstreamChecked is cleared first, so any early return saves the slot as unchecked. The
		/// slot is recorded only when it is enabled, the drop-down has items and the selected block
		/// has a non-blank name. Placement text comes from the live combo; offsets, spacing and
		/// libraries come from the settings.
		/// </summary>
		private void SaveUpstreamPattern(ref Pattern pat)
		{
			pat.UpstreamChecked = false;

			if (Properties.Settings.Default.userEnableUpstreamCell == false)
				return;

			if (DropDownUpstreamCell.Items.Count == 0)
				return;

			Block selectedBlock = (Block)DropDownUpstreamCell.SelectedItem;
			if (String.IsNullOrWhiteSpace(selectedBlock?.Name))
				return;

			if (selectedBlock == null)
				return;

			pat.UpstreamChecked = true;
			pat.UpstreamBlock = selectedBlock;
			pat.UpstreamPlacement = DropDownUpstreamCellPlacement.Text;
			pat.UpstreamOffset = Properties.Settings.Default.userUpstreamOffset;
			pat.UpstreamSpacing = Properties.Settings.Default.userUpstreamSpacing;
			pat.UpstreamCellLibrary = Properties.Settings.Default.userUpstreamLib;
			pat.UpstreamBlockLibrary = Properties.Settings.Default.userUpstreamLibrary;
		}

		/// <summary>
		/// The center slot is required: returning false makes ButtonSavePattern_Click abandon the
		/// save entirely. It needs a selected block with a non-blank name.
		/// </summary>
		private bool SaveCenterPattern(ref Pattern pat)
		{
			if (DropDownCenterCell.Items.Count == 0)
				return false;

			Block selectedBlock = (Block)DropDownCenterCell.SelectedItem;
			if (String.IsNullOrWhiteSpace(selectedBlock?.Name))
				return false;

			if (selectedBlock == null)
				return false;

			pat.CenterBlock = selectedBlock;
			pat.CenterOffset = Properties.Settings.Default.userCenterOffset;
			pat.CenterCellLibrary = Properties.Settings.Default.userCenterLib;
			pat.CenterBlockLibrary = Properties.Settings.Default.userCenterLibrary;

			return true;
		}

		/// <summary>
		/// Mirror of SaveUpstreamPattern, with DownstreamChecked cleared first so an early return
		/// stores the slot as unchecked.
		/// </summary>
		private void SaveDownstreamPattern(ref Pattern pat)
		{
			pat.DownstreamChecked = false;

			if (Properties.Settings.Default.userEnableDownstreamCell == false)
				return;

			if (DropDownDownstreamCell.Items.Count == 0)
				return;

			Block selectedBlock = (Block)DropDownDownstreamCell.SelectedItem;
			if (String.IsNullOrWhiteSpace(selectedBlock?.Name))
				return;

			if (selectedBlock == null)
				return;

			pat.DownstreamChecked = true;
			pat.DownstreamBlock = selectedBlock;
			pat.DownstreamPlacement = DropDownDownstreamCellPlacement.Text;
			pat.DownstreamOffset = Properties.Settings.Default.userDownstreamOffset;
			pat.DownstreamSpacing = Properties.Settings.Default.userDownstreamSpacing;
			pat.DownstreamCellLibrary = Properties.Settings.Default.userDownstreamLib;
			pat.DownstreamBlockLibrary = Properties.Settings.Default.userDownStreamLibrary;
		}

		/// <summary>
		/// Custom center fields are copied only when the center slot is in custom mode; otherwise
		/// the pattern keeps whatever values Pattern's constructor gave them.
		/// </summary>
		private void SaveCustomCellCenter(ref Pattern pat)
		{
			try
			{
				if (Properties.Settings.Default.userCustomCenterDraw == true)
				{
					// Custom Cell
					pat.CustomCenterCellName = Properties.Settings.Default.userCustomCenterCellName;
					pat.CustomCenterCellPayItemNum = Properties.Settings.Default.userCustomCenterPayItemNumber;
					pat.CustomCenterCellPayItemDesc = Properties.Settings.Default.userCustomCenterPayItemDesc;
					pat.CustomCenterCellUOM = Properties.Settings.Default.userCustomCenterUOM;
					pat.CustomCenterCellOffset = Properties.Settings.Default.customCenterOffset;
					pat.CustomCenterCellLibrary = Properties.Settings.Default.userCustomCenterLib;
					pat.CustomCenterCellLibraryPath = Properties.Settings.Default.userCustomLibPath;
				}
			}
			catch (Exception ex)
			{
				LogUtility.LogEx(ex);
			}
		}

		/// <summary>
		/// Copies the custom downstream fields, including spacing, only in custom mode; any
		/// exception is logged and the save continues.
		/// </summary>
		private void SaveCustomCellDownStream(ref Pattern pat)
		{
			try
			{
				if (Properties.Settings.Default.userCustomDownstreamDraw == true)
				{
					// Custom Cell
					pat.CustomDownStreamCellName = Properties.Settings.Default.userCustomDownstreamCellName;
					pat.CustomDownStreamCellPayItemNum = Properties.Settings.Default.userCustomDownstreamPayItemNumber;
					pat.CustomDownStreamCellPayItemDesc = Properties.Settings.Default.userCustomDownstreamPayItemDesc;
					pat.CustomDownStreamCellUOM = Properties.Settings.Default.userCustomDownstreamUOM;
					pat.CustomDownStreamCellOffset = Properties.Settings.Default.customDownstreamOffset;
					pat.CustomDownStreamCellSpacing = Properties.Settings.Default.customDownstreamSpacing;
					pat.CustomDownstreamCellLibrary = Properties.Settings.Default.userCustomDownstreamLib;
					pat.CustomDownstreamCellLibraryPath = Properties.Settings.Default.userCustomDownstreamLibpath;
				}
			}
			catch (Exception ex)
			{
				LogUtility.LogEx(ex);
			}
		}

		/// <summary>
		/// Copies the custom upstream fields only in custom mode; the upstream library path comes
		/// from userCustomUpstreamLibPath.
		/// </summary>
		private void SaveCustomCellUpStream(ref Pattern pat)
		{
			try
			{
				if (Properties.Settings.Default.userCustomUpstreamDraw == true)
				{
					// Custom Cell
					pat.CustomUpStreamCellName = Properties.Settings.Default.userCustomUpstreamCellName;
					pat.CustomUpStreamCellPayItemNum = Properties.Settings.Default.userCustomUpstreamPayItemNumber;
					pat.CustomUpStreamCellPayItemDesc = Properties.Settings.Default.userCustomUpstreamPayItemDesc;
					pat.CustomUpStreamCellUOM = Properties.Settings.Default.userCustomUpstreamUOM;
					pat.CustomUpStreamCellOffset = Properties.Settings.Default.customUpstreamOffset;
					pat.CustomUpStreamCellSpacing = Properties.Settings.Default.customUpstreamSpacing;
					pat.CustomUpstreamCellLibrary = Properties.Settings.Default.userCustomUpstreamLib;
					pat.CustomUpstreamCellLibraryPath = Properties.Settings.Default.userCustomUpstreamLibPath;
				}
			}
			catch (Exception ex)
			{
				LogUtility.LogEx(ex);
			}
		}

		/// <summary>
		/// Builds a pattern from the current settings and controls. The center slot comes first
		/// because it gates the whole save; the end slots and custom cells only add fields.
		/// pat.Save runs only when the center check passed.
		/// </summary>
		private void ButtonSavePattern_Click(object sender, RoutedEventArgs e)
		{
			Pattern pat = new Pattern();

			// Center Cell
			if (SaveCenterPattern(ref pat) == false)
				return;

			// Upstream Cell
			SaveUpstreamPattern(ref pat);

			// Downstream Cell
			SaveDownstreamPattern(ref pat);

			SaveCustomCellCenter(ref pat);

			SaveCustomCellDownStream(ref pat);

			SaveCustomCellUpStream(ref pat);

			pat.Save();
		}

		private void ButtonInfo_Click(object sender, RoutedEventArgs e)
		{
			// Shown modally, so the form is blocked until the information window closes.
			InformationWindow childWindow = new InformationWindow();
			childWindow.ShowDialog();
		}

		/// <summary>
		/// Decides from the stored enable flag. When it is off, the preview and the upstream
		/// selection settings are cleared and the lists are left as they are. When it is on, the
		/// spacing and justification lists are rebuilt because their choices depend on end cells
		/// being enabled.
		/// </summary>
		private void CheckBoxEnableUpstreamCell_Click(object sender, RoutedEventArgs e)
		{
			if (Properties.Settings.Default.userEnableUpstreamCell == false)
			{
				UpstreamImage.Source = null;

				Properties.Settings.Default.userUpstreamCell = "";
				Properties.Settings.Default.userUpstreamDisplayMember = "";
				Properties.Settings.Default.userUpstreamLibrary = "";
				return;
			}

			UpdateSpacingStyle();
			UpdateJustificationCellItems();

			PopulateActiveUpStreamCellImage();
		}

		/// <summary>
		/// Downstream counterpart: it clears userDownstreamCell, its display member and
		/// userDownStreamLibrary when disabled, and rebuilds the dependent lists when enabled.
		/// </summary>
		private void CheckBoxEnableDownstreamCell_Click(object sender, RoutedEventArgs e)
		{
			if (Properties.Settings.Default.userEnableDownstreamCell == false)
			{
				DownstreamImage.Source = null;

				Properties.Settings.Default.userDownstreamCell = "";
				Properties.Settings.Default.userDownstreamDisplayMember = "";
				Properties.Settings.Default.userDownStreamLibrary = "";
				return;
			}

			UpdateSpacingStyle();
			UpdateJustificationCellItems();

			PopulateActiveDownStreamCellImage();
		}

		/// <summary>
		/// Toggles the center slot between its two panels. customButton shows the pay item panel
		/// and clears userCustomCenterDraw; PayitemDButton shows the custom panel and sets it.
		/// VerifyPlacementSettings and SaveCustomCellCenter branch on that flag.
		/// </summary>
		private void CustomCenter_Click(object sender, RoutedEventArgs e)
		{
			Button playItemButton = (Button)sender;

			if (playItemButton == customButton)
			{
				CenterPayItem.Visibility = Visibility.Visible;
				CenterCustom.Visibility = Visibility.Collapsed;

				Properties.Settings.Default.userCustomCenterDraw = false;
			}

			if (playItemButton == PayitemDButton)
			{
				CenterPayItem.Visibility = Visibility.Collapsed;
				CenterCustom.Visibility = Visibility.Visible;

				Properties.Settings.Default.userCustomCenterDraw = true;
			}
		}

		/// <summary>
		/// Same toggle for the upstream slot, driving userCustomUpstreamDraw through
		/// customUpstreamButton and PayitemDButtonUpstream.
		/// </summary>
		private void CustomUpstream_Click(object sender, RoutedEventArgs e)
		{
			Button playItemButton = (Button)sender;

			if (playItemButton == customUpstreamButton)
			{
				CenterPayItemUpstream.Visibility = Visibility.Visible;
				UpstreamCustom.Visibility = Visibility.Collapsed;

				Properties.Settings.Default.userCustomUpstreamDraw = false;
			}

			if (playItemButton == PayitemDButtonUpstream)
			{
				CenterPayItemUpstream.Visibility = Visibility.Collapsed;
				UpstreamCustom.Visibility = Visibility.Visible;

				Properties.Settings.Default.userCustomUpstreamDraw = true;
			}
		}

		/// <summary>
		/// Same toggle for the downstream slot, driving userCustomDownstreamDraw through
		/// customButtonDownsteam and PayitemDButtonDownstream.
		/// </summary>
		private void CustomDownstream_Click(object sender, RoutedEventArgs e)
		{
			Button playItemButton = (Button)sender;

			if (playItemButton == customButtonDownsteam)
			{
				CenterPayItemDownstream.Visibility = Visibility.Visible;
				DownstreamCustom.Visibility = Visibility.Collapsed;

				Properties.Settings.Default.userCustomDownstreamDraw = false;
			}

			if (playItemButton == PayitemDButtonDownstream)
			{
				CenterPayItemDownstream.Visibility = Visibility.Collapsed;
				DownstreamCustom.Visibility = Visibility.Visible;

				Properties.Settings.Default.userCustomDownstreamDraw = true;
			}
		}

		/// <summary>
		/// With either end cell enabled, offers three edge choices and defaults to index 1
		/// (Origin); otherwise only Origin, at index 0. A saved userJustificationEdge value is
		/// restored when the C3D combo holds an item with exactly that text.
		/// </summary>
		private void UpdateJustificationEdgeItems()
		{
			string selection = string.Empty;
			if (!string.IsNullOrWhiteSpace(Properties.Settings.Default.userJustificationEdge))
				selection = Properties.Settings.Default.userJustificationEdge;

			int index = 0;

			justificationEdgeItems.Clear();
			if (CheckBoxEnableUpstreamCell.IsChecked == true || CheckBoxEnableDownstreamCell.IsChecked == true)
			{
				justificationEdgeItems.Add("Upstream Edge");
				justificationEdgeItems.Add("Origin");
				justificationEdgeItems.Add("Downstream  Edge");
				index = 1;
			}
			else
				justificationEdgeItems.Add("Origin");

			if (JustificationEdgeC3D.Items.Contains(selection))
				JustificationEdgeC3D.Text = selection;
			else
				JustificationEdgeC3D.SelectedIndex = index;
		}

		/// <summary>
		/// Always includes the Center entry, with Upstream before it and Downstream after it when
		/// enabled. The default index always lands on Center: with both enabled the list is
		/// Upstream, Center, Downstream and index 1 is Center; with only downstream enabled it is
		/// Center, Downstream and index 0 is Center.
		/// </summary>
		private void UpdateJustificationCellItems()
		{
			string selection = string.Empty;
			if (!string.IsNullOrWhiteSpace(Properties.Settings.Default.userJustificationCell))
				selection = Properties.Settings.Default.userJustificationCell;

			int index = 0;

			justificationCellItems.Clear();
			var part = "Cell";
			if (CheckBoxEnableUpstreamCell.IsChecked == true)
			{
				justificationCellItems.Add("Upstream " + part);
				index = 1;
			}
			justificationCellItems.Add("Center " + part);
			if (CheckBoxEnableDownstreamCell.IsChecked == true)
				justificationCellItems.Add("Downstream  " + part);

			// The saved text must match an item exactly, spacing included, or the default index is
			// used.
			if (JustificationCell.Items.Contains(selection))
				JustificationCell.Text = selection;
			else
				JustificationCell.SelectedIndex = index;
		}

		/// <summary>
		/// End cells limit the choices to Increment and Once; without them, all six styles are
		/// offered in enum order. A saved style is restored only if it is still offered. For
		/// example, a saved "Even" with upstream enabled falls back to index 0, Increment.
		/// </summary>
		private void UpdateSpacingStyle()
		{
			string selection = string.Empty;
			if (!string.IsNullOrWhiteSpace(Properties.Settings.Default.userSpacingStyle))
				selection = Properties.Settings.Default.userSpacingStyle;

			spacingStyleItems.Clear();
			if (CheckBoxEnableUpstreamCell.IsChecked == true || CheckBoxEnableDownstreamCell.IsChecked == true)
			{
				spacingStyleItems.Add("Increment");
				spacingStyleItems.Add("Once");
			}
			else
			{
				spacingStyleItems.Add("Increment");
				spacingStyleItems.Add("Once");
				spacingStyleItems.Add("Even");
				spacingStyleItems.Add("Max Spacing");
				spacingStyleItems.Add("End Points");
				spacingStyleItems.Add("Each Vertex");
			}

			if (spacingStyleItems.Contains(selection))
				SpacingStyleORD.Text = selection;
			else
				SpacingStyleORD.SelectedIndex = 0;
		}

		public event PropertyChangedEventHandler? PropertyChanged;

		/// <summary>
		/// CallerMemberName fills in the calling property's name, so each property setter raises a
		/// change event for itself without naming it.
		/// </summary>
		private void NotifyPropertyChanged([System.Runtime.CompilerServices.CallerMemberName] string propertyName = "")
		{
			if (PropertyChanged != null)
			{
				PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
			}
		}

		/// <summary>
		/// Recursively adds each category and then its subcategories, so parents precede their
		/// children in the flat list. The list is never cleared, so a second call would add every
		/// category again.
		/// </summary>
		private void GetCategories(List<Category> cats)
		{
			foreach (Category cat in cats)
			{
				masterListOfCategories.Add(cat);
				GetCategories(cat.Categories);
			}
		}

		/// <summary>
		/// Returns the custom cell library path to use for previews and new blocks. In ProjectWise
		/// mode it first copies userCustomLibraryPW into userCustomLibrary, and converts that path
		/// to a local file when it is a ProjectWise path. Otherwise it returns the
		/// userCustomLibrary value read before the copy.
		/// </summary>
		private string AdjustCustomLibraryPathForPW()
        {
			var DgnFilePath = Properties.Settings.Default.userCustomLibrary;
            if (ProjectWiseManagement.UseDataFromPW())
            {
				Properties.Settings.Default.userCustomLibrary = Properties.Settings.Default.userCustomLibraryPW;
				if (ProjectMode.IsPWMode(Properties.Settings.Default.userCustomLibrary))
					DgnFilePath = PWUtility.PWPathToLocalFileSpec(Properties.Settings.Default.userCustomLibrary, "AdjustCustomLibraryPathForPW");
			}
			return DgnFilePath;
        }

		/// <summary>
		/// After the cell selector closes with OK, copies the shared userCustomCellName into the
		/// upstream custom slot and previews it. It then appends a new Block built from the custom
		/// pay item settings, which may still be blank. Each accepted pick adds another block,
		/// because the collection is not cleared.
		/// </summary>
		private void CellSelectorUpstream_Click(object sender, RoutedEventArgs e)
		{
			string DgnFilePath = Properties.Settings.Default.userCustomLibrary;

			CellSelector cellSelector = new CellSelector();
			cellSelector.ShowDialog();

			if ((cellSelector.DialogResult ?? false) == true)
			{
				Properties.Settings.Default.userCustomUpstreamCellName = Properties.Settings.Default.userCustomCellName;

				PopulateActiveUpStreamCustomCellImage();

				string Alignment = AlignmentCombo.Text;
				// The library path is resolved after the dialog closes, so a library chosen inside
				// the selector is the one used.
				DgnFilePath = AdjustCustomLibraryPathForPW();
				upstreamBlockCollection.Add(new Block(Alignment)
				{
					Id = Properties.Settings.Default.userCustomUpstreamPayItemNumber,
					Name = Properties.Settings.Default.userCustomUpstreamCellName,
					Description = Properties.Settings.Default.userCustomUpstreamPayItemDesc,
					LibraryFilePath = DgnFilePath,
					UnitOfMeasure = Properties.Settings.Default.userCustomUpstreamUOM,
					payitem = new PayItem()
					{
						attributes = new Attributes()
						{
							Id = Properties.Settings.Default.userCustomUpstreamPayItemNumber,
							Description = Properties.Settings.Default.userCustomUpstreamPayItemDesc,
							Layer = ""
						},
					},
				});

				// Stores both the bare file name and the full path; loadCustomUpstreamCell later
				// previews from the full path.
				Properties.Settings.Default.userCustomUpstreamLib = System.IO.Path.GetFileName(DgnFilePath);
				Properties.Settings.Default.userCustomUpstreamLibPath = DgnFilePath;
			}
		}

		/// <summary>
		/// Center counterpart of CellSelectorUpstream_Click. It appends to centerBlockCollection
		/// and records the path in userCustomLibPath.
		/// </summary>
		private void CellSelectorCenter_Click(object sender, RoutedEventArgs e)
		{
			string DgnFilePath = Properties.Settings.Default.userCustomLibrary;

			CellSelector cellSelector = new CellSelector();
			cellSelector.ShowDialog();

			if ((cellSelector.DialogResult ?? false) == true)
			{
				Properties.Settings.Default.userCustomCenterCellName = Properties.Settings.Default.userCustomCellName;

				PopulateActiveCenterCustomCellImage();

				string Alignment = AlignmentCombo.Text;

				DgnFilePath = AdjustCustomLibraryPathForPW();

				centerBlockCollection.Add(new Block(Alignment)
				{
					Id = Properties.Settings.Default.userCustomCenterPayItemNumber,
					Description = Properties.Settings.Default.userCustomCenterPayItemDesc,
					Name = Properties.Settings.Default.userCustomCenterCellName,
					LibraryFilePath = DgnFilePath,
					UnitOfMeasure = Properties.Settings.Default.userCustomCenterUOM,
					payitem = new PayItem()
					{
						attributes = new Attributes()
						{
							Id = Properties.Settings.Default.userCustomCenterPayItemNumber,
							Description = Properties.Settings.Default.userCustomCenterPayItemDesc,
							Layer = ""
						},
					},
				});

				Properties.Settings.Default.userCustomCenterLib = System.IO.Path.GetFileName(DgnFilePath);
				Properties.Settings.Default.userCustomLibPath = DgnFilePath;
			}
		}

		/// <summary>
		/// Downstream counterpart. It appends to downstreamBlockCollection and records the path in
		/// userCustomDownstreamLibpath.
		/// </summary>
		private void CellSelectorDown_Click(object sender, RoutedEventArgs e)
		{
			string DgnFilePath = Properties.Settings.Default.userCustomLibrary;

			CellSelector cellSelector = new CellSelector();
			cellSelector.ShowDialog();

			if ((cellSelector.DialogResult ?? false) == true)
			{
				Properties.Settings.Default.userCustomDownstreamCellName = Properties.Settings.Default.userCustomCellName;

				PopulateActiveDownstreamCustomCellImage();

				string Alignment = AlignmentCombo.Text;
				DgnFilePath = AdjustCustomLibraryPathForPW();

				downstreamBlockCollection.Add(new Block(Alignment)
				{
					Id = Properties.Settings.Default.userCustomDownstreamPayItemNumber,
					Name = Properties.Settings.Default.userCustomDownstreamCellName,
					Description = Properties.Settings.Default.userCustomDownstreamPayItemDesc,
					LibraryFilePath = DgnFilePath,
					UnitOfMeasure = Properties.Settings.Default.userCustomDownstreamUOM,
					payitem = new PayItem()
					{
						attributes = new Attributes()
						{
							Id = Properties.Settings.Default.userCustomDownstreamPayItemNumber,
							Description = Properties.Settings.Default.userCustomDownstreamPayItemDesc,
							Layer = ""
						},
					},
				});

				Properties.Settings.Default.userCustomDownstreamLib = System.IO.Path.GetFileName(DgnFilePath);
				Properties.Settings.Default.userCustomDownstreamLibpath = DgnFilePath;
			}
		}

		/// <summary>
		/// True only when the pay item's Id is non-blank and equal to pinumber under ordinal,
		/// case-sensitive comparison.
		/// </summary>
		private bool PIMatchSelectedCombo(PayItem pi, string pinumber)
		{
			if (string.IsNullOrWhiteSpace(pi.attributes.Id))
				return false;

			if (pi.attributes.Id.Equals(pinumber))
				return true;
			return false;
		}

		/// <summary>
		/// True only when the pay item's Block attribute is non-blank and exactly equals the cell
		/// name.
		/// </summary>
		private bool PIEqualsCellName(PayItem pi, string cellname)
		{
			if (string.IsNullOrWhiteSpace(pi.attributes.Block))
				return false;

			if (pi.attributes.Block.Equals(cellname))
				return true;
			return false;
		}

		/// <summary>
		/// Returns the first pay item in the category whose block name and pay item number both
		/// match. The number is taken from the display member's last parenthesized text; null is
		/// returned when nothing matches.
		/// </summary>
		private PayItem? FindPayItemFromCellNameAndCategory(Category cat, string cellName, string memberdisplay)
		{
			if (cat is null) { return null; }

			string pinumber = PiNumberFromMemberDisplay(memberdisplay);
			foreach (PayItem pi in cat.PayItems)
			{
				if (true == PIEqualsCellName(pi, cellName))
				{
					if (PIMatchSelectedCombo(pi, pinumber))
						return pi;
				}
			}

			return null;
		}

		/// <summary>
		/// RightToLeft with a lazy group picks the last parenthesized part. For "Sign (A) Post
		/// (B12)" it returns "B12". When there are no parentheses the match fails, and the group's
		/// Value is an empty string.
		/// </summary>
		private string PiNumberFromMemberDisplay(string description)
		{
			Regex r = new Regex(@"\((.*?)\)", RegexOptions.RightToLeft);
			var value = r.Match(description).Groups[1].Value;

			return value;
		}

		/// <summary>
		/// Scans the flattened categories in order and returns the first one holding a pay item
		/// that matches both the cell name and the number from the display member. A parent
		/// category is therefore found before its subcategories.
		/// </summary>
		private Category? FindCategoryFromBlockMemberDisplay(string memberdisplay, string cellname)
		{
			String pinumber = PiNumberFromMemberDisplay(memberdisplay);

			foreach (Category cat in masterListOfCategories)
			{
				foreach (PayItem pi in cat.PayItems)
				{
					if (false == PIEqualsCellName(pi, cellname))
						continue;

					if (PIMatchSelectedCombo(pi, pinumber))
						return cat;
				}
			}

			return null;
		}

		/// <summary>
		/// Rebuilds the upstream drop-down from the category of the stored upstream selection. When
		/// no category matches, the collection is left empty, without even the placeholder.
		/// Otherwise it holds the empty block followed by one block per pay item in that category.
		/// </summary>
		private void FillUpstreamCellCombo()
		{
			if (pid == null)
				return;

			if (masterListOfCategories == null)
				return;

			upstreamBlockCollection.Clear();

			Category? category = FindCategoryFromBlockMemberDisplay(Properties.Settings.Default.userUpstreamDisplayMember, Properties.Settings.Default.userUpstreamCell);
			if (category == null)
				return;

			PayItemUtility.UpstreamPayItem = FindPayItemFromCellNameAndCategory(category, Properties.Settings.Default.userUpstreamCell, Properties.Settings.Default.userUpstreamDisplayMember);

			upstreamBlockCollection.Add(Block.CreateEmptyBlock(Properties.Settings.Default.userSelectedAlignment));

			foreach (PayItem item in category.PayItems)
			{
				upstreamBlockCollection.Add(Block.BuildPIBlock(item, Properties.Settings.Default.userSelectedAlignment));
			}
		}

		/// <summary>
		/// Same rebuild for the center drop-down, driven by userCenterCell and
		/// userCenterDisplayMember.
		/// </summary>
		private void FillCenterCellCombo()
		{
			if (pid == null)
				return;

			if (masterListOfCategories == null)
				return;

			centerBlockCollection.Clear();

			Category? category = FindCategoryFromBlockMemberDisplay(Properties.Settings.Default.userCenterDisplayMember, Properties.Settings.Default.userCenterCell);
			if (category == null)
				return;

			PayItemUtility.CenterPayItem = FindPayItemFromCellNameAndCategory(category, Properties.Settings.Default.userCenterCell, Properties.Settings.Default.userCenterDisplayMember);
			centerBlockCollection.Add(Block.CreateEmptyBlock(Properties.Settings.Default.userSelectedAlignment));

			foreach (PayItem item in category.PayItems)
			{
				centerBlockCollection.Add(Block.BuildPIBlock(item, Properties.Settings.Default.userSelectedAlignment));
			}
		}

		/// <summary>
		/// Same rebuild for the downstream drop-down, driven by userDownstreamCell and
		/// userDownstreamDisplayMember.
		/// </summary>
		private void FillDownstreamCellCombo()
		{
			if (pid == null)
				return;

			if (masterListOfCategories == null)
				return;

			downstreamBlockCollection.Clear();

			Category? category = FindCategoryFromBlockMemberDisplay(Properties.Settings.Default.userDownstreamDisplayMember, Properties.Settings.Default.userDownstreamCell);
			if (category == null)
				return;

			PayItemUtility.DownstreamPayItem = FindPayItemFromCellNameAndCategory(category, Properties.Settings.Default.userDownstreamCell, Properties.Settings.Default.userDownstreamDisplayMember);
			downstreamBlockCollection.Add(Block.CreateEmptyBlock(Properties.Settings.Default.userSelectedAlignment));

			foreach (PayItem item in category.PayItems)
			{
				downstreamBlockCollection.Add(Block.BuildPIBlock(item, Properties.Settings.Default.userSelectedAlignment));
			}
		}

		/// <summary>
		/// Clears the drop-down before opening the database window, so a cancelled window leaves it
		/// empty. On OK it loads the window's blocks after a placeholder and stores the selected
		/// block's name, display member, full library path and library file name. It then resolves
		/// the pay item and redraws the preview; these settings are not saved here.
		/// </summary>
		private void BrowseUpstreamCell_Click(object sender, RoutedEventArgs e)
		{
			upstreamBlockCollection.Clear();

			PlaceBlockGroupPayItemDatabaseWindow? pidWindow = OpenPID();
			if (pidWindow == null)
				return;

			if (pidWindow.SelectedBlock == null)
				return;

			upstreamBlockCollection.Add(Block.CreateEmptyBlock(Properties.Settings.Default.userSelectedAlignment));

			foreach (Block b in pidWindow.BlockCollection)
			{
				upstreamBlockCollection.Add(b);
			}

			Properties.Settings.Default.userUpstreamCell = pidWindow.SelectedBlock.Name;
			Properties.Settings.Default.userUpstreamDisplayMember = pidWindow.SelectedBlock.BlockDisplayMember;
			Properties.Settings.Default.userUpstreamLibrary = pidWindow.SelectedBlock.LibraryFilePath;

			Properties.Settings.Default.userUpstreamLib = Path.GetFileName(pidWindow.SelectedBlock.LibraryFilePath);

			Category? category = FindCategoryFromBlockMemberDisplay(Properties.Settings.Default.userUpstreamDisplayMember, Properties.Settings.Default.userUpstreamCell);
			if (category == null)
				return;

			PayItemUtility.UpstreamPayItem = FindPayItemFromCellNameAndCategory(category, Properties.Settings.Default.userUpstreamCell, Properties.Settings.Default.userUpstreamDisplayMember);

			PopulateActiveUpStreamCellImage();
		}

		/// <summary>
		/// Center counterpart of BrowseUpstreamCell_Click. It saves the settings before the
		/// category lookup, so they persist even when no category matches.
		/// </summary>
		private void BrowseCenterCell_Click(object sender, RoutedEventArgs e)
		{
			centerBlockCollection.Clear();

			PlaceBlockGroupPayItemDatabaseWindow? pidWindow = OpenPID();
			if (pidWindow == null)
				return;

			if (pidWindow.SelectedBlock == null)
				return;

			centerBlockCollection.Add(Block.CreateEmptyBlock(Properties.Settings.Default.userSelectedAlignment));

			foreach (Block b in pidWindow.BlockCollection)
			{
				centerBlockCollection.Add(b);
			}

			Properties.Settings.Default.userCenterCell = pidWindow.SelectedBlock.Name;
			Properties.Settings.Default.userCenterDisplayMember = pidWindow.SelectedBlock.BlockDisplayMember;
			Properties.Settings.Default.userCenterLibrary = pidWindow.SelectedBlock.LibraryFilePath;

			Properties.Settings.Default.userCenterLib = Path.GetFileName(pidWindow.SelectedBlock.LibraryFilePath);
			Properties.Settings.Default.Save();

			Category? category = FindCategoryFromBlockMemberDisplay(Properties.Settings.Default.userCenterDisplayMember, Properties.Settings.Default.userCenterCell);
			if (category == null)
				return;

			PayItemUtility.CenterPayItem = FindPayItemFromCellNameAndCategory(category, Properties.Settings.Default.userCenterCell, Properties.Settings.Default.userCenterDisplayMember);

			PopulateActiveCenterCellImage();
		}

		/// <summary>
		/// Downstream counterpart of BrowseUpstreamCell_Click. It saves only after a category is
		/// found, so an unmatched pick stays in memory only.
		/// </summary>
		private void BrowseDownstreamCell_Click(object sender, RoutedEventArgs e)
		{
			downstreamBlockCollection.Clear();

			PlaceBlockGroupPayItemDatabaseWindow? pidWindow = OpenPID();
			if (pidWindow == null)
				return;

			if (pidWindow.SelectedBlock == null)
				return;

			downstreamBlockCollection.Add(Block.CreateEmptyBlock(Properties.Settings.Default.userSelectedAlignment));

			foreach (Block b in pidWindow.BlockCollection)
			{
				downstreamBlockCollection.Add(b);
			}

			Properties.Settings.Default.userDownstreamCell = pidWindow.SelectedBlock.Name;
			Properties.Settings.Default.userDownstreamDisplayMember = pidWindow.SelectedBlock.BlockDisplayMember;
			Properties.Settings.Default.userDownStreamLibrary = pidWindow.SelectedBlock.LibraryFilePath;

			Properties.Settings.Default.userDownstreamLib = Path.GetFileName(pidWindow.SelectedBlock.LibraryFilePath);

			Category? category = FindCategoryFromBlockMemberDisplay(Properties.Settings.Default.userDownstreamDisplayMember, Properties.Settings.Default.userDownstreamCell);
			if (category == null)
				return;

			PayItemUtility.DownstreamPayItem = FindPayItemFromCellNameAndCategory(category, Properties.Settings.Default.userDownstreamCell, Properties.Settings.Default.userDownstreamDisplayMember);
			Properties.Settings.Default.Save();

			PopulateActiveDownStreamCellImage();
		}

		/// <summary>
		/// Shows the pay item database window modally and returns it only when it closes with
		/// DialogResult true. It returns null when there is no database or the user cancels.
		/// </summary>
		private PlaceBlockGroupPayItemDatabaseWindow? OpenPID()
		{
			if (pid == null)
				return null;

			PlaceBlockGroupPayItemDatabaseWindow childWindow = new PlaceBlockGroupPayItemDatabaseWindow(pid);
			childWindow.ShowDialog();

			if (childWindow.DialogResult ?? false)
				return childWindow;

			return null;
		}

		/// <summary>
		/// Checks the slots in a fixed order: center, then upstream, then downstream. It stops at
		/// the first missing value with a message box. The center slot is always checked: in custom
		/// mode it needs cell name, pay item number, description and unit of measure; otherwise
		/// just the cell name. End slots are checked only when enabled, by the same rules.
		/// </summary>
		private bool VerifyPlacementSettings()
		{
			if (Properties.Settings.Default.userCustomCenterDraw)
			{
				if (String.IsNullOrWhiteSpace(Properties.Settings.Default.userCustomCenterCellName))
				{
					System.Windows.Forms.MessageBox.Show("Custom center cell name not defined");
					return false;
				}

				if (String.IsNullOrWhiteSpace(Properties.Settings.Default.userCustomCenterPayItemNumber))
				{
					System.Windows.Forms.MessageBox.Show("Custom center PayItem Number not defined");
					return false;
				}

				if (String.IsNullOrWhiteSpace(Properties.Settings.Default.userCustomCenterPayItemDesc))
				{
					System.Windows.Forms.MessageBox.Show("Custom center PayItem Description not defined");
					return false;
				}

				if (String.IsNullOrWhiteSpace(Properties.Settings.Default.userCustomCenterUOM))
				{
					System.Windows.Forms.MessageBox.Show("Custom center UOM not defined");
					return false;
				}
			}
			else
            {
				if (String.IsNullOrWhiteSpace(Properties.Settings.Default.userCenterCell))
				{
					System.Windows.Forms.MessageBox.Show("Center cell name not defined");
					return false;
				}
			}

			if (Properties.Settings.Default.userEnableUpstreamCell)
			{
				if (Properties.Settings.Default.userCustomUpstreamDraw)
				{
					if (Properties.Settings.Default.userEnableUpstreamCell && String.IsNullOrWhiteSpace(Properties.Settings.Default.userCustomUpstreamCellName))
					{
						System.Windows.Forms.MessageBox.Show("Custom Upstream cell name not defined");
						return false;
					}

					if (String.IsNullOrWhiteSpace(Properties.Settings.Default.userCustomUpstreamPayItemNumber))
					{
						System.Windows.Forms.MessageBox.Show("Custom upstream PayItem Number not defined");
						return false;
					}

					if (String.IsNullOrWhiteSpace(Properties.Settings.Default.userCustomUpstreamPayItemDesc))
					{
						System.Windows.Forms.MessageBox.Show("Custom Upstream PayItem Description not defined");
						return false;
					}

					if (String.IsNullOrWhiteSpace(Properties.Settings.Default.userCustomUpstreamUOM))
					{
						System.Windows.Forms.MessageBox.Show("Custom Upstream UOM not defined");
						return false;
					}
				}
				else
				{
					if (Properties.Settings.Default.userEnableUpstreamCell && String.IsNullOrWhiteSpace(Properties.Settings.Default.userUpstreamCell))
					{
						System.Windows.Forms.MessageBox.Show("Upstream cell name not defined");
						return false;
					}
				}
			}

			if (Properties.Settings.Default.userEnableDownstreamCell)
			{
				if (Properties.Settings.Default.userCustomDownstreamDraw)
				{
					if (Properties.Settings.Default.userEnableDownstreamCell && String.IsNullOrWhiteSpace(Properties.Settings.Default.userCustomDownstreamCellName))
					{
						System.Windows.Forms.MessageBox.Show("Custom Downstream cell name not defined");
						return false;
					}

					if (String.IsNullOrWhiteSpace(Properties.Settings.Default.userCustomDownstreamPayItemNumber))
					{
						System.Windows.Forms.MessageBox.Show("Custom downstream PayItem Number not defined");
						return false;
					}

					if (String.IsNullOrWhiteSpace(Properties.Settings.Default.userCustomDownstreamPayItemDesc))
					{
						System.Windows.Forms.MessageBox.Show("Custom downstream PayItem Description not defined");
						return false;
					}

					if (String.IsNullOrWhiteSpace(Properties.Settings.Default.userCustomDownstreamUOM))
					{
						System.Windows.Forms.MessageBox.Show("CustomDownstream UOM not defined");
						return false;
					}
				}
				else
				{
					if (Properties.Settings.Default.userEnableDownstreamCell && String.IsNullOrWhiteSpace(Properties.Settings.Default.userDownstreamCell))
					{
						System.Windows.Forms.MessageBox.Show("Downstream cell name not defined");
						return false;
					}
				}
			}
			return true;
		}

		/// <summary>
		/// After validation, builds the pay item lists that placement reads. For each slot whose
		/// list view has items, it merges the drop-down selection and the list-view items, copies
		/// them, and fills a fresh Program list with every entry except index 0. A slot whose
		/// condition fails keeps the Program list it already held.
		/// </summary>
		private void ButtonPlacePattern_Click(object sender, RoutedEventArgs e)
		{
			if (VerifyPlacementSettings() == false)
				return;

			if (PBGPayItemsControl.payItemsListView.Items.Count >= 1)
			{
				AddItemsToPayItemsList(DropDownCenterCell, payItemsList, PBGPayItemsControl.payItemsListView);

				ObservableCollection<Block> blockList = GetPayItemsList(payItemsList);
				Program.BlockItemTypesList = new ObservableCollection<Block>();

				foreach (Block b in blockList)
				{
					// Index 0 holds the drop-down's selected block, added first by
					// AddItemsToPayItemsList while the working list is empty. So only the extra
					// list-view items become additional pay items; with no selection, the first
					// list-view item is the one skipped.
					if (blockList.IndexOf(b) != 0)
					{
						Program.BlockItemTypesList.Add(new Block()
						{
							Name = b.Name,
							Description = b.Description,
							LibraryFilePath = b.LibraryFilePath,
							UnitOfMeasure = b.UnitOfMeasure,
							Id = b.Id,
							payitem = b.payitem,
						});
					}
				}
			}

			if (CheckBoxEnableUpstreamCell.IsChecked == true && PBGPayItemsControl.payItemsListView1.Items.Count >= 1)
			{
				AddItemsToPayItemsList(DropDownUpstreamCell, payItemsList1, PBGPayItemsControl.payItemsListView1);

				ObservableCollection<Block> blockList = GetPayItemsList(payItemsList1);
				Program.BlockItemTypesListUpStream = new ObservableCollection<Block>();

				foreach (Block b in blockList)
				{
					if (blockList.IndexOf(b) != 0)
					{
						Program.BlockItemTypesListUpStream.Add(new Block()
						{
							Name = b.Name,
							Description = b.Description,
							LibraryFilePath = b.LibraryFilePath,
							UnitOfMeasure = b.UnitOfMeasure,
							Id = b.Id,
							payitem = b.payitem,
						});
					}
				}
			}

			if (CheckBoxEnableDownstreamCell.IsChecked == true && PBGPayItemsControl.payItemsListView2.Items.Count >= 1)
			{
				AddItemsToPayItemsList(DropDownDownstreamCell, payItemsList2, PBGPayItemsControl.payItemsListView2);

				ObservableCollection<Block> blockList = GetPayItemsList(payItemsList2);
				Program.BlockItemTypesListDownStream = new ObservableCollection<Block>();

				foreach (Block b in blockList)
				{
					if (blockList.IndexOf(b) != 0)
					{
						Program.BlockItemTypesListDownStream.Add(new Block()
						{
							Name = b.Name,
							Description = b.Description,
							LibraryFilePath = b.LibraryFilePath,
							UnitOfMeasure = b.UnitOfMeasure,
							Id = b.Id,
							payitem = b.payitem,
						});
					}
				}
			}

			// Starts the MicroStation locate command that does the actual placement; it reads the
			// Program lists built above.
			Program.microstation.CommandState.StartLocate(new PlaceCellsAtCursor());
			// The working lists are cleared so the next click starts from empty. The Program lists
			// hold their own copies of the blocks.
			if (payItemsList != null) { payItemsList.Clear(); }
			if (payItemsList1 != null) { payItemsList1.Clear(); }
			if (payItemsList2 != null) { payItemsList2.Clear(); }
		}

		private void TextBox_PreviewTextInput(object sender, TextCompositionEventArgs e)
		{
			// Blocks any typed text containing a character other than a digit, '.' or '-'. Only
			// keystrokes are filtered, and order is not checked, so "1.2.3" or "--5" still get
			// through.
			e.Handled = new Regex("[^0-9.-]+").IsMatch(e.Text);
		}

		/// <summary>
		/// Commits the center drop-down choice when it loses focus, after construction has
		/// finished. Blank text clears the preview; otherwise the selected block's name, display
		/// member and library are stored. If a category matches, the pay item is set, the settings
		/// are saved and the preview is redrawn.
		/// </summary>
		private void DropDownCenterCell_LostFocus(object sender, RoutedEventArgs e)
		{

			if (isinitialized == false)
				return;

			try
			{
				ComboBox cb = (ComboBox)sender;

				if (cb.Items.Count == 0)
					return;

				if (string.IsNullOrWhiteSpace(cb.Text))
				{
					CenterImage.Source = null;
					return;
				}

				Block selectedBlock = (Block)cb.SelectedItem;
				if (selectedBlock == null)
					return;

				Properties.Settings.Default.userCenterCell = selectedBlock.Name;
				Properties.Settings.Default.userCenterDisplayMember = selectedBlock.BlockDisplayMember;
				Properties.Settings.Default.userCenterLibrary = selectedBlock.LibraryFilePath;

				Category? category = FindCategoryFromBlockMemberDisplay(Properties.Settings.Default.userCenterDisplayMember, Properties.Settings.Default.userCenterCell);
				if (category == null)
					return;

				PayItemUtility.CenterPayItem = FindPayItemFromCellNameAndCategory(category, Properties.Settings.Default.userCenterCell, Properties.Settings.Default.userCenterDisplayMember);
				Properties.Settings.Default.Save();

				PopulateActiveCenterCellImage();
			}
			catch (Exception ex)
			{
				LogUtility.LogEx(ex);
			}
		}

		/// <summary>
		/// Upstream counterpart of DropDownCenterCell_LostFocus; it saves the settings only when a
		/// category matches.
		/// </summary>
		private void DropDownUpstreamCell_LostFocus(object sender, RoutedEventArgs e)
		{
			if (isinitialized == false)
				return;

			try
			{
				ComboBox cb = (ComboBox)sender;

				if (cb.Items.Count == 0)
					return;

				if (string.IsNullOrWhiteSpace(cb.Text))
				{
					UpstreamImage.Source = null;
					return;
				}

				Block selectedBlock = (Block)cb.SelectedItem;
				if (selectedBlock == null)
					return;

				Properties.Settings.Default.userUpstreamCell = selectedBlock.Name;
				Properties.Settings.Default.userUpstreamDisplayMember = selectedBlock.BlockDisplayMember;
				Properties.Settings.Default.userUpstreamLibrary = selectedBlock.LibraryFilePath;

				Category? category = FindCategoryFromBlockMemberDisplay(Properties.Settings.Default.userUpstreamDisplayMember, Properties.Settings.Default.userUpstreamCell);
				if (category == null)
					return;

				PayItemUtility.UpstreamPayItem = FindPayItemFromCellNameAndCategory(category, Properties.Settings.Default.userUpstreamCell, Properties.Settings.Default.userUpstreamDisplayMember);
				Properties.Settings.Default.Save();
				PopulateActiveUpStreamCellImage();
			}
			catch (Exception ex)
			{
				LogUtility.LogEx(ex);
			}
		}

		/// <summary>
		/// Downstream counterpart; it writes userDownStreamLibrary and saves only when a category
		/// matches.
		/// </summary>
		private void DropDownDownstreamCell_LostFocus(object sender, RoutedEventArgs e)
		{
			if (isinitialized == false)
				return;

			try
			{
				ComboBox cb = (ComboBox)sender;

				if (cb.Items.Count == 0)
					return;

				if (string.IsNullOrWhiteSpace(cb.Text))
				{
					DownstreamImage.Source = null;
					return;
				}

				Block selectedBlock = (Block)cb.SelectedItem;
				if (selectedBlock == null)
					return;

				Properties.Settings.Default.userDownstreamCell = selectedBlock.Name;
				Properties.Settings.Default.userDownstreamDisplayMember = selectedBlock.BlockDisplayMember;
				Properties.Settings.Default.userDownStreamLibrary = selectedBlock.LibraryFilePath;

				Category? category = FindCategoryFromBlockMemberDisplay(Properties.Settings.Default.userDownstreamDisplayMember, Properties.Settings.Default.userDownstreamCell);
				if (category == null)
					return;

				PayItemUtility.DownstreamPayItem = FindPayItemFromCellNameAndCategory(category, Properties.Settings.Default.userDownstreamCell, Properties.Settings.Default.userDownstreamDisplayMember);
				Properties.Settings.Default.Save();
				PopulateActiveDownStreamCellImage();
			}
			catch (Exception ex)
			{
				LogUtility.LogEx(ex);
			}
		}

		/// <summary>
		/// Justification is enabled only for Increment or Once, and the spacing box is disabled for
		/// Once or End Points. For example, Even (index 2) leaves justification disabled and
		/// spacing enabled.
		/// </summary>
		private void EnableControlsBySpacingStyle(ComboBox stylebox)
		{
			JustificationCell.IsEnabled = false;

			if (stylebox.SelectedIndex == (int)SpacingStyleName.INCREMENT ||
				this.SpacingStyleORD.SelectedIndex == (int)SpacingStyleName.ONCE)
				JustificationCell.IsEnabled = true;

			this.TextBoxSpacing.IsEnabled = true;
			if (stylebox.SelectedIndex == (int)SpacingStyleName.ONCE ||
				stylebox.SelectedIndex == (int)SpacingStyleName.ENDPOINTS)
				TextBoxSpacing.IsEnabled = false;
		}

		private void SpacingStyle_LostFocus(object sender, RoutedEventArgs e)
		{
			EnableControlsBySpacingStyle(SpacingStyleORD);
			UpdateBufferDistancesIsEnabled();
		}

		/// <summary>
		/// The buffer distances are enabled by default and disabled when the SpacingStyle flags
		/// report Once, End Points or Vertex.
		/// </summary>
		private void UpdateBufferDistancesIsEnabled()
		{
			BeginBufferDistance.IsEnabled = true;
			EndBufferDistance.IsEnabled = true;
			if (SpacingStyle.IsOnce || SpacingStyle.IsEndPoints || SpacingStyle.IsVertex)
			{
				BeginBufferDistance.IsEnabled = false;
				EndBufferDistance.IsEnabled = false;
			}
		}

		/// <summary>
		/// The field value is one of the preview inputs, so editing it redraws the upstream
		/// preview.
		/// </summary>
		private void TextBoxUpstreamField_TextChanged(object sender, TextChangedEventArgs e)
		{
			PopulateActiveUpStreamCellImage();
		}

		private void TextBoxCenterField_TextChanged(object sender, TextChangedEventArgs e)
		{
			PopulateActiveCenterCellImage();
		}

		private void TextBoxDownstreamField_TextChanged(object sender, TextChangedEventArgs e)
		{
			PopulateActiveDownStreamCellImage();
		}

		private void TextBoxAngle_TextChanged(object sender, TextChangedEventArgs e)
		{
			
		}

		/// <summary>
		/// Only the exact text "Absolute" enables the angle box; every other angle type disables
		/// it.
		/// </summary>
		private void AngleType_LostFocus(object sender, RoutedEventArgs e)
		{
			TextBoxAngle.IsEnabled = this.AngleType.Text == "Absolute";
		}
		private void AngleType_Loaded(object sender, RoutedEventArgs e)
		{
			TextBoxAngle.IsEnabled = this.AngleType.Text == "Absolute";
		}
		

		/// <summary>
		/// Field controls are shown only when FieldSetters reports that the block's cell contains
		/// an enter-data field.
		/// </summary>
		private Visibility FieldIsVisible(Block block)
		{
			if (FieldSetters.CellContainsEnterDataField(block) == false)
				return Visibility.Collapsed;

			return Visibility.Visible;
		}

		/// <summary>
		/// Shows or hides the upstream field label and text box to match the newly selected block.
		/// </summary>
		private void DropDownUpstreamCell_SelectionChanged(object sender, SelectionChangedEventArgs e)
		{
			var v = FieldIsVisible((Block)DropDownUpstreamCell.SelectedItem);

			this.LabelUpstreamField.Visibility = v;
			this.TextBoxUpstreamField.Visibility = v;
		}

		private void DropDownCenterCell_SelectionChanged(object sender, SelectionChangedEventArgs e)
		{
			var v = FieldIsVisible((Block)DropDownCenterCell.SelectedItem);

			this.LabelCenterField.Visibility = v;
			this.TextBoxCenterField.Visibility = v;
		}

		private void DropDownDownstreamCell_SelectionChanged(object sender, SelectionChangedEventArgs e)
		{
			var v = FieldIsVisible((Block)DropDownDownstreamCell.SelectedItem);

			this.LabelDownstreamField.Visibility = v;
			this.TextBoxDownstreamField.Visibility = v;
		}

		private void ButtonSelectEndPointDWG_Click(object sender, RoutedEventArgs e)
		{
		}

		private void ButtonSelectBeginPointDWG_Click(object sender, RoutedEventArgs e)
		{
		}

		/// <summary>
		/// Runs only when the stored element id contains "Alignment". It selects the C3D combo item
		/// whose text equals ElementId.Text; FindIndex returns -1 when none matches, and that index
		/// clears the selection.
		/// </summary>
		public void setUsersCombobox()
		{
			if (Properties.Settings.Default.userElementId.Contains("Alignment"))
			{
				List<string> clist = new List<string>();
				foreach (var citem in this.AlignmentComboC3d.Items)
				{
					clist.Add(citem.ToString());
				}
				AlignmentComboC3d.SelectedIndex = clist.FindIndex(x => x.Equals(ElementId.Text));
			}
		}

		private void ButtonSelectEntityDWG_Click(object sender, RoutedEventArgs e)
		{
		}

		private void BtnBrowseFolder_Click(object sender, RoutedEventArgs e)
		{
			// Opens the log file written by LogUtility.
			LogUtility.OpenLogFile();
		}

		/// <summary>
		/// Callback for the interactive alignment pick and for the alignment combo. It selects the
		/// alignment by name in both the ORD and C3D combos, and -1 clears either one when the name
		/// is absent. Setting an index that is already selected raises no SelectionChanged, so the
		/// call from AlignmentCombo_SelectionChanged does not repeat.
		/// </summary>
		private void OnAlignmentSelected(RalmeNoAlignment alignment)
		{
			if (alignment == null)
				return;

            List<string> strings = new List<string>();
			foreach (var stringItem in this.AlignmentCombo.Items)
			{
				strings.Add(stringItem.ToString());
			}
			this.AlignmentCombo.SelectedIndex = strings.FindIndex(x => x.Equals(alignment.Name));

			{
                List<string> strings2 = new List<string>();
                foreach (var stringItem in this.AlignmentComboC3d.Items)
                {
                    strings2.Add(stringItem.ToString());
                }
                this.AlignmentComboC3d.SelectedIndex = strings2.FindIndex(x => x.Equals(alignment.Name));
			}
		}

		/// <summary>
		/// When the selected alignment name contains "Alignment", copies that name into the given
		/// form's ElementId text box; otherwise the box is left unchanged.
		/// </summary>
		public static void setUserInfoChange(PlaceBlockGroupForm test)
		{
			var userSelectedAlignment = Properties.Settings.Default.userSelectedAlignment;
			Object c3dElementid = Properties.Settings.Default.userElementId;
			if (userSelectedAlignment.Contains("Alignment"))
			{
				c3dElementid = userSelectedAlignment;
				test.ElementId.Text = c3dElementid.ToString();
			}
		}

		private void AlignmentCombo_SelectionChanged(object sender, SelectionChangedEventArgs e)
		{
			// This checks the framework's IsInitialized property, not the isinitialized field, so
			// it can run while the constructor is still selecting the stored alignment.
			if (!this.IsInitialized)
				return;
			
			ComboBox combo = sender as ComboBox;

			if (combo.SelectedValue == null)
				return;

			// Stored before resolving, so the settings keep the chosen name even when the
			// alignment lookup fails.
			Properties.Settings.Default.userSelectedAlignment = combo.SelectedValue.ToString();
			if (string.IsNullOrEmpty(Properties.Settings.Default.userSelectedAlignment))
				return;

			RalmeNoAlignment cifAlignment = this.Alignment;
			if (AlignmentUtility.SetCurrentAlignmentFromName(Properties.Settings.Default.userSelectedAlignment, ref cifAlignment))
			{
				this.selAlignment = cifAlignment;
				this.Alignment = cifAlignment;
				OnAlignmentSelected(selAlignment);
			}

			setUserInfoChange(this);
		}

		private void ImageRefresh_MouseDown(object sender, MouseButtonEventArgs e)
		{
			// Reloads the alignment names into the combo.
			Common.AlignmentUtility.SetAlignmentNames(AlignmentCombo);
		}

		private void ImageAlignment_MouseDown(object sender, MouseButtonEventArgs e)
		{
			// Installs the interactive alignment selection tool; the alignment the user picks
			// comes back through OnAlignmentSelected.
			SelectAlignment.InstallNewInstance(new Common.AlignmentSelected(OnAlignmentSelected));
		}

		private void CellNameTextBox_LostFocus(object sender, RoutedEventArgs e)
		{
			// Redraws the custom center preview once the cell name text box loses focus.
			PopulateActiveCenterCustomCellImage();
		}

		private void CellNameUpstreamTextBox_LostFocus(object sender, RoutedEventArgs e)
		{
			PopulateActiveUpStreamCustomCellImage();
		}

		private void CellNameDownstreamTextBox_LostFocus(object sender, RoutedEventArgs e)
		{
			PopulateActiveDownstreamCustomCellImage();
		}

		/// <summary>
		/// The DropDownCenterCell parameter is whichever slot's combo is passed in. It adds a copy
		/// of the combo's selected block when the list does not already contain it. It then adds
		/// each list-view item not already present, as the item itself rather than a copy.
		/// </summary>
		private void AddItemsToPayItemsList(ComboBox DropDownCenterCell, ObservableCollection<Block> payList, ListView payItemslistViewTest)
		{
			//Add the selected Item in the comboBox
			Block b = DropDownCenterCell.SelectedItem as Block;

			if (b != null && !payList.Contains(b))
			{
				Block blockN = new Block()
				{
					Id = b.Id,
					Description = b.Description,
					Name = b.Name,
					LibraryFilePath = b.LibraryFilePath,
					Level = b.Level,
					UnitOfMeasure = b.UnitOfMeasure,
					payitem = b.payitem,
				};
				payList.Add(blockN);
			}

			//Add the rest of the items from the list view 
			foreach (Block item in payItemslistViewTest.Items)
			{
				if (!payList.Contains(item))
				{
					payList.Add(item);
				}
			}
		}

		/// <summary>
		/// Returns a new collection of field-by-field copies. The payitem reference is shared with
		/// the source blocks, not copied.
		/// </summary>
		public ObservableCollection<Block> GetPayItemsList (ObservableCollection<Block> payList)
        {
			ObservableCollection<Block> blockList = new ObservableCollection<Block>();

			foreach (Block b in payList)
			{
				blockList.Add( new Block()
				{
					Id = b.Id,
					Description = b.Description,
					Name = b.Name,
					LibraryFilePath = b.LibraryFilePath,
					Level = b.Level,
					UnitOfMeasure = b.UnitOfMeasure,
					payitem = b.payitem,
				});
			}
			return blockList;
		}

		private void CenterCellLibrary_PreviewTextInput(object sender, TextCompositionEventArgs e)
		{
			// Same digits, dot and minus keystroke filter as TextBox_PreviewTextInput.
			e.Handled = new Regex("[^0-9.-]+").IsMatch(e.Text);
		}

		private void TextBoxUpstreamCellLibrary_PreviewTextInput(object sender, TextCompositionEventArgs e)
		{
			// Same keystroke filter, applied to the upstream cell library box.
			e.Handled = new Regex("[^0-9.-]+").IsMatch(e.Text);
		}
    }
}
