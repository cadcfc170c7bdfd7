/*
 * A WPF control for choosing the current alignment by name from a combo box, by picking it in the
 * view, or after refreshing the list of names. The last chosen name is stored in the user settings
 * and restored when the control is built. A successful name lookup through Common.AlignmentUtility
 * updates the Alignment property. A failed lookup leaves the previous alignment in place. If
 * Windows is in dark mode, a dark theme dictionary is merged in when the control loads.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using Bentley.RalmeNo.GeometryModel.SDK;



namespace PavementMarkingTool
{
    public partial class AlignmentControls : UserControl
    {
        /// <summary>
        /// Binds two-way by default. The selection handler copies its value into the saved user
        /// setting.
        /// </summary>
        public static readonly DependencyProperty AlignmentNameProperty = DependencyProperty.Register(
            "AlignmentName", typeof(string), typeof(AlignmentControls), new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));

        public static readonly DependencyProperty AlignmentNamesProperty = DependencyProperty.Register(
            "AlignmentNames", typeof(ObservableCollection<string>), typeof(AlignmentControls), new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));

        /// <summary>
        /// A plain property with no change notification. The selection handler replaces it only
        /// when a name lookup succeeds.
        /// </summary>
        public Alignment Alignment { get; set; }

        public string AlignmentName
        {
            get { return ((string)(this.GetValue(AlignmentControls.AlignmentNameProperty))); }
            set { this.SetValue(AlignmentControls.AlignmentNameProperty, value); }
        }

        public ObservableCollection<string> AlignmentNames
        {
            get { return ((ObservableCollection<string>)(this.GetValue(AlignmentControls.AlignmentNamesProperty))); }
            set { this.SetValue(AlignmentControls.AlignmentNamesProperty, value); }
        }

        public AlignmentControls()
        {
            InitializeComponent();
            // Runs after InitializeComponent because the combo box exists only from then on.
            Common.AlignmentUtility.SetAlignmentComboboxSelection(AlignmentCombo, PavementMarkingTool.Properties.Settings.Default.userAlignmentName);
        }

        private void AlignmentControls_Loaded(object sender, RoutedEventArgs e)
        {
            try
            {
                // Any failure while loading the theme is logged and swallowed, and the control
                // keeps its default look.
                if (Common.ThemeUtility.IsWindowsInDarkMode())
                {
                    ResourceDictionary dict = new ResourceDictionary();
                    dict.Source = new Uri("pack://application:,,,/PavementMarkingTool.ORD;component/Forms/ThemeDarkMS.xaml", UriKind.Absolute);
                    this.Resources.MergedDictionaries.Add(dict);
                }



            }
            catch (Exception ex)
            {
                Common.LogUtility.LogEx(ex);
            }
        }

        /// <summary>
        /// Called back by the pick-in-view tool; a null pick is ignored.
        /// </summary>
        private void OnAlignmentSelected(Alignment alignment)
        {
            if (alignment == null)
            {
                return;
            }

            // The combo items are turned into strings so the picked name can be matched. No match
            // gives -1, which clears the selection.
            List<string> SortedList = new List<string>();
            foreach (var item in AlignmentCombo.Items)
            {
                SortedList.Add(item.ToString());
            }

            AlignmentCombo.SelectedIndex = SortedList.FindIndex(x => x.Equals(alignment.Name));
        }

        private void AlignmentCombo_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // Selection events can fire during InitializeComponent, before the control is ready,
            // so they are ignored until then.
            if (!IsInitialized)
                return;
            if (AlignmentCombo.SelectedValue == null) return;

            // The name is saved before the empty check below, so an empty selection still updates
            // the stored setting.
            PavementMarkingTool.Properties.Settings.Default.userAlignmentName = AlignmentName;

            if (string.IsNullOrEmpty(AlignmentCombo.SelectedValue.ToString()))
            {
                return;
            }

            // The current alignment goes in by ref and is stored back only on success.
            Alignment alignment = Alignment;

            bool success = Common.AlignmentUtility.SetCurrentAlignmentFromName(AlignmentCombo.SelectedValue.ToString(), ref alignment);

            if (success)
            {
                Alignment = alignment;
            }
        }

        private void AlignmentImage_MouseDown(object sender, MouseButtonEventArgs e)
        {
            // Starts a new pick-in-view tool that reports the chosen alignment to
            // OnAlignmentSelected.
            Common.SelectAlignment.InstallNewInstance(new Common.AlignmentSelected(this.OnAlignmentSelected));
        }

        private void ImageRefreshAlignment_MouseDown(object sender, MouseButtonEventArgs e)
        {
            // Reloads the names, then reselects the current alignment, because repopulating the
            // combo can lose the selection.
            Common.AlignmentUtility.SetAlignmentNames(AlignmentCombo);

            if (Alignment != null)
            {
                Common.AlignmentUtility.SetAlignmentComboboxSelection(AlignmentCombo, Alignment.Name);
            }
        }

    }
}
