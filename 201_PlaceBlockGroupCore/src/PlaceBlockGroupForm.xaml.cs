/*
 * WPF control that gathers a block group (optional upstream block, required center block, optional
 * downstream block), a path curve or Civil alignment, and begin/end points. It passes them to
 * BlockGroupUtility.AddBlocksToDrawing. State lives in three places that must stay in step:
 * Settings.Default (cell names, display members, libraries, enable and custom flags), the three
 * bound ObservableCollection<Block> lists, and the static PayItemUtility slots. Blocks come either
 * from the pay item database pid, resolved through a flattened category list, or from a custom
 * library chosen in CellSelector. The constructor resets those settings and may preload blocks
 * from supplied pay items; placing requires curveEntity1, which is set by entity or alignment
 * selection.
 */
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
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using Autodesk.Civil.DatabaseServices;
using Common;
using Microsoft.Win32;
using PlaceBlockGroupCore.Drawing;
using PlaceBlockGroupCore.Properties;
using Curve = Autodesk.AutoCAD.DatabaseServices.Curve;
using Entity = Autodesk.AutoCAD.DatabaseServices.Entity;
using Exception = System.Exception;
using Image = System.Windows.Controls.Image;
using MessageBox = System.Windows.Forms.MessageBox;

namespace PlaceBlockGroupCore
{
    public partial class PlaceBlockGroupForm : UserControl, INotifyPropertyChanged
    {
        /// <summary>
        /// Path used for placement and for the begin/end point text. It is set by
        /// ButtonSelectEntityDWG_Click, ImageAlignment_MouseDown and OnAlignmentSelected, and
        /// released by CleanUpCurveEntity. The placement and point buttons do nothing while it is
        /// null.
        /// </summary>
        private Curve curveEntity1 { get; set; }
        private ObservableCollection<string> justificationCellItems;
        private ObservableCollection<string> justificationEdgeItems;

        /// <summary>
        /// Replacing the whole collection raises PropertyChanged. UpdateJustificationCellItems
        /// instead clears and refills the existing instance, relying on the collection's own change
        /// events.
        /// </summary>
        public ObservableCollection<string> JustificationCellItems
        { get { return justificationCellItems; }
            set { justificationCellItems = value;
                NotifyPropertyChanged("JustificationCellItems");
            }
        }
        /// <summary>
        /// Contents depend on whether an upstream or downstream block is checked; rebuilt by
        /// UpdateJustificationEdgeItems.
        /// </summary>
        public ObservableCollection<string> JustificationEdgeItems
        {
            get { return justificationEdgeItems; }
            set
            {
                justificationEdgeItems = value;
                NotifyPropertyChanged("JustificationEdgeItems");
            }
        }
        /// <summary>
        /// Blocks offered for the upstream slot, normally starting with the empty placeholder from
        /// Block.CreateEmptyBlock. This collection is passed as-is to placement.
        /// </summary>
        private ObservableCollection<Block> upstreamBlockCollection;

        public ObservableCollection<Block> UpStreamBlockCollection
        {
            get { return upstreamBlockCollection; }
            set
            {
                upstreamBlockCollection = value;
                NotifyPropertyChanged("UpStreamBlockCollection");
            }
        }

        /// <summary>
        /// Center slot list, filled and passed on like the upstream one.
        /// </summary>
        private ObservableCollection<Block> centerBlockCollection;

        public ObservableCollection<Block> CenterBlockCollection
        {
            get { return centerBlockCollection; }
            set
            {
                centerBlockCollection = value;
                NotifyPropertyChanged("CenterBlockCollection");
            }
        }

        /// <summary>
        /// Downstream slot list, filled and passed on like the upstream one.
        /// </summary>
        private ObservableCollection<Block> downstreamBlockCollection;

        public ObservableCollection<Block> DownStreamBlockCollection
        {
            get { return downstreamBlockCollection; }
            set
            {
                downstreamBlockCollection = value;
                NotifyPropertyChanged("DownStreamBlockCollection");
            }
        }

        /// <summary>
        /// Spacing style names. Their order must match SpacingStyleName so that indexes line up.
        /// </summary>
        private ObservableCollection<string> spacingStyleItems;

        public ObservableCollection<string> SpacingStyleItems
        { get { return spacingStyleItems; }
            set { spacingStyleItems = value;
                NotifyPropertyChanged("SpacingStyleItems");
            }
        }

        /// <summary>
        /// Loads an image from the assembly's Images resource folder through a pack URI. A failure
        /// is logged and returns null, so the image control stays empty.
        /// </summary>
        private ImageSource GetImageSourceFromResource(string psResourceName)
        {
            try
            {
                Uri resourceUri = new Uri("pack://application:,,,/PlaceBlockGroupCore;component/Images/" + psResourceName, UriKind.RelativeOrAbsolute);
                return BitmapFrame.Create(resourceUri);
            }
            catch (Exception ex)
            {
                LogUtility.LogEx(ex);
            }
            return null;
        }
        /// <summary>
        /// Ordinals 0 to 5 match the positions of the six names in UpdateSpacingStyle's full list.
        /// Only INCREMENT and ONCE exist when an end block is checked.
        /// </summary>
        private enum SpacingStyleName
        {
            INCREMENT,ONCE,EVEN,MAXSPACING,ENDPOINTS,VERTICES
        }
        /// <summary>
        /// Set true only as the constructor's last step. The cell LostFocus handlers therefore
        /// ignore focus changes during setup, and for good if setup returned early or threw.
        /// AlignmentCombo_SelectionChanged checks the framework's IsInitialized property instead.
        /// </summary>
        bool isinitialized = false;
        /// <summary>
        /// Null when the XML file isn't found; combo filling and the database dialog then return
        /// early.
        /// </summary>
        public PayitemDatabase pid = null;
        /// <summary>
        /// When set, begin/end text shows stations; when null, it shows coordinates.
        /// </summary>
        private Alignment selAlignment = null;  // selected alignment to place blockGroup
        /// <summary>
        /// Seed value passed by ref to AlignmentUtility.SetCurrentAlignmentFromName and updated
        /// together with selAlignment.
        /// </summary>
        public Alignment Alignment { get; set; } = null;  // selected alignment to place blockGroup
        /// <summary>
        /// Every category of the database tree, parents before children. It is searched front to
        /// back, so the first match wins.
        /// </summary>
        List<Category> masterListOfCategories = new List<Category>();
       
        /// <summary>
        /// Steps run in a fixed order: controls, images and labels, alignment combo, DataContext,
        /// empty collections, database load, settings reset, list rebuilds, then the optional
        /// preload. Each collection has to exist before the Update method that clears it. Any
        /// exception is logged and leaves the form partly set up, with isinitialized false.
        /// </summary>
        public PlaceBlockGroupForm(List<MiniPayItem> payitems)
        {
            try
            {
                isinitialized = false;
                
                InitializeComponent();

                // Every new form starts with all three slots in pay-item-database mode, as far as
                // validation and placement are concerned.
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

                // Only the Civil 3D location panel is shown.
                ExpanderLocationORD.Visibility = Visibility.Collapsed;
                ExpanderLocationC3D.Visibility = Visibility.Visible;

                // Fills the combo and reselects the alignment name saved from earlier use.
                AlignmentUtility.SetAlignmentNames(AlignmentComboC3d);
                AlignmentUtility.SetAlignmentComboboxSelection(AlignmentComboC3d, Settings.Default.userSelectedAlignment);

                // XAML bindings resolve against this control, including the collection properties
                // above.
                DataContext = this;

                justificationCellItems = new ObservableCollection<string>();
                spacingStyleItems = new ObservableCollection<string>();
                upstreamBlockCollection = new ObservableCollection<Block>(); 
                centerBlockCollection = new ObservableCollection<Block>();
                downstreamBlockCollection = new ObservableCollection<Block>();

                // With no database, the constructor stops here, before the settings reset and list
                // rebuilds, so isinitialized stays false.
                pid = PayItemDBUtility.InitializePayItemDatabase();
                if (pid == null)
                {
                    string msg = "PayitemDB.xml file not found, file may be created using Entity Manager";
                    MessageBox.Show(msg);
                    LogUtility.LogError("PBG - PlaceBlockGroupForm(): " + msg);
                    return;
                }

                PayItemDBUtility.InitializeAECMergeDatabase();

                // Flattens pid's category tree into masterListOfCategories for the lookups used by
                // every slot.
                GetCategories(pid.Categories);

                // Clears cell choices persisted by earlier Save calls so stale names don't drive
                // previews or placement. These resets are only written when a later Save runs.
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

                UpdateSpacingStyle();
                UpdateJustificationCellItems();
                // Created just before its rebuild, because UpdateJustificationEdgeItems clears it.
                justificationEdgeItems = new ObservableCollection<string>();
                UpdateJustificationEdgeItems();

                // Buffer fields follow the static SpacingStyle flags.
                UpdateBufferDistancesIsEnabled();

                UpstreamImage.Source = null;
                CenterImage.Source = null;
                DownstreamImage.Source = null;
                // End blocks start disabled; InitFromPayItemNumber turns them on when it loads
                // them.
                Settings.Default.userEnableUpstreamCell = false;
                Settings.Default.userEnableDownstreamCell = false;

                // Preloading comes last, so the Load methods find the category list and
                // collections ready.
                InitFromPayItemNumber(payitems);
                isinitialized = true;
            }
            catch (Exception ex)
            {
                LogUtility.LogEx(ex);
            }
        }

        /// <summary>
        /// Enables the upstream slot and makes payItem its selection. It stores the block's name,
        /// display member and library, saves settings, resolves the matching pay item, and refills
        /// the combo with that item's category before drawing the preview. If no category matches,
        /// the slot keeps only the placeholder and no preview is built. A null payItem only shows a
        /// message.
        /// </summary>
        private void LoadUpstreamBlock(PayItem payItem)
        {
            if (payItem == null)
            {
                MessageBox.Show(
                    string.Format("InitFromPayItemNumber() PayItem Number {0} not found in the Pay Item Database.",
                        payItem?.attributes.Id));
            }
            else
            {
                Settings.Default.userEnableUpstreamCell = true;
                // This placeholder-only list is replaced by FillUpstreamCellCombo once the
                // category is found.
                upstreamBlockCollection.Clear();
                upstreamBlockCollection.Add(Block.CreateEmptyBlock(Settings.Default.userSelectedAlignment));
                var block = Block.BuildPIBlock(payItem, Settings.Default.userSelectedAlignment);
                Settings.Default.userUpstreamCell = block.Name;
                Settings.Default.userUpstreamDisplayMember = block.BlockDisplayMember;
                Settings.Default.userUpstreamLibrary = block.LibraryFilePath;
                Settings.Default.Save();
                var category =
                    FindCategoryFromBlockMemberDisplay(Settings.Default.userUpstreamDisplayMember,
                        Settings.Default.userUpstreamCell);
                if (category == null)
                    return;
                PayItemUtility.UpstreamPayItem = FindPayItemFromCellNameAndCategory(category,
                    Settings.Default.userUpstreamCell, Settings.Default.userUpstreamDisplayMember);
                if (UpstreamImage == null)
                    return;
                UpstreamImage.Source = null;
                FillUpstreamCellCombo();
                PopulateActiveUpStreamCellImage();
                RotateImageForC3D(UpstreamImage);
            }
            
        }
        /// <summary>
        /// Same steps as LoadUpstreamBlock for the center slot, with no enable flag because the
        /// center block is always part of the group.
        /// </summary>
        private void LoadCenterBlock(PayItem payItem)
        {
            if (payItem == null)
            {
                MessageBox.Show(
                    string.Format("InitFromPayItemNumber() PayItem Number {0} not found in the Pay Item Database.",
                        payItem?.attributes.Id));
            }
            else
            {
                centerBlockCollection.Clear();
                centerBlockCollection.Add(Block.CreateEmptyBlock(Settings.Default.userSelectedAlignment));
                var block = Block.BuildPIBlock(payItem, Settings.Default.userSelectedAlignment);
                Settings.Default.userCenterCell = block.Name;
                Settings.Default.userCenterDisplayMember = block.BlockDisplayMember;
                Settings.Default.userCenterLibrary = block.LibraryFilePath;
                Settings.Default.Save();
                var category =
                    FindCategoryFromBlockMemberDisplay(Settings.Default.userCenterDisplayMember,
                        Settings.Default.userCenterCell);
                if (category == null)
                    return; 
                PayItemUtility.CenterPayItem = FindPayItemFromCellNameAndCategory(category,
                    Settings.Default.userCenterCell, Settings.Default.userCenterDisplayMember);
                if (CenterImage == null)
                    return;
                CenterImage.Source = null;
                FillCenterCellCombo();
                PopulateActiveCenterCellImage();
                RotateImageForC3D(CenterImage);
            }
            
        }

        /// <summary>
        /// Same steps as LoadUpstreamBlock for the downstream slot, setting
        /// userEnableDownstreamCell.
        /// </summary>
        private void LoadDownstreamBlock(PayItem payItem)
        {
            if (payItem == null)
            {
                MessageBox.Show(
                    string.Format("InitFromPayItemNumber() PayItem Number {0} not found in the Pay Item Database.",
                        payItem?.attributes.Id));
            }
            else
            {
                Settings.Default.userEnableDownstreamCell = true;
                downstreamBlockCollection.Clear();
                downstreamBlockCollection.Add(Block.CreateEmptyBlock(Settings.Default.userSelectedAlignment));
                var block = Block.BuildPIBlock(payItem, Settings.Default.userSelectedAlignment);
                Settings.Default.userDownstreamCell = block.Name;
                Settings.Default.userDownstreamDisplayMember = block.BlockDisplayMember;
                Settings.Default.userDownStreamLibrary = block.LibraryFilePath;
                Settings.Default.Save();
                var category =
                    FindCategoryFromBlockMemberDisplay(Settings.Default.userDownstreamDisplayMember,
                        Settings.Default.userDownstreamCell);
                if (category == null)
                    return;
                 PayItemUtility.DownstreamPayItem = FindPayItemFromCellNameAndCategory(category,
                    Settings.Default.userDownstreamCell, Settings.Default.userDownstreamDisplayMember);
                if (DownstreamImage == null)
                    return;
                DownstreamImage.Source = null;
                FillDownstreamCellCombo();
                PopulateActiveDownStreamCellImage();
                RotateImageForC3D(DownstreamImage);
            }
        }

        /// <summary>
        /// Maps list positions to slots by count. One item goes to center; two go to upstream then
        /// center; three or more go to upstream, center and downstream, and the rest are ignored.
        /// An empty or null list loads nothing. Each item is looked up by number and description,
        /// and a miss becomes a message from the Load method.
        /// </summary>
        private void InitFromPayItemNumber(List<MiniPayItem> payitems)
        {
            if (payitems == null) return;

            if(payitems.Count == 1)
            {
                var payItem = pid.GetPayItem(payitems[0].PayItemNumber, payitems[0].PayItemDescription);
                LoadCenterBlock(payItem);
            }

            if(payitems.Count == 2)
            {
                var payItem = pid.GetPayItem(payitems[0].PayItemNumber, payitems[0].PayItemDescription);
                LoadUpstreamBlock(payItem);
                payItem = pid.GetPayItem(payitems[1].PayItemNumber, payitems[1].PayItemDescription);
                LoadCenterBlock(payItem);
            }
            
            if(payitems.Count >= 3)
            {
                var payItem = pid.GetPayItem(payitems[0].PayItemNumber, payitems[0].PayItemDescription);
                LoadUpstreamBlock(payItem);
                payItem = pid.GetPayItem(payitems[1].PayItemNumber, payitems[1].PayItemDescription);
                LoadCenterBlock(payItem);
                payItem = pid.GetPayItem(payitems[2].PayItemNumber, payitems[2].PayItemDescription);
                LoadDownstreamBlock(payItem);
            }
        }
        
        /// <summary>
        /// Rebuilds the upstream preview from the saved library and cell name, leaving it blank
        /// when no bitmap comes back. It then re-resolves PayItemUtility.UpstreamPayItem from the
        /// saved display member. When no category matches, the earlier pay item stays in place.
        /// </summary>
        private void PopulateActiveUpStreamCellImage()
        {
            if (UpstreamImage == null)
                return;
            UpstreamImage.Source = null;
            BuildPreviews previewBuilder = new BuildPreviews(Settings.Default.userUpstreamLibrary, Settings.Default.userUpstreamCell, string.Empty);
            BitmapImage image = previewBuilder.BuildPreview();
            if (image != null)
                UpstreamImage.Source = image;
            RotateImageForC3D(UpstreamImage);
            Category category = FindCategoryFromBlockMemberDisplay(Settings.Default.userUpstreamDisplayMember, Settings.Default.userUpstreamCell);
            if (category == null)
                return;
            PayItemUtility.UpstreamPayItem = FindPayItemFromCellNameAndCategory(category, Settings.Default.userUpstreamCell, Settings.Default.userUpstreamDisplayMember);
        }

        /// <summary>
        /// All custom previews read the single userCustomLibrary together with the slot's own
        /// custom cell name.
        /// </summary>
        private void PopulateActiveUpStreamCustomCellImage()
        {
            ImageCustomUpstream.Source = null;
            BitmapImage image = null;
            BuildPreviews previewBuilder = new BuildPreviews(Settings.Default.userCustomLibrary, Settings.Default.userCustomUpstreamCellName, string.Empty);
            image = previewBuilder.BuildPreview();
            if (image != null)
                ImageCustomUpstream.Source = image;
        }

        /// <summary>
        /// Replaces any existing render transform with a zero-degree rotation, so the preview is
        /// shown unrotated.
        /// </summary>
        private void RotateImageForC3D(Image imageControl)
        {
            RotateTransform rotateTransform = new RotateTransform();
            rotateTransform.Angle = 0;
            TransformGroup transformGroup = new TransformGroup();
            transformGroup.Children.Add(rotateTransform);
            imageControl.RenderTransform = transformGroup;
        }
        /// <summary>
        /// Center counterpart of PopulateActiveUpStreamCellImage, refreshing
        /// PayItemUtility.CenterPayItem.
        /// </summary>
        private void PopulateActiveCenterCellImage()
        {
            if (CenterImage == null)
                return;
            CenterImage.Source = null;
            BuildPreviews previewBuilder = new BuildPreviews(Settings.Default.userCenterLibrary, Settings.Default.userCenterCell, string.Empty);
            BitmapImage image = previewBuilder.BuildPreview();
            if (image != null)
                CenterImage.Source = image;
            RotateImageForC3D(CenterImage);
            Category category = FindCategoryFromBlockMemberDisplay(Settings.Default.userCenterDisplayMember, Settings.Default.userCenterCell);
            if (category == null)
                return;
            PayItemUtility.CenterPayItem = FindPayItemFromCellNameAndCategory(category, Settings.Default.userCenterCell, Settings.Default.userCenterDisplayMember);
        }

        /// <summary>
        /// Center custom preview, built from the shared custom library.
        /// </summary>
        private void PopulateActiveCenterCustomCellImage()
        {
            CenterImageCustom.Source = null;
            BitmapImage image = null;
            BuildPreviews previewBuilder = new BuildPreviews(Settings.Default.userCustomLibrary, Settings.Default.userCustomCenterCellName, string.Empty);
            image = previewBuilder.BuildPreview();
            if (image != null)
                CenterImageCustom.Source = image;
        }

        /// <summary>
        /// Downstream counterpart of PopulateActiveUpStreamCellImage, refreshing
        /// PayItemUtility.DownstreamPayItem.
        /// </summary>
        private void PopulateActiveDownStreamCellImage()
        {
            if (DownstreamImage == null)
                return;
            DownstreamImage.Source = null;
            BuildPreviews previewBuilder = new BuildPreviews(Settings.Default.userDownStreamLibrary, Settings.Default.userDownstreamCell, string.Empty);
            BitmapImage image = previewBuilder.BuildPreview();
            if (image != null)
                DownstreamImage.Source = image;
            RotateImageForC3D(DownstreamImage);
            Category category = FindCategoryFromBlockMemberDisplay(Settings.Default.userDownstreamDisplayMember, Settings.Default.userDownstreamCell);
            if (category == null)
                return;
            PayItemUtility.DownstreamPayItem = FindPayItemFromCellNameAndCategory(category, Settings.Default.userDownstreamCell, Settings.Default.userDownstreamDisplayMember);
        }

        /// <summary>
        /// Downstream custom preview, built from the shared custom library.
        /// </summary>
        private void PopulateActiveDownstreamCustomCellImage()
        {
            DownstreamImageCustom.Source = null;
            BitmapImage image = null;
            BuildPreviews previewBuilder = new BuildPreviews(Settings.Default.userCustomLibrary, Settings.Default.userCustomDownstreamCellName, string.Empty);
            image = previewBuilder.BuildPreview();
            if (image != null)
                DownstreamImageCustom.Source = image;
        }

        /// <summary>
        /// Applies a saved pattern: each used slot's settings are overwritten from it, its combo is
        /// refilled from the matching category, and its preview is rebuilt. Unchecked end slots are
        /// disabled and their previews cleared, and a missing center block only clears the center
        /// preview. Settings are saved once at the end, so a null from Open changes nothing.
        /// </summary>
        private void ButtonLoadPattern_Click(object sender, RoutedEventArgs e)
        {
            Pattern pattern = Pattern.Open();
            if (pattern == null)
                return;

            if (pattern.UpstreamChecked)
            {
                upstreamBlockCollection.Clear();
                Settings.Default.userEnableUpstreamCell = true;
                Settings.Default.userUpstreamCell = pattern.UpstreamBlock.Name;
                Settings.Default.userUpstreamOffset = pattern.UpstreamOffset;
                Settings.Default.userUpstreamSpacing = pattern.UpstreamSpacing;
                Settings.Default.userUpstreamCellPlacement = pattern.UpstreamPlacement;
                Settings.Default.userUpstreamDisplayMember = pattern.UpstreamBlock.BlockDisplayMember;
                FillUpstreamCellCombo();
                PopulateActiveUpStreamCellImage();
            }
            else
            {
                Settings.Default.userEnableUpstreamCell = false;
                UpstreamImage.Source = null;
            }

            // The center slot has no checked flag; it is taken whenever the pattern carries a
            // center block.
            if (pattern.CenterBlock != null)
            {
                centerBlockCollection.Clear();
                var block = pattern.CenterBlock;
                Settings.Default.userCenterCell = block.Name;
                Settings.Default.userCenterDisplayMember = pattern.CenterBlock.BlockDisplayMember;
                Settings.Default.userCenterOffset = pattern.CenterOffset;
                FillCenterCellCombo();
                PopulateActiveCenterCellImage();
            }
            else
            {
                CenterImage.Source = null;
            }


            if (pattern.DownstreamChecked)
            {
                downstreamBlockCollection.Clear();
                Settings.Default.userEnableDownstreamCell = true;
                Settings.Default.userDownstreamCell = pattern.DownstreamBlock.Name;
                Settings.Default.userDownstreamOffset = pattern.DownstreamOffset;
                Settings.Default.userDownstreamSpacing = pattern.DownstreamSpacing;
                Settings.Default.userDownstreamCellPlacement = pattern.DownstreamPlacement;
                Settings.Default.userDownstreamDisplayMember = pattern.DownstreamBlock.BlockDisplayMember;
                FillDownstreamCellCombo();
                PopulateActiveDownStreamCellImage();
            }
            else
            {
                Settings.Default.userEnableDownstreamCell = false;
                DownstreamImage.Source = null;
            }

            Settings.Default.Save();
        }

        /// <summary>
        /// UpstreamChecked is reset first, so the pattern records an upstream block only when the
        /// slot is enabled and the combo's selection has a non-blank name. Placement is the combo's
        /// visible text; offset and spacing come from settings.
        /// </summary>
        private void SaveUpstreamPattern(ref Pattern pat)
        {
            pat.UpstreamChecked = false;
            if (Settings.Default.userEnableUpstreamCell)
            {
                if (DropDownUpstreamCell.Items.Count == 0)
                    return;
                var block = (Block)DropDownUpstreamCell.SelectedItem;

                if (string.IsNullOrWhiteSpace(block?.Name))
                    return;
                if (block == null)
                    return;
                pat.UpstreamChecked = true;
                pat.UpstreamBlock = block;
                pat.UpstreamPlacement = DropDownUpstreamCellPlacement.Text;
                pat.UpstreamOffset = Settings.Default.userUpstreamOffset;
                pat.UpstreamSpacing = Settings.Default.userUpstreamSpacing;
            }
        }

        /// <summary>
        /// The center block is mandatory. False comes back when the combo is empty or its selection
        /// has a blank name, and ButtonSavePattern_Click then aborts without writing.
        /// </summary>
        private bool SaveCenterPattern(ref Pattern pat)
        {
            if (DropDownCenterCell.Items.Count == 0)
                return false;
            var block = (Block)DropDownCenterCell.SelectedItem;
            if (string.IsNullOrWhiteSpace(block?.Name))
                return false;
            if (block == null)
                return false;
            pat.CenterBlock = block;
            pat.CenterOffset = Settings.Default.userCenterOffset;
            return true;
        }

        /// <summary>
        /// Downstream counterpart of SaveUpstreamPattern.
        /// </summary>
        private void SaveDownstreamPattern(ref Pattern pat)
        {
            pat.DownstreamChecked = false;
            if (Settings.Default.userEnableDownstreamCell)
            {
                if (DropDownDownstreamCell.Items.Count == 0)
                    return;
                var block = (Block)DropDownDownstreamCell.SelectedItem;
                if (string.IsNullOrWhiteSpace(block?.Name))
                    return;
                if (block == null)
                    return;
                pat.DownstreamChecked = true;
                pat.DownstreamBlock = block;
                pat.DownstreamPlacement = DropDownDownstreamCellPlacement.Text;
                pat.DownstreamOffset = Settings.Default.userDownstreamOffset;
                pat.DownstreamSpacing = Settings.Default.userDownstreamSpacing;
            }
        }

        /// <summary>
        /// Center is checked first so nothing is written without one. The end blocks are added only
        /// if they qualify, and Pattern.Save runs last.
        /// </summary>
        private void ButtonSavePattern_Click(object sender, RoutedEventArgs e)
        {
            Pattern pat = new Pattern();
            if (!SaveCenterPattern(ref pat))
                return;
            SaveUpstreamPattern(ref pat);
            SaveDownstreamPattern(ref pat);
            pat.Save();
        }

        /// <summary>
        /// Modal; the handler returns after the window closes.
        /// </summary>
        private void ButtonInfo_Click(object sender, RoutedEventArgs e)
        {
            var infoDialog = new InformationWindow();
            infoDialog.ShowDialog();
        }

        /// <summary>
        /// Branches on the saved enable flag. Disabling clears the slot's cell, display member and
        /// library, so validation and placement treat the slot as unused. Both branches rebuild the
        /// spacing and justification lists, whose contents depend on checkbox states; enabling also
        /// redraws the preview.
        /// </summary>
        private void CheckBoxEnableUpstreamCell_Click(object sender, RoutedEventArgs e)
        {
            if (!Settings.Default.userEnableUpstreamCell)
            {
                UpstreamImage.Source = null;
                Settings.Default.userUpstreamCell = "";
                Settings.Default.userUpstreamDisplayMember = "";
                Settings.Default.userUpstreamLibrary = "";
                UpdateSpacingStyle();
                UpdateJustificationCellItems();
                UpdateJustificationEdgeItems();
            }
            else
            {
                UpdateSpacingStyle();
                UpdateJustificationCellItems();
                UpdateJustificationEdgeItems();
                PopulateActiveUpStreamCellImage();
            }
        }

        /// <summary>
        /// Downstream counterpart of the upstream checkbox handler.
        /// </summary>
        private void CheckBoxEnableDownstreamCell_Click(object sender, RoutedEventArgs e)
        {
            if (!Settings.Default.userEnableDownstreamCell)
            {
                DownstreamImage.Source = null;
                Settings.Default.userDownstreamCell = "";
                Settings.Default.userDownstreamDisplayMember = "";
                Settings.Default.userDownStreamLibrary = "";
                UpdateSpacingStyle();
                UpdateJustificationCellItems();
                UpdateJustificationEdgeItems();
            }
            else
            {
                UpdateSpacingStyle();
                UpdateJustificationCellItems();
                UpdateJustificationEdgeItems();
                PopulateActiveDownStreamCellImage();
            }
        }

        /// <summary>
        /// Two buttons share this handler. customButton returns to the pay-item panel and clears
        /// userCustomCenterDraw; PayitemDButton (labelled "Use Custom Block") shows the custom
        /// panel and sets it. The flag decides which fields VerifyPlacementSettings checks and
        /// whether ButtonPlacePattern_Click rewrites pay item data. Any other button does nothing.
        /// </summary>
        private void CustomCenter_Click(object sender, RoutedEventArgs e)
        {
            Button button = (Button)sender;
            if (button == customButton)
            {
                CenterPayItem.Visibility = Visibility.Visible;
                CenterCustom.Visibility = Visibility.Collapsed;
                Settings.Default.userCustomCenterDraw = false;
            }
            else if (button == PayitemDButton)
            {
                CenterPayItem.Visibility = Visibility.Collapsed;
                CenterCustom.Visibility = Visibility.Visible;
                Settings.Default.userCustomCenterDraw = true;
            }
        }

        /// <summary>
        /// Upstream version of the custom/database toggle, driving userCustomUpstreamDraw.
        /// </summary>
        private void CustomUpstream_Click(object sender, RoutedEventArgs e)
        {
            Button button = (Button)sender;
            if (button == customUpstreamButton)
            {
                CenterPayItemUpstream.Visibility = Visibility.Visible;
                UpstreamCustom.Visibility = Visibility.Collapsed;
                Settings.Default.userCustomUpstreamDraw = false;
            }
            else if (button == PayitemDButtonUpstream)
            {
                CenterPayItemUpstream.Visibility = Visibility.Collapsed;
                UpstreamCustom.Visibility = Visibility.Visible;
                Settings.Default.userCustomUpstreamDraw = true;
            }
        }

        /// <summary>
        /// Downstream version of the custom/database toggle, driving userCustomDownstreamDraw.
        /// </summary>
        private void CustomDownstream_Click(object sender, RoutedEventArgs e)
        {
            Button button = (Button)sender;
            if (button == customButtonDownsteam)
            {
                CenterPayItemDownstream.Visibility = Visibility.Visible;
                DownstreamCustom.Visibility = Visibility.Collapsed;
                Settings.Default.userCustomDownstreamDraw = false;
            }
            else if (button == PayitemDButtonDownstream)
            {
                CenterPayItemDownstream.Visibility = Visibility.Collapsed;
                DownstreamCustom.Visibility = Visibility.Visible;
                Settings.Default.userCustomDownstreamDraw = true;
            }
        }

        /// <summary>
        /// With either end block checked, the list is Upstream Edge, Origin, Downstream Edge, and
        /// the default index is 1 (Origin). Otherwise it is Origin alone at index 0. A saved edge
        /// is restored only when it matches an item exactly, including the two spaces in
        /// "Downstream  Edge".
        /// </summary>
        private void UpdateJustificationEdgeItems()
        {
            string selectedCell = string.Empty;
            if (!string.IsNullOrWhiteSpace(Settings.Default.userJustificationEdge))
                selectedCell = Settings.Default.userJustificationEdge;

            int justCellIndex = 0;
            JustificationEdgeItems.Clear();
            if (CheckBoxEnableUpstreamCell.IsChecked.GetValueOrDefault( ) || CheckBoxEnableDownstreamCell.IsChecked.GetValueOrDefault())
            {
                JustificationEdgeItems.Add("Upstream Edge");
                JustificationEdgeItems.Add("Origin");
                JustificationEdgeItems.Add("Downstream  Edge");
                justCellIndex = 1;
            }
            else
                JustificationEdgeItems.Add("Origin");
            if (JustificationEdgeC3D.Items.Contains(selectedCell))
                JustificationEdgeC3D.Text = selectedCell;
            else
                JustificationEdgeC3D.SelectedIndex = justCellIndex;
        }

        /// <summary>
        /// Center is always present. A checked upstream block comes first and pushes Center to
        /// index 1, which is the default; downstream is appended last. Example: both checked gives
        /// Upstream, Center, Downstream, with Center selected unless a saved choice matches.
        /// </summary>
        private void UpdateJustificationCellItems()
        {
            string selectedCell = string.Empty;
            if (!string.IsNullOrWhiteSpace(Settings.Default.userJustificationCell))
                selectedCell = Settings.Default.userJustificationCell;

            int justCellIndex = 0;
            JustificationCellItems.Clear();
            string block = "Block";
            if (CheckBoxEnableUpstreamCell.IsChecked.GetValueOrDefault())
            {
                JustificationCellItems.Add("Upstream " + block);
                justCellIndex = 1;
            }
            JustificationCellItems.Add("Center " + block);
            if (CheckBoxEnableDownstreamCell.IsChecked.GetValueOrDefault())
                JustificationCellItems.Add("Downstream  " + block);
            if (JustificationCellC3D.Items.Contains(selectedCell))
                JustificationCellC3D.Text = selectedCell;
            else
                JustificationCellC3D.SelectedIndex = justCellIndex;
        }

        /// <summary>
        /// Checked end blocks limit the choices to Increment and Once; otherwise all six styles are
        /// offered in SpacingStyleName order. A saved style is kept if it is still offered, else
        /// index 0 (Increment) is selected.
        /// </summary>
        void UpdateSpacingStyle()
        {
            string selectedStyle = string.Empty;
            if (!string.IsNullOrWhiteSpace(Settings.Default.userSpacingStyle))
                selectedStyle = Settings.Default.userSpacingStyle;

            SpacingStyleItems.Clear();

            if (CheckBoxEnableUpstreamCell.IsChecked.GetValueOrDefault() || CheckBoxEnableDownstreamCell.IsChecked.GetValueOrDefault())
            {
                SpacingStyleItems.Add("Increment");
                SpacingStyleItems.Add("Once");
            }
            else
            {
                SpacingStyleItems.Add("Increment");
                SpacingStyleItems.Add("Once");
                SpacingStyleItems.Add("Even");
                SpacingStyleItems.Add("Max Spacing");
                SpacingStyleItems.Add("End Points");
                SpacingStyleItems.Add("Each Vertex");
            }
            if (SpacingStyleItems.Contains(selectedStyle))
                SpacingStyleC3D.Text = selectedStyle;
            else
                SpacingStyleC3D.SelectedIndex = (int)SpacingStyleName.INCREMENT;
        }

        #region Notify Property Changed

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Setters pass names explicitly; with none, CallerMemberName supplies the calling member's
        /// name.
        /// </summary>
        private void NotifyPropertyChanged([CallerMemberName] string propertyName = "")
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        #endregion

        /// <summary>
        /// Depth-first, each parent added before its children; recursion ends at an empty child
        /// list.
        /// </summary>
        private void GetCategories(List<Category> cats)
        {
            foreach (Category sc in cats)
            {
                masterListOfCategories.Add(sc);
                GetCategories(sc.Categories);
            }
        }

        /// <summary>
        /// Returns userCustomLibrary unchanged.
        /// </summary>
        private string AdjustCustomLibraryPathForPW()
        {
            string path = Settings.Default.userCustomLibrary;
            return path;
        }

        /// <summary>
        /// CellSelector leaves its choice in the shared userCustomCellName, which is copied into
        /// the upstream custom name only on OK. lp is read before the dialog opens, so the new
        /// block records the library as it was then. The block is appended to the list rather than
        /// replacing earlier entries. Its pay item number, description and UOM are the custom
        /// settings current at this moment.
        /// </summary>
        private void CellSelectorUpstream_Click(object sender, RoutedEventArgs e)
        {
            string lp = Settings.Default.userCustomLibrary;
            CellSelector cs = new CellSelector();
            cs.ShowDialog();
            if (cs.DialogResult.GetValueOrDefault())
            {
                Settings.Default.userCustomUpstreamCellName = Settings.Default.userCustomCellName;
                PopulateActiveUpStreamCustomCellImage();
                var alignment = AlignmentComboC3d.Text;

                upstreamBlockCollection.Add(new Block(alignment)
                {
                    Id = Settings.Default.userCustomUpstreamPayItemNumber,
                    Name = Settings.Default.userCustomUpstreamCellName,
                    Description = Settings.Default.userCustomUpstreamPayItemDesc,
                    LibraryFilePath = lp,
                    UnitOfMeasure = Settings.Default.userCustomUpstreamUOM,
                    payitem = new PayItem()
                    {
                        attributes = new Attributes()
                        {
                            Id = Settings.Default.userCustomUpstreamPayItemNumber,
                            Description = Settings.Default.userCustomUpstreamPayItemDesc,
                            Layer = ""
                        }
                    }
                });
            }
        }

        /// <summary>
        /// Center counterpart of CellSelectorUpstream_Click.
        /// </summary>
        private void CellSelectorCenter_Click(object sender, RoutedEventArgs e)
        {
            string lp = Settings.Default.userCustomLibrary;
            CellSelector cs = new CellSelector();
            cs.ShowDialog();
            if (cs.DialogResult.GetValueOrDefault())
            {
                Settings.Default.userCustomCenterCellName = Settings.Default.userCustomCellName;
                PopulateActiveCenterCustomCellImage();
                var alignment = AlignmentComboC3d.Text;

                centerBlockCollection.Add(new Block(alignment)
                {
                    Id = Settings.Default.userCustomCenterPayItemNumber,
                    Description = Settings.Default.userCustomCenterPayItemDesc,
                    Name = Settings.Default.userCustomCenterCellName,
                    LibraryFilePath = lp,
                    UnitOfMeasure = Settings.Default.userCustomCenterUOM,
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
        /// Downstream counterpart of CellSelectorUpstream_Click.
        /// </summary>
        private void CellSelectorDown_Click(object sender, RoutedEventArgs e)
        {
            string lp = Settings.Default.userCustomLibrary;
            CellSelector cs = new CellSelector();
            cs.ShowDialog();
            if (cs.DialogResult.GetValueOrDefault())
            {
                Settings.Default.userCustomDownstreamCellName = Settings.Default.userCustomCellName;
                PopulateActiveDownstreamCustomCellImage();
                var alignment = AlignmentComboC3d.Text;

                downstreamBlockCollection.Add(new Block(alignment)
                {
                    Id = Settings.Default.userCustomDownstreamPayItemNumber,
                    Name = Settings.Default.userCustomDownstreamCellName,
                    Description = Settings.Default.userCustomDownstreamPayItemDesc,
                    LibraryFilePath = lp,
                    UnitOfMeasure = Settings.Default.userCustomDownstreamUOM,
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
        /// Exact ordinal comparison of the Id with pinumber. A blank Id never matches, so a display
        /// member without parentheses, which gives an empty pinumber, finds nothing.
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
        /// Same rule for the Block attribute against the cell name.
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
        /// Returns the first pay item in cat whose block equals cellName and whose Id equals the
        /// number parsed from memberdisplay. It returns null when there is none or cat is null.
        /// </summary>
        private PayItem FindPayItemFromCellNameAndCategory(Category cat, string cellName, string memberdisplay)
        {
            if (cat == null)
                return null;
            var pinumber = PiNumberFromMemberDisplay(memberdisplay);
            foreach (PayItem pi in cat.PayItems)
            {
                if (PIEqualsCellName(pi, cellName))
                {
                    if (PIMatchSelectedCombo(pi, pinumber))
                        return pi;
                }
            }
            return null;
        }

        /// <summary>
        /// RightToLeft makes the match the last parenthesized group, and the lazy group stops at
        /// the nearest '('. Example: "Item (A) (B12)" gives "B12". Text without parentheses yields
        /// an empty string.
        /// </summary>
        private string PiNumberFromMemberDisplay(string description)
        {
            Regex r = new Regex(@"\((.*?)\)", RegexOptions.RightToLeft);
            return r.Match(description).Groups[1].Value;
        }

        /// <summary>
        /// Scans categories in flattened order and returns the first one holding a pay item that
        /// matches both cell name and number, so matches in later categories are never reached.
        /// </summary>
        private Category FindCategoryFromBlockMemberDisplay(string memberdisplay, string cellname)
        {
            var pinumber = PiNumberFromMemberDisplay(memberdisplay);
            foreach (Category category in masterListOfCategories)
            {
                foreach (PayItem pi in category.PayItems)
                {
                    if (PIEqualsCellName(pi, cellname))
                    {
                        if (PIMatchSelectedCombo(pi, pinumber))
                            return category;
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Rebuilds the upstream list from the category that holds the saved selection. The
        /// collection is cleared first, then filled with the empty placeholder and one block per
        /// pay item in that category. If the category can't be found, the list stays empty.
        /// PayItemUtility.UpstreamPayItem is refreshed on the way.
        /// </summary>
        private void FillUpstreamCellCombo()
        {
            if (pid == null)
                return;
            if (masterListOfCategories == null)
                return;
            upstreamBlockCollection.Clear();

            Category category = FindCategoryFromBlockMemberDisplay(Settings.Default.userUpstreamDisplayMember, Settings.Default.userUpstreamCell);
            if (category == null)
                return;
            PayItemUtility.UpstreamPayItem = FindPayItemFromCellNameAndCategory(category, Settings.Default.userUpstreamCell, Settings.Default.userUpstreamDisplayMember);
            upstreamBlockCollection.Add(Block.CreateEmptyBlock(Settings.Default.userSelectedAlignment));
            foreach (var pi in category.PayItems)
                upstreamBlockCollection.Add(Block.BuildPIBlock(pi, Settings.Default.userSelectedAlignment));
        }

        /// <summary>
        /// Center counterpart of FillUpstreamCellCombo.
        /// </summary>
        private void FillCenterCellCombo()
        {
            if (pid == null)
                return;
            if (masterListOfCategories == null)
                return;
            centerBlockCollection.Clear();

            Category category = FindCategoryFromBlockMemberDisplay(Settings.Default.userCenterDisplayMember, Settings.Default.userCenterCell);
            if (category == null)
                return;
            PayItemUtility.CenterPayItem = FindPayItemFromCellNameAndCategory(category, Settings.Default.userCenterCell, Settings.Default.userCenterDisplayMember);
            centerBlockCollection.Add(Block.CreateEmptyBlock(Settings.Default.userSelectedAlignment));
            foreach (var pi in category.PayItems)
                centerBlockCollection.Add(Block.BuildPIBlock(pi, Settings.Default.userSelectedAlignment));
        }

        /// <summary>
        /// Downstream counterpart of FillUpstreamCellCombo.
        /// </summary>
        private void FillDownstreamCellCombo()
        {
            if (pid == null)
                return;
            if (masterListOfCategories == null)
                return;
            downstreamBlockCollection.Clear();

            Category category = FindCategoryFromBlockMemberDisplay(Settings.Default.userDownstreamDisplayMember, Settings.Default.userDownstreamCell);
            if (category == null)
                return;
            PayItemUtility.DownstreamPayItem = FindPayItemFromCellNameAndCategory(category, Settings.Default.userDownstreamCell, Settings.Default.userDownstreamDisplayMember);
            downstreamBlockCollection.Add(Block.CreateEmptyBlock(Settings.Default.userSelectedAlignment));
            foreach (var pi in category.PayItems)
                downstreamBlockCollection.Add(Block.BuildPIBlock(pi, Settings.Default.userSelectedAlignment));
        }

        /// <summary>
        /// The list is cleared before the dialog opens, so cancelling leaves the upstream list
        /// empty. On OK, the list becomes the placeholder plus the dialog's blocks, and the
        /// dialog's selected block becomes the saved upstream choice. The pay item and preview are
        /// refreshed only if its category is found, and settings aren't saved here.
        /// </summary>
        private void BrowseUpstreamCell_Click(object sender, RoutedEventArgs e)
        {
            upstreamBlockCollection.Clear();
            // OpenPID is held as a delegate and invoked at once, which is the same as calling it
            // directly.
            var pw = OpenPID;
            var pwDialog = pw();
            if (pwDialog == null)
                return;
            if (pwDialog.SelectedBlock == null)
                return;
            upstreamBlockCollection.Add(Block.CreateEmptyBlock(Settings.Default.userSelectedAlignment));
            foreach (Block tb in pwDialog.BlockCollection)
                upstreamBlockCollection.Add(tb);

            Settings.Default.userUpstreamCell = pwDialog.SelectedBlock.Name;
            Settings.Default.userUpstreamDisplayMember = pwDialog.SelectedBlock.BlockDisplayMember;
            Settings.Default.userUpstreamLibrary = pwDialog.SelectedBlock.LibraryFilePath;
            Category category = FindCategoryFromBlockMemberDisplay(Settings.Default.userUpstreamDisplayMember, Settings.Default.userUpstreamCell);
            if (category == null)
                return;
            PayItemUtility.UpstreamPayItem = FindPayItemFromCellNameAndCategory(category, Settings.Default.userUpstreamCell, Settings.Default.userUpstreamDisplayMember);
            PopulateActiveUpStreamCellImage();
            RotateImageForC3D(UpstreamImage);
        }

        /// <summary>
        /// Center counterpart of BrowseUpstreamCell_Click. Settings are saved right after the
        /// selection is stored.
        /// </summary>
        private void BrowseCenterCell_Click(object sender, RoutedEventArgs e)
        {
            centerBlockCollection.Clear();
            var pw = OpenPID;
            var pwDialog = pw();
            if (pwDialog == null)
                return;
            if (pwDialog.SelectedBlock == null)
                return;
            centerBlockCollection.Add(Block.CreateEmptyBlock(Settings.Default.userSelectedAlignment));
            foreach (Block tb in pwDialog.BlockCollection)
                centerBlockCollection.Add(tb);

            Settings.Default.userCenterCell = pwDialog.SelectedBlock.Name;
            Settings.Default.userCenterDisplayMember = pwDialog.SelectedBlock.BlockDisplayMember;
            Settings.Default.userCenterLibrary = pwDialog.SelectedBlock.LibraryFilePath;
            Settings.Default.Save();
            Category category = FindCategoryFromBlockMemberDisplay(Settings.Default.userCenterDisplayMember, Settings.Default.userCenterCell);
            if (category == null)
                return;
            PayItemUtility.CenterPayItem = FindPayItemFromCellNameAndCategory(category, Settings.Default.userCenterCell, Settings.Default.userCenterDisplayMember);
            PopulateActiveCenterCellImage();
            RotateImageForC3D(CenterImage);
        }

        /// <summary>
        /// Downstream counterpart of BrowseUpstreamCell_Click. Settings are saved only after the
        /// category is found.
        /// </summary>
        private void BrowseDownstreamCell_Click(object sender, RoutedEventArgs e)
        {
            downstreamBlockCollection.Clear();
            var pw = OpenPID;
            var pwDialog = pw();
            if (pwDialog == null)
                return;
            if (pwDialog.SelectedBlock == null)
                return;
            downstreamBlockCollection.Add(Block.CreateEmptyBlock(Settings.Default.userSelectedAlignment));
            foreach (Block tb in pwDialog.BlockCollection)
                downstreamBlockCollection.Add(tb);

            Settings.Default.userDownstreamCell = pwDialog.SelectedBlock.Name;
            Settings.Default.userDownstreamDisplayMember = pwDialog.SelectedBlock.BlockDisplayMember;
            Settings.Default.userDownStreamLibrary = pwDialog.SelectedBlock.LibraryFilePath;
            Category category = FindCategoryFromBlockMemberDisplay(Settings.Default.userDownstreamDisplayMember, Settings.Default.userDownstreamCell);
            if (category == null)
                return;
            PayItemUtility.DownstreamPayItem = FindPayItemFromCellNameAndCategory(category, Settings.Default.userDownstreamCell, Settings.Default.userDownstreamDisplayMember);
            Settings.Default.Save();
            PopulateActiveDownStreamCellImage();
            RotateImageForC3D(DownstreamImage);
        }

        /// <summary>
        /// Shows the pay item database window modally and returns it only when closed with OK,
        /// otherwise null. When pid is null, it returns null without showing anything.
        /// </summary>
        private PlaceBlockGroupPayItemDatabaseWindow OpenPID()
        {
            if (pid == null)
                return null;
            var pwDialog = new PlaceBlockGroupPayItemDatabaseWindow(pid);
            pwDialog.ShowDialog();
            if (pwDialog.DialogResult.GetValueOrDefault())
                return pwDialog;
            else return null;
        }

        /// <summary>
        /// Checks center, then upstream, then downstream, and stops at the first gap with a
        /// message. A custom slot needs a cell name, pay item number, description and UOM; a
        /// database slot needs only its cell name. End slots are checked only when enabled.
        /// </summary>
        private bool VerifyPlacementSettings()
        {
            if (Settings.Default.userCustomCenterDraw)//custom block
            {
                if (string.IsNullOrWhiteSpace(Settings.Default.userCustomCenterCellName))
                {
                    MessageBox.Show("Custom center cell name not defined");
                    return false;
                }
                if (string.IsNullOrWhiteSpace(Settings.Default.userCustomCenterPayItemNumber))
                {
                    MessageBox.Show("Custom center PayItem Number not defined");
                    return false;
                }
                if (string.IsNullOrWhiteSpace(Settings.Default.userCustomCenterPayItemDesc))
                {
                    MessageBox.Show("Custom center PayItem Description not defined");
                    return false;
                }
                if (string.IsNullOrWhiteSpace(Settings.Default.userCustomCenterUOM))
                {
                    MessageBox.Show("Custom center UOM not defined");
                    return false;
                }
            }
            else//pay item database block
            {
                if (string.IsNullOrWhiteSpace(Settings.Default.userCenterCell))
                {
                    MessageBox.Show("Center cell name not defined");
                    return false;
                }
            }
            if (Settings.Default.userEnableUpstreamCell)
            {
                if (Settings.Default.userCustomUpstreamDraw)//custom block
                {
                    if(Settings.Default.userEnableUpstreamCell && string.IsNullOrWhiteSpace(Settings.Default.userCustomUpstreamCellName))
                    {
                        MessageBox.Show("Custom Upstream cell name not defined");
                        return false;
                    }
                    if (string.IsNullOrWhiteSpace(Settings.Default.userCustomUpstreamPayItemNumber))
                    {
                        MessageBox.Show("Custom upstream PayItem Number not defined");
                        return false;
                    }
                    if (string.IsNullOrWhiteSpace(Settings.Default.userCustomUpstreamPayItemDesc))
                    {
                        MessageBox.Show("Custom Upstream PayItem Description not defined");
                        return false;
                    }
                    if (string.IsNullOrWhiteSpace(Settings.Default.userCustomUpstreamUOM))
                    {
                        MessageBox.Show("Custom Upstream UOM not defined");
                        return false;
                    }
                }
                else//database block
                {
                    if (Settings.Default.userEnableUpstreamCell && string.IsNullOrWhiteSpace(Settings.Default.userUpstreamCell))
                    {
                        MessageBox.Show("Upstream cell name not defined");
                        return false;
                    }
                }
            }

            if (Settings.Default.userEnableDownstreamCell)
            {
                if (Settings.Default.userCustomDownstreamDraw)//custom block
                {
                    if (Settings.Default.userEnableDownstreamCell && string.IsNullOrWhiteSpace(Settings.Default.userCustomDownstreamCellName))
                    {
                        MessageBox.Show("Custom Downstream cell name not defined");
                        return false;
                    }
                    if (string.IsNullOrWhiteSpace(Settings.Default.userCustomDownstreamPayItemNumber))
                    {
                        MessageBox.Show("Custom downstream PayItem Number not defined");
                        return false;
                    }
                    if (string.IsNullOrWhiteSpace(Settings.Default.userCustomDownstreamPayItemDesc))
                    {
                        MessageBox.Show("Custom downstream PayItem Description not defined");
                        return false;
                    }
                    if (string.IsNullOrWhiteSpace(Settings.Default.userCustomDownstreamUOM))
                    {
                        MessageBox.Show("CustomDownstream UOM not defined");
                        return false;
                    }
                }
                else//database block
                {
                    if (Settings.Default.userEnableDownstreamCell && string.IsNullOrWhiteSpace(Settings.Default.userDownstreamCell))
                    {
                        MessageBox.Show("Downstream cell name not defined");
                        return false;
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Validates the settings, asks for a side point, then places along curveEntity1. A
        /// cancelled side prompt or a null curve ends the click without placing.
        /// </summary>
        private void ButtonPlacePattern_Click(object sender, RoutedEventArgs e)
        {
            if (!VerifyPlacementSettings())
                return;

            Editor editor = Active.Editor;
            PromptPointResult pointSide = editor.GetPoint("\n Specify point on side to offset");
            if (pointSide.Status != PromptStatus.OK)
                return;

            if (curveEntity1 == null)
                return;

            // The Tags hold Point3d values set by the selection and point buttons; a null Tag
            // falls back to the curve's own start or end.
            Point3d beginPoint = this.BeginPointC3D.Tag == null ? curveEntity1.StartPoint : (Point3d)this.BeginPointC3D.Tag;
            Point3d endPoint = this.EndPointC3D.Tag == null ? curveEntity1.EndPoint : (Point3d)this.EndPointC3D.Tag;

            // In custom mode, every block in the slot's list gets the current custom UOM, pay item
            // number and description, with an empty layer. Edits made after choosing the cell
            // therefore still reach placement.
            if (Settings.Default.userCustomUpstreamDraw)
            {
                foreach (Block item in upstreamBlockCollection)
                {
                    item.UnitOfMeasure = Settings.Default.userCustomUpstreamUOM;

                    item.payitem.attributes.Id = Settings.Default.userCustomUpstreamPayItemNumber;
                    item.payitem.attributes.Description = Settings.Default.userCustomUpstreamPayItemDesc;
                    item.payitem.attributes.Layer = string.Empty;
                }
            }

            if (Settings.Default.userCustomCenterDraw)
            {
                foreach (Block item in centerBlockCollection)
                {
                    item.UnitOfMeasure = Settings.Default.userCustomCenterUOM;

                    item.payitem.attributes.Id = Settings.Default.userCustomCenterPayItemNumber;
                    item.payitem.attributes.Description = Settings.Default.userCustomCenterPayItemDesc;
                    item.payitem.attributes.Layer = string.Empty;
                }
            }

            if (Settings.Default.userCustomDownstreamDraw)
            {
                foreach (Block item in downstreamBlockCollection)
                {
                    item.UnitOfMeasure = Settings.Default.userCustomDownstreamUOM;

                    item.payitem.attributes.Id = Settings.Default.userCustomDownstreamPayItemNumber;
                    item.payitem.attributes.Description = Settings.Default.userCustomDownstreamPayItemDesc;
                    item.payitem.attributes.Layer = string.Empty;
                }
            }

            // Exceptions from placement are rethrown by AddBlocksToDrawing and aren't caught here.
            BlockGroupUtility.AddBlocksToDrawing(curveEntity1, upstreamBlockCollection, centerBlockCollection, downstreamBlockCollection, beginPoint, endPoint, pointSide.Value);
        }

        #region User Interface Functions

        /// <summary>
        /// Checks each typed chunk on its own, so a sequence such as "1-.2" still passes character
        /// by character.
        /// </summary>
        private void TextBox_PreviewTextInput(object sender, TextCompositionEventArgs e)
        {
            // Checks for illegal entries and blocks them
            e.Handled = Regex.IsMatch(e.Text, "[^0-9.-]+");
        }

        /// <summary>
        /// Ignored until construction finishes. An empty combo or missing selection leaves settings
        /// alone, and blank text only clears the preview. The selected block becomes the saved
        /// center choice, but settings are saved and the preview rebuilt only when its category is
        /// found. Exceptions are logged, not shown.
        /// </summary>
        private void DropDownCenterCell_LostFocus(object sender, RoutedEventArgs e)
        {
            if (!isinitialized)
                return;
            try
            {
                var comboBox = (ComboBox)sender;
                if (comboBox.Items.Count == 0)
                    return;

                if (String.IsNullOrWhiteSpace(comboBox.Text))
                {
                    CenterImage.Source = null;

                    return;
                }

                var block = (Block)comboBox.SelectedItem;
                if (block == null)
                    return;
                Settings.Default.userCenterCell = block.Name;
                Settings.Default.userCenterDisplayMember = block.BlockDisplayMember;
                Settings.Default.userCenterLibrary = block.LibraryFilePath;
                Category category = FindCategoryFromBlockMemberDisplay(Settings.Default.userCenterDisplayMember, Settings.Default.userCenterCell);
                if (category == null)
                    return;
                PayItemUtility.CenterPayItem = FindPayItemFromCellNameAndCategory(category, Settings.Default.userCenterCell, Settings.Default.userCenterDisplayMember);
                Settings.Default.Save();
                PopulateActiveCenterCellImage();
            }
            catch (Exception ex)
            {
                LogUtility.LogEx(ex);
            }
        }

        /// <summary>
        /// Upstream counterpart of DropDownCenterCell_LostFocus.
        /// </summary>
        private void DropDownUpstreamCell_LostFocus(object sender, RoutedEventArgs e)
        {
            if (!isinitialized)
                return;
            try
            {
                var comboBox = (ComboBox)sender;
                if (comboBox.Items.Count == 0)
                    return;

                if (String.IsNullOrWhiteSpace(comboBox.Text))
                {
                    UpstreamImage.Source = null;
                    return;
                }
                var block = (Block)comboBox.SelectedItem;
                if (block == null)
                    return;
                Settings.Default.userUpstreamCell = block.Name;
                Settings.Default.userUpstreamDisplayMember = block.BlockDisplayMember;
                Settings.Default.userUpstreamLibrary = block.LibraryFilePath;
                Category category = FindCategoryFromBlockMemberDisplay(Settings.Default.userUpstreamDisplayMember, Settings.Default.userUpstreamCell);
                if (category == null)
                    return;
                PayItemUtility.UpstreamPayItem = FindPayItemFromCellNameAndCategory(category, Settings.Default.userUpstreamCell, Settings.Default.userUpstreamDisplayMember);
                Settings.Default.Save();
                PopulateActiveUpStreamCellImage();
            }
            catch (Exception ex)
            {
                LogUtility.LogEx(ex);
            }
        }

        /// <summary>
        /// Downstream counterpart of DropDownCenterCell_LostFocus.
        /// </summary>
        private void DropDownDownstreamCell_LostFocus(object sender, RoutedEventArgs e)
        {
            if (!isinitialized)
                return;
            try
            {
                var comboBox = (ComboBox)sender;
                if (comboBox.Items.Count == 0)
                    return;

                if (String.IsNullOrWhiteSpace(comboBox.Text))
                {
                    DownstreamImage.Source = null;
                    return;
                }

                var block = (Block)comboBox.SelectedItem;
                if (block == null)
                    return;
                Settings.Default.userDownstreamCell = block.Name;
                Settings.Default.userDownstreamDisplayMember = block.BlockDisplayMember;
                Settings.Default.userDownStreamLibrary = block.LibraryFilePath;
                Category category = FindCategoryFromBlockMemberDisplay(Settings.Default.userDownstreamDisplayMember, Settings.Default.userDownstreamCell);
                if (category == null)
                    return;
                PayItemUtility.DownstreamPayItem = FindPayItemFromCellNameAndCategory(category, Settings.Default.userDownstreamCell, Settings.Default.userDownstreamDisplayMember);
                Settings.Default.Save();
                PopulateActiveDownStreamCellImage();
            }
            catch (Exception ex)
            {
                LogUtility.LogEx(ex);
            }
        }

        /// <summary>
        /// Justification is enabled when stylebox is at Increment (0) or SpacingStyleORD is at Once
        /// (1). The spacing box is disabled for Once (1) and End Points (4). Indexes follow
        /// SpacingStyleName.
        /// </summary>
        private void EnableControlsBySpacingStyle(ComboBox stylebox)
        {
            JustificationCell.IsEnabled = false;
            if (stylebox.SelectedIndex == (int)SpacingStyleName.INCREMENT || SpacingStyleORD.SelectedIndex == (int)SpacingStyleName.ONCE)
            {
                JustificationCell.IsEnabled = true;
            }

            TextBoxSpacing.IsEnabled = true;
            if (stylebox.SelectedIndex == (int)SpacingStyleName.ONCE || stylebox.SelectedIndex == (int)SpacingStyleName.ENDPOINTS)
            {
                TextBoxSpacing.IsEnabled = false;
            }
        }

        private void SpacingStyle_LostFocus(object sender, RoutedEventArgs e)
        {
            EnableControlsBySpacingStyle(SpacingStyleC3D);
            UpdateBufferDistancesIsEnabled();
        }

        /// <summary>
        /// Buffer distances stay editable except for Once, End Points and Vertex, as reported by
        /// the static SpacingStyle flags.
        /// </summary>
        void UpdateBufferDistancesIsEnabled()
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
        /// Each text change rebuilds the preview and re-resolves the pay item.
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

        /// <summary>
        /// Angle entry is editable only when the type text is exactly "Absolute"; the Loaded
        /// handler applies the same rule at startup.
        /// </summary>
        private void AngleType_LostFocus(object sender, RoutedEventArgs e)
        {
            TextBoxAngle.IsEnabled = AngleType.Text == "Absolute";
        }

        private void AngleType_Loaded(object sender, RoutedEventArgs e)
        {
            TextBoxAngle.IsEnabled = AngleType.Text == "Absolute";
        }

        /// <summary>
        /// Returns Visible whatever block is passed, so the three SelectionChanged handlers always
        /// show their field label and box.
        /// </summary>
        private Visibility FieldIsVisible(Block block)
        {
            return Visibility.Visible;
        }

        private void DropDownUpstreamCell_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // The cast accepts null but throws if the selected item isn't a Block.
            Visibility visibility = this.FieldIsVisible((Block)DropDownUpstreamCell.SelectedItem);
            LabelUpstreamField.Visibility = visibility;
            TextBoxUpstreamField.Visibility = visibility;
        }

        private void DropDownCenterCell_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            Visibility visibility = this.FieldIsVisible((Block)DropDownCenterCell.SelectedItem);
            LabelCenterField.Visibility = visibility;
            TextBoxCenterField.Visibility = visibility;
        }

        private void DropDownDownstreamCell_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            Visibility visibility = this.FieldIsVisible((Block)DropDownDownstreamCell.SelectedItem);
            LabelDownstreamField.Visibility = visibility;
            TextBoxDownstreamField.Visibility = visibility;
        }

        /// <summary>
        /// Derives the end point from curveEntity1 through ReadPointFromCurve, the same way the
        /// begin button does. The text is a station when selAlignment is set, else coordinates. The
        /// Point3d goes into the Tag that placement reads.
        /// </summary>
        private void ButtonSelectEndPointDWG_Click(object sender, RoutedEventArgs e)
        {
            Button button = (Button)sender;
            if (button == null)
                return;

            if (curveEntity1 == null)
                return;

            Point3d pointEnd = BlockGroupUtility.ReadPointFromCurve(curveEntity1);
            string pointEndString = BlockGroupUtility.FormatPointString(pointEnd, selAlignment);
            Settings.Default.userEndPoint = pointEndString;
            EndPointC3D.Tag = pointEnd;
        }

        private void ButtonSelectBeginPointDWG_Click(object sender, RoutedEventArgs e)
        {
            Button button = (Button)sender;
            if (button == null)
                return;

            if (curveEntity1 == null)
                return;

            // Clearing selAlignment first means the begin text is always a coordinate triple.
            // Later end-point text is also coordinates until another alignment is chosen.
            selAlignment = null;
            Point3d pointBegin = BlockGroupUtility.ReadPointFromCurve(curveEntity1);
            var pointBeginString = BlockGroupUtility.FormatPointString(pointBegin, selAlignment);
            Settings.Default.userBeginPoint = pointBeginString;
            BeginPointC3D.Tag = pointBegin;
        }

        /// <summary>
        /// Resets the element id, point texts and alignment. The curve, opened read-only by the
        /// selection prompt, is unhighlighted before Dispose closes it.
        /// </summary>
        private void CleanUpCurveEntity()
        {
            Settings.Default.userElementId = "";
            Settings.Default.userBeginPoint = "";
            Settings.Default.userEndPoint = "";
            selAlignment = null;
            if (curveEntity1 == null)
                return;
            curveEntity1.Unhighlight();
            curveEntity1.Dispose();
            curveEntity1 = null;
        }

        private void ButtonSelectEntityDWG_Click(object sender, RoutedEventArgs e)
        {
            Curve curve = null;
            string id = string.Empty;
            // The prompt may also return an alignment through selAlignment, which decides whether
            // the point texts show stations.
            BlockGroupUtility.PromptUserForEntity(ref curve, ref selAlignment, ref id);
            if (curve == null)
                return;
            curveEntity1 = curve;
            Settings.Default.userElementId = id;
            FormatPointFieldContent(selAlignment, curveEntity1);
            // Tags are reset to the curve's full extent, so placement covers the whole path until
            // a point button narrows it.
            BeginPointC3D.Tag = curveEntity1.StartPoint;
            EndPointC3D.Tag = curveEntity1.EndPoint;
          
        }

        /// <summary>
        /// The parameter selAlignment shadows the field. Without an alignment, the texts are
        /// coordinates with up to two decimals, e.g. (12.5, 3, 0).
        /// </summary>
        private void FormatPointFieldContent(Alignment selAlignment, Curve curveEntity)
        {
            string begin = string.Empty, end = string.Empty;
            if (selAlignment != null)
            {
                // "00+00.00" puts '+' before the last two integer digits: 1234.5 -> "12+34.50", 5.5
                // -> "00+05.50".
                begin = $"{selAlignment.StartingStation.ToString("00+00.00")}";
                end = $"{selAlignment.EndingStation.ToString("00+00.00")}";
            }
            else
            {
                begin = $"({curveEntity.StartPoint.X.ToString("0.##")}, {curveEntity.StartPoint.Y.ToString("0.##")}, {curveEntity.StartPoint.Z.ToString("0.##")})";
                end = $"({curveEntity.EndPoint.X.ToString("0.##")}, {curveEntity.EndPoint.Y.ToString("0.##")}, {curveEntity.EndPoint.Z.ToString("0.##")})";
            }
            Settings.Default.userBeginPoint = begin;
            Settings.Default.userEndPoint = end;
        }

        private void BtnBrowseFolder_Click(object sender, RoutedEventArgs e)
        {
            LogUtility.OpenLogFile();
        }
        #endregion

        /// <summary>
        /// Selects the alignment's name in both combos; FindIndex gives -1 when the name is absent,
        /// which clears that combo's selection. The alignment's BaseCurve then becomes the path.
        /// </summary>
        private void OnAlignmentSelected(Alignment alignment)
        {
            if (alignment == null)
                return;

            List<string> alignmentNames = new List<string>();
            foreach (var item in AlignmentCombo.Items)
                alignmentNames.Add(item.ToString());
            AlignmentCombo.SelectedIndex = alignmentNames.FindIndex(x => x.Equals(alignment.Name));

            List<string> c3dAlignmentNames = new List<string>();
            foreach (var item in AlignmentComboC3d.Items)
                c3dAlignmentNames.Add(item.ToString());
            AlignmentComboC3d.SelectedIndex = c3dAlignmentNames.FindIndex(x => x.Equals(alignment.Name));
            curveEntity1 = alignment.BaseCurve;
            Settings.Default.userElementId = curveEntity1.Id.ToString();
            // Texts are formatted with the field selAlignment, not the parameter.
            FormatPointFieldContent(selAlignment, curveEntity1);
            BeginPointC3D.Tag = curveEntity1.StartPoint;
            EndPointC3D.Tag = curveEntity1.EndPoint;
        }

        /// <summary>
        /// The chosen name is saved first. Besides picking the alignment, it is tested for "Metric"
        /// to choose the station layout and is passed to Block.CreateEmptyBlock and BuildPIBlock.
        /// When the name can't be resolved, selAlignment and Alignment keep their earlier values.
        /// </summary>
        private void AlignmentCombo_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (!this.IsInitialized)
                return;

            ComboBox comboBox = sender as ComboBox;
            if (comboBox.SelectedValue == null)
                return;
            Settings.Default.userSelectedAlignment = comboBox.SelectedValue.ToString();
            
            if (string.IsNullOrWhiteSpace(Settings.Default.userSelectedAlignment))
                return;

            Alignment selectedAlignment = Alignment;
            if (!AlignmentUtility.SetCurrentAlignmentFromName(Settings.Default.userSelectedAlignment, ref selectedAlignment))
                return;
            selAlignment = selectedAlignment;
            this.Alignment = selectedAlignment;
            OnAlignmentSelected(this.selAlignment);
        }

        /// <summary>
        /// Reloads the C3D alignment names into the combo.
        /// </summary>
        private void ImageRefresh_MouseDown(object sender, MouseButtonEventArgs e)
        {
            AlignmentUtility.SetAlignmentNames(AlignmentComboC3d);
        }

        /// <summary>
        /// Prompts for an alignment and adopts the returned curve. OnAlignmentSelected then
        /// replaces curveEntity1 with the alignment's BaseCurve whenever an alignment came back.
        /// </summary>
        private void ImageAlignment_MouseDown(object sender, MouseButtonEventArgs e)
        {
            Curve curveEntity = null;
            string wblockid = string.Empty;
            Alignment selectedAlignment = null;
            AlignmentUtility.PromptUserForAlignment(ref curveEntity, ref selectedAlignment, ref wblockid);
            if (curveEntity == null)
                return;

            curveEntity1 = curveEntity;
            selAlignment = selectedAlignment;
            Settings.Default.userElementId = wblockid;
            FormatPointFieldContent(selAlignment, curveEntity1);
            BeginPointC3D.Tag = curveEntity1.StartPoint;
            EndPointC3D.Tag = curveEntity1.EndPoint;
            OnAlignmentSelected(selectedAlignment);
        }

        /// <summary>
        /// Each custom cell name box refreshes its preview when it loses focus.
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
    }
}
