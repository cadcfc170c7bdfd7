/*
 * Builds a form for one item at run time from field definitions in the application's global XML
 * document. SelectFieldNodes finds the Field nodes of a named category. BuildDynamicItemFields
 * clears a panel and adds a label and an input control for each field, stacking them one
 * label-height apart and filling each from the item node's matching Fields/Field value. The needed
 * width and height are written into the panel's Tag as text.
 */
using System;
using System.IO;
using System.Windows.Forms;
using System.Xml;
using BRIVABEX.Helpers;

namespace APP.Landscape.Methods
{
    class BuildMethods
    {

        private Application App;

        /// <summary>
        /// SelectFieldNodes reads its GlobalDocument through this application object.
        /// </summary>
        internal BuildMethods(Application app)
        {
            App = app;
        }
        internal void BuildDynamicItemFields(Panel panelSettings, XmlNode item_node, string category_name, bool allow_edit)
        {
            int tabNum=0;  //# of components;
            int topPos = 7;  //top offset;
            int LeftOffset = 10; //horizontal positions adjustments (not from Left of form, but from Left of Panel
            int labelHeight = 0;
            int spaceNeeded = 0;
            // Clearing first means a new call replaces the previous item's controls instead of
            // adding to them.
            panelSettings.Controls.Clear();  //reset

            //get all needed columns for the specific category from the Global Document
            XmlNodeList nodeFields = SelectFieldNodes(category_name);


            //get a sense of the control's height variables first
            Label thisLbl = new Label();
            // The default height of a new Label sets both the height of every control and the
            // vertical step between rows.
            labelHeight = thisLbl.Height;

            foreach (XmlNode nd in nodeFields)
            {

                //get properties from the Global Document specific to the Field parameters
                string fldName = XmlHelper.GetAttributeValue(nd, "name");
                string fldType = XmlHelper.GetAttributeValue(nd, "type");
                string fldAdhocName = XmlHelper.GetAttributeValue(nd, "adhoc_name");
                string fldWidth = XmlHelper.GetAttributeValue(nd, "col_width");
                string fldShow = XmlHelper.GetAttributeValue(nd, "show_in_datagrid");
                string fldUserEdit = XmlHelper.GetAttributeValue(nd, "useredit");

                //get any attributes (passed from the Feature's XML with the specific fld)
                string fldAttValue = XmlHelper.GetAttributeValue(item_node, "./Fields/Field[@name='" + fldName + "']", "value");

                // Upper-casing makes the type checks below case-insensitive. A type other than
                // TEXT, NUMBER, BOOLEAN or TEXTLIST gets a label but no input control.
                fldType = fldType.ToUpper();
                int wid = 0;
                bool userEdit = false;
                try
                {
                    // A missing or non-numeric col_width leaves wid at 0, so the input control has
                    // zero width.
                    wid = int.Parse(fldWidth);
                }
                catch { } //Invalid Field config file;  width is not a number

                try
                {
                    bool.Parse(fldShow);
                }
                catch { } //Invalid Field config file;  Show is not a boolean Value

                try
                {
                    userEdit = bool.Parse(fldUserEdit);
                }
                catch { } //Invalid Field config file;  UserEdit is not a boolean Value


                bool disableControl;
           
                // tabNum counts fields from 1 and is used as the suffix of each control's Name.
                // For example, the third field gets lbl_3 and txt_3.
                tabNum = tabNum + 1;

                //label (field name) setup
                Label lbl = new Label();
                lbl.Text = fldName;
                lbl.Name = "lbl_" + tabNum.ToString().Trim();
                lbl.Left = 10;
                lbl.Top = topPos;
                lbl.Width = 140;
                lbl.Height = labelHeight;
                lbl.SendToBack();
                lbl.Tag = fldAdhocName;

                panelSettings.Controls.Add(lbl);

                LeftOffset = 150;
                // With col_width 200, this row needs 200 + 150 + 10 = 360 pixels, and spaceNeeded
                // keeps the largest such sum.
                if (wid + LeftOffset + 10 > spaceNeeded)
                {
                    spaceNeeded = wid + LeftOffset + 10;
                }

                // A field is editable only when both useredit and allow_edit are true. Otherwise
                // userEdit is set to false, so check boxes and combo boxes are disabled as well.
                if (userEdit == true)
                {
                    if (allow_edit == true)
                    {
                        disableControl = false;
                    }
                    else
                    {
                        userEdit=false;
                        disableControl=true;
                    }
                }
                else
                {
                    disableControl = true;
                }

                if (fldType == "TEXT" || fldType == "NUMBER")
                {
                    //textbox
                    TextBox txt = new TextBox();
                    txt.Name = "txt_" + tabNum.ToString().Trim();
                    txt.Left = LeftOffset;
                    txt.Top = topPos;
                    txt.Width = wid;
                    txt.Height = labelHeight;
                    // Text boxes are set read-only rather than disabled.
                    txt.ReadOnly = disableControl;
                    txt.Text = fldAttValue;
                    txt.Tag = fldAdhocName;

                    panelSettings.Controls.Add(txt);
                    
                }

                if (fldType == "BOOLEAN")
                {
                    CheckBox chk = new CheckBox();
                    chk.Name = "chk_" + tabNum.ToString().Trim();
                    chk.Top = topPos;
                    chk.Left = LeftOffset;
                    chk.Height = labelHeight;
                    chk.Enabled = userEdit;
                    chk.Checked = false;
                    chk.Tag = fldAdhocName;
                    try {
                        // A missing or non-boolean value leaves the box unchecked.
                        chk.Checked = bool.Parse(fldAttValue);
                    }
                    catch {} //Bad Configuration File, non-Boolean Value.
                    
                    panelSettings.Controls.Add(chk);

                }
                if (fldType == "TEXTLIST")
                {
                    //Combobox

                    ComboBox cbo = new ComboBox();
                    cbo.Name = "cbo_" + tabNum.ToString().Trim();
                    cbo.Left = LeftOffset;
                    cbo.Top = topPos;
                    cbo.Width = wid;
                    cbo.Height = labelHeight;
                    cbo.Enabled =userEdit;
                    // The stored value goes into the combo box's text before its options are added
                    // from the field's Options/Option nodes.
                    cbo.Text = fldAttValue;
                    cbo.Tag = fldAdhocName;

                    //lookup parameters;
                    XmlNodeList selNodes = nd.SelectNodes("./Options/Option");

                    foreach (XmlNode selNd in selNodes)
                    {
                        cbo.Items.Add(selNd.InnerText);
                    }
                    panelSettings.Controls.Add(cbo);

                }
                // Each field adds exactly one label height, so after n fields topPos is 7 + n ×
                // labelHeight.
                topPos = topPos + labelHeight;

            }
            // The Tag holds "width, height" as text. For example, three fields with label height
            // 23 and a widest col_width of 200 give "360, 76".
            panelSettings.Tag = spaceNeeded.ToString() + ", " + topPos.ToString();
        }
        internal XmlNodeList SelectFieldNodes(string category_name)
        {
            string XPath;
            XmlNodeList Fields=null;

            try
            {
                XPath = "/LandscapeGlobalDocument/Categories/Category[@name='" + category_name + "']";
                XPath = XPath + "/Fields/Field";
                // If the query throws, the catch leaves Fields null, and null is what gets
                // returned.
                Fields = App.GlobalDocument.SelectNodes(XPath);
            }
            catch
            {
                //landscape global document Fields not defined;
            }
            return Fields;
        }
    }

}
