/*
 * Saves and restores the pavement marking tool's form settings as XML. saveUIControls copies text
 * from combo boxes, text boxes and labels on the separation, striping, diverge and end-cap panels
 * of Program.mainform into one PMTSerialize object held in a field. It also copies the stripe
 * flags kept in Settings.Default, then hands the object to WriteToXmlSettings, which asks for a
 * path through a save dialog. An existing path is overwritten with XmlSerializer output of that
 * object, while a new path gets a hand-built, indented element layout, so the two cases produce
 * files of different shapes. loadUIControls runs the other way: it deserializes a PMTSerialize
 * from a reader and pushes its values back into the same controls, storing the stripe flags in
 * Settings.Default and then using those flags to check boxes and open expanders.
 */
using System;
using System.IO;
using System.Xml;
using System.Xml.Serialization;
using System.Windows;
using System.Windows.Controls;
using Microsoft.Win32;
using System.Collections.ObjectModel;
using PavementMarkingTool.Properties;
using System.CodeDom;
using Bentley.MicroStation.InteropServices;
using System.Diagnostics.Eventing.Reader;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.XML;
using Common;
using System.Security.Policy;

namespace PavementMarkingTool
{ // objects of class PMTSerialize are used in the deserialze, serialize, loadUiControls and SaveUiControls methods
    public partial class SerializeForms //make a serialze and deserialze pmtSeriailize <so user can a file in xml>
    {
        /// <summary>
        /// Created once by the constructor and refilled by every saveUIControls call, so a value
        /// not assigned in a later save keeps what an earlier save put there. WriteToXmlSettings
        /// reads this field directly when it builds a new file, in addition to the object passed to
        /// it.
        /// </summary>
        PMTSerialize pmtSerializer; //object used in creating the xml
        /// <summary>
        /// Stays empty: WriteToXmlSettings declares a local variable of the same name that hides
        /// this field, so the chosen path is never stored here.
        /// </summary>
        string documentLocation = ""; //to find specific location of the xml file saved of settings
        public SerializeForms()
        {
            // Because the object exists from construction on, saveUIControls can assign into it
            // without a null check; saveUIControls fills this same object on each call rather than
            // creating a new one.
            pmtSerializer = new PMTSerialize();
        }
        /// <summary>
        /// Reads one PMTSerialize from reader and applies it to the form. Text values and pay-item
        /// lists are written through Program.mainform, while check boxes and expanders are set on
        /// the main argument, so if the two differ those settings land on different forms. The
        /// reader is neither closed nor rewound here. There is no exception handling: a file that
        /// does not match the PMTSerialize mapping makes Deserialize throw
        /// InvalidOperationException to the caller, before any control has been changed.
        /// </summary>
        public void loadUIControls(StreamReader reader, MainForm main) //built in Reader
        {
            // The file must follow the XmlSerializer mapping of the PMTSerialize class, including
            // its root element name; a file with another root element is rejected by Deserialize
            // with InvalidOperationException.
            XmlSerializer serializer = new XmlSerializer(typeof(PMTSerialize)); //object to serialize
            // The cast matches the type the serializer was built for, so it holds for any
            // successful read; temp serves only as a source of values and is not kept after this
            // method.
            PMTSerialize temp = (PMTSerialize)serializer.Deserialize(reader); //creates an object type PMTSerialize with name temp

            // Separation panel: combo-box text, point labels and text boxes are restored as the
            // raw strings from the file, with no parsing or range check, so text that is not a
            // number reaches the distance and angle boxes unchanged.
            Program.mainform.separationUC.ComboBoxSeperatorStripe.Text = temp.SeparationPayitemDisplay;
            Program.mainform.separationUC.LabelStartPointValue.Text = temp.userSeparationStartPoint;
            Program.mainform.separationUC.LabelEndPointValue.Text = temp.userSeparationEndPoint;
            Program.mainform.separationUC.TextBoxDistanceBetweenStripes.Text = temp.SeparationDistance;
            Program.mainform.separationUC.TextBoxStripeAngle.Text = temp.SeparationAngle;
            Program.mainform.separationUC.ComboBoxStripeType.Text = temp.SeparationAngleType;
            Program.mainform.separationUC.ComboBoxPlacementMode.Text = temp.SeparationPlacementMethod;
            // The ObservableCollection constructor copies the loaded elements into a new
            // collection that replaces the control's list. A null list in the loaded object makes
            // this constructor throw ArgumentNullException, which leaves the controls above
            // already changed and those below untouched.
            Program.mainform.separationUC.additionalPayItems.ExtraPayItems = new ObservableCollection<PavementMarking>(temp.extraSeparationPayItems);

            // Striping slots 00 to 05: each pay-item combo box takes the display text saved under
            // the same number. A hand-built file leaves out any of these six that were null at
            // save time, so after loading such a file the matching property holds whatever
            // PMTSerialize starts with.
            Program.mainform.stripingUC.ComboBoxStripe00.Text = temp.StripingPayItemDisplay00;
            Program.mainform.stripingUC.ComboBoxStripe01.Text = temp.StripingPayItemDisplay01;
            Program.mainform.stripingUC.ComboBoxStripe02.Text = temp.StripingPayItemDisplay02;
            Program.mainform.stripingUC.ComboBoxStripe03.Text = temp.StripingPayItemDisplay03;
            Program.mainform.stripingUC.ComboBoxStripe04.Text = temp.StripingPayItemDisplay04;
            Program.mainform.stripingUC.ComboBoxStripe05.Text = temp.StripingPayItemDisplay05;

            // Striping method, element id and start and end points are restored into labels and a
            // combo box as text; the element id is shown as saved, with no lookup of the element.
            Program.mainform.stripingUC.ComboStripingMethod.Text = temp.userStripingMethod;
            Program.mainform.stripingUC.LabelElementValue.Text = temp.userStripeElementId;
            Program.mainform.stripingUC.LabelStartPointValue.Text = temp.userStripeStartPoint;
            Program.mainform.stripingUC.LabelEndPointValue.Text = temp.userStripeEndPoint;
            // Spacings go back one text box per slot, 00 to 05, as strings; nothing here checks
            // that they parse as numbers.
            Program.mainform.stripingUC.tbStripeSpacing00.Text = temp.StripingSpacing00;
            Program.mainform.stripingUC.tbStripeSpacing01.Text = temp.StripingSpacing01;
            Program.mainform.stripingUC.tbStripeSpacing02.Text = temp.StripingSpacing02;
            Program.mainform.stripingUC.tbStripeSpacing03.Text = temp.StripingSpacing03;
            Program.mainform.stripingUC.tbStripeSpacing04.Text = temp.StripingSpacing04;
            Program.mainform.stripingUC.tbStripeSpacing05.Text = temp.StripingSpacing05;

            // The stripe flags are stored in Settings.Default rather than set on the check boxes
            // directly; the if blocks below read them back to drive the check boxes, and
            // saveUIControls reads the same settings when saving, so Settings.Default is the
            // shared store for these flags. Settings.Default.Save is not called here. Slot 00 has
            // no flag.
            Settings.Default.userStripe01 = temp.StripeCheckBox01;
            Settings.Default.userStripe02 = temp.StripeCheckBox02;
            Settings.Default.userStripe03 = temp.StripeCheckBox03;
            Settings.Default.userStripe04 = temp.StripeCheckBox04;
            Settings.Default.userStripe05 = temp.StripeCheckBox05;
            // The equal-distance flag is only stored in Settings.Default; no control in this
            // method is set from it.
            Settings.Default.userMakeAllDistancesEqual = temp.MakeAllDistancesEqualCheckBox;

            // APC00 to APC05 receive lists 1 to 6 in order, so file list N belongs to slot N minus
            // 1: extraStripingPayItems1 goes to APC00 and extraStripingPayItems6 to APC05.
            // saveUIControls reads stripingUC.ExtraPayItems1 to 6 for the same lists.
            Program.mainform.stripingUC.APC00.ExtraPayItems = new ObservableCollection<PavementMarking>(temp.extraStripingPayItems1);
            Program.mainform.stripingUC.APC01.ExtraPayItems = new ObservableCollection<PavementMarking>(temp.extraStripingPayItems2);
            Program.mainform.stripingUC.APC02.ExtraPayItems = new ObservableCollection<PavementMarking>(temp.extraStripingPayItems3);
            Program.mainform.stripingUC.APC03.ExtraPayItems = new ObservableCollection<PavementMarking>(temp.extraStripingPayItems4);
            Program.mainform.stripingUC.APC04.ExtraPayItems = new ObservableCollection<PavementMarking>(temp.extraStripingPayItems5);
            Program.mainform.stripingUC.APC05.ExtraPayItems = new ObservableCollection<PavementMarking>(temp.extraStripingPayItems6);

            if (Program.mainform.stripingUC.APC00.ExtraPayItems.Count > 0) //if the pmt extra payitems 00 is greater than 0 then expand the users additional payitems to show them on the main tool forms
            {
                // Slot 00 has no on/off flag. Its expander is only ever opened here, never closed,
                // so with an empty loaded list it keeps whatever state it had before loading.
                main.stripingUC.APC00.IsExpanded = true;
            }
            // Stripes 01 to 05 are switched on and expanded here. A stripe whose flag is false is
            // unchecked and its expander collapsed.
            if (Settings.Default.userStripe01)
            {
                // Example: with userStripe01 true and two items in APC01, the box is checked and
                // the expander opens; with the flag true and zero items, the box is checked but
                // the expander is left in its previous state.
                main.stripingUC.CheckBoxStripe01.IsChecked = true;
                if (Program.mainform.stripingUC.APC01.ExtraPayItems.Count > 0)
                {
                    main.stripingUC.APC01.IsExpanded = true;
                }
            }
            else
            {
                // With the flag false, the check box and the expander are both forced off even if
                // the loaded list for this slot holds items; those items stay in APC01 behind the
                // closed expander.
                main.stripingUC.CheckBoxStripe01.IsChecked = false;
                main.stripingUC.APC01.IsExpanded = false;
            }
            // Slot 02 follows the same rule as slot 01, using userStripe02 and APC02.
            if (Settings.Default.userStripe02)
            {
                main.stripingUC.CheckBoxStripe02.IsChecked = true;
                if (Program.mainform.stripingUC.APC02.ExtraPayItems.Count > 0)
                {
                    main.stripingUC.APC02.IsExpanded = true;
                }
            }
            else
            {
                main.stripingUC.CheckBoxStripe02.IsChecked = false;
                main.stripingUC.APC02.IsExpanded = false;
            }
            // Slot 03 uses userStripe03 and APC03 in the same way.
            if (Settings.Default.userStripe03)
            {
                main.stripingUC.CheckBoxStripe03.IsChecked = true;
                if (Program.mainform.stripingUC.APC03.ExtraPayItems.Count > 0)
                {
                    main.stripingUC.APC03.IsExpanded = true;
                }
            }
            else
            {
                main.stripingUC.CheckBoxStripe03.IsChecked = false;
                main.stripingUC.APC03.IsExpanded = false;
            }
            // Slot 04 uses userStripe04 and APC04 in the same way.
            if (Settings.Default.userStripe04)
            {
                main.stripingUC.CheckBoxStripe04.IsChecked = true;
                if (Program.mainform.stripingUC.APC04.ExtraPayItems.Count > 0)
                {
                    main.stripingUC.APC04.IsExpanded = true;
                }
            }
            else
            {
                main.stripingUC.CheckBoxStripe04.IsChecked = false;
                main.stripingUC.APC04.IsExpanded = false;
            }
            // Slot 05, the last one, uses userStripe05 and APC05 in the same way.
            if (Settings.Default.userStripe05)
            {
                main.stripingUC.CheckBoxStripe05.IsChecked = true;
                if (Program.mainform.stripingUC.APC05.ExtraPayItems.Count > 0)
                {
                    main.stripingUC.APC05.IsExpanded = true;
                }
            }
            else
            {
                main.stripingUC.CheckBoxStripe05.IsChecked = false;
                main.stripingUC.APC05.IsExpanded = false;
            }
            // Diverge panel: chevron stripe, type, placement method and spacing are restored as
            // text. The diverge element ids, points and DWG label fields, which saveUIControls
            // writes as empty strings, are not read back.
            Program.mainform.divergeUC.ComboBoxChevronStripe.Text = temp.DivergePayitemDisplay;
            Program.mainform.divergeUC.ComboBoxChevronType.Text = temp.userDivergeType;
            Program.mainform.divergeUC.ComboBoxPlacementMethod.Text = temp.userDivergeMode;
            Program.mainform.divergeUC.TextBoxDistanceBetweenStripes.Text = temp.DivergeDistance;
            // Diverge pay items are assigned to divergeUC.additionalPayItems.ExtraPayItems, while
            // saveUIControls reads divergeUC.ExtraPayItems for this list.
            Program.mainform.divergeUC.additionalPayItems.ExtraPayItems = new ObservableCollection<PavementMarking>(temp.extraDivergePayItems);

            // End-cap panel: the saved offset string is assigned straight to the
            // UserOffsetDistance property rather than to a text box.
            Program.mainform.ecpUC.EndCapPaintComboBox.Text = temp.endCapPaintComboBoxSelection;
            Program.mainform.ecpUC.UserOffsetDistance = temp.endCapUserOffsetDistance;
            // ECPExtraPayItems is emptied first, then the additional pay items control gets a new
            // collection built from the file. saveUIControls later reads ECPExtraPayItems for the
            // end-cap list.
            Program.mainform.ecpUC.ECPExtraPayItems.Clear();
            Program.mainform.ecpUC.additionalPayItemsControl.ExtraPayItems = new ObservableCollection<PavementMarking>(temp.extraEndCapPaintPayItems);
        }
        /// <summary>
        /// Copies the current form state into the shared pmtSerializer field, then calls
        /// WriteToXmlSettings, which shows the save dialog. Every panel value is taken as the
        /// control's Text string, so an empty box is saved as an empty string. Nothing is returned;
        /// write errors are only shown in a message box inside WriteToXmlSettings.
        /// </summary>
        public void saveUIControls() //file do the serialzing to store users data in the settings
        {
            pmtSerializer.SeparationPayitemDisplay = Program.mainform.separationUC.ComboBoxSeperatorStripe.Text;
            pmtSerializer.SeparationDistance = Program.mainform.separationUC.TextBoxDistanceBetweenStripes.Text;
            pmtSerializer.SeparationAngle = Program.mainform.separationUC.TextBoxStripeAngle.Text;
            pmtSerializer.SeparationAngleType = Program.mainform.separationUC.ComboBoxStripeType.Text;
            pmtSerializer.SeparationPlacementMethod = Program.mainform.separationUC.ComboBoxPlacementMode.Text;

            // Both separation element ids are set to empty strings on every save instead of being
            // read from the form, so a saved file never carries them; only the start and end point
            // labels come from the panel.
            pmtSerializer.userSeparationElement1Id = "";
            pmtSerializer.userSeparationStartPoint = Program.mainform.separationUC.LabelStartPointValue.Text;
            pmtSerializer.userSeparationEndPoint = Program.mainform.separationUC.LabelEndPointValue.Text;
            pmtSerializer.userSeparationElement2Id = "";
            // The list is read from separationUC.ExtraPayItems, while loadUIControls writes
            // separationUC.additionalPayItems.ExtraPayItems.
            pmtSerializer.extraSeparationPayItems = Program.mainform.separationUC.ExtraPayItems;

            // All six striping display strings are read whether or not their stripe is switched
            // on; the new-file writer leaves out any that are null.
            pmtSerializer.StripingPayItemDisplay00 = Program.mainform.stripingUC.ComboBoxStripe00.Text;
            pmtSerializer.StripingPayItemDisplay01 = Program.mainform.stripingUC.ComboBoxStripe01.Text;
            pmtSerializer.StripingPayItemDisplay02 = Program.mainform.stripingUC.ComboBoxStripe02.Text;
            pmtSerializer.StripingPayItemDisplay03 = Program.mainform.stripingUC.ComboBoxStripe03.Text;
            pmtSerializer.StripingPayItemDisplay04 = Program.mainform.stripingUC.ComboBoxStripe04.Text;
            pmtSerializer.StripingPayItemDisplay05 = Program.mainform.stripingUC.ComboBoxStripe05.Text;

            // The equal-distance flag and the stripe flags below come from Settings.Default, not
            // from the check boxes, so the save holds whatever those settings contain at this
            // moment.
            pmtSerializer.MakeAllDistancesEqualCheckBox = Settings.Default.userMakeAllDistancesEqual;
            pmtSerializer.StripingSpacing00 = Program.mainform.stripingUC.tbStripeSpacing00.Text;
            pmtSerializer.StripingSpacing01 = Program.mainform.stripingUC.tbStripeSpacing01.Text;
            pmtSerializer.StripingSpacing02 = Program.mainform.stripingUC.tbStripeSpacing02.Text;
            pmtSerializer.StripingSpacing03 = Program.mainform.stripingUC.tbStripeSpacing03.Text;
            pmtSerializer.StripingSpacing04 = Program.mainform.stripingUC.tbStripeSpacing04.Text;
            pmtSerializer.StripingSpacing05 = Program.mainform.stripingUC.tbStripeSpacing05.Text;

            // Flags exist only for slots 01 to 05; slot 00 has none in either direction.
            pmtSerializer.StripeCheckBox01 = Settings.Default.userStripe01;
            pmtSerializer.StripeCheckBox02 = Settings.Default.userStripe02;
            pmtSerializer.StripeCheckBox03 = Settings.Default.userStripe03;
            pmtSerializer.StripeCheckBox04 = Settings.Default.userStripe04;
            pmtSerializer.StripeCheckBox05 = Settings.Default.userStripe05;

            // Striping method, element id and points are taken from the combo box and labels
            // exactly as displayed.
            pmtSerializer.userStripingMethod = Program.mainform.stripingUC.ComboStripingMethod.Text;
            pmtSerializer.userStripeElementId = Program.mainform.stripingUC.LabelElementValue.Text;
            pmtSerializer.userStripeStartPoint = Program.mainform.stripingUC.LabelStartPointValue.Text;
            pmtSerializer.userStripeEndPoint = Program.mainform.stripingUC.LabelEndPointValue.Text;

            // ExtraPayItems1 to 6 map to extraStripingPayItems1 to 6, matching how loadUIControls
            // feeds them back into APC00 to APC05.
            pmtSerializer.extraStripingPayItems1 = Program.mainform.stripingUC.ExtraPayItems1;
            pmtSerializer.extraStripingPayItems2 = Program.mainform.stripingUC.ExtraPayItems2;
            pmtSerializer.extraStripingPayItems3 = Program.mainform.stripingUC.ExtraPayItems3;
            pmtSerializer.extraStripingPayItems4 = Program.mainform.stripingUC.ExtraPayItems4;
            pmtSerializer.extraStripingPayItems5 = Program.mainform.stripingUC.ExtraPayItems5;
            pmtSerializer.extraStripingPayItems6 = Program.mainform.stripingUC.ExtraPayItems6;

            // Diverge settings: four values come from the form, and every diverge element id,
            // point and DWG label field is set to an empty string, so those fields carry no data
            // in the saved file.
            pmtSerializer.DivergePayitemDisplay = Program.mainform.divergeUC.ComboBoxChevronStripe.Text;
            pmtSerializer.DivergeDistance = Program.mainform.divergeUC.TextBoxDistanceBetweenStripes.Text;
            pmtSerializer.userDivergeType = Program.mainform.divergeUC.ComboBoxChevronType.Text;
            pmtSerializer.userDivergeMode = Program.mainform.divergeUC.ComboBoxPlacementMethod.Text;
            pmtSerializer.userDivergeElement1Id = "";
            pmtSerializer.userDivergeEndPoint = "";
            pmtSerializer.userDivergeStartPoint = "";
            pmtSerializer.userDivergeElement2Id = "";
            pmtSerializer.LabelStartPointValueDWG = "";
            pmtSerializer.LabelEndPointValueDWG = "";
            // The diverge list comes from divergeUC.ExtraPayItems.
            pmtSerializer.extraDivergePayItems = Program.mainform.divergeUC.ExtraPayItems;

            // The end-cap offset is stored in its string form, the same form loadUIControls
            // assigns back to UserOffsetDistance.
            if (Program.mainform.ecpUC.UserOffsetDistance.ToString() != null)
            {
                pmtSerializer.endCapUserOffsetDistance = Program.mainform.ecpUC.UserOffsetDistance.ToString();
            }
            else
            {
                pmtSerializer.endCapUserOffsetDistance = "1.0"; //default
            }

            // The end-cap list is read from ECPExtraPayItems, the collection loadUIControls clears
            // before loading.
            pmtSerializer.endCapPaintComboBoxSelection = Program.mainform.ecpUC.EndCapPaintComboBox.Text;
            pmtSerializer.extraEndCapPaintPayItems = Program.mainform.ecpUC.ECPExtraPayItems;

            // The user is only asked for a path at this point, so all fields above are filled even
            // if the dialog is then cancelled and nothing is written.
            WriteToXmlSettings(pmtSerializer); //writes the users input
        }
        /// <summary>
        /// Shows a save dialog and writes the settings to the chosen file. The type parameter is
        /// named PMTSerialize, so inside this method that name means the type argument, not the
        /// class; saveUIControls passes the pmtSerializer field, so the argument is inferred as the
        /// class. obj is used only by the XmlSerializer branch, while the XmlWriter branch reads
        /// the pmtSerializer field directly; both are the same object for that call. Any exception
        /// inside is caught and shown in a message box, and the method returns normally.
        /// </summary>
        public void WriteToXmlSettings<PMTSerialize>(PMTSerialize obj)
        {
            try
            {
                // Local variable that hides the field of the same name; since it starts empty,
                // after the += it holds exactly the dialog's FileName.
                string documentLocation = "";

                // ShowDialog returns bool?, and only an explicit true continues, so Cancel or
                // closing the dialog returns without writing anything. By default this dialog asks
                // before overwriting an existing file, so reaching the File.Exists branch means
                // the user confirmed the overwrite.
                Microsoft.Win32.SaveFileDialog saveFileDialog = new Microsoft.Win32.SaveFileDialog();
                // Each filter entry is a label followed by its pattern, separated by |; the first
                // entry, XML files, is the one selected by default.
                saveFileDialog.Filter = "Xml file (*.xml)|*.xml|All files (*.*)|*.*";
                if (saveFileDialog.ShowDialog() == true)
                {
                    documentLocation += saveFileDialog.FileName; // new file name
                    // An existing file is replaced by XmlSerializer output of obj; a new file is
                    // written element by element below. The two layouts differ, so the shape of a
                    // saved file depends on whether the chosen path already existed.
                    if (File.Exists(documentLocation))
                    {
                        // typeof here is the type argument, which for the saveUIControls call is
                        // the PMTSerialize class, so this output uses that class's XML mapping,
                        // the same one loadUIControls reads.
                        XmlSerializer serializer = new XmlSerializer(typeof(PMTSerialize)); //use the object as users input info 

                        // StreamWriter(path) creates or truncates the file, so the old contents
                        // are fully replaced; it writes UTF-8 by default.
                        StreamWriter writer = new StreamWriter(documentLocation);
                        // Date is set on the field before serializing; for the saveUIControls call
                        // obj is that same object, so the date reaches the file. DateTime.Today
                        // carries a midnight time, and ToString formats it in the current culture.
                        pmtSerializer.Date = DateTime.Today.ToString();
                        serializer.Serialize(writer, obj); //serialzer file locatin will be in the Pmt.. so we are starte and writing to the file
                        // Close flushes the buffered text to disk; without it the file could be
                        // left empty or cut short.
                        writer.Close(); //closes the writing process
                    }
                    else
                    {
                        XmlSerializer serializer = new XmlSerializer(typeof(PMTSerialize)); //use the object as users input info 
                        // Indent puts each element on its own line; it changes layout only, not
                        // content.
                        XmlWriterSettings settings = new XmlWriterSettings();
                        settings.Indent = true;

                        // The using blocks dispose both writers even when an exception jumps to
                        // the catch below. XmlWriterSettings.CloseOutput defaults to false, so
                        // disposing the XmlWriter leaves the StreamWriter to this outer using.
                        using (StreamWriter writer = new StreamWriter(documentLocation))
                        {
                            using (XmlWriter xmlWriter = XmlWriter.Create(writer, settings))
                            {

                                // Writes the XML declaration; over a StreamWriter its encoding
                                // follows the StreamWriter's encoding.
                                xmlWriter.WriteStartDocument();
                                // Start writing the content of the xml file
                                xmlWriter.WriteStartElement("PavementMarkingSettings");
                                // AllControls holds only the text DATE: followed by the current
                                // date and time in the current culture's format, and no control
                                // values. The PavementMarkingSettings root opened just above stays
                                // open until WriteEndDocument closes it.
                                xmlWriter.WriteStartElement("AllControls");
                                xmlWriter.WriteString("DATE:" + DateTime.Now.ToString());
                                xmlWriter.WriteEndElement();

                                // Separation values become plain text elements named after the
                                // PMTSerialize members. Each goes through ToString() without a
                                // null check, so a null member throws NullReferenceException,
                                // which the catch turns into a message box.
                                xmlWriter.WriteStartElement("SeparationPayitemDisplay");
                                xmlWriter.WriteValue(pmtSerializer.SeparationPayitemDisplay.ToString());
                                xmlWriter.WriteEndElement();

                                xmlWriter.WriteStartElement("SeparationDistance");
                                xmlWriter.WriteValue(pmtSerializer.SeparationDistance.ToString());
                                xmlWriter.WriteEndElement();

                                xmlWriter.WriteStartElement("SeparationAngle");
                                xmlWriter.WriteValue(pmtSerializer.SeparationAngle.ToString());
                                xmlWriter.WriteEndElement();

                                xmlWriter.WriteStartElement("SeparationAngleType");
                                xmlWriter.WriteValue(pmtSerializer.SeparationAngleType.ToString());
                                xmlWriter.WriteEndElement();

                                xmlWriter.WriteStartElement("SeparationPlacementMethod");
                                xmlWriter.WriteValue(pmtSerializer.SeparationPlacementMethod.ToString());
                                xmlWriter.WriteEndElement();

                                // The two separation element ids are always empty strings here,
                                // because saveUIControls sets them so, and they come out as empty
                                // elements.
                                xmlWriter.WriteStartElement("userSeparationElement1Id");
                                xmlWriter.WriteValue(pmtSerializer.userSeparationElement1Id.ToString());
                                xmlWriter.WriteEndElement();

                                xmlWriter.WriteStartElement("userSeparationStartPoint");
                                xmlWriter.WriteValue(pmtSerializer.userSeparationStartPoint.ToString());
                                xmlWriter.WriteEndElement();

                                xmlWriter.WriteStartElement("userSeparationEndPoint");
                                xmlWriter.WriteValue(pmtSerializer.userSeparationEndPoint.ToString());
                                xmlWriter.WriteEndElement();

                                xmlWriter.WriteStartElement("userSeparationElement2Id");
                                xmlWriter.WriteValue(pmtSerializer.userSeparationElement2Id.ToString());
                                xmlWriter.WriteEndElement();

                                // The striping display strings are the only single values guarded
                                // against null; a null one leaves its element out of the file.
                                if (pmtSerializer.StripingPayItemDisplay00 != null)
                                {
                                    xmlWriter.WriteStartElement("StripingPayItemDisplay00");
                                    xmlWriter.WriteValue(pmtSerializer.StripingPayItemDisplay00.ToString());
                                    xmlWriter.WriteEndElement();
                                }
                                if (pmtSerializer.StripingPayItemDisplay01 != null)
                                {
                                    xmlWriter.WriteStartElement("StripingPayItemDisplay01");
                                    xmlWriter.WriteValue(pmtSerializer.StripingPayItemDisplay01.ToString());
                                    xmlWriter.WriteEndElement();
                                }
                                if (pmtSerializer.StripingPayItemDisplay02 != null)
                                {
                                    xmlWriter.WriteStartElement("StripingPayItemDisplay02");
                                    xmlWriter.WriteValue(pmtSerializer.StripingPayItemDisplay02.ToString());
                                    xmlWriter.WriteEndElement();
                                }
                                if (pmtSerializer.StripingPayItemDisplay03 != null)
                                {
                                    xmlWriter.WriteStartElement("StripingPayItemDisplay03");
                                    xmlWriter.WriteValue(pmtSerializer.StripingPayItemDisplay03.ToString());
                                    xmlWriter.WriteEndElement();
                                }
                                if (pmtSerializer.StripingPayItemDisplay04 != null)
                                {
                                    xmlWriter.WriteStartElement("StripingPayItemDisplay04");
                                    xmlWriter.WriteValue(pmtSerializer.StripingPayItemDisplay04.ToString());
                                    xmlWriter.WriteEndElement();
                                }
                                if (pmtSerializer.StripingPayItemDisplay05 != null)
                                {
                                    xmlWriter.WriteStartElement("StripingPayItemDisplay05");
                                    xmlWriter.WriteValue(pmtSerializer.StripingPayItemDisplay05.ToString());
                                    xmlWriter.WriteEndElement();
                                }

                                // bool.ToString() gives True or False; ToLower turns that into
                                // true or false, the spelling that the XML Schema boolean type,
                                // and XmlSerializer when reading, accept.
                                xmlWriter.WriteStartElement("MakeAllDistancesEqualCheckBox");
                                xmlWriter.WriteValue(pmtSerializer.MakeAllDistancesEqualCheckBox.ToString().ToLower());
                                xmlWriter.WriteEndElement();

                                // Spacings are written as the raw text-box strings, one element
                                // per slot, in order 00 to 05.
                                xmlWriter.WriteStartElement("StripingSpacing00");
                                xmlWriter.WriteValue(pmtSerializer.StripingSpacing00.ToString());
                                xmlWriter.WriteEndElement();
                                xmlWriter.WriteStartElement("StripingSpacing01");
                                xmlWriter.WriteValue(pmtSerializer.StripingSpacing01.ToString());
                                xmlWriter.WriteEndElement();
                                xmlWriter.WriteStartElement("StripingSpacing02");
                                xmlWriter.WriteValue(pmtSerializer.StripingSpacing02.ToString());
                                xmlWriter.WriteEndElement();
                                xmlWriter.WriteStartElement("StripingSpacing03");
                                xmlWriter.WriteValue(pmtSerializer.StripingSpacing03.ToString());
                                xmlWriter.WriteEndElement();
                                xmlWriter.WriteStartElement("StripingSpacing04");
                                xmlWriter.WriteValue(pmtSerializer.StripingSpacing04.ToString());
                                xmlWriter.WriteEndElement();
                                xmlWriter.WriteStartElement("StripingSpacing05");
                                xmlWriter.WriteValue(pmtSerializer.StripingSpacing05.ToString());
                                xmlWriter.WriteEndElement();

                                // Stripe flags 01 to 05 are lower-cased like the equal-distance
                                // flag; slot 00 has no flag element.
                                xmlWriter.WriteStartElement("StripeCheckBox01");
                                xmlWriter.WriteValue(pmtSerializer.StripeCheckBox01.ToString().ToLower());
                                xmlWriter.WriteEndElement();
                                xmlWriter.WriteStartElement("StripeCheckBox02");
                                xmlWriter.WriteValue(pmtSerializer.StripeCheckBox02.ToString().ToLower());
                                xmlWriter.WriteEndElement();
                                xmlWriter.WriteStartElement("StripeCheckBox03");
                                xmlWriter.WriteValue(pmtSerializer.StripeCheckBox03.ToString().ToLower());
                                xmlWriter.WriteEndElement();
                                xmlWriter.WriteStartElement("StripeCheckBox04");
                                xmlWriter.WriteValue(pmtSerializer.StripeCheckBox04.ToString().ToLower());
                                xmlWriter.WriteEndElement();
                                xmlWriter.WriteStartElement("StripeCheckBox05");
                                xmlWriter.WriteValue(pmtSerializer.StripeCheckBox05.ToString().ToLower());
                                xmlWriter.WriteEndElement();

                                // Striping method, element id and start and end points follow as
                                // text taken from the form.
                                xmlWriter.WriteStartElement("userStripingMethod");
                                xmlWriter.WriteValue(pmtSerializer.userStripingMethod.ToString());
                                xmlWriter.WriteEndElement();

                                xmlWriter.WriteStartElement("userStripeElementId");
                                xmlWriter.WriteValue(pmtSerializer.userStripeElementId.ToString());
                                xmlWriter.WriteEndElement();

                                xmlWriter.WriteStartElement("userStripeStartPoint");
                                xmlWriter.WriteValue(pmtSerializer.userStripeStartPoint.ToString());
                                xmlWriter.WriteEndElement();

                                xmlWriter.WriteStartElement("userStripeEndPoint");
                                xmlWriter.WriteValue(pmtSerializer.userStripeEndPoint.ToString());
                                xmlWriter.WriteEndElement();

                                // Diverge block: display, distance, type and mode carry the values
                                // read from the form.
                                xmlWriter.WriteStartElement("DivergePayitemDisplay");
                                xmlWriter.WriteValue(pmtSerializer.DivergePayitemDisplay.ToString());
                                xmlWriter.WriteEndElement();

                                xmlWriter.WriteStartElement("DivergeDistance");
                                xmlWriter.WriteValue(pmtSerializer.DivergeDistance.ToString());
                                xmlWriter.WriteEndElement();

                                xmlWriter.WriteStartElement("userDivergeType");
                                xmlWriter.WriteValue(pmtSerializer.userDivergeType.ToString());
                                xmlWriter.WriteEndElement();

                                xmlWriter.WriteStartElement("userDivergeMode");
                                xmlWriter.WriteValue(pmtSerializer.userDivergeMode.ToString());
                                xmlWriter.WriteEndElement();

                                // The diverge element ids, points and the two DWG labels are empty
                                // strings set by saveUIControls, so these six elements are written
                                // empty.
                                xmlWriter.WriteStartElement("userDivergeElement1Id");
                                xmlWriter.WriteValue(pmtSerializer.userDivergeElement1Id.ToString());
                                xmlWriter.WriteEndElement();

                                xmlWriter.WriteStartElement("userDivergeStartPoint");
                                xmlWriter.WriteValue(pmtSerializer.userDivergeStartPoint.ToString());
                                xmlWriter.WriteEndElement();

                                xmlWriter.WriteStartElement("userDivergeEndPoint");
                                xmlWriter.WriteValue(pmtSerializer.userDivergeEndPoint.ToString());
                                xmlWriter.WriteEndElement();

                                xmlWriter.WriteStartElement("userDivergeElement2Id");
                                xmlWriter.WriteValue(pmtSerializer.userDivergeElement2Id.ToString());
                                xmlWriter.WriteEndElement();

                                xmlWriter.WriteStartElement("LabelStartPointValueDWG");
                                xmlWriter.WriteValue(pmtSerializer.LabelStartPointValueDWG.ToString());
                                xmlWriter.WriteEndElement();

                                xmlWriter.WriteStartElement("LabelEndPointValueDWG");
                                xmlWriter.WriteValue(pmtSerializer.LabelEndPointValueDWG.ToString());
                                xmlWriter.WriteEndElement();

                                // End-cap offset and combo-box selection close the single-value
                                // part; the pay-item lists follow.
                                xmlWriter.WriteStartElement("endCapUserOffsetDistance");
                                xmlWriter.WriteValue(pmtSerializer.endCapUserOffsetDistance.ToString());
                                xmlWriter.WriteEndElement();

                                xmlWriter.WriteStartElement("endCapPaintComboBoxSelection");
                                xmlWriter.WriteValue(pmtSerializer.endCapPaintComboBoxSelection.ToString());
                                xmlWriter.WriteEndElement();

                                // Each pay-item list becomes a container element with one child
                                // per PavementMarking, named after the list (EndCapPaintPayItems
                                // here). Lists are written in the order end cap, separation,
                                // diverge, then striping 1 to 6. A null list makes foreach throw
                                // NullReferenceException.
                                xmlWriter.WriteStartElement("extraEndCapPaintPayItems");
                                foreach (PavementMarking item in pmtSerializer.extraEndCapPaintPayItems)
                                {
                                    // The per-item element is written even when PavementPayItem is
                                    // null, so such an item appears as an empty element and still
                                    // counts in the list.
                                    xmlWriter.WriteStartElement("EndCapPaintPayItems");

                                    if (item.PavementPayItem != null)
                                    {
                                        xmlWriter.WriteStartElement("PavementPayItem");
                                        // Nested layout: PavementPayItem with an Icon attribute,
                                        // then Attributes holding Id, Description, Layer,
                                        // ComputeMethod, ComputeMethodType, Design, an Adhocs list
                                        // and QuantityFactor. Icon, ComputeMethodType and
                                        // QuantityFactor go through ToString(); the other values
                                        // are written as they are.
                                        xmlWriter.WriteAttributeString("Icon", item.PavementPayItem.Icon.ToString());
                                        xmlWriter.WriteStartElement("Attributes");
                                        xmlWriter.WriteElementString("Id", item.PavementPayItem.attributes.Id);
                                        xmlWriter.WriteElementString("Description", item.PavementPayItem.attributes.Description);
                                        xmlWriter.WriteElementString("Layer", item.PavementPayItem.attributes.Layer);
                                        xmlWriter.WriteElementString("ComputeMethod", item.PavementPayItem.attributes.ComputeMethod);
                                        xmlWriter.WriteElementString("ComputeMethodType", item.PavementPayItem.attributes.ComputeMethodType.ToString());
                                        xmlWriter.WriteElementString("Design", item.PavementPayItem.attributes.Design);
                                        xmlWriter.WriteStartElement("Adhocs");
                                        // Each Adhoc becomes one element with Name, Type, sType,
                                        // Locked and Value children; an empty adhoc list leaves an
                                        // empty Adhocs element.
                                        foreach (Adhoc adhoc in item.PavementPayItem.attributes.adhoc)
                                        {
                                            xmlWriter.WriteStartElement("Adhoc");
                                            xmlWriter.WriteElementString("Name", adhoc.Name);
                                            xmlWriter.WriteElementString("Type", adhoc.Type.ToString());
                                            xmlWriter.WriteElementString("sType", adhoc.sType);
                                            xmlWriter.WriteElementString("Locked", adhoc.Locked.ToString());
                                            xmlWriter.WriteElementString("Value", adhoc.Value);
                                            xmlWriter.WriteEndElement();
                                        }
                                        // Closes Adhocs; QuantityFactor is written after the list,
                                        // still inside Attributes. The next two end calls close
                                        // Attributes and then PavementPayItem, and the one after
                                        // the if closes the per-item element, so the count of end
                                        // calls must match the starts or the nesting breaks.
                                        xmlWriter.WriteEndElement();
                                        xmlWriter.WriteElementString("QuantityFactor", item.PavementPayItem.attributes.QuantityFactor.ToString());
                                        xmlWriter.WriteEndElement();
                                        xmlWriter.WriteEndElement();
                                    }
                                    xmlWriter.WriteEndElement();
                                }
                                xmlWriter.WriteEndElement();

                                // Separation list, with the same per-item layout and
                                // SeparationPayItems as the item element name.
                                xmlWriter.WriteStartElement("extraSeparationPayItems");
                                foreach (PavementMarking item in pmtSerializer.extraSeparationPayItems)
                                {
                                    xmlWriter.WriteStartElement("SeparationPayItems");

                                    if (item.PavementPayItem != null)
                                    {
                                        xmlWriter.WriteStartElement("PavementPayItem");
                                        xmlWriter.WriteAttributeString("Icon", item.PavementPayItem.Icon.ToString());
                                        xmlWriter.WriteStartElement("Attributes");
                                        xmlWriter.WriteElementString("Id", item.PavementPayItem.attributes.Id);
                                        xmlWriter.WriteElementString("Description", item.PavementPayItem.attributes.Description);
                                        xmlWriter.WriteElementString("Layer", item.PavementPayItem.attributes.Layer);
                                        xmlWriter.WriteElementString("ComputeMethod", item.PavementPayItem.attributes.ComputeMethod);
                                        xmlWriter.WriteElementString("ComputeMethodType", item.PavementPayItem.attributes.ComputeMethodType.ToString());
                                        xmlWriter.WriteElementString("Design", item.PavementPayItem.attributes.Design);
                                        xmlWriter.WriteStartElement("Adhocs");
                                        foreach (Adhoc adhoc in item.PavementPayItem.attributes.adhoc)
                                        {
                                            xmlWriter.WriteStartElement("Adhoc");
                                            xmlWriter.WriteElementString("Name", adhoc.Name);
                                            xmlWriter.WriteElementString("Type", adhoc.Type.ToString());
                                            xmlWriter.WriteElementString("sType", adhoc.sType);
                                            xmlWriter.WriteElementString("Locked", adhoc.Locked.ToString());
                                            xmlWriter.WriteElementString("Value", adhoc.Value);
                                            xmlWriter.WriteEndElement();
                                        }
                                        xmlWriter.WriteEndElement();
                                        xmlWriter.WriteElementString("QuantityFactor", item.PavementPayItem.attributes.QuantityFactor.ToString());
                                        xmlWriter.WriteEndElement();
                                        xmlWriter.WriteEndElement();
                                    }
                                    xmlWriter.WriteEndElement();
                                }
                                xmlWriter.WriteEndElement();

                                // Diverge list, same layout, items named DivergePayItems.
                                xmlWriter.WriteStartElement("extraDivergePayItems");
                                foreach (PavementMarking item in pmtSerializer.extraDivergePayItems)
                                {
                                    xmlWriter.WriteStartElement("DivergePayItems");

                                    if (item.PavementPayItem != null)
                                    {
                                        xmlWriter.WriteStartElement("PavementPayItem");
                                        xmlWriter.WriteAttributeString("Icon", item.PavementPayItem.Icon.ToString());
                                        xmlWriter.WriteStartElement("Attributes");
                                        xmlWriter.WriteElementString("Id", item.PavementPayItem.attributes.Id);
                                        xmlWriter.WriteElementString("Description", item.PavementPayItem.attributes.Description);
                                        xmlWriter.WriteElementString("Layer", item.PavementPayItem.attributes.Layer);
                                        xmlWriter.WriteElementString("ComputeMethod", item.PavementPayItem.attributes.ComputeMethod);
                                        xmlWriter.WriteElementString("ComputeMethodType", item.PavementPayItem.attributes.ComputeMethodType.ToString());
                                        xmlWriter.WriteElementString("Design", item.PavementPayItem.attributes.Design);
                                        xmlWriter.WriteStartElement("Adhocs");
                                        foreach (Adhoc adhoc in item.PavementPayItem.attributes.adhoc)
                                        {
                                            xmlWriter.WriteStartElement("Adhoc");
                                            xmlWriter.WriteElementString("Name", adhoc.Name);
                                            xmlWriter.WriteElementString("Type", adhoc.Type.ToString());
                                            xmlWriter.WriteElementString("sType", adhoc.sType);
                                            xmlWriter.WriteElementString("Locked", adhoc.Locked.ToString());
                                            xmlWriter.WriteElementString("Value", adhoc.Value);
                                            xmlWriter.WriteEndElement();
                                        }
                                        xmlWriter.WriteEndElement();
                                        xmlWriter.WriteElementString("QuantityFactor", item.PavementPayItem.attributes.QuantityFactor.ToString());
                                        xmlWriter.WriteEndElement();
                                        xmlWriter.WriteEndElement();
                                    }
                                    xmlWriter.WriteEndElement();
                                }
                                xmlWriter.WriteEndElement();

                                // Striping lists 1 to 6 follow, each with its own numbered
                                // container and item name (StripingPayItems1 to
                                // StripingPayItems6), matching the APC00 to APC05 slots that
                                // loadUIControls fills from them.
                                xmlWriter.WriteStartElement("extraStripingPayItems1");
                                foreach (PavementMarking item in pmtSerializer.extraStripingPayItems1)
                                {
                                    xmlWriter.WriteStartElement("StripingPayItems1");

                                    if (item.PavementPayItem != null)
                                    {
                                        xmlWriter.WriteStartElement("PavementPayItem");
                                        xmlWriter.WriteAttributeString("Icon", item.PavementPayItem.Icon.ToString());
                                        xmlWriter.WriteStartElement("Attributes");
                                        xmlWriter.WriteElementString("Id", item.PavementPayItem.attributes.Id);
                                        xmlWriter.WriteElementString("Description", item.PavementPayItem.attributes.Description);
                                        xmlWriter.WriteElementString("Layer", item.PavementPayItem.attributes.Layer);
                                        xmlWriter.WriteElementString("ComputeMethod", item.PavementPayItem.attributes.ComputeMethod);
                                        xmlWriter.WriteElementString("ComputeMethodType", item.PavementPayItem.attributes.ComputeMethodType.ToString());
                                        xmlWriter.WriteElementString("Design", item.PavementPayItem.attributes.Design);
                                        xmlWriter.WriteStartElement("Adhocs");
                                        foreach (Adhoc adhoc in item.PavementPayItem.attributes.adhoc)
                                        {
                                            xmlWriter.WriteStartElement("Adhoc");
                                            xmlWriter.WriteElementString("Name", adhoc.Name);
                                            xmlWriter.WriteElementString("Type", adhoc.Type.ToString());
                                            xmlWriter.WriteElementString("sType", adhoc.sType);
                                            xmlWriter.WriteElementString("Locked", adhoc.Locked.ToString());
                                            xmlWriter.WriteElementString("Value", adhoc.Value);
                                            xmlWriter.WriteEndElement();
                                        }
                                        xmlWriter.WriteEndElement();
                                        xmlWriter.WriteElementString("QuantityFactor", item.PavementPayItem.attributes.QuantityFactor.ToString());
                                        xmlWriter.WriteEndElement();
                                        xmlWriter.WriteEndElement();
                                    }
                                    xmlWriter.WriteEndElement();
                                }
                                xmlWriter.WriteEndElement();

                                // Striping list 2, the APC01 slot.
                                xmlWriter.WriteStartElement("extraStripingPayItems2");
                                foreach (PavementMarking item in pmtSerializer.extraStripingPayItems2)
                                {
                                    xmlWriter.WriteStartElement("StripingPayItems2");

                                    if (item.PavementPayItem != null)
                                    {
                                        xmlWriter.WriteStartElement("PavementPayItem");
                                        xmlWriter.WriteAttributeString("Icon", item.PavementPayItem.Icon.ToString());
                                        xmlWriter.WriteStartElement("Attributes");
                                        xmlWriter.WriteElementString("Id", item.PavementPayItem.attributes.Id);
                                        xmlWriter.WriteElementString("Description", item.PavementPayItem.attributes.Description);
                                        xmlWriter.WriteElementString("Layer", item.PavementPayItem.attributes.Layer);
                                        xmlWriter.WriteElementString("ComputeMethod", item.PavementPayItem.attributes.ComputeMethod);
                                        xmlWriter.WriteElementString("ComputeMethodType", item.PavementPayItem.attributes.ComputeMethodType.ToString());
                                        xmlWriter.WriteElementString("Design", item.PavementPayItem.attributes.Design);
                                        xmlWriter.WriteStartElement("Adhocs");
                                        foreach (Adhoc adhoc in item.PavementPayItem.attributes.adhoc)
                                        {
                                            xmlWriter.WriteStartElement("Adhoc");
                                            xmlWriter.WriteElementString("Name", adhoc.Name);
                                            xmlWriter.WriteElementString("Type", adhoc.Type.ToString());
                                            xmlWriter.WriteElementString("sType", adhoc.sType);
                                            xmlWriter.WriteElementString("Locked", adhoc.Locked.ToString());
                                            xmlWriter.WriteElementString("Value", adhoc.Value);
                                            xmlWriter.WriteEndElement();
                                        }
                                        xmlWriter.WriteEndElement();
                                        xmlWriter.WriteElementString("QuantityFactor", item.PavementPayItem.attributes.QuantityFactor.ToString());
                                        xmlWriter.WriteEndElement();
                                        xmlWriter.WriteEndElement();
                                    }
                                    xmlWriter.WriteEndElement();
                                }
                                xmlWriter.WriteEndElement();

                                // Striping list 3, the APC02 slot.
                                xmlWriter.WriteStartElement("extraStripingPayItems3");
                                foreach (PavementMarking item in pmtSerializer.extraStripingPayItems3)
                                {
                                    xmlWriter.WriteStartElement("StripingPayItems3");

                                    if (item.PavementPayItem != null)
                                    {
                                        xmlWriter.WriteStartElement("PavementPayItem");
                                        xmlWriter.WriteAttributeString("Icon", item.PavementPayItem.Icon.ToString());
                                        xmlWriter.WriteStartElement("Attributes");
                                        xmlWriter.WriteElementString("Id", item.PavementPayItem.attributes.Id);
                                        xmlWriter.WriteElementString("Description", item.PavementPayItem.attributes.Description);
                                        xmlWriter.WriteElementString("Layer", item.PavementPayItem.attributes.Layer);
                                        xmlWriter.WriteElementString("ComputeMethod", item.PavementPayItem.attributes.ComputeMethod);
                                        xmlWriter.WriteElementString("ComputeMethodType", item.PavementPayItem.attributes.ComputeMethodType.ToString());
                                        xmlWriter.WriteElementString("Design", item.PavementPayItem.attributes.Design);
                                        xmlWriter.WriteStartElement("Adhocs");
                                        foreach (Adhoc adhoc in item.PavementPayItem.attributes.adhoc)
                                        {
                                            xmlWriter.WriteStartElement("Adhoc");
                                            xmlWriter.WriteElementString("Name", adhoc.Name);
                                            xmlWriter.WriteElementString("Type", adhoc.Type.ToString());
                                            xmlWriter.WriteElementString("sType", adhoc.sType);
                                            xmlWriter.WriteElementString("Locked", adhoc.Locked.ToString());
                                            xmlWriter.WriteElementString("Value", adhoc.Value);
                                            xmlWriter.WriteEndElement();
                                        }
                                        xmlWriter.WriteEndElement();
                                        xmlWriter.WriteElementString("QuantityFactor", item.PavementPayItem.attributes.QuantityFactor.ToString());
                                        xmlWriter.WriteEndElement();
                                        xmlWriter.WriteEndElement();
                                    }
                                    xmlWriter.WriteEndElement();
                                }
                                xmlWriter.WriteEndElement();

                                // Striping list 4, the APC03 slot.
                                xmlWriter.WriteStartElement("extraStripingPayItems4");
                                foreach (PavementMarking item in pmtSerializer.extraStripingPayItems4)
                                {
                                    xmlWriter.WriteStartElement("StripingPayItems4");

                                    if (item.PavementPayItem != null)
                                    {
                                        xmlWriter.WriteStartElement("PavementPayItem");
                                        xmlWriter.WriteAttributeString("Icon", item.PavementPayItem.Icon.ToString());
                                        xmlWriter.WriteStartElement("Attributes");
                                        xmlWriter.WriteElementString("Id", item.PavementPayItem.attributes.Id);
                                        xmlWriter.WriteElementString("Description", item.PavementPayItem.attributes.Description);
                                        xmlWriter.WriteElementString("Layer", item.PavementPayItem.attributes.Layer);
                                        xmlWriter.WriteElementString("ComputeMethod", item.PavementPayItem.attributes.ComputeMethod);
                                        xmlWriter.WriteElementString("ComputeMethodType", item.PavementPayItem.attributes.ComputeMethodType.ToString());
                                        xmlWriter.WriteElementString("Design", item.PavementPayItem.attributes.Design);
                                        xmlWriter.WriteStartElement("Adhocs");
                                        foreach (Adhoc adhoc in item.PavementPayItem.attributes.adhoc)
                                        {
                                            xmlWriter.WriteStartElement("Adhoc");
                                            xmlWriter.WriteElementString("Name", adhoc.Name);
                                            xmlWriter.WriteElementString("Type", adhoc.Type.ToString());
                                            xmlWriter.WriteElementString("sType", adhoc.sType);
                                            xmlWriter.WriteElementString("Locked", adhoc.Locked.ToString());
                                            xmlWriter.WriteElementString("Value", adhoc.Value);
                                            xmlWriter.WriteEndElement();
                                        }
                                        xmlWriter.WriteEndElement();
                                        xmlWriter.WriteElementString("QuantityFactor", item.PavementPayItem.attributes.QuantityFactor.ToString());
                                        xmlWriter.WriteEndElement();
                                        xmlWriter.WriteEndElement();
                                    }
                                    xmlWriter.WriteEndElement();
                                }
                                xmlWriter.WriteEndElement();

                                // Striping list 5, the APC04 slot.
                                xmlWriter.WriteStartElement("extraStripingPayItems5");
                                foreach (PavementMarking item in pmtSerializer.extraStripingPayItems5)
                                {
                                    xmlWriter.WriteStartElement("StripingPayItems5");

                                    if (item.PavementPayItem != null)
                                    {
                                        xmlWriter.WriteStartElement("PavementPayItem");
                                        xmlWriter.WriteAttributeString("Icon", item.PavementPayItem.Icon.ToString());
                                        xmlWriter.WriteStartElement("Attributes");
                                        xmlWriter.WriteElementString("Id", item.PavementPayItem.attributes.Id);
                                        xmlWriter.WriteElementString("Description", item.PavementPayItem.attributes.Description);
                                        xmlWriter.WriteElementString("Layer", item.PavementPayItem.attributes.Layer);
                                        xmlWriter.WriteElementString("ComputeMethod", item.PavementPayItem.attributes.ComputeMethod);
                                        xmlWriter.WriteElementString("ComputeMethodType", item.PavementPayItem.attributes.ComputeMethodType.ToString());
                                        xmlWriter.WriteElementString("Design", item.PavementPayItem.attributes.Design);
                                        xmlWriter.WriteStartElement("Adhocs");
                                        foreach (Adhoc adhoc in item.PavementPayItem.attributes.adhoc)
                                        {
                                            xmlWriter.WriteStartElement("Adhoc");
                                            xmlWriter.WriteElementString("Name", adhoc.Name);
                                            xmlWriter.WriteElementString("Type", adhoc.Type.ToString());
                                            xmlWriter.WriteElementString("sType", adhoc.sType);
                                            xmlWriter.WriteElementString("Locked", adhoc.Locked.ToString());
                                            xmlWriter.WriteElementString("Value", adhoc.Value);
                                            xmlWriter.WriteEndElement();
                                        }
                                        xmlWriter.WriteEndElement();
                                        xmlWriter.WriteElementString("QuantityFactor", item.PavementPayItem.attributes.QuantityFactor.ToString());
                                        xmlWriter.WriteEndElement();
                                        xmlWriter.WriteEndElement();
                                    }
                                    xmlWriter.WriteEndElement();
                                }
                                xmlWriter.WriteEndElement();

                                // Striping list 6, the APC05 slot and the last list in the file.
                                xmlWriter.WriteStartElement("extraStripingPayItems6");
                                foreach (PavementMarking item in pmtSerializer.extraStripingPayItems6)
                                {
                                    xmlWriter.WriteStartElement("StripingPayItems6");

                                    if (item.PavementPayItem != null)
                                    {
                                        xmlWriter.WriteStartElement("PavementPayItem");
                                        xmlWriter.WriteAttributeString("Icon", item.PavementPayItem.Icon.ToString());
                                        xmlWriter.WriteStartElement("Attributes");
                                        xmlWriter.WriteElementString("Id", item.PavementPayItem.attributes.Id);
                                        xmlWriter.WriteElementString("Description", item.PavementPayItem.attributes.Description);
                                        xmlWriter.WriteElementString("Layer", item.PavementPayItem.attributes.Layer);
                                        xmlWriter.WriteElementString("ComputeMethod", item.PavementPayItem.attributes.ComputeMethod);
                                        xmlWriter.WriteElementString("ComputeMethodType", item.PavementPayItem.attributes.ComputeMethodType.ToString());
                                        xmlWriter.WriteElementString("Design", item.PavementPayItem.attributes.Design);
                                        xmlWriter.WriteStartElement("Adhocs");
                                        foreach (Adhoc adhoc in item.PavementPayItem.attributes.adhoc)
                                        {
                                            xmlWriter.WriteStartElement("Adhoc");
                                            xmlWriter.WriteElementString("Name", adhoc.Name);
                                            xmlWriter.WriteElementString("Type", adhoc.Type.ToString());
                                            xmlWriter.WriteElementString("sType", adhoc.sType);
                                            xmlWriter.WriteElementString("Locked", adhoc.Locked.ToString());
                                            xmlWriter.WriteElementString("Value", adhoc.Value);
                                            xmlWriter.WriteEndElement();
                                        }
                                        xmlWriter.WriteEndElement();
                                        xmlWriter.WriteElementString("QuantityFactor", item.PavementPayItem.attributes.QuantityFactor.ToString());
                                        xmlWriter.WriteEndElement();
                                        xmlWriter.WriteEndElement();
                                    }
                                    xmlWriter.WriteEndElement();
                                }
                                xmlWriter.WriteEndElement();

                                // WriteEndDocument closes every element still open, which at this
                                // point is only the PavementMarkingSettings root, so that root has
                                // no matching WriteEndElement of its own.
                                xmlWriter.WriteEndDocument();
                                // Close flushes the XmlWriter into the StreamWriter; the using
                                // blocks then dispose both, and disposing the StreamWriter flushes
                                // the text to the file.
                                xmlWriter.Close();
                            }
                        }
                    }
                }
            }
            catch (System.Exception ex) //sends a message if there is an error
            {
                // The message text is shown in a message box and the method returns normally, so
                // saveUIControls carries on as if the save had finished.
                System.Windows.MessageBox.Show(ex.Message);
            }
        }
    }
}
