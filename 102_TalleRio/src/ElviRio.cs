/*
 * Builds a ribbon tab inside AutoCAD from the ElviRio.xml that sits beside the add-in assembly.
 * The create command checks the tab collection for a fixed Id and adds an empty tab. CreateElviRio
 * then loads the XML through the loader and turns each sub-panel into a ribbon panel and each
 * ButtonData into a RibbonButton with a tooltip. Each image name becomes a BitmapImage loaded from
 * the Images folder. When a button is clicked, its command handler cancels whatever command is
 * running and sends the button's CommandParameter text to the active drawing's command line.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Reflection;
using System.Windows.Input;
using System.Windows.Media.Imaging;

using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Ribbon;
using Autodesk.AutoCAD.Runtime;

using Autodesk.Windows;

using PELTELIN.CADD.Common;

using TalleRio.Data_Loaders;
using Data_Classes = TalleRio.Data_Classes;

[assembly: ExtensionApplication(typeof(TalleRio.ElviRio))]

namespace TalleRio {
    /// <summary>
    /// Loaded as the add-in's extension application through the assembly attribute above.
    /// Initialize builds the tab when the assembly loads, or once the ribbon palette set has been
    /// created, and the two commands add or drop it by
    /// hand.
    /// </summary>
    public class ElviRio: IExtensionApplication {
        /// <summary>
        /// The single key both commands match on, so the tab is not added twice and can be found
        /// again for removal.
        /// </summary>
        private const string ElviRioId = "PELTELIN_RIBBON_TAB_ID";
        /// <summary>
        /// For buttons of type Application, CommandParameter is appended straight onto this path
        /// with no separator added.
        /// </summary>
        private static readonly string AppsDirectory = PELTELIN2027C3DEnvironment.LocalDirectoryReg + "\\APPS";
        /// <summary>
        /// Ends with a backslash so the Help and Images folders and ElviRio.xml can be appended by
        /// plain concatenation. All of them resolve relative to the folder the assembly was loaded
        /// from.
        /// </summary>
        private static readonly string ExecutionDirectory = System.IO.Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\";
        private static readonly string HelpDirectory = ExecutionDirectory + "Help\\";
        private static readonly string ImageDirectory = ExecutionDirectory + "Images\\";

        [CommandMethod("TalleRio")]
        public void CreatePELTELINRibbon() {
            // Scans every tab for the fixed Id before adding, so running the command again while
            // the tab is shown changes nothing.
            var blElviRioExists = false;
            RibbonControl ribbonControl = RibbonServices.RibbonPaletteSet.RibbonControl;
            foreach (RibbonTab ribbonTab in ribbonControl.Tabs) {
                if (ribbonTab.Id.Equals(ElviRioId)) {
                    blElviRioExists = true;
                }
            }

            if (!blElviRioExists) {
                RibbonTab ribbonTab = new() {
                                                Title = "PELTELIN",
                                                Id = ElviRioId,
                                                AllowTearOffContextualPanels = true
                                            };

                // The empty tab is attached to the ribbon before CreateElviRio reads the XML, so
                // if the read throws, the tab stays on the ribbon with no panels.
                ribbonControl.Tabs.Add(ribbonTab);
                CreateElviRio(ribbonTab);
            }
        }

        [CommandMethod("RemoveTalleRio")]
        public void RemovePELTELINRibbon() {
            RibbonControl ribbonControl = RibbonServices.RibbonPaletteSet.RibbonControl;
            foreach (RibbonTab ribbonTab in ribbonControl.Tabs) {
                if (ribbonTab.Id == ElviRioId) {
                    // The loop breaks right after removing because changing Tabs while foreach is
                    // still enumerating it would throw on the next step.
                    ribbonControl.Tabs.Remove(ribbonTab);
                    break;
                }
            }
        }

        public void CreateElviRio(RibbonTab ribbonTab) {
            // The XML is read again on every call, so edits to the file take effect the next time
            // the tab is built.
            Data_Classes.RibbonTabData elviRioData = ElviRioXMLLoader.DeserializeElviRioXMLFile(ExecutionDirectory + "ElviRio.xml", System.IO.FileAccess.Read);
            foreach (Data_Classes.RibbonPanelSourceData ribbonPanelSourceData in elviRioData.RibbonPanelData.RibbonPanelSourceDataList) {
                RibbonPanelSource ribbonPanelSource = new() {Title = ribbonPanelSourceData.Title};
                // Buttons from the sub-panel's own Buttons list go straight onto the panel source,
                // ahead of the two groups below.
                foreach (Data_Classes.ButtonData buttonData in ribbonPanelSourceData.RibbonButtonDataList) {
                    RibbonButton ribbonButton = this.CreateRibbonButton(buttonData);
                    RibbonToolTip ribbonToolTip = this.CreateRibbonToolTip(buttonData.ToolTipData);
                    ribbonButton.ToolTip = ribbonToolTip;
                    ribbonPanelSource.Items.Add(ribbonButton);
                }

                RibbonFlowPanel ribbonFlowPanel = new();
                foreach (Data_Classes.ButtonData buttonData in ribbonPanelSourceData.RibbonFlowPanelData.RibbonButtonDataList) {
                    RibbonButton ribbonButton = this.CreateRibbonButton(buttonData);
                    RibbonToolTip ribbonToolTip = this.CreateRibbonToolTip(buttonData.ToolTipData);
                    ribbonButton.ToolTip = ribbonToolTip;
                    ribbonFlowPanel.Items.Add(ribbonButton);
                }

                ribbonPanelSource.Items.Add(ribbonFlowPanel);
                // Items after a RibbonPanelBreak appear in the panel's slide-out area. The main
                // group stays visible, and the next group shows only when the panel is expanded.
                ribbonPanelSource.Items.Add(new RibbonPanelBreak());

                RibbonFlowPanel ribbonRowPanel = new();
                foreach (Data_Classes.ButtonData buttonData in ribbonPanelSourceData.RibbonRowPanelData.RibbonButtonDataList) {
                    RibbonButton ribbonButton = this.CreateRibbonButton(buttonData);
                    RibbonToolTip ribbonToolTip = this.CreateRibbonToolTip(buttonData.ToolTipData);
                    ribbonButton.ToolTip = ribbonToolTip;
                    ribbonRowPanel.Items.Add(ribbonButton);
                }

                ribbonPanelSource.Items.Add(ribbonRowPanel);
                // Each SubPanel yields one RibbonPanel, added to the tab in XML order.
                RibbonPanel ribbonPanel = new() {Source = ribbonPanelSource};
                ribbonTab.Panels.Add(ribbonPanel);
            }
        }

        /// <summary>
        /// CommandType picks how CommandParameter becomes command-line text. Every branch ends in a
        /// space, which the command line takes as Enter.
        /// </summary>
        private RibbonButton CreateRibbonButton(Data_Classes.ButtonData buttonData) {
            RibbonButton ribbonButton = new() {Text = buttonData.Text};

            if (buttonData.CommandType == "Application") {
                buttonData.CommandParameter = AppsDirectory + buttonData.CommandParameter;
                // Backslashes are doubled so the path survives as a LISP string. For example, with
                // AppsDirectory C:\X\APPS and parameter \Tool.exe, the text becomes (startapp
                // "C:\\X\\APPS\\Tool.exe") plus a trailing space.
                ribbonButton.CommandParameter = "(startapp \"" + buttonData.CommandParameter.Replace("\\", "\\\\") + "\") ";
            } else if (buttonData.CommandType == "URL") {
                // The URL is quoted as a single argument to the Browser command.
                ribbonButton.CommandParameter = "Browser \"" + buttonData.CommandParameter + "\" ";
            } else {
                ribbonButton.CommandParameter = buttonData.CommandParameter + " ";
            }

            if (!string.IsNullOrWhiteSpace(buttonData.HelpSource)) {
                // The prefix test ignores case, so HTTP: and https: both count as web links.
                // Anything else is taken as a file under the Help folder; for example, Tool.chm
                // becomes ExecutionDirectory + Help\Tool.chm.
                if ((buttonData.HelpSource.StartsWith("http:", true, CultureInfo.CurrentCulture) || buttonData.HelpSource.StartsWith("https:", true, CultureInfo.CurrentCulture))) {
                    ribbonButton.HelpSource = new Uri(buttonData.HelpSource, UriKind.RelativeOrAbsolute);
                } else {
                    ribbonButton.HelpSource = new Uri(HelpDirectory + buttonData.HelpSource, UriKind.RelativeOrAbsolute);
                }

                // HelpTopic is copied only when there is a HelpSource to go with it.
                ribbonButton.HelpTopic = buttonData.HelpTopic;
            }

            if (!string.IsNullOrWhiteSpace(buttonData.Image)) {
                ribbonButton.Image = GetBitmap(ImageDirectory + buttonData.Image);
            }

            if (!string.IsNullOrWhiteSpace(buttonData.LargeImage)) {
                ribbonButton.LargeImage = GetBitmap(ImageDirectory + buttonData.LargeImage);
            }

            // Only the exact, case-sensitive words Vertical and Large change the ribbon defaults.
            // Any other value, including the empty default, leaves them as they are.
            if (buttonData.Orientation == "Vertical") ribbonButton.Orientation = System.Windows.Controls.Orientation.Vertical;
            if (buttonData.Size == "Large") ribbonButton.Size = RibbonItemSize.Large;
            ribbonButton.ShowText = buttonData.ShowText;

            // Each button gets its own handler instance. Execute acts only when it is handed a
            // RibbonButton and reads the command text from that button.
            ribbonButton.CommandHandler = new AdskCommandHandler();
            ribbonButton.ShowText = true;
            return ribbonButton;
        }

        private RibbonToolTip CreateRibbonToolTip(Data_Classes.ToolTipData toolTipData) {
            // Title, command and text contents are copied as they are, so the empty-string
            // defaults give empty tooltip sections.
            RibbonToolTip ribbonToolTip = new() {
                                                    Title = toolTipData.Title,
                                                    Command = toolTipData.Command,
                                                    Content = toolTipData.Content,
                                                    ExpandedContent = toolTipData.ExpandedContent
                                                };

            if (!string.IsNullOrWhiteSpace(toolTipData.ExpandedImage)) {
                ribbonToolTip.ExpandedImage = GetBitmap(ImageDirectory + toolTipData.ExpandedImage);
            }

            // Uses the one-argument Uri constructor, so ExpandedVideo must be an absolute URI or a
            // full path. A relative string throws UriFormatException and stops the build.
            if (!string.IsNullOrWhiteSpace(toolTipData.ExpandedVideo))
                ribbonToolTip.ExpandedVideo = new Uri(toolTipData.ExpandedVideo);

            if (!string.IsNullOrWhiteSpace(toolTipData.HelpSource)) {
                if ((toolTipData.HelpSource.StartsWith("http:", true, CultureInfo.CurrentCulture) || toolTipData.HelpSource.StartsWith("https:", true, CultureInfo.CurrentCulture))) {
                    ribbonToolTip.HelpSource = new Uri(toolTipData.HelpSource, UriKind.RelativeOrAbsolute);
                } else {
                    ribbonToolTip.HelpSource = new Uri(HelpDirectory + toolTipData.HelpSource, UriKind.RelativeOrAbsolute);
                }

                ribbonToolTip.HelpTopic = toolTipData.HelpTopic;
            }

            if (!string.IsNullOrWhiteSpace(toolTipData.Image)) {
                ribbonToolTip.Image = GetBitmap(ImageDirectory + toolTipData.Image);
            }

            ribbonToolTip.IsHelpEnabled = toolTipData.IsHelpEnabled;

            return ribbonToolTip;
        }

        /// <summary>
        /// fileName has to be absolute, which ImageDirectory provides by deriving from the assembly
        /// location. On failure, a message box shows the error and the BitmapImage is still
        /// returned, so the caller assigns it either way and the build goes on.
        /// </summary>
        private BitmapImage GetBitmap(string fileName) {
            BitmapImage bitmap = new();
            try {
                bitmap.BeginInit();
                bitmap.UriSource = new Uri(fileName);
                bitmap.EndInit();
            } catch (System.Exception ex) {
                System.Windows.Forms.MessageBox.Show("Unable to convert image file to BitMap format.\n\n Error Message: " + ex.Message,
                    "ElviRio.getBitmap()", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
            }

            return bitmap;
        }

        /// <summary>
        /// RibbonPaletteSet is null while the ribbon has not been created yet, as when the add-in
        /// loads during start-up. In that case building waits for the creation event.
        /// </summary>
        public void Initialize() {
            if (RibbonServices.RibbonPaletteSet == null) {
                RibbonServices.RibbonPaletteSetCreated += this.OnRibbonPaletteSetCreated;
            } else {
                this.CreatePELTELINRibbon();
            }
        }

        private void OnRibbonPaletteSetCreated(object? sender, EventArgs e) {
            // Unsubscribes first so this event builds the tab only once, even if the palette set
            // is created again.
            RibbonServices.RibbonPaletteSetCreated -= this.OnRibbonPaletteSetCreated;
            this.CreatePELTELINRibbon();
        }

        public void Terminate() {
        }
    }

    public class AdskCommandHandler: ICommand {
        /// <summary>
        /// Always true, so ribbon buttons using this handler are never disabled.
        /// </summary>
        public bool CanExecute(object? parameter) {
            return true;
        }

        public void Execute(object? parameter) {
            if (parameter is RibbonButton ribbonButton) {
                Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView();
                // Character 3 is Ctrl+C, which cancels a running command. Sending it twice clears
                // a nested command or prompt before the button's text runs. The flags activate the
                // document, leave inactive documents alone and echo the command.
                Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.SendStringToExecute((char) 3 + "" + (char) 3 + ribbonButton.CommandParameter, true, false, true);
            }

            // A text box handed to the handler just shows its current text in a message box.
            if (parameter is RibbonTextBox textBox) System.Windows.Forms.MessageBox.Show(textBox.TextValue);
        }

        public event EventHandler? CanExecuteChanged;
    }
}
