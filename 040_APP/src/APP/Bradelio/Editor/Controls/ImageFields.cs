/*
 * Lets the user pick an image as a pair: a source (the "Images Folder" list or one of two named
 * image lists) and an image key within that source, with a preview shown in buttonItem1.
 * SetImageFields fills both combo boxes from stored values, LoadImageNames rebuilds the name list
 * for whichever source is selected, and GetImageSource and GetImageName read the choice back.
 * Changing either combo box refreshes the preview. It also asks the editor's ToolbarPanel, when
 * one exists, to resync its tree view and current tab.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Controls;
using DevComponents.Editors;

namespace APP.Bradelio.Editor.Controls
{
    internal class ImageFields : System.Windows.Forms.UserControl
    {
        /// <summary>
        /// Set by SetImageFields when a stored .ico name was swapped for a matching .png key, so
        /// callers can offer the user the choice to change the name back; every SetImageFields call
        /// resets it to false first.
        /// </summary>
        internal bool IMAGE_SOURCE_CONVERSION = false;

        private System.ComponentModel.IContainer components;

        #region Constuctors_Destructors

        /// <summary>
        /// Keeps the Application so the image lists and editor panels can be reached; App is
        /// assigned before InitializeComponent wires the event handlers that read it.
        /// </summary>
        internal ImageFields(Application app)
        {
            App = app;
            InitializeComponent();
        }
        #endregion

        #region Public members

        /// <summary>
        /// An empty image_source stands for the Images Folder, matching what GetImageSource writes
        /// back. For example, source "" and name "save.ico": if "save.png" is a key in
        /// Bradelio_Images_01, the fields become "[Bradelio_Images_01]" and "save.png";
        /// Bradelio_Images_02 is tried next, and "Images Folder" is used otherwise. A non-empty
        /// source is shown as given.
        /// </summary>
        internal void SetImageFields(string image_source, string image_name)
        {
            buttonItem1.Image = null;  // initially blank preview image box

            IMAGE_SOURCE_CONVERSION = false;
            if (image_source == "")
            {
                // if image name sourced from a png found in one of Bradelio's image lists with a .ico file name of the same name, named with the .png file extension instead of the .ico
                if (image_name.ToLower().EndsWith(".ico"))
                {
                    string image_name_png = image_name.Replace(".ico", ".png");
                    if (App.Images.Bradelio_Images_01.Images.ContainsKey(image_name_png))
                    {
                        image_source = "[Bradelio_Images_01]";
                        image_name = image_name_png;
                        // need to give user a chance to change the Image Name from the .png to the .ico image name
                        IMAGE_SOURCE_CONVERSION = true;
                    }
                    else if (App.Images.Bradelio_Images_02.Images.ContainsKey(image_name_png))
                    {
                        image_source = "[Bradelio_Images_02]";
                        image_name = image_name_png;
                        // need to give user a chance to change the Image Name from the .png to the .ico image name
                        IMAGE_SOURCE_CONVERSION = true;
                    }
                }

                // populate the Images Folder Image Source with the Contents of the Bradelio Images Folder
                if (image_source == "") image_source = "Images Folder";
            }

            // Setting the text of this DropDownList combo selects the matching entry, which can
            // raise cboImageSource_SelectedIndexChanged and clear the name. That is why the name
            // is set only after the list is reloaded below.
            cboImageSource.Text = image_source;

            // Loaded here as well, because when the selection does not change no event fires to
            // reload the list.
            LoadImageNames();

            cboImageName.Text = image_name;
        }

        /// <summary>
        /// Inverse of the default in SetImageFields: "Images Folder" is returned as an empty
        /// string, and any other source is returned by its text.
        /// </summary>
        internal string GetImageSource()
        {
            string image_source = "";

            if (cboImageSource.Text != "Images Folder") image_source = cboImageSource.Text;
            
            return image_source;
        }

        internal string GetImageName()
        {
            return cboImageName.Text;
        }
        #endregion

        #region  Private Functions

        /// <summary>
        /// Clears the items and images first, so a source text that matches none of the three lists
        /// leaves an empty name box with no images.
        /// </summary>
        private void LoadImageNames()
        {
            cboImageName.Items.Clear();

            cboImageName.Images = null;

            ImageList image_list = null;

            if (cboImageSource.Text == "Images Folder") image_list = App.Images.Images_Folder;

            if (cboImageSource.Text == "[Bradelio_Images_01]") image_list = App.Images.Bradelio_Images_01;

            if (cboImageSource.Text == "[Bradelio_Images_02]") image_list = App.Images.Bradelio_Images_02;

            if (image_list == null) return;

            cboImageName.Images = image_list;

            // populate the Image Name combobox with the Keys of the selected Image List
            int image_count = 0;
            foreach (string image_key in image_list.Images.Keys)
            {
                ComboItem item = new DevComponents.Editors.ComboItem();
                item.Text = image_key;
                // Counts in the order the Keys are enumerated, which follows the ImageList's image
                // indexes, so each entry draws its own image.
                item.ImageIndex = image_count;  // ComboItem needs this to load associated images

                cboImageName.Items.Add(item);

                image_count += 1;
            }
        }
        #endregion

        #region Event Handlers

        /// <summary>
        /// A new source makes the old name meaningless, so the name and preview are cleared before
        /// the list is rebuilt for the new source.
        /// </summary>
        private void cboImageSource_SelectedIndexChanged(object sender, EventArgs e)
        {
            cboImageName.Text = "";  // initialize the Image Name textbox

            buttonItem1.Image = null;

            LoadImageNames();

            if (App.Editor.ToolbarPanel != null)
            {
                App.Editor.ToolbarPanel.SynchTreeView();  // Synch the Toolbar or Button TreeView
                App.Editor.ToolbarPanel.UpdateCurrentTab();
            }
        }

        /// <summary>
        /// Looks up the preview by key in the current source's list; a key absent from the
        /// ImageList yields no image, which leaves the preview blank.
        /// </summary>
        private void cboImageName_SelectedIndexChanged(object sender, EventArgs e)
        {
            buttonItem1.Image = null;  // initially blank preview image box

            if (cboImageSource.Text == "Images Folder")
            {
                buttonItem1.Image = App.Images.Images_Folder.Images[cboImageName.Text];
            }

            if (cboImageSource.Text == "[Bradelio_Images_01]")
            {
                buttonItem1.Image = App.Images.Bradelio_Images_01.Images[cboImageName.Text];
            }

            if (cboImageSource.Text == "[Bradelio_Images_02]")
            {
                buttonItem1.Image = App.Images.Bradelio_Images_02.Images[cboImageName.Text];
            }

            if (App.Editor.ToolbarPanel != null)
            {
                App.Editor.ToolbarPanel.SynchTreeView();  // Synch the Toolbar or Button TreeView
                App.Editor.ToolbarPanel.UpdateCurrentTab();
            }

        }
        #endregion
        #region Designer generated code
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Only managed disposal releases the components container; base.Dispose runs in either
            // case.
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }

            base.Dispose(disposing);
        }

        #region Component Designer generated code
        private void InitializeComponent()
        {
            this.openFileDialog1 = new System.Windows.Forms.OpenFileDialog();
            this.cboImageSource = new System.Windows.Forms.ComboBox();
            this.lblImage = new System.Windows.Forms.Label();
            this.label5 = new System.Windows.Forms.Label();
            this.bar1 = new DevComponents.DotNetBar.Bar();
            this.buttonItem1 = new DevComponents.DotNetBar.ButtonItem();
            this.cboImageName = new DevComponents.DotNetBar.Controls.ComboBoxEx();
            this.label1 = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.bar1)).BeginInit();
            this.SuspendLayout();
            // 
            // openFileDialog1
            // 
            this.openFileDialog1.FileName = "openFileDialog1";
            // 
            // cboImageSource
            // 
            this.cboImageSource.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboImageSource.FormattingEnabled = true;
            this.cboImageSource.Items.AddRange(new object[] {
            "Images Folder",
            "[Bradelio_Images_01]",
            "[Bradelio_Images_02]"});
            this.cboImageSource.Location = new System.Drawing.Point(66, 18);
            this.cboImageSource.Name = "cboImageSource";
            this.cboImageSource.Size = new System.Drawing.Size(176, 21);
            this.cboImageSource.TabIndex = 88;
            this.cboImageSource.SelectedIndexChanged += new System.EventHandler(this.cboImageSource_SelectedIndexChanged);
            // 
            // lblImage
            // 
            this.lblImage.Location = new System.Drawing.Point(250, 0);
            this.lblImage.Name = "lblImage";
            this.lblImage.Size = new System.Drawing.Size(88, 16);
            this.lblImage.TabIndex = 86;
            this.lblImage.Text = "Image Name";
            // 
            // label5
            // 
            this.label5.Location = new System.Drawing.Point(0, 0);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(47, 16);
            this.label5.TabIndex = 87;
            this.label5.Text = "Image";
            // 
            // bar1
            // 
            this.bar1.CanAutoHide = false;
            this.bar1.CanCustomize = false;
            this.bar1.CanDockBottom = false;
            this.bar1.CanDockLeft = false;
            this.bar1.CanDockRight = false;
            this.bar1.CanDockTab = false;
            this.bar1.CanDockTop = false;
            this.bar1.CanReorderTabs = false;
            this.bar1.CanUndock = false;
            this.bar1.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.buttonItem1});
            this.bar1.Location = new System.Drawing.Point(1, 16);
            this.bar1.Name = "bar1";
            this.bar1.PaddingLeft = 4;
            this.bar1.RoundCorners = false;
            this.bar1.Size = new System.Drawing.Size(428, 25);
            this.bar1.Stretch = true;
            this.bar1.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2003;
            this.bar1.TabIndex = 89;
            this.bar1.TabStop = false;
            this.bar1.Text = "bar1";
            // 
            // buttonItem1
            // 
            this.buttonItem1.CanCustomize = false;
            this.buttonItem1.ImagePaddingHorizontal = 6;
            this.buttonItem1.Name = "buttonItem1";
            this.buttonItem1.ShowSubItems = false;
            // 
            // cboImageName
            // 
            this.cboImageName.DisplayMember = "Text";
            this.cboImageName.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
            this.cboImageName.FormattingEnabled = true;
            this.cboImageName.ItemHeight = 16;
            this.cboImageName.Location = new System.Drawing.Point(252, 17);
            this.cboImageName.MaxDropDownItems = 25;
            this.cboImageName.Name = "cboImageName";
            this.cboImageName.Size = new System.Drawing.Size(176, 22);
            this.cboImageName.TabIndex = 90;
            this.cboImageName.SelectedIndexChanged += new System.EventHandler(this.cboImageName_SelectedIndexChanged);
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(65, 0);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(84, 16);
            this.label1.TabIndex = 91;
            this.label1.Text = "Image Source";
            // 
            // ImageFields
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.LightSteelBlue;
            this.Controls.Add(this.label1);
            this.Controls.Add(this.cboImageName);
            this.Controls.Add(this.cboImageSource);
            this.Controls.Add(this.bar1);
            this.Controls.Add(this.lblImage);
            this.Controls.Add(this.label5);
            this.Name = "ImageFields";
            this.Size = new System.Drawing.Size(429, 42);
            ((System.ComponentModel.ISupportInitialize)(this.bar1)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion
        #endregion

        #region Declarations

        /// <summary>
        /// Set once in the constructor and read by every image lookup and event handler.
        /// </summary>
        private Application App;

        private System.Windows.Forms.OpenFileDialog openFileDialog1;
        private System.Windows.Forms.ComboBox cboImageSource;
        private System.Windows.Forms.Label lblImage;
        private System.Windows.Forms.Label label5;
        private DevComponents.DotNetBar.Bar bar1;
        private DevComponents.DotNetBar.ButtonItem buttonItem1;
        private DevComponents.DotNetBar.Controls.ComboBoxEx cboImageName;
        private System.Windows.Forms.Label label1;
        #endregion
    }
}
