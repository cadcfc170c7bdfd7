/*
 * Hosts the tool's main WPF panel: a row of tile buttons, each of which switches the content grid
 * to one of the tool user controls owned by MainForm and lights that tile's image while dimming
 * the rest. Construction merges a theme dictionary chosen from MicroStation's dark-theme
 * preference before the XAML loads, prepares the pay item database and creates the pay item item
 * types. Static helpers keep per-category pay item histories in Program.settings, most recent
 * first. The Save and Open buttons hand UI state to a SerializeForms instance, and
 * MessageGenerator forwards user messages to whichever IMessageGenerator it was built with.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows;
using System.Windows.Media.Imaging;
using System.Xml.Serialization;
using PavementMarkingTool.Forms;
using PavementMarkingTool.Properties;

namespace PavementMarkingTool
{
    /// <summary>
    /// Forwards each message or exception unchanged to the IMessageGenerator given at construction,
    /// so callers can swap how messages reach the user without changing the call sites.
    /// </summary>
    public class MessageGenerator
    {
        private IMessageGenerator action;

        public MessageGenerator(IMessageGenerator concreteAction)
        {
            action = concreteAction;
        }

        public void SendMessageToUser(string message)
        {
            action.SendMessage(message);
        }

        public void SendExceptionToUser(Exception ex)
        {
            action.SendExceptionMessage(ex);
        }
    }

    public partial class mainuserform:System.Windows.Controls.UserControl
    {
        /// <summary>
        /// Assigned in the constructor. The Load methods take the tool user controls from it, and
        /// ButtonOpen_Click passes it to loadUIControls so loaded values reach those controls.
        /// </summary>
        private MainForm mainform { get; set; }
        private PavementMarkingToolTheme theme = new PavementMarkingToolTheme();
        /// <summary>
        /// Writes and reads the saved UI control values for ButtonSave_Click and ButtonOpen_Click.
        /// </summary>
        private SerializeForms settings = new SerializeForms();

        public enum ElementType
        {
            linecomplex,
            linestring,
            line,
            arc
        }

        /// <summary>
        /// Each value selects one history list in Program.settings through
        /// AddPavementMarkingHistory.
        /// </summary>
        public enum HistoryType
        {
            stripe00,
            stripe01,
            stripe02,
            stripe03,
            stripe04,
            stripe05,
            seperator,
            endCapPaint,
            extrastriping00, extrastriping01, extrastriping02, extrastriping03, extrastriping04, extrastriping05,chevron
        }
        /// <summary>
        /// setFormTheme runs before InitializeComponent so the theme dictionary is already merged
        /// when the XAML content is built.
        /// </summary>
        public mainuserform(MainForm mainform)
        {
            setFormTheme();

            InitializeComponent();
            // Any failure in the steps below is logged, and the control stays open with whatever
            // was set before the failure.
            try
            {
                this.mainform = mainform;
                Common.PayItemDBUtility.InitializeAECMergeDatabase();
                // Every tile starts with its off image until one of the buttons is pressed.
                ImageStriping.Source = GetImageSourceFromResource("Striping_off.png");
                ImageSeparation.Source = GetImageSourceFromResource("Separation_off.png");
                ImageDiverge.Source = GetImageSourceFromResource("Diverge_off.png");
                ImageECP.Source = GetImageSourceFromResource("ECP_off.png");
                SaveIcon.Source = GetImageSourceFromResource("gui_save_icon.png");
                OpenIcon.Source = GetImageSourceFromResource("folder_open.png");
                // Creates the pay item item types, then runs the alignment property updater on
                // Program.ActiveDgnFile and the length expression updater, each time this control
                // is constructed.
                PayItemItemTypes createitemtypes = new PayItemItemTypes();
                createitemtypes.Create();
                createitemtypes.AlignmentPropertyUpdater(Program.ActiveDgnFile);
                createitemtypes.LengthExpressionUpdater();
            }
            catch (Exception ex)
            {
                Program.LogEx(ex);
            }

        }
        public void setFormTheme()
        {

            // Clearing first keeps repeated calls from stacking one theme dictionary on top of
            // another.
            try
            {
                this.Resources.MergedDictionaries.Clear(); // reset the resource dictionary
                string resource;

                // Reads MicroStation's useDarkTheme preference flag as an integer: 0 picks the
                // light theme and any other value picks the dark one.
                if ( (int)Program.microstation.GetCExpressionValue("userPrefsP->flags.useDarkTheme") == 0)
                {
                    resource = @"pack://application:,,,/PavementMarkingTool.ORD;component/Forms/ThemeLightMS.xaml";

                }
                else
                {
                    resource = @"pack://application:,,,/PavementMarkingTool.ORD;component/Forms/ThemeDarkMS.xaml";
                }


                //Add a new resource dictionary based on theme selection.
                ResourceDictionary resourceDictionary = new ResourceDictionary
                {
                    Source = new Uri(resource, UriKind.Absolute)
                };

                // Tell the Window to start using the new resource dictionary to format its objects
                this.Resources.MergedDictionaries.Add(resourceDictionary);
            }
            catch (Exception ex)
            {
                Program.LogEx(ex);
            }
        }
        /// <summary>
        /// When Windows itself is in dark mode, the dark dictionary is appended after the one
        /// setFormTheme added. For keys both dictionaries define, WPF uses the later merged
        /// dictionary, so the dark styles win even when MicroStation uses its light theme.
        /// </summary>
        private void Form_Loaded(object sender, System.Windows.RoutedEventArgs e)
        {
            try
            {
                if (Common.ThemeUtility.IsWindowsInDarkMode()) //set theme based on windows theme (roaming profile)
                {
                    this.Resources.MergedDictionaries.Add(new System.Windows.ResourceDictionary() { Source = new Uri("pack://application:,,,/PavementMarkingTool.ORD;component/Forms/ThemeDarkMS.xaml", UriKind.Absolute) });
                }
            }
            catch (Exception ex)
            {
                Common.LogUtility.LogEx(ex);
            }
        }

        /// <summary>
        /// Chooses the pay item database in order: the saved user path, then Asset
        /// Manager\AECMERGE.XML under the PELTELIN organization folder, then a file the user
        /// browses to. A stale saved path is cleared and saved before the fallbacks run. Cancelling
        /// the browse or picking a missing file returns without loading anything and leaves the
        /// setting empty.
        /// </summary>
        private void InitializeAECMergeDatabase()
        {
            string filepath = Settings.Default.userAECMergeDatabaseLocation;
            if (File.Exists(filepath)) {
                SetActiveAECMergeDb(filepath);
            }
            else {
                Settings.Default.userAECMergeDatabaseLocation = string.Empty;
                Settings.Default.Save();

                filepath = Path.Combine(Common.OrganizationUtility.PELTELINOrganization(), @"PELTELIN\Asset Manager\AECMERGE.XML");
                if (File.Exists(filepath)) {
                    Settings.Default.userAECMergeDatabaseLocation = filepath;
                    Settings.Default.Save();
                    SetActiveAECMergeDb(filepath);
                }
                else {
                    if (!File.Exists(filepath)) {
                        filepath = Common.PayItemDBUtility.BrowseForDbPath("PayItem Database");
                        if (!File.Exists(filepath)) {
                            return;
                        }
                    }
                    SetActiveAECMergeDb(filepath);

                    //set the user setting for database
                    Settings.Default.userAECMergeDatabaseLocation = filepath;
                    Settings.Default.Save();
                }
            }
        }

        /// <summary>
        /// Deserializes the XML file into an AECMergeDatabase and replaces Program.aecdb with it. A
        /// missing file or malformed XML throws to the caller.
        /// </summary>
        private void SetActiveAECMergeDb(string fullPath)
        {
            using (TextReader reader = new StreamReader(fullPath))
            {
                var serializer = new XmlSerializer(typeof(Common.AECObjects.AECMergeDatabase));
                Program.aecdb = (Common.AECObjects.AECMergeDatabase)serializer.Deserialize(reader);
            }
        }

        /// <summary>
        /// Builds a pack URI to an image compiled into the PavementMarkingTool.ORD assembly under
        /// Properties/images, so names such as "Striping_off.png" must match a resource there.
        /// </summary>
        private System.Windows.Media.ImageSource GetImageSourceFromResource(string psResourceName)
        {
            return BitmapFrame.Create(new Uri(@"pack://application:,,,/PavementMarkingTool.ORD;component/Properties/images/" + psResourceName, System.UriKind.RelativeOrAbsolute));
        }

        /// <summary>
        /// Sets the Striping tile to on.
        /// </summary>
        public void LoadStripe()
        {
            // Remove all previous presentations
            GridContent.Children.Clear();

            // Clearing first leaves only one tool panel in the grid. The same MainForm-owned
            // instance is re-added on each switch, so values entered in it remain.
            GridContent.Children.Add(mainform.stripingUC);
        }

        /// <summary>
        /// Sets the Separation tile to on.
        /// </summary>
        public void LoadSeparation()
        {
            // Remove all previous presentations
            GridContent.Children.Clear();

            // Performs the same swap as LoadStripe with the separation panel.
            GridContent.Children.Add(mainform.separationUC);
        }

        /// <summary>
        /// Sets the Diverge tile to on.
        /// </summary>
        public void LoadChevron()
        {
            // Remove all previous diverge presentations
            GridContent.Children.Clear();

            // Shows MainForm's diverge panel; the diverge tile button reaches it through this
            // method.
            GridContent.Children.Add(mainform.divergeUC);
        }

        /// <summary>
        /// Sets the ECP tile to on.
        /// </summary>
        public void LoadECP()
        {
            // Remove all previous presentations
            GridContent.Children.Clear();
            // Performs the same swap with the ECP panel.
            GridContent.Children.Add(mainform.ecpUC);
        }

        /// <summary>
        /// Turns of all the pay item images.
        /// </summary>
        private void ImagesOff()
        {
            // Every tile is dimmed before the clicked one is lit, so only the clicked tile shows
            // its on image.
            ImageStriping.Source = GetImageSourceFromResource("Striping_off.png");
            ImageSeparation.Source = GetImageSourceFromResource("Separation_off.png");
            ImageDiverge.Source = GetImageSourceFromResource("Diverge_off.png");
            ImageECP.Source = GetImageSourceFromResource("ECP_off.png");
        }

        # region button events

        /// <summary>
        /// Sets the tile to Striping
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void ButtonStiping_Click(object sender, System.Windows.RoutedEventArgs e)
        {
            try
            {
                // Program.guimode tells the rest of the tool which panel is active. The stored
                // stripe element id and points below are changed in memory only, because nothing
                // here calls Settings.Default.Save.
                Program.guimode = Program.GuiMode.stripes;

                // reset the used lines array every time the form is opened
                Settings.Default.userStripeElementId = "";
                Settings.Default.userStripeStartPoint = "";
                Settings.Default.userStripeEndPoint = "";

                ImagesOff();
                ImageStriping.Source = GetImageSourceFromResource("Striping.png");

                LoadStripe();
            }
            catch (Exception ex)
            {
                Program.LogEx(ex);
            }
        }

        /// <summary>
        /// Sets the tile for the separation tool
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void ButtonSeparation_Click(object sender, System.Windows.RoutedEventArgs e)
        {
            try
            {
                // Follows the same pattern as the striping tile, clearing both stored separation
                // element ids and the start and end points.
                Program.guimode = Program.GuiMode.separation;

                // reset the used lines array every time the form is opened
                Settings.Default.userSeparationElement1Id = "";
                Settings.Default.userSeparationStartPoint = "";
                Settings.Default.userSeparationEndPoint = "";
                Settings.Default.userSeparationElement2Id = "";

                ImagesOff();
                ImageSeparation.Source = GetImageSourceFromResource("Separation.png");

                LoadSeparation();
            }
            catch (Exception ex)
            {
                Program.LogEx(ex);
            }
        }

        /// <summary>
        /// Sets the tile to the diverge tool.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void ButtonDiverge_Click(object sender, System.Windows.RoutedEventArgs e)
        {
            try
            {
                // Follows the same pattern for the diverge tool, whose panel is shown through
                // LoadChevron.
                Program.guimode = Program.GuiMode.diverge;

                // reset the used lines array every time the form is opened
                Settings.Default.userDivergeElement1Id = "";
                Settings.Default.userDivergeStartPoint = "";
                Settings.Default.userDivergeEndPoint = "";
                Settings.Default.userDivergeElement2Id = "";

                ImagesOff();
                ImageDiverge.Source = GetImageSourceFromResource("Diverge.png");

                LoadChevron();
            }
            catch (Exception ex)
            {
                Program.LogEx(ex);
            }
        }

        /// <summary>
        /// Sets the ECP tile
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void ButtonECP_Click(object sender, System.Windows.RoutedEventArgs e)
        {
            try
            {
                // The ECP tile has no stored element selection, so only the mode, the images and
                // the panel change.
                Program.guimode = Program.GuiMode.ecp;

                ImagesOff();
                ImageECP.Source = GetImageSourceFromResource("ECP.png");

                LoadECP();
            }
            catch (Exception ex)
            {
                Program.LogEx(ex);
            }
        }
        # endregion

        /// <summary>
        /// Creates Program.settings on first use, then routes the marking to the history list for
        /// its type; every HistoryType value has a case.
        /// </summary>
        public static void AddPavementMarkingHistory(HistoryType historytype, PavementMarking pm)
        {
            if (Program.settings == null)
            {
                Program.InitSettings();
            }

            switch (historytype)
            {
                case HistoryType.stripe00:
                    UpdateHistory(Program.settings.StripePayItemHistory00, pm);
                    break;
                case HistoryType.extrastriping00:
                    UpdateHistory(Program.settings.StripingExtraPayItemHistory00, pm);
                    break;
                case HistoryType.stripe01:
                    UpdateHistory(Program.settings.StripePayItemHistory01, pm);
                    break;
                case HistoryType.extrastriping01:
                    UpdateHistory(Program.settings.StripingExtraPayItemHistory01, pm);
                    break;
                case HistoryType.stripe02:
                    UpdateHistory(Program.settings.StripePayItemHistory02, pm);
                    break;
                case HistoryType.extrastriping02:
                    UpdateHistory(Program.settings.StripingExtraPayItemHistory02, pm);
                    break;
                case HistoryType.stripe03:
                    UpdateHistory(Program.settings.StripePayItemHistory03, pm);
                    break;
                case HistoryType.extrastriping03:
                    UpdateHistory(Program.settings.StripingExtraPayItemHistory03, pm);
                    break;
                case HistoryType.stripe04:
                    UpdateHistory(Program.settings.StripePayItemHistory04, pm);
                    break;
                case HistoryType.extrastriping04:
                    UpdateHistory(Program.settings.StripingExtraPayItemHistory04, pm);
                    break;
                case HistoryType.stripe05:
                    UpdateHistory(Program.settings.StripePayItemHistory05, pm);
                    break;
                case HistoryType.extrastriping05:
                    UpdateHistory(Program.settings.StripingExtraPayItemHistory05, pm);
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
        /// Keeps a most-recent-first list keyed on PayitemDisplay. A marking already in the list
        /// moves to the front and replaces the stored entry: with [A, B, C] and pm matching B, the
        /// result is [pm, A, C], and a match at index 0 is replaced in place. A new marking goes to
        /// the front, and a list holding exactly 10 entries first drops its last one.
        /// </summary>
        static void UpdateHistory(List<PavementMarking> history, PavementMarking pm)
        {
            if (history.Count > 0)
            {
                foreach (var item in history)
                {
                    if (item.PayitemDisplay.Equals(pm.PayitemDisplay))
                    {
                        int index = history.IndexOf(item);
                        if (index > 0)
                        {
                            history.RemoveAt(index);
                            if (index > 0)
                                index--;
                            history.Insert(0, pm);
                        }
                        else
                        {
                            history.RemoveAt(index);
                            history.Insert(index, pm);
                        }
                        // Returning right after the edit stops the foreach before its enumerator
                        // moves on over the changed list, which would otherwise throw
                        // InvalidOperationException.
                        return;
                    }
                }
                if (history.Count == 10)
                {
                    history.RemoveAt(history.Count - 1);
                    history.Insert(0, pm);
                }
                else
                    history.Insert(0, pm);
            }
            else
                history.Add(pm);
        }

        /// <summary>
        /// Saves the settings of the UI controls.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void ButtonSave_Click(object sender, System.Windows.RoutedEventArgs e)
        {
            // Stores the current UI control values through SerializeForms.
            settings.saveUIControls();
        }

        /// <summary>
        /// Stops quietly when the user cancels the file dialog; otherwise the chosen XML file is
        /// read into MainForm's controls.
        /// </summary>
        private void ButtonOpen_Click(object sender, System.Windows.RoutedEventArgs e)
        {
            StreamReader streamReader = GetStreamReader();
            if (streamReader == null) return;

            settings.loadUIControls(streamReader, mainform);
        }

        /// <summary>
        /// Creates a file dialog, filters to xml, and shows dialog
        /// </summary>
        /// <returns>string containing the full path and file name</returns>
        private string OpenXmlFile()
        {
            // Returns String.Empty for any dialog result other than OK, which GetStreamReader
            // treats as a cancel.
            System.Windows.Forms.OpenFileDialog openFileDialog = new System.Windows.Forms.OpenFileDialog();
            openFileDialog.Filter = @"Xml file (*.xml)|*.xml|All files (*.*)|*.*";

            return openFileDialog.ShowDialog() != System.Windows.Forms.DialogResult.OK ? String.Empty : openFileDialog.FileName;
        }

        /// <summary>
        /// Checks to make sure the file name is not empty
        /// </summary>
        private StreamReader GetStreamReader()
        {
            // The chosen path is stored in Settings.Default.userDocumentLocation before the file
            // is opened, and that setting is not saved here.
            string fileName = OpenXmlFile();
            if (string.IsNullOrEmpty(fileName)) return null;

            Settings.Default.userDocumentLocation = fileName;

            return new StreamReader(fileName);
        }
    }
}
