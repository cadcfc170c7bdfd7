/*
 * Saves and restores the settings of the separation, striping and diverge panels as an XML
 * document. On save, values are copied from the FormLoader controls and Settings.Default into one
 * reused PMTSerialize instance, which is then written to a file the user picks in a save dialog.
 * On load, the pay item database is read first and its pavement-marking pay items are flattened
 * into payItems. Each restored combo text can then be matched back to a pay item by the Id before
 * its first dash and added to that panel's history. Loaded values then go back into the controls
 * and Settings.Default, field by field the reverse of the save.
 */
using Common;
using PavementMarkingToolsCore;
using PavementMarkingToolsCore.Properties;
using System.ComponentModel;
using System.Xml.Serialization;

namespace PavementMarkingToolsCore
{
    public class SerializeForms
    {
        /// <summary>
        /// A single instance, filled by saveUIControls on every save; its fields keep the last
        /// values between saves, and WriteToXmlSettings stamps its Date.
        /// </summary>
        private PMTSerialize pmtSerializer;
        /// <summary>
        /// Flat list of pay items gathered by InitPayItems and searched by FindPayItemByName.
        /// Nothing clears it, so each load appends the database's items again, and lookups still
        /// return the first match.
        /// </summary>
        List<PayItem> payItems { get; set; }

        string FilterString = string.Empty;
        /// <summary>
        /// Stays null until InitPID deserializes the database; InitPayItems reads its Categories,
        /// so it must run only after InitPID has returned true.
        /// </summary>
        private PayitemDatabase pid = null;



        System.Windows.Forms.Form frm = new System.Windows.Forms.Form();
        private string documentLocation = "";

        public SerializeForms()
        {
            pmtSerializer = new PMTSerialize();
            payItems = new List<PayItem>();
        }

        /// <summary>
        /// Walks the tree depth first, adding the items of a subcategory's descendants before its
        /// own. For A containing B containing C, the order is C's items, then B's, and InitPayItems
        /// adds A's last. Because lookups take the first match, an Id repeated along one branch
        /// resolves to the deeper copy.
        /// </summary>
        private void getCategories(List<Category> cats)
        {
            foreach (var cat in cats)
            {
                getCategories(cat.Categories);//deal with the nested subcategories
                getPayItems(cat);
            }
        }
        /// <summary>
        /// A category without a PayItems list contributes nothing instead of failing; otherwise its
        /// items are appended in list order.
        /// </summary>
        private void getPayItems(Category cat)
        {
            if (cat.PayItems == null)
                return;

            foreach (var pi in cat.PayItems)
            {
                payItems.Add(pi);
            }
        }
        private void InitPayItems()
        {
            foreach (var cat in pid.Categories)
            {

                // Only top-level categories whose title contains this phrase, matched
                // case-sensitively, are flattened; pay items under every other category stay out
                // of payItems.
                if (cat.Title.Contains("Pavement Markings"))
                    {
                    getCategories(cat.Categories);

                    //getCategories will not getPayItems for categories with no subcategories,
                    //so we need to perform "getPayItems" here also.
                    //If subcategories exist, "getPayItems" will be performed additional times in this function,
                    getPayItems(cat);
                    }

                }
        }
        private bool InitPID()
        {

            // The path comes from PayItemDBUtility, and the database is read again on every call.
            string payitemdblocation = PayItemDBUtility.GetDatabaseLocation("payitemdb.xml");

            // A missing file yields false with pid left unchanged, and loadUIControls then stops
            // before touching any control.
            if (!File.Exists(payitemdblocation))
            {
                return false;
            }

            using (TextReader reader = new StreamReader(payitemdblocation))
            {
                // XmlSerializer reports malformed XML by throwing, so a bad file escapes this
                // method rather than returning false.
                var fileReader = new System.Xml.Serialization.XmlSerializer(typeof(PayitemDatabase));
                pid = (PayitemDatabase)fileReader.Deserialize(reader);
            }

            return true;

        }

        /// <summary>
        /// Despite the name, matching is on attributes.Id, ignoring case. The first match in
        /// payItems wins, and null comes back when nothing matches, including for an empty list.
        /// </summary>
        public PayItem FindPayItemByName(string payitemtofind)
        {
            if (payItems == null)
            {
                Active.InfoMessage("The payItems list is not initialized.");
                return null;
            }
            return payItems.FirstOrDefault(item => item.attributes.Id.Equals(payitemtofind, StringComparison.OrdinalIgnoreCase));
        }

        private void UpdatePayitemComboHistory(string payitemtofind, 
                                               mainuserform.HistoryType historyType, 
                                               System.Windows.Controls.ComboBox comboBoxStripe, 
                                               List<PavementMarking> stripePayItemHistory)
        {
            // An unmatched Id ends the update here, so the combo keeps the text the caller already
            // set but gains no history entry.
            PayItem foundPayItem = FindPayItemByName(payitemtofind);
            if(foundPayItem == null)
            {
                return;
            }

            var pavementMarking = new PavementMarking(foundPayItem);

            // The history entry is added first, then the settings are saved and reloaded, and only
            // afterwards is the combo repopulated from stripePayItemHistory.
            mainuserform.AddPavementMarkingHistory(historyType, pavementMarking);

            Program.settings.SaveSettings();
            Program.settings.LoadSettings();

            // The striping control's refresh method serves all three panels; the target combo and
            // its history list are passed in.
            FormLoader.stripingUC.UpdateStripingComboBox(comboBoxStripe, stripePayItemHistory);
        }



        /// <summary>
        /// Extracts the pay item Id from a display string. For example, "AB12-Solid" gives "AB12",
        /// "-x" gives an empty string, "AB12" is returned whole, and null gives an empty string.
        /// </summary>
        public string GetStringUpToFirstDash(string input)
        {
            if (string.IsNullOrEmpty(input))
            {
                return string.Empty;
            }

            int index = input.IndexOf('-');
            if (index == -1)
            {
                return input; // No dash found, return the entire string
            }

            return input.Substring(0, index);
        }

        public void loadUIControls(StreamReader reader)
        {
            // The database must load before the saved file is read, because without it no pay item
            // could be matched; on failure the whole restore is skipped.
            if (InitPID() == false)
            {
                Active.InfoMessage("loadUIControls: Unable to get PID");
                return;
            }

            // Must run before any UpdatePayitemComboHistory call, since those calls search
            // payItems.
            InitPayItems();

            var fileReader = new XmlSerializer(typeof(PMTSerialize));
            // The caller owns reader; it is read here but not closed.
            PMTSerialize data = (PMTSerialize)fileReader.Deserialize(reader);


            // Each combo gets its saved text before its history update, so the text stays even
            // when no pay item matches.
            FormLoader.separationUC.ComboBoxSeperatorStripe.Text = data.SeparationPayitemDisplay;

            //Update history list
            this.UpdatePayitemComboHistory(GetStringUpToFirstDash(data.SeparationPayitemDisplay), 
                                           mainuserform.HistoryType.seperator, 
                                           FormLoader.separationUC.ComboBoxSeperatorStripe, 
                                           Program.settings.SeperatorPayItemHistory);

            //loadUIControls seperator
            Settings.Default.userSeparationElement1Id = data.userSeparationElement1Id;
            Settings.Default.userSeparationStartPoint = data.userSeparationStartPoint;
            Settings.Default.userSeparationEndPoint = data.userSeparationEndPoint;
            Settings.Default.userSeparationElement2Id = data.userSeparationElement2Id;

            // Distances and angles are restored as raw text box strings, with no parsing or
            // validation here.
            FormLoader.separationUC.TextBoxDistanceBetweenStripes.Text = data.SeparationDistance;
            FormLoader.separationUC.TextBoxStripeAngle.Text = data.SeparationAngle;

            
            Settings.Default.userSeparationType = data.SeparationAngleType;
            Settings.Default.userSeparationMode = data.SeparationPlacementMethod;

            //loadUIControls striping section

            FormLoader.stripingUC.ComboBoxStripe00.Text = data.StripingPayItemDisplay00;
            this.UpdatePayitemComboHistory(GetStringUpToFirstDash(data.StripingPayItemDisplay00), 
                                           mainuserform.HistoryType.stripe00, 
                                           FormLoader.stripingUC.ComboBoxStripe00, 
                                           Program.settings.StripePayItemHistory00);


            FormLoader.stripingUC.ComboBoxStripe01.Text = data.StripingPayItemDisplay01;
            this.UpdatePayitemComboHistory(GetStringUpToFirstDash(data.StripingPayItemDisplay01), 
                                           mainuserform.HistoryType.stripe01, 
                                           FormLoader.stripingUC.ComboBoxStripe01, 
                                           Program.settings.StripePayItemHistory01);


            FormLoader.stripingUC.ComboBoxStripe02.Text = data.StripingPayItemDisplay02;
            this.UpdatePayitemComboHistory(GetStringUpToFirstDash(data.StripingPayItemDisplay02), 
                                           mainuserform.HistoryType.stripe02, 
                                           FormLoader.stripingUC.ComboBoxStripe02, 
                                           Program.settings.StripePayItemHistory02);


            FormLoader.stripingUC.ComboBoxStripe03.Text = data.StripingPayItemDisplay03;
            this.UpdatePayitemComboHistory(GetStringUpToFirstDash(data.StripingPayItemDisplay03), 
                                           mainuserform.HistoryType.stripe03, 
                                           FormLoader.stripingUC.ComboBoxStripe03, 
                                           Program.settings.StripePayItemHistory03);



            FormLoader.stripingUC.ComboBoxStripe04.Text = data.StripingPayItemDisplay04;
            this.UpdatePayitemComboHistory(GetStringUpToFirstDash(data.StripingPayItemDisplay04),
                                           mainuserform.HistoryType.stripe04,
                                           FormLoader.stripingUC.ComboBoxStripe04,
                                           Program.settings.StripePayItemHistory04);


            FormLoader.stripingUC.ComboBoxStripe05.Text = data.StripingPayItemDisplay05;
            this.UpdatePayitemComboHistory(GetStringUpToFirstDash(data.StripingPayItemDisplay05), 
                                           mainuserform.HistoryType.stripe05, 
                                           FormLoader.stripingUC.ComboBoxStripe05, 
                                           Program.settings.StripePayItemHistory05);



            // Any method text that contains freeform in any case, for example "FREEFORM line", is
            // stored as exactly "Freeform", and the combo text is left as it was. Any other value
            // goes unchanged into both the combo and the setting.
            if (data.userStripingMethod.IndexOf("freeform", StringComparison.OrdinalIgnoreCase) >= 0)
            {
                Settings.Default.userStripingMethod = "Freeform";
            }
            else
            {
                FormLoader.stripingUC.ComboStripingMethod.Text = data.userStripingMethod;
                Settings.Default.userStripingMethod = data.userStripingMethod;
            }

            Settings.Default.userStripeElementId = data.userStripeElementId;
            Settings.Default.userStripeStartPoint = data.userStripeStartPoint;
            Settings.Default.userStripeEndPoint = data.userStripeEndPoint;

            FormLoader.stripingUC.tbStripeSpacing00.Text = data.StripingSpacing00;
            FormLoader.stripingUC.tbStripeSpacing01.Text = data.StripingSpacing01;
            FormLoader.stripingUC.tbStripeSpacing02.Text = data.StripingSpacing02;
            FormLoader.stripingUC.tbStripeSpacing03.Text = data.StripingSpacing03;
            FormLoader.stripingUC.tbStripeSpacing04.Text = data.StripingSpacing04;
            FormLoader.stripingUC.tbStripeSpacing05.Text = data.StripingSpacing05;

            // Only stripes 01 to 05 have a checkbox setting; stripe 00 has none here or in
            // saveUIControls.
            Settings.Default.userStripe01 = data.StripeCheckBox01;
            Settings.Default.userStripe02 = data.StripeCheckBox02;
            Settings.Default.userStripe03 = data.StripeCheckBox03;
            Settings.Default.userStripe04 = data.StripeCheckBox04;
            Settings.Default.userStripe05 = data.StripeCheckBox05;


            Settings.Default.userMakeAllDistancesEqual = data.MakeAllDistancesEqualCheckBox;

            //loadUIControls Diverge stuff

            FormLoader.divergeUC.ComboBoxChevronStripe.Text = data.DivergePayitemDisplay;
            this.UpdatePayitemComboHistory(GetStringUpToFirstDash(data.DivergePayitemDisplay), 
                                           mainuserform.HistoryType.chevron, 
                                           FormLoader.divergeUC.ComboBoxChevronStripe, 
                                           Program.settings.ChevronPayItemHistory);


            Settings.Default.userDivergeType = data.userDivergeType;
            Settings.Default.userDivergeMode = data.userDivergeMode;
            Settings.Default.userDivergeElement1Id = data.userDivergeElement1Id;
            Settings.Default.userDivergeEndPoint = data.userDivergeEndPoint;
            Settings.Default.userDivergeStartPoint = data.userDivergeStartPoint;
            Settings.Default.userDivergeElement2Id = data.userDivergeElement2Id;

            // These overwrite the start and end points set just above, so the Label…DWG values
            // decide the result. saveUIControls writes both pairs from the same trimmed settings,
            // so a file it produced holds equal values.
            Settings.Default.userDivergeStartPoint = data.LabelStartPointValueDWG;
            Settings.Default.userDivergeEndPoint = data.LabelEndPointValueDWG;

            FormLoader.divergeUC.TextBoxDistanceBetweenStripes.Text = data.DivergeDistance;

        }

        /// <summary>
        /// Copies every panel value into pmtSerializer, then hands it to WriteToXmlSettings;
        /// nothing is written if the user cancels the dialog.
        /// </summary>
        public void saveUIControls()
        {
            pmtSerializer.SeparationPayitemDisplay = FormLoader.separationUC.ComboBoxSeperatorStripe.Text;

            pmtSerializer.SeparationDistance = FormLoader.separationUC.TextBoxDistanceBetweenStripes.Text;
            pmtSerializer.SeparationAngle = FormLoader.separationUC.TextBoxStripeAngle.Text;
            pmtSerializer.SeparationAngleType = Settings.Default.userSeparationType;
            pmtSerializer.SeparationPlacementMethod = Settings.Default.userSeparationMode;
            pmtSerializer.userSeparationElement1Id = Settings.Default.userSeparationElement1Id;
            pmtSerializer.userSeparationStartPoint = Settings.Default.userSeparationStartPoint;
            pmtSerializer.userSeparationEndPoint = Settings.Default.userSeparationEndPoint;
            pmtSerializer.userSeparationElement2Id = Settings.Default.userSeparationElement2Id;

            //Striping section
            pmtSerializer.StripingPayItemDisplay00 = FormLoader.stripingUC.ComboBoxStripe00.Text;
            pmtSerializer.StripingPayItemDisplay01 = FormLoader.stripingUC.ComboBoxStripe01.Text;
            pmtSerializer.StripingPayItemDisplay02 = FormLoader.stripingUC.ComboBoxStripe02.Text;
            pmtSerializer.StripingPayItemDisplay03 = FormLoader.stripingUC.ComboBoxStripe03.Text;
            pmtSerializer.StripingPayItemDisplay04 = FormLoader.stripingUC.ComboBoxStripe04.Text;
            pmtSerializer.StripingPayItemDisplay05 = FormLoader.stripingUC.ComboBoxStripe05.Text;

            // Section order differs from loadUIControls, but each value maps to the same property
            // it is read back from.
            pmtSerializer.MakeAllDistancesEqualCheckBox = Settings.Default.userMakeAllDistancesEqual;

            pmtSerializer.StripingSpacing00 = FormLoader.stripingUC.tbStripeSpacing00.Text;
            pmtSerializer.StripingSpacing01 = FormLoader.stripingUC.tbStripeSpacing01.Text;
            pmtSerializer.StripingSpacing02 = FormLoader.stripingUC.tbStripeSpacing02.Text;
            pmtSerializer.StripingSpacing03 = FormLoader.stripingUC.tbStripeSpacing03.Text;
            pmtSerializer.StripingSpacing04 = FormLoader.stripingUC.tbStripeSpacing04.Text;
            pmtSerializer.StripingSpacing05 = FormLoader.stripingUC.tbStripeSpacing05.Text;

            pmtSerializer.StripeCheckBox01 = Settings.Default.userStripe01;
            pmtSerializer.StripeCheckBox02 = Settings.Default.userStripe02;
            pmtSerializer.StripeCheckBox03 = Settings.Default.userStripe03;
            pmtSerializer.StripeCheckBox04 = Settings.Default.userStripe04;
            pmtSerializer.StripeCheckBox05 = Settings.Default.userStripe05;

            pmtSerializer.userStripingMethod = FormLoader.stripingUC.ComboStripingMethod.Text;

            pmtSerializer.userStripeElementId = Settings.Default.userStripeElementId;
            pmtSerializer.userStripeStartPoint = Settings.Default.userStripeStartPoint;
            pmtSerializer.userStripeEndPoint = Settings.Default.userStripeEndPoint;

            pmtSerializer.DivergePayitemDisplay = FormLoader.divergeUC.ComboBoxChevronStripe.Text;

            pmtSerializer.DivergeDistance = FormLoader.divergeUC.TextBoxDistanceBetweenStripes.Text;

            pmtSerializer.userDivergeType = Settings.Default.userDivergeType;
            pmtSerializer.userDivergeMode = Settings.Default.userDivergeMode;
            pmtSerializer.userDivergeElement1Id = Settings.Default.userDivergeElement1Id;
            // The diverge points are trimmed here, and the same trimmed settings are written again
            // as the Label…DWG pair that loadUIControls applies last.
            pmtSerializer.userDivergeEndPoint = Settings.Default.userDivergeEndPoint.Trim();
            pmtSerializer.userDivergeStartPoint = Settings.Default.userDivergeStartPoint.Trim();
            pmtSerializer.userDivergeElement2Id = Settings.Default.userDivergeElement2Id;

            pmtSerializer.LabelStartPointValueDWG = Settings.Default.userDivergeStartPoint.Trim();
            pmtSerializer.LabelEndPointValueDWG = Settings.Default.userDivergeEndPoint.Trim();

            // Write to file winforms

            WriteToXmlSettings(pmtSerializer);


        }

        /// <summary>
        /// The type parameter is named PMTSerialize and hides the class of that name. typeof below
        /// is therefore whatever type the argument infers to; from saveUIControls it is the
        /// PMTSerialize class.
        /// </summary>
        public void WriteToXmlSettings<PMTSerialize>(PMTSerialize obj)
        {

            string projectFile = "";
            System.Windows.Forms.SaveFileDialog myDialog = new System.Windows.Forms.SaveFileDialog();
            myDialog.Filter = "Xml file (*.xml)|*.xml|All files (*.*)|*.*";
            // Cancelling or closing the dialog skips the write entirely.
            System.Windows.Forms.DialogResult result = myDialog.ShowDialog();
            if (result == System.Windows.Forms.DialogResult.OK)
            {

                projectFile = myDialog.FileName;

                var fileWriter = new XmlSerializer(typeof(PMTSerialize));

                // A StreamWriter opened with only a path replaces any existing file rather than
                // appending.
                TextWriter writer = new StreamWriter(projectFile);
                // Date is set on the pmtSerializer field, not on obj, and reaches the output only
                // because saveUIControls passes that same instance. DateTime.Today formats with
                // the current culture and a midnight time.
                pmtSerializer.Date = DateTime.Today.ToString();
                fileWriter.Serialize(writer, obj);
                writer.Close();

            }




        }
    }
}
