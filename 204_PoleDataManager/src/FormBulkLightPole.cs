/*
 * Collects the light-pole attribute values to apply in bulk, each paired with a checkbox that
 * marks whether the value should be changed. The constructor checks every box, and each box's
 * CheckedChanged handler enables or disables its label and input, so Select All and Select None
 * drive the same handlers. When OK is clicked, buttonCommit_Click copies the text of each checked
 * input into a public string field and sets a matching public bool flag. These public fields are
 * the dialog's only output, and they are filled in before the dialog closes with OK.
 */
namespace PoleDataManager {
    using System;
    using System.Windows.Forms;
    using LightPoleData;

    //Bentley DLL 
    using Bentley.Interop.MicroStationDGN;
    using Bentley.DgnPlatformNET;
    using Bentley.DgnPlatformNET.Elements;
    using Bentley.DgnPlatformNET.DgnEC;
    using Bentley.GeometryNET;
    using Bentley.MstnPlatformNET;
    using BCOM = Bentley.Interop.MicroStationDGN;

    public partial class FormBulkLightPole : Form {

        /// <summary>
        /// Each change flag records whether its value field below was selected when OK was clicked.
        /// All flags start false, and buttonCommit_Click only ever sets them to true, never back to
        /// false.
        /// </summary>
        public bool changePoleNumber = false;
        public bool changePoleOwner = false;
        public bool changeAlignment = false;
        public bool changeMaintainigAgency = false;
        public bool changePoleType = false;
        public bool changeFoundationType = false;
        public bool changeArmLength = false;
        public bool changeNumberLuminaires = false;
        public bool changeLuminaireAngle = false;
        public bool changeLuminaireType = false;
        public bool changeLuminaireMakeModel = false;
        public bool changeLuminaireLumens = false;
        public bool changeIESDistribution = false;
        public bool changeLuminaireCCT = false;
        public bool changeMountingHeight = false;
        public bool changeLuminaireTilt = false;
        public bool changeLuminaireWattage = false;
        public bool changeLoadCenterNumber = false;
        public bool changeCircuitNumber = false;
        public bool changePayitemNumber = false;
        public bool changeLuminaireVoltage = false;
        public bool changeArmRise = false;

        /// <summary>
        /// Value fields start as empty strings and receive the raw Text of their input on OK.
        /// Nothing here trims, parses or range-checks them, so text such as "abc" typed into the
        /// lumens box comes through unchanged.
        /// </summary>
        public string poleNumber = "";
        public string poleOwner = "";
        public string alignment = "";
        public string maintainingAgency = "";
        public string poleType = "";
        public string foundationType = "";
        public string armLength = "";
        public string luminaireAngle = "";
        public string numberLuminaires = "";
        public string luminaireType = "";
        public string luminaireMakeModel = "";
        public string luminaireLumens = "";
        public string iESDistribution = "";
        public string luminaireCCT = "";
        public string mountingHeight = "";
        public string luminaireTilt = "";
        public string luminaireWattage = "";
        public string luminaireVoltage = "";
        public string luminaireLoadCenterNumber = "";
        public string luminaireCircuitNumber = "";
        public string payitemNumber = "";
        public string armRise = "";

        /// <summary>
        /// The new boxes start unchecked, so checking each one after InitializeComponent changes
        /// its state and raises CheckedChanged. As a result every label and input is enabled and
        /// every field starts selected. The exact type test matches plain CheckBox instances only,
        /// and the loop sees only direct children of the form. Both hold for every checkbox the
        /// designer creates.
        /// </summary>
        public FormBulkLightPole() {
            InitializeComponent();
            foreach (Control c in this.Controls) {
                if (c.GetType() == typeof(CheckBox)) {
                    CheckBox newChk = (CheckBox)c;
                    newChk.Checked = true;
                }
            }
        }

        //select all checkboxes
         void buttonSelectAll_Click(object sender, EventArgs e) {
            // Setting Checked to a value it already has raises no CheckedChanged. Only boxes that
            // were unchecked run their handler and re-enable their label and input.
            foreach (Control c in this.Controls) {
                if (c.GetType() == typeof(CheckBox)) {
                    CheckBox newChk = (CheckBox)c;
                    newChk.Checked = true;
                }
            }
        }
        //deselect all checkboxes
         void buttonSelectNone_Click(object sender, EventArgs e) {
            // Each box that goes from checked to unchecked disables its label and input through
            // its handler. Clicking OK after Select None sets no flags, so every field keeps its
            // default.
            foreach (Control c in this.Controls) {
                if (c.GetType() == typeof(CheckBox)) {
                    CheckBox newChk = (CheckBox)c;
                    newChk.Checked = false;
                }
            }
        }
        //commit changes
        void buttonCommit_Click(object sender, EventArgs e) {
            // The OK button's DialogResult is OK, so the dialog closes after this handler returns.
            // Cancel has no Click handler, so cancelling leaves every flag false and every value
            // empty. Only the checkbox state is tested, not whether the input is filled in: a
            // checked field with blank text still sets its flag, with an empty string as the
            // value.
            if (checkBoxMaintainingAgency.Checked == true) {
                changeMaintainigAgency = true;
                maintainingAgency = textBoxMaintainingAgency.Text;
            }
            if (checkBoxFoundationType.Checked == true) {
                changeFoundationType = true;
                // Combo boxes are read through Text rather than SelectedItem, and the designer
                // leaves them editable. A typed value outside the list, for example "18'" for arm
                // length, is passed on exactly as typed.
                foundationType = comboBoxFoundationType.Text;
            }
            if (checkBoxArmLength.Checked == true) {
                changeArmLength = true;
                armLength = comboBoxArmLength.Text;
            }
            if (checkBoxArmRise.Checked == true) {
                changeArmRise = true;
                armRise = comboBoxArmRise.Text;
            }
            if (checkBoxMountingHeight.Checked == true) {
                changeMountingHeight = true;
                // Mounting height, like arm length and arm rise, keeps the feet-and-inches text
                // shown in the list, such as "30'". The value is not converted to a number.
                mountingHeight = comboBoxMountingHeight.Text;
            }
            if (checkBoxLuminaireAngle.Checked == true) {
                changeLuminaireAngle = true;
                // Angle, count, make/model, lumens, tilt, wattage, load center, circuit and agency
                // come from free text boxes. For these any string is accepted, including an empty
                // one.
                luminaireAngle = textBoxLuminaireAngle.Text;
            }
            if (checkBoxNumberLuminaires.Checked == true) {
                changeNumberLuminaires = true;
                numberLuminaires = textBoxNumberLuminaires.Text;
            }
            if (checkBoxLuminaireType.Checked == true) {
                changeLuminaireType = true;
                luminaireType = comboBoxLuminaireType.Text;
            }
            if (checkBoxLuminaireMakeModel.Checked == true) {
                changeLuminaireMakeModel = true;
                luminaireMakeModel = textBoxLuminaireMakeModel.Text;
            }
            if (checkBoxLuminaireLumens.Checked == true) {
                changeLuminaireLumens = true;
                luminaireLumens = textBoxLuminaireLumens.Text;
            }
            if (checkBoxIESDistribution.Checked == true) {
                changeIESDistribution = true;
                // The IES distribution items are the strings "1" through "5". The selected text is
                // stored, not the item's index.
                iESDistribution = comboBoxIESDistribution.Text;
            }
            // The CCT checkbox is named checkBoxLuminareCCT, and it pairs with comboBoxCCT and the
            // luminaireCCT field. Its list also includes the non-numeric entry "Wildlife", so this
            // value is not always a number.
            if (checkBoxLuminareCCT.Checked == true) {
                changeLuminaireCCT = true;
                luminaireCCT = comboBoxCCT.Text;
            }
            if (checkBoxLuminaireTilt.Checked == true) {
                changeLuminaireTilt = true;
                luminaireTilt = textBoxLuminaireTilt.Text;
            }
            if (checkBoxLuminaireWattage.Checked == true) {
                changeLuminaireWattage = true;
                luminaireWattage = textBoxLuminaireWattage.Text;
            }
            if (checkBoxLuminaireVoltage.Checked == true) {
                changeLuminaireVoltage = true;
                // The voltage is read from comboBoxVoltage, whose list holds "120", "240" and
                // "480". Typed text is accepted here too.
                luminaireVoltage = comboBoxVoltage.Text;
            }
            // The load center checkbox sets changeLoadCenterNumber and luminaireLoadCenterNumber
            // from textBoxLoadCenter. The names differ from the other luminaire pairs, so match
            // them by this code and not by prefix.
            if (checkBoxLuminaireLoadCenter.Checked == true) {
                changeLoadCenterNumber = true;
                luminaireLoadCenterNumber = textBoxLoadCenter.Text;
            }
            if (checkBoxCircuitNumber.Checked == true) {
                changeCircuitNumber = true;
                luminaireCircuitNumber = textBoxCircuitNumber.Text;
            }
        }

        //anable / disable boxes based on checkbox pressed...
        //foundation type
        void checkBoxFoundationType_CheckedChanged(object sender, EventArgs e) {
            // Each CheckedChanged handler ties one checkbox to its label and input and mirrors the
            // checked state into their Enabled property. Disabling an input does not clear its
            // text, so checking the box again brings back the earlier entry. That text is used on
            // OK only if the box is checked.
            if (checkBoxFoundationType.Checked == true) {
                labelFoundationType.Enabled = true;
                comboBoxFoundationType.Enabled = true;
            } else {
                labelFoundationType.Enabled = false;
                comboBoxFoundationType.Enabled = false;
            }
        }
        //arm length
         void checkBoxArmLength_CheckedChanged(object sender, EventArgs e) {
            if (checkBoxArmLength.Checked == true) {
                labelArmLength.Enabled = true;
                comboBoxArmLength.Enabled = true;
            } else {
                labelArmLength.Enabled = false;
                comboBoxArmLength.Enabled = false;
            }
        }
        //arm rise
         void checkBoxArmRise_CheckedChanged(object sender, EventArgs e) {
            if (checkBoxArmRise.Checked == true) {
                labelArmRise.Enabled = true;
                comboBoxArmRise.Enabled = true;
            } else {
                labelArmRise.Enabled = false;
                comboBoxArmRise.Enabled = false;
            }
        }
        /// <summary>
        /// The mounting height handler lacks a comment line but follows the same pattern, toggling
        /// labelMountingHeight and comboBoxMountingHeight together.
        /// </summary>
        void checkBoxMountingHeight_CheckedChanged(object sender, EventArgs e) {
            if (checkBoxMountingHeight.Checked == true) {
                labelMountingHeight.Enabled = true;
                comboBoxMountingHeight.Enabled = true;
            } else {
                labelMountingHeight.Enabled = false;
                comboBoxMountingHeight.Enabled = false;
            }
        }

        //qty luminaires
         void checkBoxNumberLuminaires_CheckedChanged(object sender, EventArgs e) {
            if (checkBoxNumberLuminaires.Checked == true) {
                labelNumberLuminaires.Enabled = true;
                textBoxNumberLuminaires.Enabled = true;
            } else {
                labelNumberLuminaires.Enabled = false;
                textBoxNumberLuminaires.Enabled = false;
            }
        }

        //luminaire type
         void checkBoxLuminaireType_CheckedChanged(object sender, EventArgs e) {
            if (checkBoxLuminaireType.Checked == true) {
                labelLuminaireType.Enabled = true;
                comboBoxLuminaireType.Enabled = true;
            } else {
                labelLuminaireType.Enabled = false;
                comboBoxLuminaireType.Enabled = false;
            }
        }

        //luminarie model
         void checkBoxLuminaireMakeModel_CheckedChanged(object sender, EventArgs e) {
            // The make/model checkbox drives labelMakeModel. Label names do not always match their
            // checkbox names, so the designer wiring is the reference for which label belongs to
            // which field.
            if (checkBoxLuminaireMakeModel.Checked == true) {
                labelMakeModel.Enabled = true;
                textBoxLuminaireMakeModel.Enabled = true;
            } else {
                labelMakeModel.Enabled = false;
                textBoxLuminaireMakeModel.Enabled = false;
            }
        }

        //luminaire lumens
         void checkBoxLuminaireLumens_CheckedChanged(object sender, EventArgs e) {
            if (checkBoxLuminaireLumens.Checked == true) {
                labelLumens.Enabled = true;
                textBoxLuminaireLumens.Enabled = true;
            } else {
                labelLumens.Enabled = false;
                textBoxLuminaireLumens.Enabled = false;
            }
        }

        //luminaire iesdistribution
         void checkBoxIESDistribution_CheckedChanged(object sender, EventArgs e) {
            if (checkBoxIESDistribution.Checked == true) {
                labelIESDistribution.Enabled = true;
                comboBoxIESDistribution.Enabled = true;
            } else {
                labelIESDistribution.Enabled = false;
                comboBoxIESDistribution.Enabled = false;
            }
        }

        //luminaire cct
         void checkBoxLuminareCCT_CheckedChanged(object sender, EventArgs e) {
            if (checkBoxLuminareCCT.Checked == true) {
                labelCCT.Enabled = true;
                comboBoxCCT.Enabled = true;
            } else {
                labelCCT.Enabled = false;
                comboBoxCCT.Enabled = false;
            }
        }

        //luminaire  tilt
         void checkBoxLuminaireTilt_CheckedChanged(object sender, EventArgs e) {
            if (checkBoxLuminaireTilt.Checked == true) {
                labelTilt.Enabled = true;
                textBoxLuminaireTilt.Enabled = true;
            } else {
                labelTilt.Enabled = false;
                textBoxLuminaireTilt.Enabled = false;
            }
        }

        //luminaire wattage
         void checkBoxLuminaireWattage_CheckedChanged(object sender, EventArgs e) {
            if (checkBoxLuminaireWattage.Checked == true) {
                labelLuminaireWattage.Enabled = true;
                textBoxLuminaireWattage.Enabled = true;
            } else {
                labelLuminaireWattage.Enabled = false;
                textBoxLuminaireWattage.Enabled = false;
            }
        }

        //luminaire voltage
         void checkBoxLuminaireVoltage_CheckedChanged(object sender, EventArgs e) {
            if (checkBoxLuminaireVoltage.Checked == true) {
                labelLuminaireVoltage.Enabled = true;
                comboBoxVoltage.Enabled = true;
            } else {
                labelLuminaireVoltage.Enabled = false;
                comboBoxVoltage.Enabled = false;
            }
        }

        //luminaire load center
         void checkBoxLuminaireLoadCenter_CheckedChanged(object sender, EventArgs e) {
            if (checkBoxLuminaireLoadCenter.Checked == true) {
                labelLoadCenterNumber.Enabled = true;
                textBoxLoadCenter.Enabled = true;
            } else {
                labelLoadCenterNumber.Enabled = false;
                textBoxLoadCenter.Enabled = false;
            }
        }

        //circuit num
         void checkBoxCircuitNumber_CheckedChanged(object sender, EventArgs e) {
            if (checkBoxCircuitNumber.Checked == true) {
                labelCircuitNumber.Enabled = true;
                textBoxCircuitNumber.Enabled = true;
            } else {
                labelCircuitNumber.Enabled = false;
                textBoxCircuitNumber.Enabled = false;
            }
        }

        //maintaining agency
         void checkBoxMaintainingAgency_CheckedChanged(object sender, EventArgs e) {
            // The maintaining agency row sits at the bottom of the form, below circuit number. Its
            // handler works like the others even though its tab order comes first.
            if (checkBoxMaintainingAgency.Checked == true) {
                labelMaintainingAgency.Enabled = true;
                textBoxMaintainingAgency.Enabled = true;
            } else {
                labelMaintainingAgency.Enabled = false;
                textBoxMaintainingAgency.Enabled = false;
            }
        }

        /// <summary>
        /// The luminaire angle row is wired in the designer like the other rows, and its checkbox
        /// is also included in the constructor, Select All and Select None loops. On OK it feeds
        /// changeLuminaireAngle and luminaireAngle.
        /// </summary>
        void checkBoxLuminaireAngle_CheckedChanged(object sender, EventArgs e) {
            if (checkBoxLuminaireAngle.Checked == true) {
                labelLuminaireAngle.Enabled = true;
                textBoxLuminaireAngle.Enabled = true;
            } else {
                labelLuminaireAngle.Enabled = false;
                textBoxLuminaireAngle.Enabled = false;
            }
        }
    }
}
