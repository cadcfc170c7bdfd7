using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Imaging;
using Common;
using PlaceBlockGroup;
using PlaceBlockGroup.Drawing;
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Civil.DatabaseServices;
using PlaceBlockGroup.Properties;
using System.Windows.Media;

namespace PlaceBlockGroup
{
    public partial class PlaceBlockGroupForm : UserControl, INotifyPropertyChanged
    {

        #region Utility Methods

        /// <summary>
        /// This was moved out from InitializeComponent()
        /// if you want these icons you need to set them in code-behind
        /// </summary>
        System.Windows.Media.ImageSource GetImageSourceFromResource(string psResourceName)
        {
            // Builds a pack URI into the PlaceBlockGroupC3D assembly's Properties/images folder
            // and decodes it with BitmapFrame.Create. If the resource cannot be found or decoded,
            // the exception is logged and null comes back, so the caller's Image control simply
            // shows nothing instead of the constructor failing.
            try
            {
                return BitmapFrame.Create(new Uri($"pack://application:,,,/PlaceBlockGroupC3D;component/Properties/images/{psResourceName}", UriKind.RelativeOrAbsolute));
            }
            catch (Exception ex)
            {
                LogUtility.LogEx(ex);
            }
            return null;
        }

        #endregion

        #region Initialize
        /// <summary>
        /// Flat, depth-first copy of every category in the pay item database, built once by
        /// GetCategories in the constructor. FindCategoryFromBlockMemberDisplay scans it in this
        /// order, so a parent category is checked before its children.
        /// </summary>
        private List<Category> masterListOfCategories= new List<Category>();

        /// <summary>
        /// Stays false while the constructor runs and only becomes true at its last step. The three
        /// drop-down LostFocus handlers return at once while it is false, so focus changes during
        /// setup cannot overwrite the settings being reset.
        /// </summary>
        private bool isinitialized;

        /// <summary>
        /// Pay item database loaded in the constructor. When it is null, the Fill*CellCombo methods
        /// and OpenPID return without doing anything.
        /// </summary>
        public PayitemDatabase pid;
        #endregion


        #region Public Properties

        /// <summary>
        /// Curve that blocks are placed along. It is set from an entity pick, an alignment pick or
        /// an alignment's base curve, and the place, begin-point and end-point handlers return
        /// early while it is null.
        /// </summary>
        private Autodesk.AutoCAD.DatabaseServices.Curve curveEntity1 { get; set; }


        /// <summary>
        /// Holds the alignment last resolved by name in AlignmentCombo_SelectionChanged; it is also
        /// the starting value handed by ref to AlignmentUtility.SetCurrentAlignmentFromName.
        /// </summary>
        public Alignment Alignment { get; set; }

        /// <summary>
        /// Alignment used to format station text in FormatPointFieldContent. When it is null,
        /// points are shown as X, Y, Z coordinates instead. The begin-point handler sets it to
        /// null, and alignment and entity picks set it again.
        /// </summary>
        private Autodesk.Civil.DatabaseServices.Alignment selAlignment;

        private ObservableCollection<string> justificationCellItems;
        /// <summary>
        /// Each collection property's setter raises PropertyChanged under its own name through
        /// CallerMemberName, so replacing the whole collection notifies bindings. Adding or
        /// removing items is reported by the ObservableCollection itself.
        /// </summary>
        public ObservableCollection<string> JustificationCellItems
        {
            get { return justificationCellItems; }
            set
            {
                justificationCellItems = value;
                NotifyPropertyChanged();
            }
        }


        private ObservableCollection<string> justificationEdgeItems;
        public ObservableCollection<string> JustificationEdgeItems
        {
            get { return justificationEdgeItems; }
            set
            {
                justificationEdgeItems = value;
                NotifyPropertyChanged();
            }
        }


        private ObservableCollection<Block> upstreamBlockCollection;
        public ObservableCollection<Block> UpStreamBlockCollection
        {
            get { return upstreamBlockCollection; }
            set
            {
                upstreamBlockCollection = value;
                NotifyPropertyChanged();
            }
        }


        private ObservableCollection<Block> centerBlockCollection;
        public ObservableCollection<Block> CenterBlockCollection
        {
            get { return centerBlockCollection; }
            set
            {
                centerBlockCollection = value;
                NotifyPropertyChanged();
            }
        }


        private ObservableCollection<Block> downstreamBlockCollection;
        public ObservableCollection<Block> DownStreamBlockCollection
        {
            get { return downstreamBlockCollection; }
            set
            {
                downstreamBlockCollection = value;
                NotifyPropertyChanged();
            }
        }


        private ObservableCollection<string> spacingStyleItems;
        public ObservableCollection<string> SpacingStyleItems
        {
            get { return spacingStyleItems; }
            set
            {
                spacingStyleItems = value;
                NotifyPropertyChanged();
            }
        }

        #endregion

        /// <summary>
        /// Resets all per-session settings, loads icons, fills the alignment combo, opens the pay
        /// item database and builds the option lists. When payItemNumber is given, the center block
        /// is then pre-selected from it. Any exception is logged and swallowed, so a half-built
        /// form can still appear.
        /// </summary>
        public PlaceBlockGroupForm(string payItemNumber = null)
        {
            try
            {
                // Set false before anything else so the LostFocus handlers ignore the events that
                // InitializeComponent and the list rebuilds below can raise.
                isinitialized = false;
                InitializeComponent();
                // The custom draw flags start false, which puts the center, upstream and
                // downstream slots in pay item mode until one of the custom buttons is clicked.
                Settings.Default.userCustomDownstreamDraw = false;
                Settings.Default.userCustomUpstreamDraw = false;
                Settings.Default.userCustomCenterDraw = false;
                ImageAlignmentC3d.Source = GetImageSourceFromResource("alignment.png");
                ImageAlignment.Source = GetImageSourceFromResource("alignment.png");
                ImageRefreshC3d.Source = GetImageSourceFromResource("Refresh.png");
                ImageRefresh.Source = GetImageSourceFromResource("Refresh.png");
                CheckBoxEnableUpstreamCell.Content = "Use Upstream Block";
                CheckBoxEnableUpstreamCell.ToolTip = "Enable upstream block when checked";
                CheckBoxEnableDownstreamCell.Content = "Use Downstream Block";
                CheckBoxEnableDownstreamCell.ToolTip = "Enable downstream block when checked";
                PayitemDButton.Content = "Use Custom Block";
                PayitemDButtonUpstream.Content = "Use Custom Block";
                PayitemDButtonDownstream.Content = "Use Custom Block";
                ButtonSavePattern.ToolTip = "Save Block Group Pattern";
                ButtonLoadPattern.ToolTip = "Load Block Group Pattern";
                labelUpstreamCellName.Content = "Block Name:";
                labelUpstreamCellName.ToolTip = "Enter block name.";
                labelCenterCustomCell.Content = "Block Name:";
                labelCenterCustomCell.ToolTip = "Enter block name.";
                LabelDownstreamCell.Content = "Block Name:";
                LabelDownstreamCell.ToolTip = "Enter block name.";
                BrowseCustomUpstreamCell.ToolTip = "Select custom upstream block";
                BrowseCustomCenterCell.ToolTip = "Select custom center block";
                BrowseCustomDownstreamCell.ToolTip = "Select custom downstream block";
                BrowseUpstreamCell.ToolTip = "Select upstream block";
                BrowseCenterCell.ToolTip = "Select center block";
                BrowseDownstreamCell.ToolTip = "Select downstream block";
                lblJustificationCell.Content = "Block:";
                lblJustificationCell.ToolTip = "Selected Block";
                lblJustificationCellC3D.Content = "Block:";
                lblJustificationCellC3D.ToolTip = "Selected Block";
                ExpanderLocationORD.Visibility = Visibility.Collapsed;
                ExpanderLocationC3D.Visibility = Visibility.Visible;
                // Fills the alignment combo from the drawing and then tries to reselect the
                // alignment name saved from the last session.
                AlignmentUtility.SetAlignmentNames(AlignmentComboC3d);
                AlignmentUtility.SetAlignmentComboboxSelection(AlignmentComboC3d, Settings.Default.userSelectedAlignment);
                // The collections below are assigned to their backing fields directly, not through
                // the properties, so these assignments raise no PropertyChanged.
                DataContext = this;
                justificationCellItems = new ObservableCollection<string>();
                spacingStyleItems = new ObservableCollection<string>();
                upstreamBlockCollection = new ObservableCollection<Block>();
                centerBlockCollection = new ObservableCollection<Block>();
                downstreamBlockCollection = new ObservableCollection<Block>();
                // If the database cannot be opened, the user is told and the constructor returns
                // from inside the try. That skips the rest of setup, including setting
                // isinitialized and attaching the Loaded handler at the end.
                pid = PayItemDBUtility.InitializePayItemDatabase();
                if (pid == null)
                {
                    var msg = "Could not find the pay item database. Check that the pay item database exists and running program again.";
                    System.Windows.Forms.MessageBox.Show(msg);
                    LogUtility.LogError($"PBG - PlaceBlockGroupForm(): {msg}");
                    return;
                }
                // Runs only after the pay item database has opened; the AEC merge database is set
                // up here and not used again in this file.
                PayItemDBUtility.InitializeAECMergeDatabase();

                // Flattens the whole category tree into masterListOfCategories. All later category
                // lookups depend on this list.
                GetCategories(pid.Categories);

                // Clears every stored block name, display member, library and custom pay item
                // field so that nothing from an earlier session carries over.
                // VerifyPlacementSettings later treats these empty strings as "not defined".
                Settings.Default.userUpstreamCell = "";
                Settings.Default.userUpstreamDisplayMember = "";
                Settings.Default.userUpstreamLibrary = "";
                Settings.Default.userCenterCell = "";
                Settings.Default.userCenterDisplayMember = "";
                Settings.Default.userCenterLibrary = "";
                Settings.Default.userDownstreamCell = "";
                Settings.Default.userDownstreamDisplayMember = "";
                Settings.Default.userDownStreamLibrary = "";
                Settings.Default.userCustomDownstreamCellName = "";
                Settings.Default.userCustomCenterCellName = "";
                Settings.Default.userCustomUpstreamCellName = "";
                Settings.Default.userCustomUpstreamPayItemNumber = "";
                Settings.Default.userCustomUpstreamPayItemDesc = "";
                Settings.Default.userCustomCenterPayItemNumber = "";
                Settings.Default.userCustomCenterPayItemDesc = "";
                Settings.Default.userCustomDownstreamPayItemNumber = "";
                Settings.Default.userCustomDownstreamPayItemDesc = "";
                Settings.Default.userCustomUpstreamUOM = "";
				Settings.Default.userCustomCenterUOM = "";
                Settings.Default.userCustomDownstreamUOM = "";
                // The three rebuilds read the enable checkboxes' IsChecked values, so they reflect
                // the checkbox state at load time.
                UpdateSpacingStyle();
                UpdateJustificationCellItems();
                // Created just before UpdateJustificationEdgeItems because that method starts by
                // clearing this collection.
                justificationEdgeItems = new ObservableCollection<string>();
                UpdateJustificationEdgeItems();

                UpdateBufferDistancesIsEnabled();
                UpstreamImage.Source = null;
                CenterImage.Source = null;
                DownstreamImage.Source = null;
                // Both enable flags start false, so SaveUpstreamPattern, SaveDownstreamPattern and
                // VerifyPlacementSettings skip the outer blocks until the user enables them.
                Settings.Default.userEnableUpstreamCell = false;
                Settings.Default.userEnableDownstreamCell = false;
                // Runs last, after the database, category list and collections exist, because it
                // relies on all three to pre-select the center block.
                InitFromPayItemNumber(payItemNumber);
                isinitialized = true;
            }
            catch (Exception ex)
            {
                LogUtility.LogEx(ex);
            }
            // Attached after the try/catch, so it is reached after a caught exception but not
            // after the early return when the database is missing.
            Loaded += Form_Loaded;

        }

        private void Form_Loaded(object sender, RoutedEventArgs e)
        {

        }

        #region Loaded from PayItem database
        /// <summary>
        /// Pre-selects the center block from a pay item number. It looks up the pay item, builds
        /// its block and stores that block's name, display member and library in settings. It then
        /// finds the owning category, publishes the center pay item, refills the center drop-down
        /// from that category and refreshes the preview. A null number does nothing; an unknown
        /// number shows a message.
        /// </summary>
        private void InitFromPayItemNumber(string payItemNumber)
        {
            if (payItemNumber == null)
            {
                return;
            }

            PayItem pi = pid.GetPayItem(payItemNumber);
            if (pi == null)
            {
                MessageBox.Show($"InitFromPayItemNumber() PayItem Number {payItemNumber} not found in the Pay Item Database.");
                return;
            }

            // The single empty entry added here is cleared again by FillCenterCellCombo below,
            // which rebuilds the list from the pay item's category when one is found.
            centerBlockCollection.Clear();
            centerBlockCollection.Add(Block.CreateEmptyBlock(Settings.Default.userSelectedAlignment));
            // The built block is used only for its name, display member and library; it is not
            // added to the collection itself.
            Block b = Block.BuildPIBlock(pi, Settings.Default.userSelectedAlignment);
            
            Settings.Default.userCenterCell = b.Name;
            Settings.Default.userCenterDisplayMember = b.BlockDisplayMember;
            Settings.Default.userCenterLibrary = b.LibraryFilePath;

            // Persisted at once so the pre-selected center block survives even if a later step
            // returns early.
            Settings.Default.Save();

            // Find Category
            Category c = FindCategoryFromBlockMemberDisplay(Settings.Default.userCenterDisplayMember, Settings.Default.userCenterCell);
            if (c == null)
            {
                return;
            }
            // If the category lookup above fails, the method returns before this line, and the
            // earlier PayItemUtility.CenterPayItem value is left in place.
            PayItemUtility.CenterPayItem = FindPayItemFromCellNameAndCategory(c, Settings.Default.userCenterCell, Settings.Default.userCenterDisplayMember);


            // Update Bottom Controls
            if (CenterImage == null)
            {
                return;
            }

            CenterImage.Source = null;
            // The refill must come before the preview, because FillCenterCellCombo leaves the
            // collection empty when no category matches.
            FillCenterCellCombo();
            PopulateActiveCenterCellImage();
            RotateImageForC3D(CenterImage);
        }

        #endregion

        /// <summary>
        /// Shows the preview for the stored upstream library and block name, then looks up the
        /// upstream pay item from the stored display member and block name. When no category
        /// matches, PayItemUtility.UpstreamPayItem keeps its previous value.
        /// </summary>
        private void PopulateActiveUpStreamCellImage()
        {
            if (UpstreamImage == null)
            {
                return;
            }

            UpstreamImage.Source = null;
            // Passes the library path and block name from settings. When no preview image comes
            // back, the Image control stays cleared.
            var preview = new BuildPreviews(Settings.Default.userUpstreamLibrary, Settings.Default.userUpstreamCell, string.Empty);

            BitmapImage img = preview.BuildPreview();
            if (img != null)
            {
                UpstreamImage.Source = img;
            }

            // Applied on every refresh so the preview's RenderTransform is always a zero-degree
            // rotation.
            RotateImageForC3D(UpstreamImage);

            Category c = FindCategoryFromBlockMemberDisplay(Settings.Default.userUpstreamDisplayMember, Settings.Default.userUpstreamCell);
            if (c == null)
            {
                return;
            }

            PayItemUtility.UpstreamPayItem = FindPayItemFromCellNameAndCategory(c, Settings.Default.userUpstreamCell, Settings.Default.userUpstreamDisplayMember);
        }

        /// <summary>
        /// Preview for a custom upstream block. All three custom slots use the single
        /// userCustomLibrary setting and differ only in the stored block name. No pay item lookup
        /// happens here.
        /// </summary>
        private void PopulateActiveUpStreamCustomCellImage()
        {
            ImageCustomUpstream.Source = null;
            BitmapImage img = null;
            var preview = new BuildPreviews(Settings.Default.userCustomLibrary, Settings.Default.userCustomUpstreamCellName, string.Empty);
            img = preview.BuildPreview();
            if (img != null)
            {
                ImageCustomUpstream.Source = img;
            }
        }

        /// <summary>
        /// Fix rotated block image previews for C3D zUp properly
        /// </summary>
        private void RotateImageForC3D(Image imageControl)
        {
            // Replaces the Image control's RenderTransform with a group that holds only a
            // zero-degree rotation. Any earlier rotation, scale or other transform on the control
            // is dropped, and the preview shows unrotated.
            RotateTransform rotateTransform = new RotateTransform
            {
                Angle = 0
            };
            TransformGroup group = new TransformGroup();
            group.Children.Add(rotateTransform);
            imageControl.RenderTransform = group;
        }



        /// <summary>
        /// Same sequence as the upstream preview but with the center settings, publishing
        /// PayItemUtility.CenterPayItem. Browse, drop-down focus loss, pattern load, pre-selection
        /// and the center field's TextChanged all end here.
        /// </summary>
        private void PopulateActiveCenterCellImage()
        {
            if (CenterImage == null)
            {
                return;
            }

            CenterImage.Source = null;

            var preview = new BuildPreviews(Settings.Default.userCenterLibrary, Settings.Default.userCenterCell, string.Empty);
            BitmapImage img = preview.BuildPreview();
            if (img != null)
            {
                CenterImage.Source = img;
            }

            RotateImageForC3D(CenterImage);

            // Need to Find Display member from selected Center Cell...
            Category c = FindCategoryFromBlockMemberDisplay(Settings.Default.userCenterDisplayMember, Settings.Default.userCenterCell);
            if (c == null)
            {
                return;
            }

            PayItemUtility.CenterPayItem = FindPayItemFromCellNameAndCategory(c, Settings.Default.userCenterCell, Settings.Default.userCenterDisplayMember);
        }

        private void PopulateActiveCenterCustomCellImage()
        {
            CenterImageCustom.Source = null;
            BitmapImage img = null;
            var preview = new BuildPreviews(Settings.Default.userCustomLibrary, Settings.Default.userCustomCenterCellName, string.Empty);
            img = preview.BuildPreview();
            if (img != null)
            {
                CenterImageCustom.Source = img;
            }
        }

        /// <summary>
        /// Same sequence as the upstream preview but with the downstream settings and
        /// PayItemUtility.DownstreamPayItem. Note the setting name userDownStreamLibrary, with a
        /// capital S.
        /// </summary>
        private void PopulateActiveDownStreamCellImage()
        {
            if (DownstreamImage == null)
            {
                return;
            }

            DownstreamImage.Source = null;
            var preview = new BuildPreviews(Settings.Default.userDownStreamLibrary, Settings.Default.userDownstreamCell, string.Empty);

            BitmapImage img = preview.BuildPreview();
            if (img != null)
            {
                DownstreamImage.Source = img;
            }
            RotateImageForC3D(DownstreamImage);

            Category c = FindCategoryFromBlockMemberDisplay(Settings.Default.userDownstreamDisplayMember, Settings.Default.userDownstreamCell);
            if (c == null)
            {
                return;
            }
            PayItemUtility.DownstreamPayItem = FindPayItemFromCellNameAndCategory(c, Settings.Default.userDownstreamCell, Settings.Default.userDownstreamDisplayMember);
        }

        private void PopulateActiveDownstreamCustomCellImage()
        {
            DownstreamImageCustom.Source = null;
            BitmapImage img = null;
            var preview = new BuildPreviews(Settings.Default.userCustomLibrary, Settings.Default.userCustomDownstreamCellName, string.Empty);
            img = preview.BuildPreview();
            if (img != null)
            {
                DownstreamImageCustom.Source = img;
            }
        }

        #region Load/Save
        /// <summary>
        /// Applies a saved pattern. For each enabled slot it copies block name, display member,
        /// offset and, for upstream and downstream, spacing and placement into settings. It then
        /// refills that slot's drop-down from the block's category and refreshes the preview.
        /// Disabled slots are cleared. Settings are saved once at the end.
        /// </summary>
        private void ButtonLoadPattern_Click(object sender, RoutedEventArgs e)
        {

            // A null result means no pattern was opened; nothing is changed.
            Pattern pat = Pattern.Open();
            if (pat == null)
            {
                return;
            }

            if (pat.UpstreamChecked)
            {
                upstreamBlockCollection.Clear();
                Settings.Default.userEnableUpstreamCell = true;
                // The pattern carries no library path, so the preview afterwards uses whatever
                // userUpstreamLibrary already holds.
                Settings.Default.userUpstreamCell = pat.UpstreamBlock.Name;
                Settings.Default.userUpstreamOffset = pat.UpstreamOffset;
                Settings.Default.userUpstreamSpacing = pat.UpstreamSpacing;
                Settings.Default.userUpstreamCellPlacement = pat.UpstreamPlacement;
                Settings.Default.userUpstreamDisplayMember = pat.UpstreamBlock.BlockDisplayMember;
                FillUpstreamCellCombo();
                PopulateActiveUpStreamCellImage();
            }
            else
            {
                Settings.Default.userEnableUpstreamCell = false;
                UpstreamImage.Source = null;
            }

            // The center slot has no checked flag; a non-null CenterBlock stands for "center
            // present".
            if (pat.CenterBlock != null)
            {
                centerBlockCollection.Clear();
                Block b = pat.CenterBlock;
                Settings.Default.userCenterCell = b.Name;
                Settings.Default.userCenterDisplayMember = pat.CenterBlock.BlockDisplayMember;
                Settings.Default.userCenterOffset = pat.CenterOffset;
                FillCenterCellCombo();
                PopulateActiveCenterCellImage();
            }
            else
            {
                CenterImage.Source = null;
            }

            if (pat.DownstreamChecked)
            {
                downstreamBlockCollection.Clear();
                Settings.Default.userEnableDownstreamCell = true;
                Settings.Default.userDownstreamCell = pat.DownstreamBlock.Name;
                Settings.Default.userDownstreamOffset = pat.DownstreamOffset;
                Settings.Default.userDownstreamSpacing = pat.DownstreamSpacing;
                Settings.Default.userDownstreamCellPlacement = pat.DownstreamPlacement;
                Settings.Default.userDownstreamDisplayMember = pat.DownstreamBlock.BlockDisplayMember;
                FillDownstreamCellCombo();
                PopulateActiveDownStreamCellImage();
            }
            else
            {
                Settings.Default.userEnableDownstreamCell = false;
                DownstreamImage.Source = null;
            }
            // One save after all three slots, so a loaded pattern persists as a whole.
            Settings.Default.Save();
        }
        
        /// <summary>
        /// Writes the upstream part of a pattern only when upstream is enabled and the drop-down
        /// has a selected block with a non-blank name. In every other case UpstreamChecked stays
        /// false, and loading the pattern then disables upstream.
        /// </summary>
        private void SaveUpstreamPattern(ref Pattern pat)
        {
            // UpstreamChecked
            pat.UpstreamChecked = false;

            if (!Settings.Default.userEnableUpstreamCell)
            {
                return;
            }

            // No Upstream Cell
            if (DropDownUpstreamCell.Items.Count == 0)
            {
                return;
            }

            // The selected item is the Block object itself, so the pattern keeps the whole block,
            // including its display member used later for lookups.
            Block upstreamecell = (Block) DropDownUpstreamCell.SelectedItem;
            if (upstreamecell == null)
            {
                return;
            }

            if (string.IsNullOrWhiteSpace(upstreamecell.Name))
            {
                return;
            }
            pat.UpstreamChecked = true;
            pat.UpstreamBlock = upstreamecell;
            // Placement is read from the drop-down's text, while offset and spacing come from
            // settings.
            pat.UpstreamPlacement = DropDownUpstreamCellPlacement.Text;
            pat.UpstreamOffset = Settings.Default.userUpstreamOffset;
            pat.UpstreamSpacing = Settings.Default.userUpstreamSpacing;
        }

        /// <summary>
        /// Returns false when there is no usable center block. ButtonSavePattern_Click then saves
        /// nothing, so every saved pattern has a center block.
        /// </summary>
        private bool SaveCenterPattern(ref Pattern pat)
        {
            if (DropDownCenterCell.Items.Count == 0)
            {
                return false;
            }
            Block centercell = (Block) DropDownCenterCell.SelectedItem;
            if (centercell == null)
            {
                return false;
            }

            if (string.IsNullOrWhiteSpace(centercell.Name))
            {
                return false;
            }


            pat.CenterBlock = centercell;
            pat.CenterOffset = Settings.Default.userCenterOffset;

            return true;
        }

        /// <summary>
        /// Mirror of SaveUpstreamPattern for the downstream slot: DownstreamChecked is reset to
        /// false and only set true for an enabled, named selection.
        /// </summary>
        private void SaveDownstreamPattern(ref Pattern pat)
        {
            // DownstreamChecked
            pat.DownstreamChecked = false;
            if (!Settings.Default.userEnableDownstreamCell)
            {
                return;
            }
            if (DropDownDownstreamCell.Items.Count == 0)
            {
                return;
            }

            Block downstreamcell = (Block) DropDownDownstreamCell.SelectedItem;
            if (downstreamcell == null)
            {
                return;
            }

            if (string.IsNullOrWhiteSpace(downstreamcell.Name))
            {
                return;
            }
            pat.DownstreamChecked = true;
            pat.DownstreamBlock = downstreamcell;
            pat.DownstreamPlacement = DropDownDownstreamCellPlacement.Text;
            pat.DownstreamOffset = Settings.Default.userDownstreamOffset;
            pat.DownstreamSpacing = Settings.Default.userDownstreamSpacing;
        }
        #endregion

        #region Misc Queries

        /// <summary>
        /// Center is checked first and is required; upstream and downstream are optional and only
        /// fill their parts when enabled and selected. The Pattern object then saves itself.
        /// </summary>
        private void ButtonSavePattern_Click(object sender, RoutedEventArgs e)
        {
            Pattern pat = new Pattern();
            if (!SaveCenterPattern(ref pat))
            {
                return;
            }
            SaveUpstreamPattern(ref pat);
            SaveDownstreamPattern(ref pat);
            pat.Save();
        }

        private void ButtonInfo_Click(object sender, RoutedEventArgs e)
        {
            InformationWindow infowindow = new InformationWindow();
            infowindow.ShowDialog();
        }

        #endregion

        #region Cell Enabling/Visibility
        /// <summary>
        /// Reads the enable flag from settings, not from the checkbox. When it is off, the upstream
        /// image and stored block values are cleared and the method returns before rebuilding the
        /// spacing and justification lists.
        /// </summary>
        private void CheckBoxEnableUpstreamCell_Click(object sender, RoutedEventArgs e)
        {
            if (!Settings.Default.userEnableUpstreamCell)
            {
                UpstreamImage.Source = null;
                Settings.Default.userUpstreamCell = "";
                Settings.Default.userUpstreamDisplayMember = "";
                Settings.Default.userUpstreamLibrary = "";
                return;
            }
			

            // Enabling upstream narrows the spacing styles to Increment and Once and adds the
            // upstream entries to both justification lists. The preview is then rebuilt from
            // whatever upstream settings remain.
            UpdateSpacingStyle();
            UpdateJustificationCellItems();
            UpdateJustificationEdgeItems();
            PopulateActiveUpStreamCellImage();
        }

        /// <summary>
        /// Same as the upstream handler but for the downstream flag, image and settings.
        /// </summary>
        private void CheckBoxEnableDownstreamCell_Click(object sender, RoutedEventArgs e)
        {
            if (!Settings.Default.userEnableDownstreamCell)
            {
                DownstreamImage.Source = null;
                Settings.Default.userDownstreamCell = "";
                Settings.Default.userDownstreamDisplayMember = "";
                Settings.Default.userDownStreamLibrary = "";
                return;
            }
			
            UpdateSpacingStyle();
            UpdateJustificationCellItems();
            UpdateJustificationEdgeItems();
            PopulateActiveDownStreamCellImage();
        }
        #endregion

        #region Custom Drawing Methods
        /// <summary>
        /// Both mode buttons of the center slot share this handler, and the sender decides the
        /// mode. customButton returns to the pay item panel and turns custom drawing off.
        /// PayitemDButton, labeled "Use Custom Block" in the constructor, shows the custom panel
        /// and turns custom drawing on. Any other sender changes nothing.
        /// </summary>
        private void CustomCenter_Click(object sender, RoutedEventArgs e)
        {
            Button bname = (Button) sender;
            if (bname == customButton)
            {
                CenterPayItem.Visibility = Visibility.Visible;
                CenterCustom.Visibility = Visibility.Collapsed;
                Settings.Default.userCustomCenterDraw = false;
            }
            else if (bname == PayitemDButton)
            {
                CenterPayItem.Visibility = Visibility.Collapsed;
                CenterCustom.Visibility = Visibility.Visible;
                Settings.Default.userCustomCenterDraw = true;
            }
        }

        /// <summary>
        /// Upstream version of the mode switch: customUpstreamButton selects pay item mode and
        /// PayitemDButtonUpstream selects custom mode, setting userCustomUpstreamDraw to match.
        /// </summary>
        private void CustomUpstream_Click(object sender, RoutedEventArgs e)
        {
            Button bname = (Button)sender;
            if (bname == customUpstreamButton)
            {
                CenterPayItemUpstream.Visibility = Visibility.Visible;
                UpstreamCustom.Visibility = Visibility.Collapsed;
                Settings.Default.userCustomUpstreamDraw = false;
            }
            else if (bname == PayitemDButtonUpstream)
            {
                CenterPayItemUpstream.Visibility = Visibility.Collapsed;
                UpstreamCustom.Visibility = Visibility.Visible;
                Settings.Default.userCustomUpstreamDraw = true;
            }
        }

        /// <summary>
        /// Downstream version of the mode switch, keyed on customButtonDownsteam and
        /// PayitemDButtonDownstream.
        /// </summary>
        private void CustomDownstream_Click(object sender, RoutedEventArgs e)
        {
            Button bname = (Button)sender;
            if (bname == customButtonDownsteam)
            {
                CenterPayItemDownstream.Visibility = Visibility.Visible;
                DownstreamCustom.Visibility = Visibility.Collapsed;
                Settings.Default.userCustomDownstreamDraw = false;
            }
            else if (bname == PayitemDButtonDownstream)
            {
                CenterPayItemDownstream.Visibility = Visibility.Collapsed;
                DownstreamCustom.Visibility = Visibility.Visible;
                Settings.Default.userCustomDownstreamDraw = true;
            }
        }
        #endregion

        #region Populating Controls
        /// <summary>
        /// Rebuilds the justification edge options. With either side block enabled the list is
        /// Upstream Edge, Origin, Downstream  Edge, and the default index 1 picks Origin; otherwise
        /// Origin is the only entry at index 0. A saved edge that appears among the combo's items
        /// is restored by text; otherwise the default index is used.
        /// </summary>
        private void UpdateJustificationEdgeItems()
        {
            var edgeConfig = string.Empty;
            if (!string.IsNullOrEmpty(Settings.Default.userJustificationEdge))
            {
                edgeConfig = Settings.Default.userJustificationEdge;
            }
            var ind = 0;
            justificationEdgeItems.Clear();

            if (CheckBoxEnableUpstreamCell.IsChecked == true || CheckBoxEnableDownstreamCell.IsChecked == true)
            {
                justificationEdgeItems.Add("Upstream Edge");
                justificationEdgeItems.Add("Origin");
                // The two spaces are part of the stored value; a saved setting has to match this
                // text exactly for the restore below to find it.
                justificationEdgeItems.Add("Downstream  Edge");
                ind = 1;
            }
            else
            {
                justificationEdgeItems.Add("Origin");
            }

            if (JustificationEdgeC3D.Items.Contains(edgeConfig))
            {
                JustificationEdgeC3D.Text = edgeConfig;
            }
            else
            {
                JustificationEdgeC3D.SelectedIndex = ind;
            }
        }

        /// <summary>
        /// Lists Center Block, preceded by Upstream Block when upstream is checked and followed by
        /// Downstream  Block when downstream is checked. The default index always lands on Center
        /// Block: index 1 when the upstream entry is first, otherwise index 0.
        /// </summary>
        private void UpdateJustificationCellItems()
        {
            var cellConfig = string.Empty;
            if (!string.IsNullOrEmpty(Settings.Default.userJustificationCell))
            {
                cellConfig = Settings.Default.userJustificationCell;
            }
            var ind = 0;
            justificationCellItems.Clear();
            var name = "Block";
            if (CheckBoxEnableUpstreamCell.IsChecked == true)
            {
                justificationCellItems.Add("Upstream " + name);
                ind = 1;
            }
            justificationCellItems.Add("Center " + name);

            if (CheckBoxEnableDownstreamCell.IsChecked == true)
            {
                justificationCellItems.Add("Downstream  " + name);
            }

            // Restores the saved justification only when it matches an item exactly; otherwise the
            // default index is applied.
            if (JustificationCellC3D.Items.Contains(cellConfig))
            {
                JustificationCellC3D.Text = cellConfig;
            }
            else
            {
                JustificationCellC3D.SelectedIndex = ind;
            }
        }

        /// <summary>
        /// Offers only Increment and Once when either side block is enabled, and all six styles
        /// otherwise. A saved style not in the current list falls back to index 0, Increment; for
        /// example, a saved Even with upstream enabled becomes Increment.
        /// </summary>
        private void UpdateSpacingStyle()
        {
            var styleConfig = string.Empty;
            if (!string.IsNullOrEmpty(Settings.Default.userSpacingStyle))
            {
                styleConfig = Settings.Default.userSpacingStyle;
            }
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

            if (spacingStyleItems.Contains(styleConfig))
            {
                SpacingStyleC3D.Text = styleConfig;
            }
            else
            {
                SpacingStyleC3D.SelectedIndex = 0;
            }
        }
        #endregion

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// CallerMemberName fills in the calling property's name, so a setter calling this with no
        /// argument raises PropertyChanged for itself.
        /// </summary>
        private void NotifyPropertyChanged([CallerMemberName] string propertyName = "")
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        /// <summary>
        /// This was added to find an upstream, center, or downstream cell by name
        /// </summary>
        private void GetCategories(List<Category> cats)
        {
            // Pre-order recursive flatten: each category is added before its children. A root A
            // with children B and C, where B has child D, gives A, B, D, C. The list is not
            // cleared first, so a second call would append every category again.
            foreach (var c in cats)
            {
                masterListOfCategories.Add(c);
                GetCategories(c.Categories);
            }
        }

        #region Bottom left/middle/right column Controls
        /// <summary>
        /// Opens the custom block selector. On OK, the chosen name is copied from the shared
        /// userCustomCellName into the upstream slot, the preview is rebuilt, and a new Block is
        /// appended with the current alignment text and the upstream custom pay item fields.
        /// </summary>
        private void CellSelectorUpstream_Click(object sender, RoutedEventArgs e)
        {
            CellSelector downcell = new CellSelector();
            downcell.ShowDialog();

            if (downcell.DialogResult == true)
            {
                // The selector writes one shared setting, so it must be copied into the
                // slot-specific name before another selector dialog overwrites it.
                Settings.Default.userCustomUpstreamCellName = Settings.Default.userCustomCellName;
                PopulateActiveUpStreamCustomCellImage();
                string selectValue = AlignmentComboC3d.Text;
                // The collection is appended to without being cleared, so repeated selections add
                // more entries. The pay item number, description and unit of measure are captured
                // now and are overwritten again at placement time while custom drawing is on.
                upstreamBlockCollection.Add(new Block(selectValue) { Id = Settings.Default.userCustomUpstreamPayItemNumber, Name = Settings.Default.userCustomUpstreamCellName, Description = Settings.Default.userCustomUpstreamPayItemDesc
                    , LibraryFilePath = Settings.Default.userCustomLibrary, UnitOfMeasure = Settings.Default.userCustomUpstreamUOM
                    ,payitem= new PayItem() {  attributes = new Attributes() {  Id= Settings.Default.userCustomUpstreamPayItemNumber, Description = Settings.Default.userCustomUpstreamPayItemDesc, Layer = "" } }
                });
            }
        }

        /// <summary>
        /// Center version of the custom block selector: it copies the shared name to
        /// userCustomCenterCellName and appends a center Block built from the center custom pay
        /// item fields.
        /// </summary>
        private void CellSelectorCenter_Click(object sender, RoutedEventArgs e)
        {
            CellSelector cellSelector = new CellSelector();
            cellSelector.ShowDialog();

            if (cellSelector.DialogResult == true)
            {
                Settings.Default.userCustomCenterCellName = Settings.Default.userCustomCellName;
                PopulateActiveCenterCustomCellImage();
                string selectValue = AlignmentComboC3d.Text;
                centerBlockCollection.Add(new Block(selectValue) { Id= Settings.Default.userCustomCenterPayItemNumber,Description= Settings.Default.userCustomCenterPayItemDesc, Name = Settings.Default.userCustomCenterCellName, LibraryFilePath = Settings.Default.userCustomLibrary
                    , UnitOfMeasure = Settings.Default.userCustomCenterUOM
                    ,
                    payitem = new PayItem()
                    {
                        attributes = new Attributes()
                        {
                            Id = Settings.Default.userCustomCenterPayItemNumber,
                            Description = Settings.Default.userCustomCenterPayItemDesc,
                            Layer = ""
                        }
                    }
                });
            }
        }

        /// <summary>
        /// Downstream version of the custom block selector, using the downstream custom name, pay
        /// item and unit of measure settings.
        /// </summary>
        private void CellSelectorDown_Click(object sender, RoutedEventArgs e)
        {
            CellSelector downcell = new CellSelector();
            downcell.ShowDialog();

            if (downcell.DialogResult == true)
            {
                Settings.Default.userCustomDownstreamCellName = Settings.Default.userCustomCellName;
                PopulateActiveDownstreamCustomCellImage();
                string selectValue = AlignmentComboC3d.Text;
                downstreamBlockCollection.Add(new Block(selectValue) { Id = Settings.Default.userCustomDownstreamPayItemNumber,  Name = Settings.Default.userCustomDownstreamCellName, Description = Settings.Default.userCustomDownstreamPayItemDesc
                    , LibraryFilePath = Settings.Default.userCustomLibrary, UnitOfMeasure = Settings.Default.userCustomDownstreamUOM
                    ,
                    payitem = new PayItem()
                    {
                        attributes = new Attributes()
                        {
                            Id = Settings.Default.userCustomDownstreamPayItemNumber,
                            Description = Settings.Default.userCustomDownstreamPayItemDesc,
                            Layer = ""
                        }
                    }
                });
            }
        }


        /// <summary>
        /// True only when the pay item's Id is non-blank and equals pinumber exactly, using the
        /// ordinal, case-sensitive comparison of string.Equals. An empty pinumber therefore never
        /// matches.
        /// </summary>
        private bool PIMatchSelectedCombo(PayItem pi, string pinumber)
        {
            if (string.IsNullOrWhiteSpace(pi.attributes.Id) || string.IsNullOrEmpty(pi.attributes.Id))
            {
                return false;
            }
            if (pi.attributes.Id.Equals(pinumber))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// True only when the pay item's Block attribute is non-blank and equals cellname exactly,
        /// using an ordinal, case-sensitive comparison.
        /// </summary>
        private bool PIEqualsCellName(PayItem pi, string cellname)
        {
            if (string.IsNullOrWhiteSpace(pi.attributes.Block) || string.IsNullOrEmpty(pi.attributes.Block))
            {
                return false;
            }
            if (pi.attributes.Block.Equals(cellname))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Returns the first pay item in cat whose block name equals cellName and whose Id equals
        /// the parenthesized number of memberdisplay. For example, a display member "Barrier (123)"
        /// with cell "BAR1" matches a pay item with Block "BAR1" and Id "123". Returns null when
        /// cat is null or nothing matches.
        /// </summary>
        private PayItem FindPayItemFromCellNameAndCategory(Category cat, string cellName, string memberdisplay)
        {
            if (cat == null)
            {
                return null;
            }

            var pinumer = PiNumberFromMemberDisplay(memberdisplay);
            foreach (PayItem pi in cat.PayItems)
            {
                if (PIEqualsCellName(pi, cellName) && (PIMatchSelectedCombo(pi, pinumer)))
                {
                    return pi;
                }
            }

            return null;
        }
        
        /// <summary>
        /// Returns the text inside the last pair of parentheses, because RightToLeft searches from
        /// the end. For "Item (A) (B-1)" the result is "B-1". When there are no parentheses, the
        /// failed match gives an empty group value, which no pay item Id can equal.
        /// </summary>
        private string PiNumberFromMemberDisplay(string description)
        {
            Regex regex = new Regex(@"\((.*?)\)", RegexOptions.RightToLeft);
            return regex.Match(description).Groups[1].Value;
        }

        /// <summary>
        /// Searches masterListOfCategories in pre-order and returns the first category that owns a
        /// pay item matching both the cell name and the parenthesized number. Every pay item lookup
        /// in this file starts here, and null means the selection cannot be tied to the database.
        /// </summary>
        private Category FindCategoryFromBlockMemberDisplay(string memberdisplay, string cellname)
        {
            var pinumber = PiNumberFromMemberDisplay(memberdisplay);
        foreach (Category cat in masterListOfCategories)
            {
                foreach (PayItem pi in cat.PayItems)
                {
                    if (PIEqualsCellName(pi, cellname) && PIMatchSelectedCombo(pi, pinumber))
                    {
                        return cat;
                    }
                }
            }
            return null;
        }
        /// <summary>
        /// Rebuilds the upstream drop-down from the category of the stored upstream block. It puts
        /// an empty block first and then one block per pay item in that category, publishing the
        /// matching upstream pay item as it goes. When no category matches, the collection is left
        /// empty.
        /// </summary>
        private void FillUpstreamCellCombo()
        {
            if (pid == null)
            {
                return;
            }
            if (masterListOfCategories == null)
            {
                return;
            }
            // Cleared before the lookup, so a failed lookup leaves the drop-down with no entries
            // instead of the old ones.
            upstreamBlockCollection.Clear();
            Category selectedcat = FindCategoryFromBlockMemberDisplay(Settings.Default.userUpstreamDisplayMember,
                Settings.Default.userUpstreamCell);
            if (selectedcat == null)
            {
                return;
            }

            PayItemUtility.UpstreamPayItem = FindPayItemFromCellNameAndCategory(selectedcat, Settings.Default.userUpstreamCell,
                Settings.Default.userUpstreamDisplayMember);

            // The empty block comes first, so index 0 of a refilled drop-down is always this
            // placeholder and the real pay item blocks follow.
            upstreamBlockCollection.Add(Block.CreateEmptyBlock(Settings.Default.userSelectedAlignment));
            foreach (var item in selectedcat.PayItems)
            {
                upstreamBlockCollection.Add(Block.BuildPIBlock(item, Settings.Default.userSelectedAlignment));
            }
        }

        /// <summary>
        /// Center version of the drop-down refill. Used by pre-selection and pattern load; it
        /// publishes PayItemUtility.CenterPayItem.
        /// </summary>
        private void FillCenterCellCombo()
        {
            if (pid == null)
            {
                return;
            }

            if (masterListOfCategories == null)
            {
                return;
            }

            centerBlockCollection.Clear();
            Category selectedcat = FindCategoryFromBlockMemberDisplay(Settings.Default.userCenterDisplayMember,
                Settings.Default.userCenterCell);
            if (selectedcat == null)
            {
                return;
            }

            PayItemUtility.CenterPayItem = FindPayItemFromCellNameAndCategory(selectedcat, Settings.Default.userCenterCell,
                Settings.Default.userCenterDisplayMember);


            centerBlockCollection.Add(Block.CreateEmptyBlock(Settings.Default.userSelectedAlignment));
            foreach (var item in selectedcat.PayItems)
            {
                centerBlockCollection.Add(Block.BuildPIBlock(item, Settings.Default.userSelectedAlignment));
            }
        }

        /// <summary>
        /// Downstream version of the drop-down refill, keyed on the downstream display member and
        /// cell name.
        /// </summary>
        private void FillDownstreamCellCombo()
        {
            if (pid == null)
            {
                return;
            }
            if (masterListOfCategories == null)
            {
                return;
            }
            downstreamBlockCollection.Clear();
            Category selectedcat = 
                FindCategoryFromBlockMemberDisplay(Settings.Default.userDownstreamDisplayMember, Settings.Default.userDownstreamCell);
            if (selectedcat == null)
            {
                return;
            }
            PayItemUtility.DownstreamPayItem = 
                FindPayItemFromCellNameAndCategory(selectedcat, Settings.Default.userDownstreamCell, Settings.Default.userDownstreamDisplayMember);

            downstreamBlockCollection.Add(Block.CreateEmptyBlock(Settings.Default.userSelectedAlignment));
            foreach (var item in selectedcat.PayItems)
            {
                downstreamBlockCollection.Add(Block.BuildPIBlock(item, Settings.Default.userSelectedAlignment));
            }
        }
        #endregion


        #region Button Methods
        /// <summary>
        /// Opens the pay item database window and, on OK with a selected block, fills the upstream
        /// drop-down with an empty block plus the window's block list. It then stores the selection
        /// in settings, publishes the upstream pay item and refreshes the preview. The settings are
        /// not saved here.
        /// </summary>
        private void BrowseUpstreamCell_Click(object sender, RoutedEventArgs e)
        {
            // Cleared before the dialog opens, so cancelling leaves the upstream drop-down empty.
            upstreamBlockCollection.Clear();
            PlaceBlockGroupPayItemDatabaseWindow pibwindow = OpenPID();
            if (pibwindow == null)
            {
                return;
            }

            if (pibwindow.SelectedBlock == null)
            {
                return;
            }

            upstreamBlockCollection.Add(Block.CreateEmptyBlock(Settings.Default.userSelectedAlignment));
            foreach (var item in pibwindow.BlockCollection)
            {
                upstreamBlockCollection.Add(item);
            }
            // These three values are what the preview, pay item lookup and placement checks read
            // afterwards.
            Settings.Default.userUpstreamCell = pibwindow.SelectedBlock.Name;
            Settings.Default.userUpstreamDisplayMember = pibwindow.SelectedBlock.BlockDisplayMember;
            Settings.Default.userUpstreamLibrary = pibwindow.SelectedBlock.LibraryFilePath;


            Category selectedcat = 
                FindCategoryFromBlockMemberDisplay(Settings.Default.userUpstreamDisplayMember, Settings.Default.userUpstreamCell);
            if (selectedcat == null)
            {
                return;
            }

            PayItemUtility.UpstreamPayItem = 
                FindPayItemFromCellNameAndCategory(selectedcat, Settings.Default.userUpstreamCell, Settings.Default.userUpstreamDisplayMember);

            PopulateActiveUpStreamCellImage();
            RotateImageForC3D(UpstreamImage);
        }


        /// <summary>
        /// Center version of the browse flow. Unlike the upstream one, it saves settings right
        /// after storing the selection, before the category lookup, so the choice persists even
        /// when no category matches.
        /// </summary>
        private void BrowseCenterCell_Click(object sender, RoutedEventArgs e)
        {
            centerBlockCollection.Clear();
            PlaceBlockGroupPayItemDatabaseWindow pibwindow = OpenPID();
            if (pibwindow == null)
            {
                return;
            }
            if (pibwindow.SelectedBlock == null)
            {
                return;
            }
            centerBlockCollection.Add(Block.CreateEmptyBlock(Settings.Default.userSelectedAlignment));
            foreach (var item in pibwindow.BlockCollection)
            {
                centerBlockCollection.Add(item);
            }

            Settings.Default.userCenterCell = pibwindow.SelectedBlock.Name;
            Settings.Default.userCenterDisplayMember = pibwindow.SelectedBlock.BlockDisplayMember;
            Settings.Default.userCenterLibrary = pibwindow.SelectedBlock.LibraryFilePath;
            Settings.Default.Save();
            // Need to Find Display member from selected Center Cell...
            Category selectedcat = FindCategoryFromBlockMemberDisplay(Settings.Default.userCenterDisplayMember, Settings.Default.userCenterCell);
            if (selectedcat == null)
            {
                return;
            }

            PayItemUtility.CenterPayItem = FindPayItemFromCellNameAndCategory(selectedcat, Settings.Default.userCenterCell, Settings.Default.userCenterDisplayMember);

            PopulateActiveCenterCellImage();
            RotateImageForC3D(CenterImage);
        }

        /// <summary>
        /// Downstream version of the browse flow. Settings are saved only after the category lookup
        /// succeeds, so a selection without a matching category is kept in memory but not
        /// persisted.
        /// </summary>
        private void BrowseDownstreamCell_Click(object sender, RoutedEventArgs e)
        {
            downstreamBlockCollection.Clear();
            PlaceBlockGroupPayItemDatabaseWindow pibwindow = OpenPID();
            if (pibwindow == null)
            {
                return;
            }

            if (pibwindow.SelectedBlock == null)
            {
                return;
            }

            downstreamBlockCollection.Add(Block.CreateEmptyBlock(Settings.Default.userSelectedAlignment));
            foreach (var item in pibwindow.BlockCollection)
            {
                downstreamBlockCollection.Add(item);
            }

            Settings.Default.userDownstreamCell = pibwindow.SelectedBlock.Name;
            Settings.Default.userDownstreamDisplayMember = pibwindow.SelectedBlock.BlockDisplayMember;
            Settings.Default.userDownStreamLibrary = pibwindow.SelectedBlock.LibraryFilePath;
            Category selectedcat =  FindCategoryFromBlockMemberDisplay(Settings.Default.userDownstreamDisplayMember, 
                Settings.Default.userDownstreamCell);
            if (selectedcat == null)
            {
                return;
            }

            PayItemUtility.DownstreamPayItem = 
                FindPayItemFromCellNameAndCategory(selectedcat, Settings.Default.userDownstreamCell, Settings.Default.userDownstreamDisplayMember);

            Settings.Default.Save();

            PopulateActiveDownStreamCellImage();
            RotateImageForC3D(DownstreamImage);
        }

        #endregion

        #region Custom bottom controls
        /// <summary>
        /// Shows the pay item database window modally and returns it only when the user accepted
        /// it. It returns null when there is no database or the dialog was cancelled, and callers
        /// treat both the same way.
        /// </summary>
        private PlaceBlockGroupPayItemDatabaseWindow OpenPID()
        {
            if (pid == null)
            {
                return null;
            }

            PlaceBlockGroupPayItemDatabaseWindow itemsdb = new PlaceBlockGroupPayItemDatabaseWindow(pid);
            itemsdb.ShowDialog();

            if (itemsdb.DialogResult == true)
            {
                return itemsdb;
            }

            return null;
        }
        #endregion


        #region Event Controls Verification



        /// <summary>
        /// Checks, in order, the center slot, then upstream if enabled, then downstream if enabled.
        /// A slot in custom mode needs a block name, pay item number, description and unit of
        /// measure; a slot in pay item mode needs only a block name. The first missing value shows
        /// a message and returns false, so only one problem is reported at a time.
        /// </summary>
        private bool VerifyPlacementSettings()
        {
            if (Settings.Default.userCustomCenterDraw)
            {
                if (string.IsNullOrEmpty(Settings.Default.userCustomCenterCellName))
                {
                    System.Windows.Forms.MessageBox.Show("Custom center cell name not defined");
                    return false;
                }
                if (string.IsNullOrEmpty(Settings.Default.userCustomCenterPayItemNumber))
                {
                    System.Windows.Forms.MessageBox.Show("Custom center PayItem Number not defined");
                    return false;
                }
                if (string.IsNullOrEmpty(Settings.Default.userCustomCenterPayItemDesc))
                {
                    System.Windows.Forms.MessageBox.Show("Custom center PayItem Description not defined");
                    return false;
                }
                if (string.IsNullOrEmpty(Settings.Default.userCustomCenterUOM))
                {
                    System.Windows.Forms.MessageBox.Show("Custom center UOM not defined");
                    return false;
                }
            }
            else if (string.IsNullOrEmpty(Settings.Default.userCenterCell))
            {
                System.Windows.Forms.MessageBox.Show("Center cell name not defined");
                return false;
            }

            if (Settings.Default.userEnableUpstreamCell)
            {
                if (Settings.Default.userCustomUpstreamDraw)
                {
                    if (Settings.Default.userEnableUpstreamCell && string.IsNullOrEmpty(Settings.Default.userCustomUpstreamCellName))
                    {
                        System.Windows.Forms.MessageBox.Show("Custom Upstream cell name not defined");
                        return false;
                    }
                    if (string.IsNullOrEmpty(Settings.Default.userCustomUpstreamPayItemNumber))
                    {
                        System.Windows.Forms.MessageBox.Show("Custom upstream PayItem Number not defined");
                        return false;
                    }
                    if (string.IsNullOrEmpty(Settings.Default.userCustomUpstreamPayItemDesc))
                    {
                        System.Windows.Forms.MessageBox.Show("Custom Upstream PayItem Description not defined");
                        return false;
                    }
                    if (string.IsNullOrEmpty(Settings.Default.userCustomUpstreamUOM))
                    {
                        System.Windows.Forms.MessageBox.Show("Custom Upstream UOM not defined");
                        return false;
                    }
                }
                else if(Settings.Default.userEnableUpstreamCell && string.IsNullOrEmpty(Settings.Default.userUpstreamCell))
                {
                        System.Windows.Forms.MessageBox.Show("Upstream cell name not defined");
                        return false;
                }
            }

            if (Settings.Default.userEnableDownstreamCell)
            {
                if (Settings.Default.userCustomDownstreamDraw)
                {
                    if (Settings.Default.userEnableDownstreamCell && string.IsNullOrEmpty(Settings.Default.userCustomDownstreamCellName))
                    {
                        System.Windows.Forms.MessageBox.Show("Custom Downstream cell name not defined");
                        return false;
                    }
                    if (string.IsNullOrEmpty(Settings.Default.userCustomDownstreamPayItemNumber))
                    {
                        System.Windows.Forms.MessageBox.Show("Custom downstream PayItem Number not defined");
                        return false;
                    }
                    if (string.IsNullOrEmpty(Settings.Default.userCustomDownstreamPayItemDesc))
                    {
                        System.Windows.Forms.MessageBox.Show("Custom downstream PayItem Description not defined");
                        return false;
                    }
                    if (string.IsNullOrEmpty(Settings.Default.userCustomDownstreamUOM))
                    {
                        System.Windows.Forms.MessageBox.Show("CustomDownstream UOM not defined");
                        return false;
                    }
                }
                else if (Settings.Default.userEnableDownstreamCell && string.IsNullOrEmpty(Settings.Default.userDownstreamCell))
                {
                        System.Windows.Forms.MessageBox.Show("Downstream cell name not defined");
                        return false;
                }
            }
            return true;
        }

        /// <summary>
        /// The order matches the six-item list in UpdateSpacingStyle, so index 1 is ONCE and index
        /// 4 is ENDPOINTS, the indexes EnableControlsBySpacingStyle tests.
        /// </summary>
        private enum SpacingStyleName
        {
            INCREMENT, ONCE, EVEN, MAXSPACING, ENDPOINTS, VERTICES
        }

        /// <summary>
        /// Validates settings, asks for a side point, resolves the begin and end points, copies the
        /// custom pay item fields onto every block of each custom-mode slot, and hands everything
        /// to BlockGroupUtility.AddBlocksToDrawing. Leaving the point prompt, or having no curve
        /// selected, ends without placing anything.
        /// </summary>
        private void ButtonPlacePattern_Click(object sender, RoutedEventArgs e)
        {
            if (!VerifyPlacementSettings())
            {
                return;
            }

            // The picked point is asked for before the curve check, so the user can pick a point
            // and still get nothing when no curve is selected.
            var op = Active.Editor.GetPoint("\n Specify point on side to offset");
            if (op.Status != PromptStatus.OK)
            {
                return;
            }

            if (curveEntity1 == null)
            {
                return;
            }

                // A Tag holds a Point3d once a begin or end point, entity or alignment has been
                // picked. Until then the curve's own start and end points are used. The casts
                // expect a Point3d in the Tag.
                Point3d startPoint = BeginPointC3D.Tag == null ? curveEntity1.StartPoint : (Point3d) BeginPointC3D.Tag;
                Point3d endPoint = EndPointC3D.Tag == null ? curveEntity1.EndPoint : (Point3d) EndPointC3D.Tag;

            // In custom mode, every block in the slot's collection gets the current custom unit of
            // measure, pay item number and description, and a blank layer. Edits made after the
            // block was added therefore take effect at placement.
            if (Settings.Default.userCustomUpstreamDraw)
            {
                foreach (Block pb in upstreamBlockCollection)
                {
                    pb.UnitOfMeasure = Settings.Default.userCustomUpstreamUOM;
                    pb.payitem.attributes.Id = Settings.Default.userCustomUpstreamPayItemNumber;
                    pb.payitem.attributes.Description = Settings.Default.userCustomUpstreamPayItemDesc;
                    pb.payitem.attributes.Layer = string.Empty;
                }
            }

            if (Settings.Default.userCustomCenterDraw)
            {
                foreach (Block pb in centerBlockCollection)
                {
                    pb.UnitOfMeasure = Settings.Default.userCustomCenterUOM;
                    pb.payitem.attributes.Id = Settings.Default.userCustomCenterPayItemNumber;
                    pb.payitem.attributes.Description = Settings.Default.userCustomCenterPayItemDesc;
                    pb.payitem.attributes.Layer = string.Empty;
                }
            }

            if (Settings.Default.userCustomDownstreamDraw)
            {
                foreach (Block pb in downstreamBlockCollection)
                {
                    pb.UnitOfMeasure = Settings.Default.userCustomDownstreamUOM;
                    pb.payitem.attributes.Id = Settings.Default.userCustomDownstreamPayItemNumber;
                    pb.payitem.attributes.Description = Settings.Default.userCustomDownstreamPayItemDesc;
                    pb.payitem.attributes.Layer = string.Empty;
                }
            }

            // All three collections are passed whatever their enable flags say; the selected
            // curve, begin and end points and the picked side point go along with them.
            BlockGroupUtility.AddBlocksToDrawing(curveEntity1, upstreamBlockCollection, centerBlockCollection,
                downstreamBlockCollection, startPoint, endPoint, op.Value);
        }
        #endregion

        #region Spacing Style
        /// <summary>
        /// Blocks any typed text that contains a character other than a digit, '.' or '-'. Setting
        /// Handled to true stops that input from reaching the text box. For example, "12.5" passes
        /// and "1a" is rejected.
        /// </summary>
        private void TextBox_PreviewTextInput(object sender, System.Windows.Input.TextCompositionEventArgs e)
        {
            e.Handled = Regex.IsMatch(e.Text, "[^0-9.-]+");
        }


        /// <summary>
        /// When the center drop-down loses focus after setup, its selected Block becomes the center
        /// selection in settings. The center pay item is resolved, and only when a category matches
        /// are the settings saved and the preview refreshed. Blank text clears the preview but
        /// leaves the stored center block untouched. Exceptions are logged.
        /// </summary>
        private void DropDownCenterCell_LostFocus(object sender, RoutedEventArgs e)
        {
            if (!isinitialized)
            {
                return;
            }
            try
            {
                ComboBox itemsdb = (ComboBox) sender;
                if (itemsdb.Items.Count == 0)
                {
                    return;
                }
                if (string.IsNullOrWhiteSpace(itemsdb.Text))
                {
                    CenterImage.Source = null;
                    return;
                }

                // Reaching this point with no selected item, for example with text that matches no
                // entry, returns without touching settings.
                Block b = (Block) itemsdb.SelectedItem;
                if (b == null)
                {
                    return;
                }
                Settings.Default.userCenterCell = b.Name;
                Settings.Default.userCenterDisplayMember = b.BlockDisplayMember;
                Settings.Default.userCenterLibrary = b.LibraryFilePath;
                // When no category matches, the method returns here: the new values stay in memory
                // but are not saved, and the preview is not rebuilt.
                Category myCategory = FindCategoryFromBlockMemberDisplay(Settings.Default.userCenterDisplayMember, Settings.Default.userCenterCell);
                if (myCategory == null)
                {
                    return;
                }
                PayItemUtility.CenterPayItem = FindPayItemFromCellNameAndCategory(myCategory, Settings.Default.userCenterCell, Settings.Default.userCenterDisplayMember);
                Settings.Default.Save();
                PopulateActiveCenterCellImage();
            }
            catch (Exception ex)
            {
                LogUtility.LogEx(ex);
            }
        }

        /// <summary>
        /// Upstream version of the drop-down focus handler, writing the upstream settings and
        /// PayItemUtility.UpstreamPayItem.
        /// </summary>
        private void DropDownUpstreamCell_LostFocus(object sender, RoutedEventArgs e)
        {
            if (!isinitialized)
            {
                return;
            }
            try
            {
                ComboBox itemsdb = (ComboBox)sender;
                if (itemsdb.Items.Count == 0)
                {
                    return;
                }

                if (string.IsNullOrWhiteSpace(itemsdb.Text))
                {
                    UpstreamImage.Source = null;
                    return;
                }

                Block b = (Block)itemsdb.SelectedItem;
                if (b == null)
                {
                    return;
                }

                Settings.Default.userUpstreamCell = b.Name;
                Settings.Default.userUpstreamDisplayMember = b.BlockDisplayMember;
                Settings.Default.userUpstreamLibrary = b.LibraryFilePath;
                Category myCategory = FindCategoryFromBlockMemberDisplay(Settings.Default.userUpstreamDisplayMember, Settings.Default.userUpstreamCell);
                if (myCategory == null)
                {
                    return;
                }

                PayItemUtility.UpstreamPayItem = FindPayItemFromCellNameAndCategory(myCategory, Settings.Default.userUpstreamCell, Settings.Default.userUpstreamDisplayMember);
                Settings.Default.Save();
                PopulateActiveUpStreamCellImage();

            }
            catch (Exception ex)
            {
                LogUtility.LogEx(ex);
            }
        }

        /// <summary>
        /// Downstream version of the drop-down focus handler, writing the downstream settings and
        /// PayItemUtility.DownstreamPayItem.
        /// </summary>
        private void DropDownDownstreamCell_LostFocus(object sender, RoutedEventArgs e)
        {
            if (!isinitialized)
            {
                return;
            }
            try
            {
                ComboBox itemsdb = (ComboBox)sender;
                if (itemsdb.Items.Count == 0)
                {
                    return;
                }

                if (string.IsNullOrWhiteSpace(itemsdb.Text))
                {
                    DownstreamImage.Source = null;
                    return;
                }

                Block b = (Block)itemsdb.SelectedItem;
                if (b == null)
                {
                    return;
                }
                Settings.Default.userDownstreamCell = b.Name;
                Settings.Default.userDownstreamDisplayMember = b.BlockDisplayMember;
                Settings.Default.userDownStreamLibrary = b.LibraryFilePath;
                Category myCategory = FindCategoryFromBlockMemberDisplay(Settings.Default.userDownstreamDisplayMember, Settings.Default.userDownstreamCell);
                if (myCategory == null)
                {
                    return;
                }

                PayItemUtility.DownstreamPayItem = FindPayItemFromCellNameAndCategory(myCategory, Settings.Default.userDownstreamCell, Settings.Default.userDownstreamDisplayMember);
                Settings.Default.Save();
                PopulateActiveDownStreamCellImage();
            }
            catch (Exception ex)
            {
                LogUtility.LogEx(ex);
            }
        }

        /// <summary>
        /// Enables the justification cell control when stylebox is on index 0, Increment, or when
        /// SpacingStyleORD is on index 1. The spacing text box is disabled for index 1, Once, and
        /// index 4, End Points. Index 4 only exists in the six-style list, which is shown when
        /// neither side block is enabled.
        /// </summary>
        private void EnableControlsBySpacingStyle(ComboBox stylebox)
        {
            JustificationCell.IsEnabled = false;
            if (stylebox.SelectedIndex == 0 || SpacingStyleORD.SelectedIndex == 1)
            {
                JustificationCell.IsEnabled = true;
            }
            TextBoxSpacing.IsEnabled = true;
            if (stylebox.SelectedIndex == 1 || stylebox.SelectedIndex == 4)
            {
                TextBoxSpacing.IsEnabled = false;
            }
        }

        /// <summary>
        /// Runs on focus loss rather than on selection change, so the dependent controls update
        /// once the user leaves the spacing style box.
        /// </summary>
        private void SpacingStyle_LostFocus(object sender, RoutedEventArgs e)
        {
            EnableControlsBySpacingStyle(SpacingStyleC3D);
            UpdateBufferDistancesIsEnabled();
        }

   
        /// <summary>
        /// Begin and end buffer distances are enabled by default and disabled when SpacingStyle
        /// reports Once, End Points or Vertex.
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
        /// Each field text change rebuilds the slot's preview from settings. The preview does not
        /// read the text box's text here.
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

        #region Label Angle
        private void TextBoxAngle_TextChanged(object sender, TextChangedEventArgs e)
        {
        }


        /// <summary>
        /// The angle box is enabled only when the angle type reads exactly "Absolute", compared
        /// case-sensitively. The same rule runs on load and on focus loss so the two states agree.
        /// </summary>
        private void AngleType_LostFocus(object sender, RoutedEventArgs e)
        {
            TextBoxAngle.IsEnabled = this.AngleType.Text == "Absolute";
        }

        private void AngleType_Loaded(object sender, RoutedEventArgs e)
        {
            TextBoxAngle.IsEnabled = this.AngleType.Text == "Absolute";
        }
        #endregion

        /// <summary>
        /// Returns Visible for any block, including null, so the field label and text box of every
        /// slot stay visible whatever is selected.
        /// </summary>
        private Visibility FieldIsVisible(Block block)
        {
            return Visibility.Visible;
        }

        /// <summary>
        /// Runs on each selection change, including selection cleared by a collection refill, and
        /// applies FieldIsVisible to the slot's field label and text box.
        /// </summary>
        private void DropDownUpstreamCell_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            Visibility v = FieldIsVisible((Block) DropDownUpstreamCell.SelectedItem);

            LabelUpstreamField.Visibility = v;
            TextBoxUpstreamField.Visibility = v;
        }

        private void DropDownCenterCell_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            Visibility v = FieldIsVisible((Block) DropDownCenterCell.SelectedItem);

            LabelCenterField.Visibility = v;
            TextBoxCenterField.Visibility = v;
        }

        private void DropDownDownstreamCell_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            Visibility v = FieldIsVisible((Block)DropDownDownstreamCell.SelectedItem);

            LabelDownstreamField.Visibility = v;
            TextBoxDownstreamField.Visibility = v;
        }


        #endregion

        #region Drawing backgroud window selection
        /// <summary>
        /// Reads a point from the selected curve through BlockGroupUtility.ReadPointFromCurve. It
        /// stores the point's formatted text as the end point and keeps the raw Point3d in
        /// EndPointC3D.Tag, which is what placement uses. Does nothing without a curve.
        /// </summary>
        private void ButtonSelectEndPointDWG_Click(object sender, RoutedEventArgs e)
        {
            Button clickedButton = (Button) sender;
            if (clickedButton == null)
            {
                return;
            }

            if (curveEntity1 == null)
            {
                return;
            }
            Point3d pointEntity = BlockGroupUtility.ReadPointFromCurve(curveEntity1);
            // Formatted against selAlignment; after the begin-point handler has set it to null,
            // this is coordinate text.
            var structEndPoint = BlockGroupUtility.FormatPointString(pointEntity, selAlignment);

            Settings.Default.userEndPoint = structEndPoint;

            EndPointC3D.Tag = pointEntity;
        }

        /// <summary>
        /// Begin-point version of the point pick. The raw Point3d goes into BeginPointC3D.Tag for
        /// placement.
        /// </summary>
        private void ButtonSelectBeginPointDWG_Click(object sender, RoutedEventArgs e)
        {
            Button clickedButton = (Button) sender;
            if (clickedButton == null)
            {
                return;
            }

            if (curveEntity1 == null)
            {
                return;
            }

            // Setting the alignment to null here makes the begin point format without station
            // values. It also stays null for later end-point picks until an alignment is chosen
            // again.
            selAlignment = null;
            Point3d pointEntity = BlockGroupUtility.ReadPointFromCurve(curveEntity1);
            var structStartPoint = BlockGroupUtility.FormatPointString(pointEntity, selAlignment);

            Settings.Default.userBeginPoint = structStartPoint;

            BeginPointC3D.Tag = pointEntity;
        }
		
        /// <summary>
        /// Clears the stored element id, begin and end point text and the alignment. Then, when a
        /// curve is held, it removes its highlight, disposes it and drops the reference, so
        /// placement and point picks see no curve afterwards.
        /// </summary>
        private void CleanUpCurveEntity()
        {
            Settings.Default.userElementId = "";
            Settings.Default.userBeginPoint = "";
            Settings.Default.userEndPoint = "";
            selAlignment = null;

            if (curveEntity1 == null)
            {
                return;
            }

            curveEntity1.Unhighlight();
            curveEntity1.Dispose();
            curveEntity1 = null;

        }

        /// <summary>
        /// Prompts for a curve in the drawing. On success it becomes the placement curve, its id is
        /// stored, the begin and end text is formatted, and both Tags are set to the curve's ends,
        /// replacing any earlier point picks.
        /// </summary>
        private void ButtonSelectEntityDWG_Click(object sender, RoutedEventArgs e)
        {
            Curve ent = null;
            string entID = string.Empty;
            // selAlignment is passed by ref, so the prompt can replace it even when no curve comes
            // back.
            BlockGroupUtility.PromptUserForEntity(ref ent, ref selAlignment, ref entID);

            if (ent == null)
            {
                return;
            }

            curveEntity1 = ent;
            Settings.Default.userElementId = entID;
            FormatPointFieldContent(selAlignment, curveEntity1);

            BeginPointC3D.Tag = curveEntity1.StartPoint;
            EndPointC3D.Tag = curveEntity1.EndPoint;
        }

        /// <summary>
        /// Writes the begin and end point text to settings. With an alignment it uses the
        /// alignment's starting and ending stations; otherwise it uses the curve's start and end
        /// coordinates. The parameter hides the field of the same name, so callers decide which
        /// alignment applies.
        /// </summary>
        private void FormatPointFieldContent(Alignment selAlignment, Curve curveEntity)
        {
            string startPointText = string.Empty;
            string endPointText = string.Empty;
            if (selAlignment != null)
            {
                // Stations use the custom format "00+00.00", where '+' is a literal and the
                // integer digits fill from the right. So 1234.5 gives "12+34.50", 105 gives
                // "01+05.00", 5 gives "00+05.00", and 12345.67 gives "123+45.67". The decimal separator
                // follows the current culture.
                startPointText = string.Format($"{selAlignment.StartingStation.ToString("00+00.00")}");
                endPointText = string.Format($"{selAlignment.EndingStation.ToString("00+00.00")}");
            }
            else
            {
                // Each coordinate uses "0.##": at most two decimals and no trailing zeros. X =
                // 1234.567 gives "1234.57", and 10.0 gives "10", so a start point may read
                // "(1234.57, 10, 0)".
                startPointText = string.Format($"({curveEntity.StartPoint.X.ToString("0.##")}, {curveEntity.StartPoint.Y.ToString("0.##")}, {curveEntity.StartPoint.Z.ToString("0.##")})");
                endPointText = string.Format($"({curveEntity.EndPoint.X.ToString("0.##")}, {curveEntity.EndPoint.Y.ToString("0.##")}, {curveEntity.EndPoint.Z.ToString("0.##")})");
            }
            Settings.Default.userBeginPoint = startPointText;
            Settings.Default.userEndPoint = endPointText;
        }
        #endregion

        /// <summary>
        /// Opens the log file through LogUtility.
        /// </summary>
        private void BtnBrowseFolder_Click(object sender, RoutedEventArgs e)
        {
            LogUtility.OpenLogFile();
        }

        #region Alignment
        /// <summary>
        /// Syncs both alignment combos to the given alignment by name and makes its base curve the
        /// placement curve. It then stores the curve id, formats the point text and resets both
        /// Tags to the curve's ends. A null alignment changes nothing.
        /// </summary>
        private void OnAlignmentSelected(Alignment alignment)
        {
            if (alignment == null)
            {
                return;
            }
            // Each combo's items are compared through ToString. FindIndex returns -1 when the name
            // is missing, and setting SelectedIndex to -1 clears that combo's selection.
            List<string> filter = new List<string>();
            foreach (var item in AlignmentCombo.Items)
            {
                filter.Add(item.ToString());
            }
            AlignmentCombo.SelectedIndex = filter.FindIndex( x=> x.Equals(alignment.Name));

            List<string> filter2 = new List<string>();
            foreach (var item in AlignmentComboC3d.Items)
            {
                filter2.Add(item.ToString());
            }
            AlignmentComboC3d.SelectedIndex = filter2.FindIndex(x => x.Equals(alignment.Name));

            // Reads the base curve of the alignment passed in.
            curveEntity1 = alignment.BaseCurve;
            Settings.Default.userElementId = curveEntity1.Id.ToString();
            // Formats with the selAlignment field, not with the parameter; both callers assign the
            // field before calling, so the two agree.
            FormatPointFieldContent(selAlignment, curveEntity1);

            BeginPointC3D.Tag = curveEntity1.StartPoint;
            EndPointC3D.Tag = curveEntity1.EndPoint;
        }


        /// <summary>
        /// Stores the chosen alignment name and, when AlignmentUtility resolves it to an alignment,
        /// makes it current for station formatting and the placement curve. The guard reads the WPF
        /// FrameworkElement.IsInitialized property, not the isinitialized field set at the end of
        /// the constructor.
        /// </summary>
        private void AlignmentCombo_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (!IsInitialized)
            {
                return;
            }

            ComboBox combo = sender as ComboBox;
            if (combo.SelectedValue == null)
            {
                return;
            }

            // The name is persisted before resolving, so the constructor can reselect it in the
            // next session even if resolving fails now.
            Settings.Default.userSelectedAlignment = combo.SelectedValue.ToString();

            if (string.IsNullOrEmpty(Settings.Default.userSelectedAlignment))
            {
                return;
            }

            Alignment alignment = Alignment;
            // The current Alignment property is the starting value; the call reports success
            // through its return value and may replace the alignment through the ref argument.
            if (AlignmentUtility.SetCurrentAlignmentFromName(Settings.Default.userSelectedAlignment,
                ref alignment))
            {
                selAlignment = alignment;
                Alignment = alignment;
                OnAlignmentSelected(selAlignment);
            }
        }

        /// <summary>
        /// Reloads only the Civil 3D alignment combo's names, for example after alignments were
        /// added to the drawing.
        /// </summary>
        private void ImageRefresh_MouseDown(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {
            AlignmentUtility.SetAlignmentNames(AlignmentComboC3d);
        }


        /// <summary>
        /// Lets the user pick an alignment in the drawing. Its curve, id and formatted points are
        /// applied first, then OnAlignmentSelected syncs the combos and replaces the curve with the
        /// alignment's base curve. If the prompt returns a curve but no alignment, the picked curve
        /// is kept because OnAlignmentSelected returns at once on null.
        /// </summary>
        private void ImageAlignment_MouseDown(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {
            Curve ent = null;
            string entID = string.Empty;
            Alignment selAlign = null;
            AlignmentUtility.PromptUserForAlignment(ref ent, ref selAlign, ref entID);
            if (ent == null)
            {
                return;
            }

            selAlignment = selAlign;
            curveEntity1 = ent;
            Settings.Default.userElementId = entID;


            FormatPointFieldContent(selAlignment, curveEntity1);
            BeginPointC3D.Tag = curveEntity1.StartPoint;
            EndPointC3D.Tag = curveEntity1.EndPoint;

            OnAlignmentSelected(selAlign);
        }
        #endregion

        #region Custom Blocks
        /// <summary>
        /// Focus loss on a custom block name box rebuilds that slot's custom preview from the
        /// stored custom name and the shared custom library.
        /// </summary>
        private void CellNameTextBox_LostFocus(object sender, RoutedEventArgs e)
        {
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
        #endregion

    }
}
