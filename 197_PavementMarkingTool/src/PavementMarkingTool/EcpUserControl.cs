/*
 * Provides a WPF control for choosing an end-cap pay item and placing end caps on arcs in the
 * active MicroStation model. On construction it merges the light or dark theme dictionary and
 * binds itself as its own DataContext. It fills the alignment name list and seeds the end-cap
 * combo box with a blank entry followed by the saved end-cap history. When elements are already
 * selected, DrawEndCap walks the selection set; otherwise EndCapPlacement is installed as an
 * interactive tool that reads this control's fields and calls back into it. Both paths read each
 * arc's basis transform and major/minor geometry and pass them to DrawNewArc.
 */
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using Bentley.RalmeNo.GeometryModel.SDK;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.GeometryNET;
using Bentley.MstnPlatformNET;
using Application = System.Windows.Application;
using Bentley.MstnPlatformNET.InteropServices;
using CheckBox = System.Windows.Controls.CheckBox;
using Color = System.Windows.Media.Color;
using Element = Bentley.DgnPlatformNET.Elements.Element;
using MessageBox = System.Windows.Forms.MessageBox;
using ComboBox = System.Windows.Controls.ComboBox;
using UserControl = System.Windows.Controls.UserControl;
using static PavementMarkingTool.mainuserform;
using System.Windows.Markup;
using System.Windows;
using System.Windows.Controls;

namespace PavementMarkingTool
{
    public partial class EcpUC : UserControl, INotifyPropertyChanged
    {
        #region variables
        /// <summary>
        /// Backing field for AlignmentNames; the constructor replaces it with a new collection
        /// before adding names.
        /// </summary>
        ObservableCollection<string> alignmentnames;
        ObservableCollection<PavementMarking> ecpextrapayitems;

        private PavementMarkingToolTheme theme = new PavementMarkingToolTheme();
        #endregion variables
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// CallerMemberName fills in the caller's name, so a setter can call this with no argument;
        /// the UserOffsetDistance setter raises "UserOffsetDistance".
        /// </summary>
        private void NotifyPropertyChanged([CallerMemberName] string propertyName = "")
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        /// <summary>
        /// Stored in Properties.Settings.Default rather than a field, so every instance of the
        /// control reads and writes the same value.
        /// </summary>
        public string UserOffsetDistance
        {
            get => Properties.Settings.Default.userOffsetDistance;
            set
            {
                Properties.Settings.Default.userOffsetDistance = value;
                NotifyPropertyChanged();
            }
        }
        /// <summary>
        /// Also lives in settings; DrawEndCap and EndCapPlacement copy it into userAlignmentName
        /// before drawing.
        /// </summary>
        public string ECPAlignmentName
        {
            get => Properties.Settings.Default.userECPAlignmentName;
            set
            {
                Properties.Settings.Default.userECPAlignmentName = value;
                NotifyPropertyChanged();
            }
        }
        public ObservableCollection<string> AlignmentNames
        {
            get { return this.alignmentnames; }
            set
            {
                this.alignmentnames = value;
                this.NotifyPropertyChanged();
            }
        }
        /// <summary>
        /// Setting a new collection raises change notification so bindings pick up the replacement
        /// instance.
        /// </summary>
        public ObservableCollection<PavementMarking> ECPExtraPayItems
        {
            get => ecpextrapayitems;
            set
            {
                this.ecpextrapayitems = value;
                NotifyPropertyChanged("ECPExtraPayItems");
                this.NotifyPropertyChanged();
            }
        }

        public Alignment Alignment { get; set; }
        /// <summary>
        /// The theme is merged before InitializeComponent runs, and DataContext is set to this so
        /// XAML bindings resolve against the properties above.
        /// </summary>
        public EcpUC()
        {
            this.setFormTheme();
            this.InitializeComponent();

            this.DataContext = this;
            // ECPAlignment is a named child created by InitializeComponent, so theming it waits
            // until the control has loaded.
            this.Loaded += (s, e) =>
            {
                this.setAlignmentTheme(ECPAlignment);
            };
            // Initializes alignment names
            AlignmentNames = new ObservableCollection<string>();
            // Each name is added to the new collection one at a time, so the bound list sees every
            // addition.
            foreach(string alignmentName in Common.AlignmentUtility.GetAlignmentNames(true))
            {
                AlignmentNames.Add(alignmentName);
            }

            // Initializes EndCap combo box
            this.ECPExtraPayItems = new ObservableCollection<PavementMarking>();
            // A blank pay item is always placed at index 0 and selected first, so the control
            // starts with no end-cap item chosen.
            PavementMarking nullPayItem = new PavementMarking();
            nullPayItem.PayitemDisplay = "";
            this.EndCapPaintComboBox.Items.Add(nullPayItem);
            foreach (PavementMarking payItem in Program.settings.EndCapPayItemHistory)
            { 
                this.EndCapPaintComboBox.Items.Add(payItem);
            }
            // Always true here, because the blank item was just added.
            if (this.EndCapPaintComboBox.Items.Count > 0)
            {
                this.EndCapPaintComboBox.SelectedIndex = 0;
            }

        }
        /// <summary>
        /// Clearing MergedDictionaries first keeps repeated calls from stacking theme dictionaries.
        /// </summary>
        public void setFormTheme()
        {
            try
            {
                this.Resources.MergedDictionaries.Clear();

                // A preference value of 0 selects the light dictionary; any other value selects
                // the dark one.
                string theme = (int)Program.microstation.GetCExpressionValue("userPrefsP->flags.useDarkTheme") == 0 ? "pack://application:,,,/PavementMarkingTool.ORD;component/Forms/ThemeLightMS.xaml"
                                                                                                                    : "pack://application:,,,/PavementMarkingTool.ORD;component/Forms/ThemeDarkMS.xaml";
                var uri = new Uri(theme, UriKind.Absolute);
                var resource = new ResourceDictionary() { Source = uri };

                this.Resources.MergedDictionaries.Add(resource);
            }
            catch (Exception ex)
            {
                // Errors are logged and not rethrown, so the control still builds with its default
                // styles.
                Program.LogEx(ex);
            }
        }
        /// <summary>
        /// Applies the same light/dark choice to the alignment sub-control, then sets its refresh
        /// and alignment icons.
        /// </summary>
        public void setAlignmentTheme(AlignmentControls alignment)
        {
            try
            {
                alignment.Resources.MergedDictionaries.Clear();

                string theme = (int)Program.microstation.GetCExpressionValue("userPrefsP->flags.useDarkTheme") == 0 ? "pack://application:,,,/PavementMarkingTool.ORD;component/Forms/ThemeLightMS.xaml"
                                                                                                    : "pack://application:,,,/PavementMarkingTool.ORD;component/Forms/ThemeDarkMS.xaml";
                var uri = new Uri(theme, UriKind.Absolute);
                var resource = new ResourceDictionary() { Source = uri };

                alignment.Resources.MergedDictionaries.Add(resource);

                alignment.ImageRefreshAlignment.Source = GetImageSourceFromResource("Refresh.png");
                alignment.AlignmentImage.Source = GetImageSourceFromResource("Alignment.png");
            }
            catch (Exception ex)
            {
                Program.LogEx(ex);
            }
        }
        /// <summary>
        /// Builds a pack URI into the assembly's Properties/images folder; "Refresh.png" becomes
        /// the images path ending in /Refresh.png.
        /// </summary>
        private ImageSource GetImageSourceFromResource(string psResourceName)
        {
            var uriString = "pack://application:,,,/PavementMarkingTool.ORD;component/Properties/images/" + psResourceName;
            return BitmapFrame.Create(new Uri(uriString, UriKind.RelativeOrAbsolute));
        }
        /// <summary>
        /// Rebuilds the list from the current settings history with the blank entry again at index
        /// 0.
        /// </summary>
        private void UpdateEndCapPaintDropdown(PavementMarking selectedPM)
        {
            this.EndCapPaintComboBox.Items.Clear();
            PavementMarking nullPayItem = new PavementMarking();
            nullPayItem.PayitemDisplay = "";
            this.EndCapPaintComboBox.Items.Add(nullPayItem);
            
            foreach (PavementMarking payItem in Program.settings.EndCapPayItemHistory)
            {
                this.EndCapPaintComboBox.Items.Add(payItem);
            }
            // Index 1 is the first history entry; with an empty history only the blank entry
            // remains, and the selection is not set here.
            if (this.EndCapPaintComboBox.Items.Count > 1)
            {
                this.EndCapPaintComboBox.SelectedIndex = 1;
            }
        }
        /// <summary>
        /// Opens the pay item database as a modal dialog owned by the main window; nothing changes
        /// unless the dialog returns true.
        /// </summary>
        private void EndCapPaintBtn_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                PayItemDatabaseWindow window = new PayItemDatabaseWindow();
                window.Owner = Application.Current.MainWindow;
                window.WindowStartupLocation = WindowStartupLocation.CenterOwner;
                window.ShowDialog();

                if (window.DialogResult == true)
                {
                    // The new item is added to history and saved, then settings are reloaded, and
                    // only then is the dropdown rebuilt from the reloaded history.
                    var capPM = new PavementMarking(window.SelectedPayItem2);

                    // add newly selected pay item to the end cap history
                    mainuserform.AddPavementMarkingHistory(HistoryType.endCapPaint, capPM);
                    // save new setting
                    Program.settings.SaveSettings();

                    // reload settings so changes take effect
                    Program.settings.LoadSettings();
                    UpdateEndCapPaintDropdown(capPM);
                }
            }
            catch (Exception ex)
            {
                Program.LogEx(ex);
            }
        }
        /// <summary>
        /// Planar distance that ignores Z; (0,0,5) to (3,4,0) gives 5.
        /// </summary>
        public static double calculateDistance(DPoint3d p1, DPoint3d p2)
        {
            double dx = p2.X - p1.X;
            double dy = p2.Y - p1.Y;
            return Math.Sqrt(dx * dx + dy * dy);
        }
        /// <summary>
        /// Multiplies the input by the active model's UORs per master unit; 2.5 with 1000 UORs per
        /// master unit gives 2500.
        /// </summary>
        public static double ConvertFeetToMicroStationUnits(double feet)
        {
            // Get the current design file unit resolution settings
            double uorsPerMasterUnit = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveModelReference.UORsPerMasterUnit;
            // Convert feet to the current design file unit
            double valueInCurrentUnit = feet * uorsPerMasterUnit;
            return valueInCurrentUnit;
        }
        /// <summary>
        /// Returns the arc's first curve primitive and also writes it to the out parameter; throws
        /// InvalidOperationException when the curve vector is null or empty, or when the primitive
        /// is null.
        /// </summary>
        public CurvePrimitive CurveValue(ArcElement arcElement, out CurvePrimitive curvePrimitive)
        {
            Bentley.GeometryNET.CurveVector curveVector = arcElement.GetCurveVector();
            if (curveVector == null || curveVector.Count == 0)
            {
                curvePrimitive = null;
                throw new System.InvalidOperationException("Unable to get the curve vector element.");
            }
            curvePrimitive = curveVector.GetPrimitive(0);
            if (curvePrimitive == null)
            {
                throw new System.InvalidOperationException("Unable to get the curve primitive element.");
            }
            return curvePrimitive;
        }
        /// <summary>
        /// Enables the draw button whenever the combo box Text is not null.
        /// </summary>
        private void EndCapPaintComboBox_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // Check if the endCapPaintComboBox has a selection made
            if (EndCapPaintComboBox.Text == null)
            {
                // If no selection is made, disable the Draw End Cap button
                DrawEndCapPaintBtn.IsEnabled = false;
            }
            else
            {
                // If a selection is made, enable the Draw End Cap button
                DrawEndCapPaintBtn.IsEnabled = true;
            }
        }
        /// <summary>
        /// Rotates the element about pivotPoint rather than about the model origin.
        /// </summary>
        public void ApplyRotationToComplexElement(ComplexShapeElement complexEle, DMatrix3d rotationMatrix, DPoint3d pivotPoint)
        {
            // Checked outside the try block, so a null argument is thrown without being logged.
            if (complexEle == null)
                throw new ArgumentNullException(nameof(complexEle));

            try
            {
                // Create translation transformations
                DTransform3d translateToOrigin = DTransform3d.FromTranslation(-pivotPoint); // Move to origin
                DTransform3d rotation = new DTransform3d(rotationMatrix); // Rotation matrix
                DTransform3d translateBack = DTransform3d.FromTranslation(pivotPoint); // Move back to original position

                // Combine transformations: Translate to origin -> Rotate -> Translate back
                DTransform3d transform =  translateBack * rotation * translateToOrigin;

                // Create TransformInfo and apply
                TransformInfo transformInfo = new TransformInfo(transform);
                complexEle.ApplyTransform(transformInfo);
            }
            catch (Exception ex)
            {
                // Failures are logged and then rethrown wrapped, so callers still see the error.
                Program.LogEx(ex);
                throw new InvalidOperationException("Failed to apply rotation to the complex element.", ex);
            }
        }
        #region draw methods
        /// <summary>
        /// With a selection present, caps are drawn at once; otherwise the interactive tool takes
        /// over and works from data clicks.
        /// </summary>
        private void DrawEndCapPaintBtn_Click(object sender, RoutedEventArgs e)
        {
            // Check if there are any selected elements
            if (SelectionSetManager.NumSelected() > 0)
            {
                DrawEndCap();
            }
            else
            {
                // If nothing is selected, start the placement tool
                EndCapPlacement.InstallNewInstance(this);
            }
        }
        /// <summary>
        /// Places end cap on arc.
        /// </summary>
        private void DrawEndCap()
        {
            var model = Session.Instance.GetActiveDgnModelRef();
            var numSelected = SelectionSetManager.NumSelected();
            // Copies the ECP alignment name into the shared alignment setting before any drawing.
            Properties.Settings.Default.userAlignmentName = ECPAlignmentName;
            // The pay item check comes before the selection check, so an empty item stops drawing
            // even when arcs are selected.
            if (String.IsNullOrEmpty(EndCapPaintComboBox.Text))
            {
                Active.InfoMessage("Please make an item type selection.");
                return;
            }
            if (numSelected == 0)
            {
                Active.InfoMessage("Selection has not been made.");
            }
            else
            {
                // GetElement fills e and model for each selection index in turn.
                for (uint i = 0; i < numSelected; i++)
                {
                    Element e = null;
                    SelectionSetManager.GetElement(i, ref e, ref model);
                    // The first non-arc element ends the loop with a message; arcs earlier in the
                    // selection have already been drawn.
                    if (e.ElementType == MSElementType.Arc)
                    {
                        ArcElement arcEl = e as ArcElement;
                        if (arcEl == null)
                        {
                            throw new InvalidOperationException("Arc Element is null.");
                        }

                        (DMatrix3d rotation, DPoint3d origin) = EcpUC.GetArcRotationAndOrigin(arcEl);
                        double length;
                        double radius;
                        double arcMinorRadius;
                        Angle arcStartAngle;
                        Angle arcSweepAngle;
                        // CurveValue throws if the arc has no usable primitive, so curveP is
                        // non-null when TryGetArc runs.
                        CurveValue(arcEl, out var curveP); curveP.TryGetArc(out var arc);
                        DPoint3d start = arc.PointAtFraction(0);
                        DPoint3d mid = arc.PointAtFraction(0.5);
                        DPoint3d end = arc.PointAtFraction(1);
                        length = arc.ArcLength();
                        // Only the major radius is passed on as the radius.
                        arc.GetMajorMinorData(out var center, out var rotationMatrix, out var majorRadius, out var minorRadius, out var startAngle, out var sweepAngle);
                        radius = majorRadius;
                        arcMinorRadius = minorRadius;
                        arcStartAngle = startAngle;
                        arcSweepAngle = sweepAngle;

                        DrawNewArc(center, radius, arcStartAngle, arcSweepAngle, rotation, origin);
                    }
                    else
                    {
                        Active.InfoMessage("Please select an arc.");
                        return;
                    }
                }
            }
        }
        /// <summary>
        /// Splits the arc's basis transform into its 3x3 matrix and its translation; throws
        /// ArgumentNullException for null input and InvalidOperationException when the transform
        /// cannot be read.
        /// </summary>
        public static (DMatrix3d rotation, DPoint3d origin) GetArcRotationAndOrigin(ArcElement arcEl)
        {
            if (arcEl == null) throw new ArgumentNullException(nameof(arcEl));

            if (!arcEl.GetBasisTransform(out var transform))
            {
                throw new InvalidOperationException("Failed to retrieve the basis transform of the arc element.");
            }

            DMatrix3d rotation = transform.Matrix;
            DPoint3d origin = transform.Translation;

            return (rotation, origin);
        }
        #endregion draw methods
    }
    /// <summary>
    /// A FrameworkElement subclass, so it has its own Resources collection to merge the theme into.
    /// </summary>
    internal class PavementMarkingToolTheme : FrameworkElement
    {
        /// <summary>
        /// Picks the light or dark dictionary the same way as EcpUC.setFormTheme, but merges it
        /// into this element's own Resources.
        /// </summary>
        public void setFormTheme(System.Windows.Forms.UserControl control)
        {
            try
            {
                Resources.MergedDictionaries.Clear();

                string theme = (int)Program.microstation.GetCExpressionValue("userPrefsP->flags.useDarkTheme") == 0 ? "pack://application:,,,/PavementMarkingTool.ORD;component/Forms/ThemeLightMS.xaml"
                                                                                                                    : "pack://application:,,,/PavementMarkingTool.ORD;component/Forms/ThemeDarkMS.xaml";
                var uri = new Uri(theme, UriKind.Absolute);
                var resource = new ResourceDictionary() { Source = uri };

                Resources.MergedDictionaries.Add(resource);
            }
            catch (Exception ex)
            {
                Program.LogEx(ex);
            }
        }
        /// <summary>
        /// Same light/dark choice and icon setup as EcpUC.setAlignmentTheme, with errors logged and
        /// not rethrown.
        /// </summary>
        public void setAlignmentTheme(AlignmentControls alignment)
        {
            try
            {
                alignment.Resources.MergedDictionaries.Clear();

                string theme = (int)Program.microstation.GetCExpressionValue("userPrefsP->flags.useDarkTheme") == 0 ? "pack://application:,,,/PavementMarkingTool.ORD;component/Forms/ThemeLightMS.xaml"
                                                                                                    : "pack://application:,,,/PavementMarkingTool.ORD;component/Forms/ThemeDarkMS.xaml";
                var uri = new Uri(theme, UriKind.Absolute);
                var resource = new ResourceDictionary() { Source = uri };

                alignment.Resources.MergedDictionaries.Add(resource);

                alignment.ImageRefreshAlignment.Source = GetImageSourceFromResource("Refresh.png");
                alignment.AlignmentImage.Source = GetImageSourceFromResource("Alignment.png");
            }
            catch (Exception ex)
            {
                Program.LogEx(ex);
            }
        }
        /// <summary>
        /// Loads an image from the assembly's Properties/images folder by file name.
        /// </summary>
        private ImageSource GetImageSourceFromResource(string psResourceName)
        {
            var uriString = "pack://application:,,,/PavementMarkingTool.ORD;component/Properties/images/" + psResourceName;
            return BitmapFrame.Create(new Uri(uriString, UriKind.RelativeOrAbsolute));
        }
    }
}
