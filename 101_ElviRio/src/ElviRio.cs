using System;
using System.IO;
using System.Windows.Input;
using System.Collections.Generic;
using System.Globalization;
using System.Reflection;
using System.Windows.Forms;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.Ribbon;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.Internal;
using Autodesk.Windows;
using ElviRio.Data_Classes;
using ElviRio.Data_Loaders;
namespace ElviRio
{
    /// <summary>
    /// Class that generates an PELTELIN Ribbon Tab.
    /// </summary>
    public class ElviRio : IExtensionApplication
    {
        /// <summary>
        /// Both commands find the tab only by this Id, so creation and removal must use the same
        /// value.
        /// </summary>
        private const string ElviRioId = "PELTELIN_RIBBON_TAB_ID";
        /// <summary>
        /// Ends with a backslash so folder and file names can be appended directly, e.g. an
        /// assembly in C:\Plugins\ElviRio gives C:\Plugins\ElviRio\Help\ for help files.
        /// </summary>
        private static readonly string ExecutionDirectory = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\";
        /// <summary>
        /// Read once, when this class is first used. Buttons with CommandType "Application" put it
        /// in front of their CommandParameter.
        /// </summary>
        private static readonly string AppsDirectory = PELTELIN.CADD.Civil3D.PELTELINAutoCADEnvironment.AppsDirectory;
        private static readonly string HelpDirectory = ExecutionDirectory + "Help\\";
        private static readonly string ImageDirectory = ExecutionDirectory + "Images\\";
        /// <summary>
        /// AutoCAD ObjectARX execute method.
        /// Command name: "ElviRio".
        /// </summary>
        [CommandMethod("ElviRio")]
        public void CreatePELTELINRibbon()
        {
            bool foundTab = false;
            //find the PELTELIN Ribbon Tab
            RibbonControl ribCtrl = RibbonServices.RibbonPaletteSet.RibbonControl;
            // The loop does not stop at the first match. Any tab with this Id prevents a new one,
            // so running the command again, or after Initialize, adds no duplicate.
            foreach (RibbonTab rTab in ribCtrl.Tabs)
            {
                if (rTab.Id.Equals(ElviRioId))
                {
                    //found the PELTELIN Ribbon Tab
                    foundTab = true;
                }
            }            
            //if the PELTELIN Ribbon Tab was not found,i.e., is not displayed
            if (!foundTab)
            {
                //create a new PELTELIN Ribbon Tab
                var ribTab = new RibbonTab
                {
                    AllowTearOffContextualPanels = true,
                    Title = "PELTELIN",
                    Id = ElviRioId
                };
                //add the PELTELIN Ribbon Tab to the PELTELIN Ribbon
                ribCtrl.Tabs.Add(ribTab);
                //and populate the PELTELIN Ribbon Tab
                CreateElviRio(ribTab);
            }
        }
        /// <summary>
        /// AutoCAD ObjectARX execute method.
        /// Command name: "RemoveElviRio".
        /// </summary>
        [CommandMethod("RemoveElviRio")]
        public void RemovePELTELINRibbon()
        {
            RibbonControl ribCtrl = RibbonServices.RibbonPaletteSet.RibbonControl;
            foreach (RibbonTab rTab in ribCtrl.Tabs)
            {
                if (rTab.Id == ElviRioId)
                {
                    // The loop has to end right after removal, because changing Tabs while
                    // enumerating it fails on the next step. Only the first tab with this Id is
                    // removed.
                    ribCtrl.Tabs.Remove(rTab);
                    return;
                }
            }
        }
        /// <summary>
        /// Function to populate an PELTELIN Ribbon Tab.
        /// </summary>
        /// <param name="ribbonTab">RibbonTab object</param>
        public void CreateElviRio(RibbonTab ribbonTab)
        {
            //create PELTELIN Civil 3D ribbon panels
            //first load the PELTELIN Ribbon XML file into a RibbonTabData object
            RibbonTabData ribbonTabData = ElviRioXMLLoader.DeserializeElviRioXMLFile(ExecutionDirectory + "ElviRio.xml", FileAccess.Read);
            //then create the PELTELIN Ribbon Tab panels
            foreach (var ribbonPanelSourceData in ribbonTabData.RibbonPanelData.RibbonPanelSourceDataList)
            {
                //create a ribbon panel source based on the current RibbonPanelSourceData object
                RibbonPanelSource ribbonPanelSource = new RibbonPanelSource();
                // Each SubPanel becomes one ribbon panel, in file order. The panel holds its own
                // Buttons, then the MainPanel flow panel, a RibbonPanelBreak, then the
                // SlideOutPanel flow panel. Items after the break show only in the slide-out, so
                // the break must stay between the two. Both flow panels are added even when they
                // are empty.
                ribbonPanelSource.Title = ribbonPanelSourceData.Title;
                //then for each button's data
                foreach(var buttonData in ribbonPanelSourceData.RibbonButtonDataList)
                {
                    //create a ribbon button
                    RibbonButton ribbonButton = CreateRibbonButton(buttonData);
                    //create a ToolTip
                    RibbonToolTip toolTip = CreateRibbonToolTip(buttonData.ToolTipData);
                    // There is no null check here. Buttons read from XML always have tooltip data,
                    // because ButtonData's parameterless constructor creates it.
                    ribbonButton.ToolTip = toolTip;
                    //add the ribbon button to the panel data
                    ribbonPanelSource.Items.Add(ribbonButton);
                }
                //second create a flow panel based on the data
                RibbonFlowPanel ribbonFlowPanel = new RibbonFlowPanel();
                //then for each button's data
                foreach (var buttonData in ribbonPanelSourceData.RibbonFlowPanelData.RibbonButtonDataList)
                {
                    //create a ribbon button
                    RibbonButton ribbonButton = CreateRibbonButton(buttonData);
                    //create a ToolTip
                    RibbonToolTip toolTip = CreateRibbonToolTip(buttonData.ToolTipData);
                    ribbonButton.ToolTip = toolTip;
                    //add the ribbon button to the flow panel data
                    ribbonFlowPanel.Items.Add(ribbonButton);
                }
                //the add the flow panel data to the panel data
                ribbonPanelSource.Items.Add(ribbonFlowPanel);
                //now add a break after the flow panel
                ribbonPanelSource.Items.Add(new RibbonPanelBreak());
                //finally create a another flow panel based on the data
                RibbonFlowPanel ribbonRowPanel = new RibbonFlowPanel();
                //then for each button's data
                foreach (var buttonData in ribbonPanelSourceData.RibbonRowPanelData.RibbonButtonDataList)
                {
                    //create a ribbon button
                    RibbonButton ribbonButton = CreateRibbonButton(buttonData);
                    //create a ToolTip
                    RibbonToolTip toolTip = CreateRibbonToolTip(buttonData.ToolTipData);
                    ribbonButton.ToolTip = toolTip;
                    //add the ribbon button to the row panel data
                    ribbonRowPanel.Items.Add(ribbonButton);
                }
                //the add the row panel data to the panel data
                ribbonPanelSource.Items.Add(ribbonRowPanel);
                //create a ribbon panel
                RibbonPanel ribbonPanel = new RibbonPanel();
                //add the ribbon panel data to the ribbon panel
                ribbonPanel.Source = ribbonPanelSource;
                //add the ribbon panel to the ribbon tab
                ribbonTab.Panels.Add(ribbonPanel);
            }
        }
        /// <summary>
        /// Function to create a RibbonButton.
        /// </summary>
        /// <param name="buttonData">ButtonData object.</param>
        /// <returns>Created RibbonButton.</returns>
        RibbonButton CreateRibbonButton(ButtonData buttonData)
        {
            // CommandType decides how CommandParameter becomes command-line text. The comparisons
            // are exact and case-sensitive. Any other value, including the empty default, is sent
            // as a plain command.
            RibbonButton ribbonButton = new RibbonButton();
            ribbonButton.Text = buttonData.Text;
            if (buttonData.CommandType == "Application")
            {
                //have to do this to get the apps directory from Civil 3D as PELTELIN add-in is not loaded yet
                buttonData.CommandParameter = AppsDirectory + buttonData.CommandParameter;
                // Backslashes are doubled because the path sits inside a LISP string, e.g.
                // C:\Apps\Tool.exe becomes (startapp "C:\\Apps\\Tool.exe"). The trailing space
                // acts as Enter, as in the other two branches.
                ribbonButton.CommandParameter = "(startapp \"" + buttonData.CommandParameter.Replace("\\", "\\\\") + "\") ";
            }
            else if (buttonData.CommandType == "URL")
            {
                // The quotes keep the whole address as one answer to the Browser prompt.
                ribbonButton.CommandParameter = "Browser \"" + buttonData.CommandParameter + "\" ";
            }
            else
            {
                ribbonButton.CommandParameter = buttonData.CommandParameter + " ";
            }
            if(!string.IsNullOrWhiteSpace(buttonData.HelpSource))
            {
                // Values starting with "http:" or "https:", in any letter case, are used as given.
                // Anything else is a file under the Help folder, e.g. guide.chm becomes the assembly
                // folder plus Help\guide.chm.
                if (buttonData.HelpSource.StartsWith("http:", true, CultureInfo.CurrentCulture) || buttonData.HelpSource.StartsWith("https:", true, CultureInfo.CurrentCulture))
                {
                    ribbonButton.HelpSource = new Uri(buttonData.HelpSource, UriKind.RelativeOrAbsolute);
                }
                else
                {
                    ribbonButton.HelpSource = new Uri(HelpDirectory + buttonData.HelpSource, UriKind.RelativeOrAbsolute);
                }
                // HelpTopic is applied only together with a non-blank HelpSource.
                ribbonButton.HelpTopic = buttonData.HelpTopic;
            }
            if (!string.IsNullOrWhiteSpace(buttonData.Image))
            {
                // Image names are relative to the Images folder. A blank value leaves the button
                // without that image.
                ribbonButton.Image = getBitmap(ImageDirectory + buttonData.Image);
            }
            if (!string.IsNullOrWhiteSpace(buttonData.LargeImage))
            {
                ribbonButton.LargeImage = getBitmap(ImageDirectory + buttonData.LargeImage);
            }
            // Only an exact "Vertical" changes the orientation, and only an exact "Large" changes
            // the size. Every other value keeps the ribbon default.
            if (buttonData.Orientation == "Vertical")
            {
                ribbonButton.Orientation = System.Windows.Controls.Orientation.Vertical;
            }
            if (buttonData.Size == "Large")
            {
                ribbonButton.Size = RibbonItemSize.Large;
            }
            ribbonButton.ShowText = buttonData.ShowText;
            // All buttons get a handler that reads the command text back from the clicked button.
            ribbonButton.CommandHandler = new AdskCommandHandler();
            ribbonButton.ShowText = true;
            return ribbonButton;
        }
        /// <summary>
        /// Function to create a ToolTip.
        /// </summary>
        /// <param name="toolTipData">ToolTipData object.</param>
        /// <returns></returns>
        private RibbonToolTip CreateRibbonToolTip(ToolTipData toolTipData)
        {
            // Help source and image names follow the same rules as in CreateRibbonButton.
            RibbonToolTip ribbonToolTip = new RibbonToolTip();
            ribbonToolTip.Title = toolTipData.Title;
            ribbonToolTip.Command = toolTipData.Command;
            ribbonToolTip.Content = toolTipData.Content;
            ribbonToolTip.ExpandedContent = toolTipData.ExpandedContent;
            if (!string.IsNullOrWhiteSpace(toolTipData.ExpandedImage))
            {
                ribbonToolTip.ExpandedImage = getBitmap(ImageDirectory + toolTipData.ExpandedImage);
            }
            if (!string.IsNullOrWhiteSpace(toolTipData.ExpandedVideo))
            {
                // Uri(string) accepts only absolute addresses. A relative ExpandedVideo throws
                // UriFormatException here.
                ribbonToolTip.ExpandedVideo = new Uri(toolTipData.ExpandedVideo);
            }
            if (!string.IsNullOrWhiteSpace(toolTipData.HelpSource))
            {
                if (toolTipData.HelpSource.StartsWith("http:", true, CultureInfo.CurrentCulture) || toolTipData.HelpSource.StartsWith("https:", true, CultureInfo.CurrentCulture))
                {
                    ribbonToolTip.HelpSource = new Uri(toolTipData.HelpSource, UriKind.RelativeOrAbsolute);
                }
                else
                {
                    ribbonToolTip.HelpSource = new Uri(HelpDirectory + toolTipData.HelpSource, UriKind.RelativeOrAbsolute);
                }
                ribbonToolTip.HelpTopic = toolTipData.HelpTopic;
            }
            if (!string.IsNullOrWhiteSpace(toolTipData.Image))
            {
                ribbonToolTip.Image = getBitmap(ImageDirectory + toolTipData.Image);
            }
            // If the XML has no IsHelpEnabled element, this stays false, the value set by the
            // parameterless constructor.
            ribbonToolTip.IsHelpEnabled = toolTipData.IsHelpEnabled;
            return ribbonToolTip;
        }
        /// <summary>
        /// Function to convert image file to a Bitmap.
        /// </summary>
        /// <param name="fileName">Full path to image file.</param>
        /// <returns>Converted Bitmap image.</returns>
        private System.Windows.Media.Imaging.BitmapImage getBitmap(string fileName)
        {
            //attempt to convert the file to a Bitmap
            System.Windows.Media.Imaging.BitmapImage bitMap = new System.Windows.Media.Imaging.BitmapImage();
            try
            {
                bitMap.BeginInit();
                // Needs an absolute path, which callers supply by prefixing ImageDirectory.
                bitMap.UriSource = new Uri(fileName);
                bitMap.EndInit();
            }
            catch (System.Exception ex)
            {
                // Failures are reported, not thrown. A missing or unreadable image shows this box,
                // the same BitmapImage object is still returned, and the button is still created.
                MessageBox.Show("Unable to convert image file to BitMap format.\n\n Error Message: " + ex.Message, "ElviRio.getBitmap()", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            return bitMap;
        }
        /// <summary>
        /// Function called automatically when this template's assembly is loaded.
        /// </summary>
        public void Initialize()
        {
            //create PELTELIN Civil 3D ribbon panels
            if (RibbonServices.RibbonPaletteSet == null)
            {
                RibbonServices.RibbonPaletteSetCreated += (s, e) => CreatePELTELINRibbon();
                return;
            }
            CreatePELTELINRibbon();
        }
        /// <summary>
        /// Function called automatically when this template's assembly is unloaded.
        /// </summary>
        public void Terminate()
        {

        }
    }
    /// <summary>
    /// Custom command handler for adding AutoCAD command to the Ribbon ToolItems.
    /// </summary>
    public class AdskCommandHandler : ICommand
    {
        public bool CanExecute(object parameter)
        {
            // Always true, so this handler never disables a button.
            return true;
        }
        /// <summary>
        /// Function that will process the command from the Ribbon button.
        /// The commands are actually sent to the Ribbon for processing by AutoCAD.
        /// We do this to enable commands being called during active AutoCAD commands.
        /// </summary>
        /// <param name="parameter"></param>
        public void Execute(object parameter)
        {
            // The ribbon passes the clicked item. Anything other than a RibbonButton or
            // RibbonTextBox is ignored.
            RibbonButton button = parameter as RibbonButton;
            if (button != null)
            {
                // Focus moves to the drawing first so the text reaches its command line rather
                // than the ribbon.
                Utils.SetFocusToDwgView();
                // Each \x03 is a Ctrl+C that cancels a running command, two covering a nested one,
                // before the button text runs. The flags activate the document, skip wrapping up
                // an inactive document and echo the text.
                Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.SendStringToExecute("\x03\x03" + (button.CommandParameter as string), true, false, true);
            }

            // You can optionally Respond to text changed events here
            RibbonTextBox box = parameter as RibbonTextBox;
            if (box != null)
            {
                MessageBox.Show(box.TextValue);
            }
        }
        public event EventHandler CanExecuteChanged;
    }
}
