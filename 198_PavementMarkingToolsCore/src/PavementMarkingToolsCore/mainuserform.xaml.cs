/*
 * Main panel that switches the working area between the striping, separation and diverge
 * sub-panels, which FormLoader holds as shared instances. Each mode button sets Program.guimode,
 * clears that mode's stored element ids and points in user settings, shows its own icon as active
 * with the other two off, and places its sub-panel in GridContent. Static history methods keep a
 * most-recently-used list of pavement markings for each marking type inside Program.settings. The
 * constructor subscribes to AutoCAD's system-variable changes so that a COLORTHEME change
 * re-themes the panels. Save and Open hand form state to SerializeForms.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Common;
using Common.DbSerialization;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Imaging;

namespace PavementMarkingToolsCore
{
    public partial class mainuserform : UserControl
    {
        /// <summary>
        /// Selects which history list in Program.settings AddPavementMarkingHistory updates.
        /// </summary>
        public enum HistoryType
        {
            stripe00 = 0,
            stripe01 = 1,
            stripe02 = 2,
            stripe03 = 3,
            stripe04 = 4,
            stripe05 = 5,
            seperator = 6,
            endCapPaint = 7,
            chevron = 8,
        }

        public enum ElementType
        {
            linecomplex = 0,
            linestring = 1,
            line = 2,
            arc = 3,
        }

        /// <summary>
        /// Serializer for the form's controls, used by Save and Open; it is separate from
        /// Program.settings.
        /// </summary>
        private SerializeForms settings = null;
        private PMTSerialize pmtSerializer = new PMTSerialize();

        public mainuserform()
        {
            InitializeComponent();
            try
            {
                settings = new SerializeForms();
                // Removing the handler before adding it keeps the static handler registered once,
                // even when several instances are built.
                Autodesk.AutoCAD.ApplicationServices.Core.Application.SystemVariableChanged -= SysVarChanged;
                Autodesk.AutoCAD.ApplicationServices.Core.Application.SystemVariableChanged += SysVarChanged;
                PayItemDBUtility.InitializeAECMergeDatabase();

                // All three icons start in their on state; the first mode click turns the other
                // two off.
                ImageStriping.Source = GetImageSourceFromResource("Striping.png");
                ImageSeparation.Source = GetImageSourceFromResource("Separation.png");
                ImageDiverge.Source = GetImageSourceFromResource("Diverge.png");
            }
            catch (System.Exception ex) { LogUtility.LogEx(ex); }
        }
        /// <summary>
        /// Resolves a file in the assembly's Images folder by pack URI; the constructor and the
        /// mode buttons call this inside try blocks that log failures.
        /// </summary>
        private ImageSource GetImageSourceFromResource(string psResourceName)
        {
            Uri uri = new Uri("pack://application:,,,/PavementMarkingToolsCore;component/Images/" +
                               psResourceName, UriKind.RelativeOrAbsolute);
            return BitmapFrame.Create(uri);
        }

        #region ButtonClicked
        /// <summary>
        /// Stripe for each elem2ent in list
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void ButtonStiping_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                Program.guimode = Program.GuiMode.stripes;

                // Empties the stored striping element id and points in memory only, since
                // Settings.Save is not called here.
                PavementMarkingToolsCore.Properties.Settings.Default.userStripeElementId = "";
                PavementMarkingToolsCore.Properties.Settings.Default.userStripeStartPoint = "";
                PavementMarkingToolsCore.Properties.Settings.Default.userStripeEndPoint = "";

                ImageStriping.Source = GetImageSourceFromResource("Striping.png");
                ImageSeparation.Source = GetImageSourceFromResource("Separation_off.png");
                ImageDiverge.Source = GetImageSourceFromResource("Diverge_off.png");

                LoadStripe();
            }
            catch (System.Exception ex) { LogUtility.LogEx(ex); }
        }

        /// <summary>
        /// Seperation pertains to Lane Reductions. First element is the select console and seond is the striped, user defined region
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void ButtonSeparation_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                Program.guimode = Program.GuiMode.separation;

                PavementMarkingToolsCore.Properties.Settings.Default.userSeparationElement1Id = "";
                PavementMarkingToolsCore.Properties.Settings.Default.userSeparationStartPoint = "";
                PavementMarkingToolsCore.Properties.Settings.Default.userSeparationEndPoint = "";
                PavementMarkingToolsCore.Properties.Settings.Default.userSeparationElement2Id = "";

                ImageStriping.Source = GetImageSourceFromResource("Striping_off.png");
                ImageSeparation.Source = GetImageSourceFromResource("Separation.png");
                ImageDiverge.Source = GetImageSourceFromResource("Diverge_off.png");

                LoadSeparation();
            }
            catch (System.Exception ex) { LogUtility.LogEx(ex); }
        }

        /// <summary>
        /// Diverge is used to create all chevron elements required.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void ButtonDiverge_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                Program.guimode = Program.GuiMode.diverge;

                PavementMarkingToolsCore.Properties.Settings.Default.userDivergeElement1Id = "";
                PavementMarkingToolsCore.Properties.Settings.Default.userDivergeStartPoint = "";
                PavementMarkingToolsCore.Properties.Settings.Default.userDivergeEndPoint = "";
                PavementMarkingToolsCore.Properties.Settings.Default.userDivergeElement2Id = "";

                ImageStriping.Source = GetImageSourceFromResource("Striping_off.png");
                ImageSeparation.Source = GetImageSourceFromResource("Separation_off.png");
                ImageDiverge.Source = GetImageSourceFromResource("Diverge.png");

                LoadChevron();
            }
            catch (System.Exception ex) { LogUtility.LogEx(ex); }
        }
        #endregion

        #region Window Loader Functions
        /// <summary>
        /// Clearing first leaves exactly one sub-panel in the grid; if the FormLoader control is
        /// null, Add throws and the caller's catch logs it.
        /// </summary>
        public void LoadStripe()
        {
            GridContent.Children.Clear();
            GridContent.Children.Add(FormLoader.stripingUC);
        }

        public void LoadSeparation()
        {
            GridContent.Children.Clear();
            GridContent.Children.Add(FormLoader.separationUC);
        }

        public void LoadChevron()
        {
            GridContent.Children.Clear();
            GridContent.Children.Add(FormLoader.divergeUC);
        }
        #endregion

        #region History
        /// <summary>
        /// Creates Program.settings on first use, then routes the marking to the list for its type;
        /// a value outside the enum matches no case and is ignored.
        /// </summary>
        public static void AddPavementMarkingHistory(HistoryType historytype, PavementMarking pm)
        {
            if (Program.settings == null)
                Program.InitSettings();
            switch (historytype)
            {
                case HistoryType.stripe00:
                    UpdateHistory(Program.settings.StripePayItemHistory00, pm);
                    break;

                case HistoryType.stripe01:
                    UpdateHistory(Program.settings.StripePayItemHistory01, pm);
                    break;

                case HistoryType.stripe02:
                    UpdateHistory(Program.settings.StripePayItemHistory02, pm);
                    break;

                case HistoryType.stripe03:
                    UpdateHistory(Program.settings.StripePayItemHistory03, pm);
                    break;

                case HistoryType.stripe04:
                    UpdateHistory(Program.settings.StripePayItemHistory04, pm);
                    break;

                case HistoryType.stripe05:
                    UpdateHistory(Program.settings.StripePayItemHistory05, pm);
                    break;

                case HistoryType.seperator:
                    UpdateHistory(Program.settings.SeperatorPayItemHistory, pm);
                    break;

                case HistoryType.chevron:
                    UpdateHistory(Program.settings.ChevronPayItemHistory, pm);
                    break;

                case HistoryType.endCapPaint:
                    UpdateHistory(Program.settings.EndCapPayItemHistory, pm);
                    break;
            }
        }
        /// <summary>
        /// Keeps the list ordered most recent first. For example, [A, B, C] plus a new marking
        /// whose display equals C's becomes [C, A, B]; a match at index 0 is replaced in place. A
        /// new display is pushed to the front, and an empty list simply gets the item added.
        /// </summary>
        private static void UpdateHistory(List<PavementMarking> history, PavementMarking pm)
        {
            if (history.Count > 0)
            {
                foreach (PavementMarking item in history)
                {
                    // Matching uses exact, case-sensitive string equality of the display text.
                    if (item.PayitemDisplay.Equals(pm.PayitemDisplay))
                    {
                        int i = history.IndexOf(item);
                        if (i > 0)
                        {
                            history.RemoveAt(i);
                            if (i > 0) i--;
                            history.Insert(0, pm);
                        }
                        else
                        {
                            history.RemoveAt(i);
                            history.Insert(i, pm);
                        }
                        // Returning right after changing the list avoids continuing a foreach over
                        // a modified List, which would throw.
                        return;
                    }
                }
                // if not in the history, check to see if we have 10 items and need to pop one.
                if (history.Count == 10)
                {
                    // Only a count of exactly 10 drops the last entry, so [1..10] plus X gives [X,
                    // 1..9]; a list that already holds more than 10 keeps growing.
                    history.RemoveAt(history.Count - 1);
                    history.Insert(0, pm);
                }
                else history.Insert(0, pm);
            }
            else history.Add(pm);
        }
        #endregion

        /// <summary>
        /// Reacts only when COLORTHEME has actually changed; other system variables are ignored.
        /// </summary>
        private static void SysVarChanged(object sender, Autodesk.AutoCAD.ApplicationServices.SystemVariableChangedEventArgs e)
        {
            try
            {
                if (e.Name == "COLORTHEME" && e.Changed)
                    FormLoader.SetThemes();
            }
            catch (System.Exception ex) { LogUtility.LogEx(ex); }
        }


        private void ButtonSave_Click(object sender, RoutedEventArgs e)
        {
            settings.saveUIControls();
        }

        private void ButtonOpen_Click(object sender, RoutedEventArgs e)
        {
            // A null reader means the dialog was cancelled, and nothing is loaded.
            System.IO.StreamReader reader = GetStreamReader();
            if (reader != null)
            {
                settings.loadUIControls(reader);
            }
        }


        /// <summary>
        /// Returns the chosen path, or an empty string when the dialog is cancelled.
        /// </summary>
        private string OpenXmlFile()
        {
            System.Windows.Forms.OpenFileDialog openFileDialog = new System.Windows.Forms.OpenFileDialog();
            openFileDialog.Filter = "Xml file (*.xml)|*.xml|All files (*.*)|*.*";
            if (openFileDialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
            {
                return openFileDialog.FileName;
            }
            return string.Empty;
        }

        private StreamReader GetStreamReader()
        {
            string fileLocation = OpenXmlFile();
            if (string.IsNullOrEmpty(fileLocation))
            {
                return null;
            }
            else
            {
                // The chosen path is recorded in user settings in memory only; Save is not called
                // here.
                PavementMarkingToolsCore.Properties.Settings.Default.userDocumentLocation = fileLocation;
                // Return a reader from the path provided.
                return new System.IO.StreamReader(fileLocation);
            }
        }
    }
}
