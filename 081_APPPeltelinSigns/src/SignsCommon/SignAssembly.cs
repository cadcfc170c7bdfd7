/*
 * Stores a road-sign assembly: its panels, one post and a structure string. The assembly can be
 * written to and read back from an XML file, and its total area and widest row can be worked out.
 * XMLSave builds the XML document, asks for a path through a save dialog and writes the file.
 * XMLOpen checks the document with IsValidXML, rebuilds the panels and post, then derives the
 * structure from what it found. When asked to, XMLOpen also copies the stored label settings into
 * the user settings. Property setters raise PropertyChanged, and any change to the panel
 * collection raises it for Area.
 */
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using System.Xml.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Dralelin.Properties;
using Common;

namespace SignsCommon
{
    /// <summary>
    /// Holds the panels and post of one assembly and notifies bound views of changes to the post,
    /// the structure, the names and, through the panel collection, the area.
    /// </summary>
    public class SignAssembly: INotifyPropertyChanged
    {
        /// <summary>
        /// The constructor subscribes to this collection so that adding or removing panels raises a
        /// change for Area.
        /// </summary>
        ObservableCollection<SignPanel> panels = new ObservableCollection<SignPanel>();

        /// <summary>
        /// The four structure values that Structure is compared against by the Is* properties and
        /// set by XMLOpen; Structure holds any string, so a value outside these makes every Is*
        /// property false.
        /// </summary>
        public const string PanelAndPost = "Panel and Post";
        public const string PanelOnly = "Panel Only";
        public const string PanelAndPostCombined = "Panel and Post Combined";
        public const string PostOnly = "Post Only";

        /// <summary>
        /// Copy carries this value over, but XMLSave does not write it and XMLOpen does not read it
        /// back.
        /// </summary>
        private DateTime createdTime;
        private SignPost post;
        private string structure;
        /// <summary>
        /// Kept in step with Structure by the Structure setter, but can also be set on its own
        /// through Combined or directly by XMLOpen.
        /// </summary>
        private bool combined;
        private string displayName;
        private string name;

        #region Methods

        #region XML

		//Save settings file
		public static void XMLSave(SignAssembly assembly)
		{
			// Any exception while building or writing the file is only logged, so the caller gets
			// no sign that nothing was written.
			try
			{
				XDocument xeml = new XDocument();
				XElement asbly = new XElement("Assembly");
				xeml.Add(asbly);

				XElement panels = new XElement("Panels");
				asbly.Add(panels);

				// Each panel becomes a Panel element whose child names match the ones XMLOpen
				// reads back, so renaming one here breaks loading of new files.
				foreach (SignPanel p in assembly.Panels)
				{
					XElement panel = new XElement("Panel");
					panels.Add(panel);

					panel.Add(new XElement("Front", p.Front));
					panel.Add(new XElement("BlockLibrary", p.BlockLibrary));
					panel.Add(new XElement("BlockName", p.BlockName));
					panel.Add(new XElement("PanelDescription", p.PanelDescription));
					panel.Add(new XElement("Location", p.Location));
					panel.Add(new XElement("Application", p.Application));
					panel.Add(new XElement("PanelClass", p.PanelClass));
					panel.Add(new XElement("PanelName", p.PanelName));
					panel.Add(new XElement("PanelSize", p.PanelSize));
					panel.Add(new XElement("State", p.State));
					panel.Add(new XElement("PayName", p.PayName));
					panel.Add(new XElement("PayItem", p.PayItem));

					XElement fields = new XElement("Fields");
					panel.Add(fields);
					// Only the six slots 0 to 5 are written, and only the used ones, as elements
					// named Field0 to Field5. XMLOpen marks a slot used only when its element is
					// present, so unused slots come back unused.
					for (int i = 0; i < 6; i++)
					{
						if (p.FieldsUsed[i])
						{
							fields.Add(new XElement("Field" + i, p.Fields[i]));
						}
					}
				}

				// The Post element is written only when the post has a pay name. Without it,
				// XMLOpen finds no Post and loads the assembly as Panel Only, which also drops
				// Combined because that flag is stored inside Post.
				if (!string.IsNullOrWhiteSpace(assembly.Post.PayName))
				{
					XElement post = new XElement("Post");
					asbly.Add(post);

					post.Add(new XElement("Installation", assembly.Post.Installation));
					post.Add(new XElement("Mounting", assembly.Post.Mounting));
					post.Add(new XElement("State", assembly.Post.State));
					post.Add(new XElement("SignType", assembly.Post.SignType));
					post.Add(new XElement("Option", assembly.Post.Option));
					post.Add(new XElement("PayItem", assembly.Post.PayItem));
					post.Add(new XElement("PayName", assembly.Post.PayName));
					post.Add(new XElement("BlockName", assembly.Post.BlockName));
					post.Add(new XElement("Combined", assembly.Combined));
				}

                //Label settings
                XElement labelConfig = new XElement("Label");
                // Saves a copy of the current label settings with the assembly so that XMLOpen can
                // restore them when its loadSettings argument is true.
                asbly.Add(labelConfig);

                XElement genConfig = new XElement("General");
                labelConfig.Add(genConfig);
                genConfig.Add(new XElement("Shapes", Settings.Default.userAddLabelShapes));
                genConfig.Add(new XElement("Group", Settings.Default.userGroupPanels));
                genConfig.Add(new XElement("Drag", Settings.Default.userLabelDrag));
                genConfig.Add(new XElement("Style", Settings.Default.userLabelTextStyle));

                XElement panelConfig = new XElement("Panel");
                labelConfig.Add(panelConfig);
                panelConfig.Add(new XElement("Name", Settings.Default.userLabelPanelName));
                panelConfig.Add(new XElement("Size", Settings.Default.userLabelPanelSize));
                panelConfig.Add(new XElement("State", Settings.Default.userLabelPanelState));
                panelConfig.Add(new XElement("Layer", Settings.Default.userLabelPanelLayer));
                // The spacing doubles are written through XElement, which formats them
                // culture-independently, matching the invariant-culture parse in XMLOpen.
                panelConfig.Add(new XElement("Spacing", Settings.Default.userLabelPanelSpacing));

                XElement postConfig = new XElement("Post");
                labelConfig.Add(postConfig);
                postConfig.Add(new XElement("PayItem", Settings.Default.userLabelPostPayItem));
                postConfig.Add(new XElement("Station", Settings.Default.userLabelPostStation));
                postConfig.Add(new XElement("State", Settings.Default.userLabelPostState));
                postConfig.Add(new XElement("Layer", Settings.Default.userLabelPostLayer));
                postConfig.Add(new XElement("Spacing", Settings.Default.userLabelPostSpacing));

                SaveFileDialog Bsave = new SaveFileDialog();
				
                Bsave.Title = "Save Assembly";
                Bsave.DefaultExt = ".xml";
                Bsave.Filter = "XML |*.xml";
                Bsave.AddExtension = true;
                
                Bsave.InitialDirectory = Settings.Default.userBrowse;

                // A cancelled dialog returns before anything is written, and the document built
                // above is discarded.
                if (Bsave.ShowDialog() != DialogResult.OK)
                {
                    return;
                }

                xeml.Save(Bsave.FileName);

            }
			catch (Exception ex)
			{
				LogUtility.Log("SignAssembly - XMLSave: " + ex.Message);
			}
		}

		//Open settings file
		public static SignAssembly XMLOpen(string fileName, bool loadSettings)
		{
            // Every failure path returns null: a file that won't parse, a failed check, a missing
            // required element, or an exception caught below.
            try
            {
                SignAssembly assembly = new SignAssembly();

                // Derives the assembly name from the file name by taking the text after the last
                // backslash and dropping the last four characters. For example, C:\Signs\Stop.xml
                // gives Stop.xml and then Stop. A shorter name throws, and the outer catch turns
                // that into null.
                string sign = fileName.Substring(fileName.LastIndexOf('\\') + 1);
                sign = sign.Substring(0, sign.Length - 4);
                assembly.Name = sign;
                // Sets the field rather than the property, so no change event is raised here; the
                // new object has no subscribers yet anyway.
                assembly.displayName = sign;

                //Load XML document
                XDocument xeml = null;
                try
                {
                    xeml = XDocument.Load(fileName);
                }
                catch
                {
                    return null;
                }

                // Rejects documents that lack Panels or any required panel element before the
                // reads below call Value on those elements.
                if (!IsValidXML(xeml))
                {
                    return null;
                }

                XElement asblyE = xeml.Root;
                if (asblyE == null)
                {
                    return null;
                }

                //Add Panels
                XElement panelsE = asblyE.Element("Panels");
                if (panelsE == null)
                {
                    return null;
                }

                foreach (XElement pE in panelsE.Elements())
                {
                    SignPanel panel = new SignPanel();

                    // Booleans are read case-insensitively, so both the XElement output "true" and
                    // "True" count as true; anything else is false.
                    panel.Front = pE.Element("Front").Value.ToLower() == "true";
                    panel.BlockLibrary = pE.Element("BlockLibrary").Value;
                    panel.BlockName = pE.Element("BlockName").Value;
                    panel.PanelDescription = pE.Element("PanelDescription").Value;
                    panel.Location = pE.Element("Location").Value;
                    panel.Application = pE.Element("Application").Value;
                    panel.PanelClass = pE.Element("PanelClass").Value;
                    panel.PanelName = pE.Element("PanelName").Value;
                    panel.PanelSize = pE.Element("PanelSize").Value;
                    panel.State = pE.Element("State").Value;

                    //Panel Only Pay Item
                    //populated a string with the pay items because some tools are referencing the whole string for panel only structures.
                    //needed something in the "Panel and Post" like situation so I can reference it in the count to grab the first two characters for differentiation prefixes.

                    if (pE.Element("PayName") != null)
                    {
                        panel.PayName = pE.Element("PayName").Value;
                    }
                    else
                    {
                        panel.PayName = string.Empty;
                    }

                    if (pE.Element("PayItem") != null)
                    {
                        panel.PayItem = pE.Element("PayItem").Value;
                    }
                    else
                    {
                        panel.PayItem = string.Empty;
                    }

                    // Built only when both parts are non-empty. For example, pay name A and pay
                    // item B give "A - B"; otherwise PanelOnlyPayItem keeps whatever the new
                    // SignPanel started with.
                    if (!string.IsNullOrEmpty(panel.PayName) && !string.IsNullOrEmpty(panel.PayItem))
                    {
                        panel.PanelOnlyPayItem = panel.PayName + " - " + panel.PayItem;
                    }

                    //Read fields
                    foreach (var fE in pE.Element("Fields").Elements())
                    {
                        // Takes the last character of the element name as the slot index, so
                        // Field3 maps to slot 3. Names ending in anything other than 0 to 5 are
                        // skipped, and a later element for the same digit overwrites an earlier
                        // one.
                        var fieldKey = fE.Name.ToString()[fE.Name.ToString().Length - 1];

                        switch (fieldKey)
                        {
                            case '0':
                                panel.Fields[0] = fE.Value;
                                panel.FieldsUsed[0] = true;
                                break;
                            case '1':
                                panel.Fields[1] = fE.Value;
                                panel.FieldsUsed[1] = true;
                                break;
                            case '2':
                                panel.Fields[2] = fE.Value;
                                panel.FieldsUsed[2] = true;
                                break;
                            case '3':
                                panel.Fields[3] = fE.Value;
                                panel.FieldsUsed[3] = true;
                                break;
                            case '4':
                                panel.Fields[4] = fE.Value;
                                panel.FieldsUsed[4] = true;
                                break;
                            case '5':
                                panel.Fields[5] = fE.Value;
                                panel.FieldsUsed[5] = true;
                                break;
                        }
                    }

                    assembly.Panels.Add(panel);
                }

                //Add Post
                XElement postE = asblyE.Element("Post");
                // Post elements are read without null checks, so a Post missing any of the first
                // eight children throws and the whole load returns null.
                if (postE != null)
                {
                    assembly.Post.Installation = postE.Element("Installation").Value;
                    assembly.Post.Mounting = postE.Element("Mounting").Value;
                    assembly.Post.State = postE.Element("State").Value;
                    assembly.Post.SignType = postE.Element("SignType").Value;
                    assembly.Post.Option = postE.Element("Option").Value;
                    assembly.Post.PayItem = postE.Element("PayItem").Value;
                    assembly.Post.PayName = postE.Element("PayName").Value;
                    assembly.Post.BlockName = postE.Element("BlockName").Value;
                    if (postE.Element("Combined") != null)
                    {
                        assembly.Combined = postE.Element("Combined").Value.ToLower() == "true";
                    }
                    else
                    {
                        // Sets the field directly so that an older file without a Combined element
                        // loads as not combined.
                        assembly.combined = false;
                    }
                    
                }
                // The structure is inferred from the file, not stored in it: combined wins, then
                // the presence of a Post element, otherwise Panel Only. Post Only is never
                // produced here. The first branch assigns the field, leaving Combined as already
                // read.
                if (assembly.combined)
                {
                    assembly.structure = PanelAndPostCombined;
                }
                else if (postE != null)
                {
                    // Through the property, so Combined is recomputed as false, which agrees with
                    // the branch taken.
                    assembly.Structure = PanelAndPost;
                }
                else
                {
                    assembly.Structure = PanelOnly;
                }

                // Overwrites the user's current label settings. A missing Label section or child
                // throws, and any settings assigned before the failing read keep their new values
                // while the load returns null.
                if (loadSettings)
                {
                    XElement labelE = asblyE.Element("Label");
                    XElement genE = labelE.Element("General");
                    Settings.Default.userAddLabelShapes = genE.Element("Shapes").Value.ToLower() == "true";
                    Settings.Default.userGroupPanels = genE.Element("Group").Value.ToLower() == "true";
                    Settings.Default.userLabelDrag = genE.Element("Drag").Value;
                    Settings.Default.userLabelTextStyle = genE.Element("Style").Value;

                    XElement panelE = labelE.Element("Panel");
                    Settings.Default.userLabelPanelName = panelE.Element("Name").Value.ToLower() == "true";
                    Settings.Default.userLabelPanelSize = panelE.Element("Size").Value.ToLower() == "true";
                    Settings.Default.userLabelPanelState = panelE.Element("State").Value.ToLower() == "true";
                    Settings.Default.userLabelPanelLayer = panelE.Element("Layer").Value;
                    // Parsed with the invariant culture so that a decimal point written by XMLSave
                    // is read the same way on machines using a comma separator.
                    Settings.Default.userLabelPanelSpacing = Double.Parse(panelE.Element("Spacing").Value, System.Globalization.CultureInfo.InvariantCulture);

                    XElement postE2 = labelE.Element("Post");
                    Settings.Default.userLabelPostPayItem = postE2.Element("PayItem").Value.ToLower() == "true";
                    Settings.Default.userLabelPostStation = postE2.Element("Station").Value.ToLower() == "true";
                    Settings.Default.userLabelPostState = postE2.Element("State").Value.ToLower() == "true";
                    Settings.Default.userLabelPostLayer = postE2.Element("Layer").Value;
                    Settings.Default.userLabelPostSpacing = Double.Parse(postE2.Element("Spacing").Value, System.Globalization.CultureInfo.InvariantCulture);
                }

                return assembly;
            }
            catch (Exception ex)
            {
                LogUtility.Log("SignAssembly - XMLOpen: " + ex.Message);
            }

            return null;
        }

        /// <summary>
        /// Checks only the structure XMLOpen depends on before reading panels: a root, a Panels
        /// element, and for each panel the ten required names plus a direct Fields child. Post and
        /// Label sections are not checked here.
        /// </summary>
        private static bool IsValidXML(XDocument xDoc)
        {
            try {
                XElement asblyE = xDoc.Root;
                if(asblyE == null)
                {
                    return false;
                }

                XElement panelsE = asblyE.Element("Panels");
                if(panelsE == null)
                {
                    return false;
                }

                // Descendants searches at any depth, so a required name nested deeper inside a
                // panel also satisfies the check.
                foreach(XElement pE in panelsE.Elements())
                {
                    if(!pE.Descendants("Front").Any())
                    {
                        return false;
                    }
                    if(!pE.Descendants("BlockLibrary").Any())
                    {
                        return false;
                    }
                    if (!pE.Descendants("BlockName").Any())
                    {
                        return false;
                    }
                    if (!pE.Descendants("PanelDescription").Any())
                    {
                        return false;
                    }
                    if (!pE.Descendants("Location").Any())
                    {
                        return false;
                    }
                    if (!pE.Descendants("Application").Any())
                    {
                        return false;
                    }
                    if (!pE.Descendants("PanelClass").Any())
                    {
                        return false;
                    }
                    if (!pE.Descendants("PanelName").Any())
                    {
                        return false;
                    }
                    if (!pE.Descendants("PanelSize").Any())
                    {
                        return false;
                    }
                    if (!pE.Descendants("State").Any())
                    {
                        return false;
                    }
                    if (pE.Element("Fields") == null)
                    {
                        return false;
                    }
                }

                return true;
            }
            catch (Exception ex)
            {
                // Errors here go to the console rather than the log, and the document is treated
                // as invalid.
                System.Console.WriteLine("SignAssembly - IsValidXML: " + ex.Message);
            }

            return false;
        }

		#endregion

		#region Misc

		/// <summary>
		/// Builds an independent copy: each panel and the post are copied through their own Copy
		/// methods, so editing the copy leaves this assembly unchanged. Event subscribers are not
		/// carried over. Any exception gives null.
		/// </summary>
		public SignAssembly Copy()
        {
            try
            {
                // The new instance's constructor creates its own post, which is replaced below,
                // and hooks its own panel collection for Area notifications.
                SignAssembly assembly = new SignAssembly();

                assembly.createdTime = createdTime;
                assembly.displayName = displayName;
                assembly.name = name;
                assembly.structure = structure;
                assembly.combined = combined;
                foreach (SignPanel p in panels)
                {
                    assembly.panels.Add(p.Copy());
                }

                assembly.post = post.Copy();

                return assembly;
            }
            catch (Exception ex)
            {
                System.Console.WriteLine("SignAssembly - Copy: " + ex.Message);
            }

            return null;
        }

        #endregion

        #endregion

        #region Properties

        public DateTime CreatedTime { get => createdTime; set => createdTime = value; }
        /// <summary>
        /// Replacing the collection through this setter raises no change event.
        /// </summary>
        public ObservableCollection<SignPanel> Panels { get => panels; set => panels = value; }

        public SignPost Post { get => post; set { post = value; NotifyPropertyChanged(); } }
        public string Structure { 
            get => structure;
            set { 
                structure = value;
                // Setting Structure also keeps Combined in step: only the combined value makes it
                // true, and every other value, including null, makes it false.
                Combined = structure == PanelAndPostCombined; 
                NotifyPropertyChanged(); 
            } 
        }
        /// <summary>
        /// Raises no PropertyChanged, unlike most other setters, so bound views only see a change
        /// through Structure.
        /// </summary>
        public bool Combined { get => combined; set => combined = value; }
        public bool IsPanelAndPost { get => structure == PanelAndPost; }
        public bool IsPanelOnly { get => structure == PanelOnly; }
        public bool IsPanelAndPostCombined { get => structure == PanelAndPostCombined; }
        public bool IsPostOnly { get => structure == PostOnly; }
        public string DisplayName { get => displayName; set { displayName = value; NotifyPropertyChanged(); } }
        public string Name { get => name; set { name = value; NotifyPropertyChanged(); } }

        #endregion

        #region Calculation Properties

        /// <summary>
        /// Sums the Area of each panel, giving 0 when there are none; the Panels CollectionChanged
        /// handler raises the change for this property.
        /// </summary>
        public double Area
        {
            get {
                double total = 0;

                foreach(SignPanel p in Panels)
                {
                    total += p.Area;
                }

                return total;
            } 
        } 

        /// <summary>
        /// Returns the widest row. For each row from 0 to 4 it sums back panels and front panels
        /// separately and keeps the largest sum over all rows. For example, row 0 has front panels
        /// 3 and 4 wide, giving 7, and row 1 has one back panel 5 wide, so the width is 7. Panels
        /// in other rows are not counted.
        /// </summary>
        public double Width
        {
            get {
                double width = 0;
                try {
                    for (int row = 0; row < 5; row++)
                    {
                        double tempWidth = 0;
                        foreach(SignPanel p in Panels.Where(a => a.Row == row && !a.Front))
                        {
                            tempWidth += p.Width;
                        }

                        if(width < tempWidth)
                        {
                            width = tempWidth;
                        }

                        tempWidth = 0;
                        // The Column ordering does not change the sum, since addition ignores
                        // order.
                        foreach (SignPanel p in Panels.Where(a => a.Row == row && a.Front).OrderBy(a => a.Column))
                        {
                            tempWidth += p.Width;
                        }

                        if (width < tempWidth)
                        {
                            width = tempWidth;
                        }
                    }
                    
                    return width;
                }
                catch(Exception ex)
                {
                    System.Console.WriteLine("SignAssembly - Width: " + ex.Message);
                }

                // Reached only if the calculation throws; the error is written to the console.
                return 0;
            }
        }        

        #endregion

        #region Events

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// CallerMemberName fills in the calling property's name, so setters can call this with no
        /// argument; Area is named explicitly because it is raised from the collection handler.
        /// </summary>
        private void NotifyPropertyChanged([CallerMemberName] string propertyName = "")
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        /// <summary>
        /// Every assembly starts with an empty post and an empty panel collection, so Post and
        /// Panels are non-null for XMLSave and XMLOpen on a fresh object.
        /// </summary>
        public SignAssembly()
        {
            post = new SignPost();

            try {
                // Hooks the collection created with the field, so any add, remove or replace in
                // Panels signals Area to bound views.
                Panels.CollectionChanged += (object s, System.Collections.Specialized.NotifyCollectionChangedEventArgs e) =>
                {
                    NotifyPropertyChanged("Area");
                };
            }
            catch (Exception ex)
            {
                System.Console.WriteLine("SignAssembly - SignAssembly: " + ex.Message);
            }
        }

        #endregion
    }
}
