/*
 * Edits one sheet's title-block data in a dialog. The constructor fills the county and
 * professional-type lists and enables each group box from its flag. It then loads the professional
 * list and copies the incoming SheetInfo into the controls. While the dialog is open, picking a
 * professional or a professional type rewrites the professional fields and the F.A.C note. The OK
 * button, whose DialogResult is OK, builds a fresh SheetInfo from the controls into SheetInfoOut,
 * turning many blank fields and "N/A" counties into a single space.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using Bentley.DgnPlatformNET;
using PELTELIN.CADD.Common.Core;

namespace SheetInfo
{
    public partial class FormSingleSheet : Form
    {
        /// <summary>
        /// Replaced only by the OK click handler, so after Cancel the caller still sees this
        /// freshly constructed, unfilled object.
        /// </summary>
        public SheetInfo SheetInfoOut = new SheetInfo();

        /// <summary>
        /// The three flags only enable or disable group boxes; disabled groups are still populated
        /// and still read back by SaveSheetInfo.
        /// </summary>
        public FormSingleSheet(SheetInfo sheetInfo, bool projectItemTypeFound, bool professionalItemTypeFound, bool bridgeItemTypeFound)
        {
            InitializeComponent();
            //Get values for the professional type combo box
            List<string> professionalTypeList = SheetInfo.GetProfessionalTypes();
            foreach (string type in professionalTypeList)
            {
                comboBoxProfessionalType.Items.Add(type);
            }


            //Get counties for the county combo boxes
            //top county
            comboBoxTopCounty.Items.Add("N/A");
            // "N/A" is added before any county, so it sits at index 0 and is the selection a
            // county combo keeps until PopulateControls sets a sheet value.
            comboBoxTopCounty.Text = "N/A";
            foreach (CountyData county in SheetInfo.GetCountiesSortedByName())
            {
                comboBoxTopCounty.Items.Add(county.Name);
            }
            //middle county
            comboBoxMiddleCounty.Items.Add("N/A");
            comboBoxMiddleCounty.Text = "N/A";
            foreach (CountyData county in SheetInfo.GetCountiesSortedByName())
            {
                
                comboBoxMiddleCounty.Items.Add(county.Name);
            }
            // Only the middle county list ends with the extra "Districtwide" entry. SaveSheetInfo
            // passes it through unchanged, because only "N/A" is mapped to a space.
            comboBoxMiddleCounty.Items.Add("Districtwide");

            //bottom county
            comboBoxBottomCounty.Items.Add("N/A");
            comboBoxBottomCounty.Text = "N/A";
            foreach (CountyData county in SheetInfo.GetCountiesSortedByName())
            {
                comboBoxBottomCounty.Items.Add(county.Name);
            }
            
                




            if(projectItemTypeFound == true)
            {
                groupBoxProjectInfo.Enabled = true;
            }
            else
            {
                groupBoxProjectInfo.Enabled = false;
            }
            if(professionalItemTypeFound == true)
            {
                groupBoxProfessionalInfo.Enabled = true;
            }
            else
            {
                groupBoxProfessionalInfo.Enabled = false;
            }
            if(bridgeItemTypeFound == true)
            {
                groupBoxBridgeInfo.Enabled = true;
            }
            else
            {
                groupBoxBridgeInfo.Enabled = false;
            }

            textBoxSheetTitle.Visible = true;

            // Order matters here. Loading the professional list selects the "N/A" placeholder, and
            // through comboBoxProfessional_SelectedValueChanged that blanks every professional
            // field. PopulateControls must run afterwards so the sheet's stored professional
            // values overwrite those blanks.
            LoadProfessionalComboBox();
            PopulateControls(sheetInfo);

        }

        /// <summary>
        /// When LoadProfessionalComboBox clears the items, Text is empty and SelectedItem is null,
        /// so neither branch changes anything. Only choosing the placeholder, whose Name is "N/A",
        /// takes the clearing branch.
        /// </summary>
        private void comboBoxProfessional_SelectedValueChanged(object sender, EventArgs e)
        {
            //If a professional is selected, get the information for that certain professional and insert into the boxes
            if(comboBoxProfessional.Text != "N/A")
            {
                if (comboBoxProfessional.SelectedItem != null)
                {
                    // The cast holds because LoadProfessionalComboBox adds nothing but
                    // ProfessionalInfo objects.
                    ProfessionalInfo professionalInfo = (ProfessionalInfo)comboBoxProfessional.SelectedItem;
                    //pass the values to the form text boxes
                    textBoxProfessionalName.Text = professionalInfo.Name;
                    textBoxLicenseNumber.Text = professionalInfo.LicenseNumber;
                    textBoxCompanyName.Text = professionalInfo.Company;
                    textBoxStreet.Text = professionalInfo.Street;
                    textBoxCity.Text = professionalInfo.City;
                    textBoxState.Text = professionalInfo.State;
                    textBoxZip.Text = professionalInfo.Zip;
                    textBoxPhone.Text = professionalInfo.Phone;
                    textBoxFax.Text = professionalInfo.Fax;
                    // Selecting a type can fire comboBoxProfessionalType_SelectedIndexChanged,
                    // which sets the F.A.C note too. The next line sets it again from the same
                    // type either way.
                    comboBoxProfessionalType.SelectedItem = professionalInfo.ProfessionalType;
                    textBoxFACNote.Text = SheetInfo.GetFACNoteForProfessional(professionalInfo.ProfessionalType);
                }
            }
            else
            {
                // The hidden phone and fax boxes are cleared too, so SaveSheetInfo writes empty
                // strings for them.
                textBoxProfessionalName.Text = "";
                textBoxLicenseNumber.Text = "";
                textBoxCompanyName.Text = "";
                textBoxStreet.Text = "";
                textBoxCity.Text = "";
                textBoxState.Text = "";
                textBoxZip.Text = "";
                textBoxPhone.Text = "";
                textBoxFax.Text = "";
                textBoxFACNote.Text = "";
                comboBoxProfessionalType.SelectedItem = "N/A";
            }
            
            
        }

        /// <summary>
        /// Runs on user picks and on programmatic changes, so any change of type replaces whatever
        /// F.A.C note was typed or loaded.
        /// </summary>
        private void comboBoxProfessionalType_SelectedIndexChanged(object sender, EventArgs e)
        {
            string facNote = SheetInfo.GetFACNoteForProfessional(comboBoxProfessionalType.Text);
            textBoxFACNote.Text = facNote;
        }

        /// <summary>
        /// Rebuilds the list with a placeholder at index 0 followed by the loaded professionals.
        /// Setting SelectedIndex to 0 at the end raises the selection handler, so each reload also
        /// clears the professional fields.
        /// </summary>
        private void LoadProfessionalComboBox()
        {
            List<ProfessionalInfo> professionals = SheetInfo.LoadProfessionals();
            comboBoxProfessional.Items.Clear();
            //First define the default selection for the combo box, 'N/A'
            ProfessionalInfo professionalInfo = new ProfessionalInfo();
            // This Name is what comboBoxProfessional_SelectedValueChanged compares the combo's
            // Text against to decide to clear the fields.
            professionalInfo.Name = "N/A";
            comboBoxProfessional.Items.Add(professionalInfo);
            foreach (ProfessionalInfo professional in professionals)
            {
                comboBoxProfessional.Items.Add(professional);
            }
            //since this has a custom class, set the comboBox's display to the professional's name (a string)
            comboBoxProfessional.DisplayMember = "Name";
            
            //select the first index (N/A)
            comboBoxProfessional.SelectedIndex = 0;
        }

        /// <summary>
        /// Populates the fields of the form based off of the parsed sheet info
        /// </summary>
        /// <param name="sheetInfo">The sheet info to show</param>
        private void PopulateControls(SheetInfo sheetInfo)
        {
            //Start with sheet info
            textBoxSheetTitle.Text = sheetInfo.modelDescription;
            textBoxSheetNumber.Text = sheetInfo.sheetNumber;
            // sheetSequence is an integer, so a sequence of 0 shows as "0" rather than an empty
            // box.
            textBoxSheetSequence.Text = sheetInfo.sheetSequence.ToString();
            textBoxSheetTitle_Top.Text = sheetInfo.SheetTitle_Top;
            textBoxSheetTitle_Bottom.Text = sheetInfo.SheetTitle_Bottom;

            //Project
            textBoxFinancialProjectId.Text = sheetInfo.fpidNumber;
            textBoxRoadNumber.Text = sheetInfo.roadNumber;
            textBoxRoadwayID.Text = sheetInfo.roadwayID;
            // The county combos are drop-down lists, so their Text is meant to name an entry
            // already added in the constructor.
            comboBoxTopCounty.Text = sheetInfo.topCounty;
            comboBoxMiddleCounty.Text = sheetInfo.middleCounty;
            comboBoxBottomCounty.Text = sheetInfo.bottomCounty;

            //Professional
            textBoxProfessionalName.Text = sheetInfo.peName;
            textBoxLicenseNumber.Text = sheetInfo.peLicenseNumber;
            // If this text matches a list entry, the type combo's change handler can overwrite the
            // F.A.C note. Assigning textBoxFACNote further down ensures the sheet's stored note
            // wins.
            comboBoxProfessionalType.Text = sheetInfo.peType;
            textBoxCompanyName.Text = sheetInfo.companyName;
            textBoxStreet.Text = sheetInfo.companyStreet;
            textBoxCity.Text = sheetInfo.companyCity;
            textBoxState.Text = sheetInfo.companyState;
            textBoxZip.Text = sheetInfo.companyZip;
            textBoxPhone.Text = sheetInfo.companyPhone;
            textBoxFax.Text = sheetInfo.companyFax;
            textBoxFACNote.Text = sheetInfo.facNote;

            //Bridge
            textBoxBridgeNumber.Text = sheetInfo.bridgeNumber;
            textBoxBridgeDescription.Text = sheetInfo.projectDescription;
            textBoxBridgeDescriptionTop.Text = sheetInfo.projectDescriptionTop;
            textBoxBridgeDescriptionBottom.Text = sheetInfo.projectDescriptionBottom;
            textBoxDrawnBy.Text = sheetInfo.drawnBy;
            textBoxDrawnByDate.Text = sheetInfo.drawnByDate;
            textBoxDrawingCheckedBy.Text = sheetInfo.drawnCheckedBy;
            textBoxDrawingCheckedByDate.Text = sheetInfo.drawnCheckedByDate;
            textBoxDesignBy.Text = sheetInfo.designedBy;
            textBoxDesignByDate.Text = sheetInfo.designedByDate;
            textBoxDesignCheckedBy.Text = sheetInfo.designCheckedBy;
            textBoxDesignCheckedByDate.Text = sheetInfo.designCheckedByDate;

        }

        /// <summary>
        /// The designer gives this button DialogResult.OK, so the form closes with OK after this
        /// handler has stored the result.
        /// </summary>
        private void buttonOK_Click(object sender, EventArgs e)
        {
            //Save the values from the form to an object
            SheetInfoOut = SaveSheetInfo();
        }

        /// <summary>
        /// Builds a new SheetInfo rather than editing the one passed in. Members not assigned here
        /// keep whatever a new SheetInfo holds.
        /// </summary>
        private SheetInfo SaveSheetInfo()
        {
            SheetInfo sheetInfo = new SheetInfo();

            sheetInfo.modelDescription = textBoxSheetTitle.Text;
            // An empty top or bottom sheet title is stored as " "; any other text is copied as
            // typed.
            if (textBoxSheetTitle_Top.Text == "")
            {
                sheetInfo.SheetTitle_Top = " ";
            }
            else
            {
                sheetInfo.SheetTitle_Top = textBoxSheetTitle_Top.Text;
            }
            if (textBoxSheetTitle_Bottom.Text == "")
            {
                sheetInfo.SheetTitle_Bottom = " ";
            }
            else
            {
                sheetInfo.SheetTitle_Bottom = textBoxSheetTitle_Bottom.Text;
            }
            sheetInfo.sheetNumber = textBoxSheetNumber.Text;

            // Only an integer parse updates sheetSequence. For example, "7" stores 7, while "" or
            // "7a" leaves the value a new SheetInfo starts with.
            int parsed = 0;
            if(int.TryParse(textBoxSheetSequence.Text, out parsed))
            {
                sheetInfo.sheetSequence = parsed;
            }

            sheetInfo.fpidNumber = textBoxFinancialProjectId.Text;
            sheetInfo.roadNumber = textBoxRoadNumber.Text;
            sheetInfo.roadwayID = textBoxRoadwayID.Text;
            // The "N/A" choice becomes " "; any county name, or "Districtwide" for the middle
            // county, is stored as shown.
            if (comboBoxBottomCounty.Text == "N/A")
            {
                sheetInfo.bottomCounty = " ";
            }
            else
            {
                sheetInfo.bottomCounty = comboBoxBottomCounty.Text;

            }
            if (comboBoxTopCounty.Text == "N/A")
            {
                sheetInfo.topCounty = " ";
            }
            else
            {
                sheetInfo.topCounty = comboBoxTopCounty.Text;
            }
            if (comboBoxMiddleCounty.Text == "N/A")
            {
                sheetInfo.middleCounty = " ";
            }
            else
            {
                sheetInfo.middleCounty = comboBoxMiddleCounty.Text;
            }
            // Professional and company fields are copied as typed, with no blank-to-space mapping.
            // An empty name therefore stays an empty string.
            sheetInfo.peName = textBoxProfessionalName.Text;
            sheetInfo.peLicenseNumber = textBoxLicenseNumber.Text;
            sheetInfo.peType = comboBoxProfessionalType.Text;
            sheetInfo.companyName = textBoxCompanyName.Text;
            sheetInfo.companyStreet = textBoxStreet.Text;
            sheetInfo.companyCity = textBoxCity.Text;
            sheetInfo.companyState = textBoxState.Text;
            sheetInfo.companyZip = textBoxZip.Text;
            sheetInfo.companyPhone = textBoxPhone.Text;
            sheetInfo.companyFax = textBoxFax.Text;
            sheetInfo.facNote = textBoxFACNote.Text;
            //Blank fields are stored as a single space
            if(textBoxBridgeNumber.Text == "")
            {
                sheetInfo.bridgeNumber = " ";
            }
            else
            {
                 sheetInfo.bridgeNumber = textBoxBridgeNumber.Text;
            }
            if (textBoxBridgeDescription.Text == "")
            {
                sheetInfo.projectDescription = " ";
            }
            else
            {
                sheetInfo.projectDescription = textBoxBridgeDescription.Text;
            }
            if (textBoxBridgeDescriptionTop.Text ==  "")
            {
                sheetInfo.projectDescriptionTop = " ";
            }
            else
            {
                sheetInfo.projectDescriptionTop = textBoxBridgeDescriptionTop.Text;
            }
            
            // This block writes the space into the text box itself. The check below then sees " "
            // instead of "", and the else branch copies that space into projectDescriptionBottom.
            if(textBoxBridgeDescriptionBottom.Text == "")
            {
                textBoxBridgeDescriptionBottom.Text = " ";
            }
            else
            {
                textBoxBridgeDescriptionBottom.Text = textBoxBridgeDescriptionBottom.Text;
            }
            if (textBoxBridgeDescriptionBottom.Text == "")
            {
                sheetInfo.projectDescriptionBottom = " ";
            }
            else
            {
                sheetInfo.projectDescriptionBottom = textBoxBridgeDescriptionBottom.Text;
            }
            // Each drawn, checked and designed field, with its date, follows the same rule: ""
            // becomes " " and anything else is copied.
            if (textBoxDrawnBy.Text == "")
                {
                sheetInfo.drawnBy = " ";
            }
            else
            {
                sheetInfo.drawnBy = textBoxDrawnBy.Text;
            }
            if (textBoxDrawnByDate.Text == "")
            {
                sheetInfo.drawnByDate = " ";
            }
            else
            {
                sheetInfo.drawnByDate = textBoxDrawnByDate.Text;
            }
            if (textBoxDrawingCheckedBy.Text == "")
            {
                sheetInfo.drawnCheckedBy = " ";
            }
            else
            {
                sheetInfo.drawnCheckedBy = textBoxDrawingCheckedBy.Text;
            }
            if (textBoxDrawingCheckedByDate.Text == "")
            {
                sheetInfo.drawnCheckedByDate = " ";
            }
            else
            {
                sheetInfo.drawnCheckedByDate = textBoxDrawingCheckedByDate.Text;
            }
            if (textBoxDesignBy.Text == "")
            {
                sheetInfo.designedBy = " ";
            }
            else
            {
                sheetInfo.designedBy = textBoxDesignBy.Text;
            }
            if(textBoxDesignByDate.Text == "")
            {
                sheetInfo.designedByDate = " ";
            }
            else
            {
                sheetInfo.designedByDate = textBoxDesignByDate.Text;
            }
            if(textBoxDesignCheckedBy.Text == "")
            {
                sheetInfo.designCheckedBy = " ";
            }
            else
            {
                sheetInfo.designCheckedBy = textBoxDesignCheckedBy.Text;
            }
            if(textBoxDesignCheckedByDate.Text == "")
            {
                sheetInfo.designCheckedByDate = " ";
            }
            else
            {
                sheetInfo.designCheckedByDate = textBoxDesignCheckedByDate.Text;
            }

            if(textBoxSheetTitle_Top.Text == "")
            {
                sheetInfo.SheetTitle_Top = " ";
            }
            else
            {
                sheetInfo.SheetTitle_Top = textBoxSheetTitle_Top.Text;
            }

            if (textBoxSheetTitle_Bottom.Text == "")
            {
                sheetInfo.SheetTitle_Bottom = " ";
            }
            else
            {
                sheetInfo.SheetTitle_Bottom = textBoxSheetTitle_Bottom.Text;
            }

            return sheetInfo;

        }

        /// <summary>
        /// The hover handlers pop up the full text of the fields whose contents can be longer than
        /// the box shows.
        /// </summary>
        private void textBoxFACNote_MouseHover(object sender, EventArgs e)
        {
            toolTip1.Show(textBoxFACNote.Text, textBoxFACNote);
        }

        private void textBoxSheetTitleRoadway_MouseHover(object sender, EventArgs e)
        {
            toolTip1.Show(textBoxSheetTitle.Text, textBoxSheetTitle);
        }

        private void textBoxSheetTitleStructures_MouseHover(object sender, EventArgs e)
        {
            toolTip1.Show(textBoxSheetTitleStructures.Text, textBoxSheetTitleStructures);
        }

        private void textBoxBridgeDescription_MouseHover(object sender, EventArgs e)
        {
            toolTip1.Show(textBoxBridgeDescription.Text, textBoxBridgeDescription);
        }

        /// <summary>
        /// After SheetInfo.SetProfessionalFilePath runs, the list is reloaded. Because
        /// LoadProfessionalComboBox reselects "N/A", this also blanks the professional fields on
        /// the form.
        /// </summary>
        private void buttonSelectProfessional_Click(object sender, EventArgs e)
        {
            SheetInfo.SetProfessionalFilePath();
            LoadProfessionalComboBox();
        }

        /// <summary>
        /// Runs on every edit, including the assignment in PopulateControls. A 61-character title
        /// turns the box light pink, and 60 or fewer sets it back to white.
        /// </summary>
        private void textBoxSheetTitle_TextChanged(object sender, EventArgs e)
        {
            //Highlight sheet titles longer than 60 characters
            if (textBoxSheetTitle.TextLength > 60)
            {
                textBoxSheetTitle.BackColor = Color.LightPink;
            }
            else
            {
                textBoxSheetTitle.BackColor = Color.White;
            }

        }

        
    }
}
