/*
 * Keeps the application's image lists: three are filled from embedded resources when the form is
 * built, and one is refilled at run time from the "Images" subfolder of a root path. The last
 * folder loaded is remembered, so repeated calls with the same root do nothing.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using DevComponents.DotNetBar;
using BRIVABEX.Helpers;
using System.Windows.Forms;
using APP;

namespace APP
{
    internal class ApplicationImages : Form
    {
        #region Links
        internal Application App;
        #endregion

        #region Controls
        private IContainer components;
        internal ImageList Images_Folder;
        internal ImageList Bradelio_Images_01;
        internal ImageList Bradelio_Images_02;
        internal ImageList Default_Images;
        #endregion

        #region Variables
        /// <summary>
        /// Empty until a folder loads. It is held once per form, not per list, so a call for
        /// another list with the same root also returns early.
        /// </summary>
        internal string ImagesFolderPath = "";
        #endregion

        #region Constructor
        internal ApplicationImages(Application app)
            : base()
        {
            this.App = app;
            InitializeComponent();
        }
        #endregion

        #region Functions
        internal void LoadImagesFolder(string ui_root_path)
        {
            LoadImagesFolder(this.Images_Folder, ui_root_path);
        }
        internal void LoadImagesFolder(ImageList images_folder, string ui_root_path)
        {
            try
            {
                // An empty root leaves both the list and the remembered path untouched.
                if (ui_root_path == "") { return; }

                if (!Directory.Exists(ui_root_path))
                {
                    images_folder.Images.Clear();
                    this.ImagesFolderPath = "";
                    return;
                }

                // For example, a root of C:\UI gives C:\UI\Images.
                string application_images_folder = ui_root_path + "\\Images";

                if (application_images_folder == this.ImagesFolderPath) { return; }

                // This path is stored before any files are read. If reading fails, a retry with
                // the same root still returns early.
                this.ImagesFolderPath = application_images_folder;

                //Clear it before
                images_folder.Images.Clear();

                DirectoryInfo directory_info = new DirectoryInfo(application_images_folder);
                FileInfo[] files = directory_info.GetFiles("*.*", SearchOption.TopDirectoryOnly);

                // This counts only the images actually added, so key names stay aligned with list
                // indexes when a file throws or gives null.
                int size_count = 0;
                foreach (FileInfo file in files)
                {
                    try
                    {
                        Image image = ImageHelper.LoadImageFromFile(file.FullName);
                        if (image != null)
                        {
                            images_folder.Images.Add(image);
                            images_folder.Images.SetKeyName(size_count, file.Name);
                            size_count++;
                        }
                    }
                    catch { }
                }
            }
            catch (Exception a) { MessageBox.Show(a.Message); }
        }
        #endregion

        #region Designer
        /// <summary>
        /// The image lists belong to components, so they are freed here.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.components = new Container();
            ComponentResourceManager resources = new ComponentResourceManager(typeof(ApplicationImages));
            this.Images_Folder = new ImageList(this.components);
            this.Bradelio_Images_01 = new ImageList(this.components);
            this.Bradelio_Images_02 = new ImageList(this.components);
            this.Default_Images = new ImageList(this.components);
            this.SuspendLayout();
            // 
            // Images_Folder
            // 
            this.Images_Folder.ColorDepth = ColorDepth.Depth32Bit;
            this.Images_Folder.ImageSize = new Size(16, 16);
            this.Images_Folder.TransparentColor = Color.Transparent;
            // 
            // Bradelio_Images_01
            // 
            this.Bradelio_Images_01.ImageStream = (ImageListStreamer)resources.GetObject("Bradelio_Images_01.ImageStream");
            this.Bradelio_Images_01.TransparentColor = Color.Transparent;
            this.Bradelio_Images_01.Images.SetKeyName(0, "zoom_out.png");
            this.Bradelio_Images_01.Images.SetKeyName(1, "about.png");
            this.Bradelio_Images_01.Images.SetKeyName(2, "add.png");
            this.Bradelio_Images_01.Images.SetKeyName(3, "address book.png");
            this.Bradelio_Images_01.Images.SetKeyName(4, "adim.png");
            this.Bradelio_Images_01.Images.SetKeyName(5, "app.png");
            this.Bradelio_Images_01.Images.SetKeyName(6, "applications.png");
            this.Bradelio_Images_01.Images.SetKeyName(7, "apply.png");
            this.Bradelio_Images_01.Images.SetKeyName(8, "apps.png");
            this.Bradelio_Images_01.Images.SetKeyName(9, "back.png");
            this.Bradelio_Images_01.Images.SetKeyName(10, "ball_green.png");
            this.Bradelio_Images_01.Images.SetKeyName(11, "ball_red.png");
            this.Bradelio_Images_01.Images.SetKeyName(12, "ball_yellow.png");
            this.Bradelio_Images_01.Images.SetKeyName(13, "bookmark.png");
            this.Bradelio_Images_01.Images.SetKeyName(14, "calculator.png");
            this.Bradelio_Images_01.Images.SetKeyName(15, "calendar.png");
            this.Bradelio_Images_01.Images.SetKeyName(16, "cancel.png");
            this.Bradelio_Images_01.Images.SetKeyName(17, "cd.png");
            this.Bradelio_Images_01.Images.SetKeyName(18, "chart.png");
            this.Bradelio_Images_01.Images.SetKeyName(19, "chat.png");
            this.Bradelio_Images_01.Images.SetKeyName(20, "computer.png");
            this.Bradelio_Images_01.Images.SetKeyName(21, "configure.png");
            this.Bradelio_Images_01.Images.SetKeyName(22, "copy.png");
            this.Bradelio_Images_01.Images.SetKeyName(23, "cut.png");
            this.Bradelio_Images_01.Images.SetKeyName(24, "database.png");
            this.Bradelio_Images_01.Images.SetKeyName(25, "del.png");
            this.Bradelio_Images_01.Images.SetKeyName(26, "delete.png");
            this.Bradelio_Images_01.Images.SetKeyName(27, "documents.png");
            this.Bradelio_Images_01.Images.SetKeyName(28, "down.png");
            this.Bradelio_Images_01.Images.SetKeyName(29, "download.png");
            this.Bradelio_Images_01.Images.SetKeyName(30, "edit.png");
            this.Bradelio_Images_01.Images.SetKeyName(31, "energy.png");
            this.Bradelio_Images_01.Images.SetKeyName(32, "export.png");
            this.Bradelio_Images_01.Images.SetKeyName(33, "fast forward.png");
            this.Bradelio_Images_01.Images.SetKeyName(34, "favorites.png");
            this.Bradelio_Images_01.Images.SetKeyName(35, "favorites_new.png");
            this.Bradelio_Images_01.Images.SetKeyName(36, "fax.png");
            this.Bradelio_Images_01.Images.SetKeyName(37, "file_apply.png");
            this.Bradelio_Images_01.Images.SetKeyName(38, "file_cancel.png");
            this.Bradelio_Images_01.Images.SetKeyName(39, "file_del.png");
            this.Bradelio_Images_01.Images.SetKeyName(40, "file_find.png");
            this.Bradelio_Images_01.Images.SetKeyName(41, "file_locked.png");
            this.Bradelio_Images_01.Images.SetKeyName(42, "file_temp.png");
            this.Bradelio_Images_01.Images.SetKeyName(43, "file_web.png");
            this.Bradelio_Images_01.Images.SetKeyName(44, "flag.png");
            this.Bradelio_Images_01.Images.SetKeyName(45, "folder.png");
            this.Bradelio_Images_01.Images.SetKeyName(46, "folder_find.png");
            this.Bradelio_Images_01.Images.SetKeyName(47, "folder_new.png");
            this.Bradelio_Images_01.Images.SetKeyName(48, "forward.png");
            this.Bradelio_Images_01.Images.SetKeyName(49, "games.png");
            this.Bradelio_Images_01.Images.SetKeyName(50, "go.png");
            this.Bradelio_Images_01.Images.SetKeyName(51, "hard disk.png");
            this.Bradelio_Images_01.Images.SetKeyName(52, "help.png");
            this.Bradelio_Images_01.Images.SetKeyName(53, "history.png");
            this.Bradelio_Images_01.Images.SetKeyName(54, "home.png");
            this.Bradelio_Images_01.Images.SetKeyName(55, "import.png");
            this.Bradelio_Images_01.Images.SetKeyName(56, "info2.png");
            this.Bradelio_Images_01.Images.SetKeyName(57, "key.png");
            this.Bradelio_Images_01.Images.SetKeyName(58, "large_icons.png");
            this.Bradelio_Images_01.Images.SetKeyName(59, "lock.png");
            this.Bradelio_Images_01.Images.SetKeyName(60, "mail.png");
            this.Bradelio_Images_01.Images.SetKeyName(61, "map.png");
            this.Bradelio_Images_01.Images.SetKeyName(62, "money.png");
            this.Bradelio_Images_01.Images.SetKeyName(63, "move.png");
            this.Bradelio_Images_01.Images.SetKeyName(64, "music2.png");
            this.Bradelio_Images_01.Images.SetKeyName(65, "music.png");
            this.Bradelio_Images_01.Images.SetKeyName(66, "network.png");
            this.Bradelio_Images_01.Images.SetKeyName(67, "network_app.png");
            this.Bradelio_Images_01.Images.SetKeyName(68, "network_find.png");
            this.Bradelio_Images_01.Images.SetKeyName(69, "new.png");
            this.Bradelio_Images_01.Images.SetKeyName(70, "notepad.png");
            this.Bradelio_Images_01.Images.SetKeyName(71, "object.png");
            this.Bradelio_Images_01.Images.SetKeyName(72, "open.png");
            this.Bradelio_Images_01.Images.SetKeyName(73, "options.png");
            this.Bradelio_Images_01.Images.SetKeyName(74, "pack2.png");
            this.Bradelio_Images_01.Images.SetKeyName(75, "pack.png");
            this.Bradelio_Images_01.Images.SetKeyName(76, "paint.png");
            this.Bradelio_Images_01.Images.SetKeyName(77, "paste.png");
            this.Bradelio_Images_01.Images.SetKeyName(78, "pause.png");
            this.Bradelio_Images_01.Images.SetKeyName(79, "phone.png");
            this.Bradelio_Images_01.Images.SetKeyName(80, "pictures.png");
            this.Bradelio_Images_01.Images.SetKeyName(81, "play.png");
            this.Bradelio_Images_01.Images.SetKeyName(82, "preferences.png");
            this.Bradelio_Images_01.Images.SetKeyName(83, "print.png");
            this.Bradelio_Images_01.Images.SetKeyName(84, "print_preview.png");
            this.Bradelio_Images_01.Images.SetKeyName(85, "redo.png");
            this.Bradelio_Images_01.Images.SetKeyName(86, "refresh.png");
            this.Bradelio_Images_01.Images.SetKeyName(87, "rewind.png");
            this.Bradelio_Images_01.Images.SetKeyName(88, "save as.png");
            this.Bradelio_Images_01.Images.SetKeyName(89, "save.png");
            this.Bradelio_Images_01.Images.SetKeyName(90, "save_as_2.png");
            this.Bradelio_Images_01.Images.SetKeyName(91, "search.png");
            this.Bradelio_Images_01.Images.SetKeyName(92, "shopping cart2.png");
            this.Bradelio_Images_01.Images.SetKeyName(93, "shopping cart.png");
            this.Bradelio_Images_01.Images.SetKeyName(94, "skip forward.png");
            this.Bradelio_Images_01.Images.SetKeyName(95, "star.png");
            this.Bradelio_Images_01.Images.SetKeyName(96, "stop.png");
            this.Bradelio_Images_01.Images.SetKeyName(97, "tools.png");
            this.Bradelio_Images_01.Images.SetKeyName(98, "trash.png");
            this.Bradelio_Images_01.Images.SetKeyName(99, "undo.png");
            this.Bradelio_Images_01.Images.SetKeyName(100, "unlocked.png");
            this.Bradelio_Images_01.Images.SetKeyName(101, "up.png");
            this.Bradelio_Images_01.Images.SetKeyName(102, "upload.png");
            this.Bradelio_Images_01.Images.SetKeyName(103, "user.png");
            this.Bradelio_Images_01.Images.SetKeyName(104, "users.png");
            this.Bradelio_Images_01.Images.SetKeyName(105, "web_conect.png");
            this.Bradelio_Images_01.Images.SetKeyName(106, "web_link.png");
            this.Bradelio_Images_01.Images.SetKeyName(107, "web_server.png");
            this.Bradelio_Images_01.Images.SetKeyName(108, "wizard.png");
            this.Bradelio_Images_01.Images.SetKeyName(109, "zoom_in.png");
            // 
            // Bradelio_Images_02
            // 
            this.Bradelio_Images_02.ImageStream = (ImageListStreamer)resources.GetObject("Bradelio_Images_02.ImageStream");
            this.Bradelio_Images_02.TransparentColor = Color.Transparent;
            this.Bradelio_Images_02.Images.SetKeyName(0, "ZoomOut.png");
            this.Bradelio_Images_02.Images.SetKeyName(1, "Accesibility.png");
            this.Bradelio_Images_02.Images.SetKeyName(2, "Account.png");
            this.Bradelio_Images_02.Images.SetKeyName(3, "AccountBalance.png");
            this.Bradelio_Images_02.Images.SetKeyName(4, "AccountNew.png");
            this.Bradelio_Images_02.Images.SetKeyName(5, "AccountOpen.png");
            this.Bradelio_Images_02.Images.SetKeyName(6, "AccountSuspendClose.png");
            this.Bradelio_Images_02.Images.SetKeyName(7, "Add.png");
            this.Bradelio_Images_02.Images.SetKeyName(8, "AddressBook.png");
            this.Bradelio_Images_02.Images.SetKeyName(9, "AirPlane2.png");
            this.Bradelio_Images_02.Images.SetKeyName(10, "AirPlane.png");
            this.Bradelio_Images_02.Images.SetKeyName(11, "AppointmentDelete.png");
            this.Bradelio_Images_02.Images.SetKeyName(12, "AppointmentNew.png");
            this.Bradelio_Images_02.Images.SetKeyName(13, "ArrowDown.png");
            this.Bradelio_Images_02.Images.SetKeyName(14, "ArrowDownStart.png");
            this.Bradelio_Images_02.Images.SetKeyName(15, "ArrowLeft.png");
            this.Bradelio_Images_02.Images.SetKeyName(16, "ArrowLeftStart.png");
            this.Bradelio_Images_02.Images.SetKeyName(17, "ArrowRight.png");
            this.Bradelio_Images_02.Images.SetKeyName(18, "ArrowRightStart.png");
            this.Bradelio_Images_02.Images.SetKeyName(19, "ArrowUp.png");
            this.Bradelio_Images_02.Images.SetKeyName(20, "ArrowUpStart.png");
            this.Bradelio_Images_02.Images.SetKeyName(21, "At.png");
            this.Bradelio_Images_02.Images.SetKeyName(22, "Atom.png");
            this.Bradelio_Images_02.Images.SetKeyName(23, "Back.png");
            this.Bradelio_Images_02.Images.SetKeyName(24, "BarCode.png");
            this.Bradelio_Images_02.Images.SetKeyName(25, "BarGraph.png");
            this.Bradelio_Images_02.Images.SetKeyName(26, "Battery.png");
            this.Bradelio_Images_02.Images.SetKeyName(27, "Bell.png");
            this.Bradelio_Images_02.Images.SetKeyName(28, "BlueFlag.png");
            this.Bradelio_Images_02.Images.SetKeyName(29, "Boat.png");
            this.Bradelio_Images_02.Images.SetKeyName(30, "Book.png");
            this.Bradelio_Images_02.Images.SetKeyName(31, "BookOpen.png");
            this.Bradelio_Images_02.Images.SetKeyName(32, "Box.png");
            this.Bradelio_Images_02.Images.SetKeyName(33, "Bus.png");
            this.Bradelio_Images_02.Images.SetKeyName(34, "ButtonBack.png");
            this.Bradelio_Images_02.Images.SetKeyName(35, "ButtonForward.png");
            this.Bradelio_Images_02.Images.SetKeyName(36, "Cabinet.png");
            this.Bradelio_Images_02.Images.SetKeyName(37, "CabinetOpen.png");
            this.Bradelio_Images_02.Images.SetKeyName(38, "Calc.png");
            this.Bradelio_Images_02.Images.SetKeyName(39, "Calendar.png");
            this.Bradelio_Images_02.Images.SetKeyName(40, "CalendarMonth.png");
            this.Bradelio_Images_02.Images.SetKeyName(41, "CalendarOneDay.png");
            this.Bradelio_Images_02.Images.SetKeyName(42, "CalendarWeek.png");
            this.Bradelio_Images_02.Images.SetKeyName(43, "CalendarWorkWeek.png");
            this.Bradelio_Images_02.Images.SetKeyName(44, "Car.png");
            this.Bradelio_Images_02.Images.SetKeyName(45, "CardFolder.png");
            this.Bradelio_Images_02.Images.SetKeyName(46, "Categories.png");
            this.Bradelio_Images_02.Images.SetKeyName(47, "CD.png");
            this.Bradelio_Images_02.Images.SetKeyName(48, "CDAudio.png");
            this.Bradelio_Images_02.Images.SetKeyName(49, "CheckMark.png");
            this.Bradelio_Images_02.Images.SetKeyName(50, "Clipboard.png");
            this.Bradelio_Images_02.Images.SetKeyName(51, "Clock.png");
            this.Bradelio_Images_02.Images.SetKeyName(52, "CollapseAll.png");
            this.Bradelio_Images_02.Images.SetKeyName(53, "ColorPicker.png");
            this.Bradelio_Images_02.Images.SetKeyName(54, "ColorScheme.png");
            this.Bradelio_Images_02.Images.SetKeyName(55, "ColumnDelete.png");
            this.Bradelio_Images_02.Images.SetKeyName(56, "ColumnWidth.png");
            this.Bradelio_Images_02.Images.SetKeyName(57, "Component2.png");
            this.Bradelio_Images_02.Images.SetKeyName(58, "Component.png");
            this.Bradelio_Images_02.Images.SetKeyName(59, "ComponentPiece.png");
            this.Bradelio_Images_02.Images.SetKeyName(60, "Connect.png");
            this.Bradelio_Images_02.Images.SetKeyName(61, "ConnectWait.png");
            this.Bradelio_Images_02.Images.SetKeyName(62, "Contact.png");
            this.Bradelio_Images_02.Images.SetKeyName(63, "ContactEdit.png");
            this.Bradelio_Images_02.Images.SetKeyName(64, "ContactNew.png");
            this.Bradelio_Images_02.Images.SetKeyName(65, "ContextMenu.png");
            this.Bradelio_Images_02.Images.SetKeyName(66, "Copy.png");
            this.Bradelio_Images_02.Images.SetKeyName(67, "Customize.png");
            this.Bradelio_Images_02.Images.SetKeyName(68, "Cut.png");
            this.Bradelio_Images_02.Images.SetKeyName(69, "Database.png");
            this.Bradelio_Images_02.Images.SetKeyName(70, "DatabaseEdit.png");
            this.Bradelio_Images_02.Images.SetKeyName(71, "DatabaseNew.png");
            this.Bradelio_Images_02.Images.SetKeyName(72, "DatabaseSearch.png");
            this.Bradelio_Images_02.Images.SetKeyName(73, "DatabaseSecure.png");
            this.Bradelio_Images_02.Images.SetKeyName(74, "DatabaseTable.png");
            this.Bradelio_Images_02.Images.SetKeyName(75, "DatabaseTableEdit.png");
            this.Bradelio_Images_02.Images.SetKeyName(76, "DatabaseTableNew.png");
            this.Bradelio_Images_02.Images.SetKeyName(77, "DatabaseTableSecure.png");
            this.Bradelio_Images_02.Images.SetKeyName(78, "DateTime.png");
            this.Bradelio_Images_02.Images.SetKeyName(79, "Delete.png");
            this.Bradelio_Images_02.Images.SetKeyName(80, "Diagram.png");
            this.Bradelio_Images_02.Images.SetKeyName(81, "Direction.png");
            this.Bradelio_Images_02.Images.SetKeyName(82, "Document2.png");
            this.Bradelio_Images_02.Images.SetKeyName(83, "Document2New.png");
            this.Bradelio_Images_02.Images.SetKeyName(84, "Document3.png");
            this.Bradelio_Images_02.Images.SetKeyName(85, "Document3New.png");
            this.Bradelio_Images_02.Images.SetKeyName(86, "Document.png");
            this.Bradelio_Images_02.Images.SetKeyName(87, "DocumentAdd.png");
            this.Bradelio_Images_02.Images.SetKeyName(88, "DocumentAttach.png");
            this.Bradelio_Images_02.Images.SetKeyName(89, "DocumentEdit.png");
            this.Bradelio_Images_02.Images.SetKeyName(90, "DocumentExport.png");
            this.Bradelio_Images_02.Images.SetKeyName(91, "DocumentFromTemplate.png");
            this.Bradelio_Images_02.Images.SetKeyName(92, "DocumentImport.png");
            this.Bradelio_Images_02.Images.SetKeyName(93, "DocumentNew.png");
            this.Bradelio_Images_02.Images.SetKeyName(94, "DocumentPersonal.png");
            this.Bradelio_Images_02.Images.SetKeyName(95, "DocumentSecurity.png");
            this.Bradelio_Images_02.Images.SetKeyName(96, "DocumentTools.png");
            this.Bradelio_Images_02.Images.SetKeyName(97, "Down.png");
            this.Bradelio_Images_02.Images.SetKeyName(98, "Download.png");
            this.Bradelio_Images_02.Images.SetKeyName(99, "ExcelExport.png");
            this.Bradelio_Images_02.Images.SetKeyName(100, "Execute.png");
            this.Bradelio_Images_02.Images.SetKeyName(101, "Exit2.png");
            this.Bradelio_Images_02.Images.SetKeyName(102, "Exit.png");
            this.Bradelio_Images_02.Images.SetKeyName(103, "ExpandAll.png");
            this.Bradelio_Images_02.Images.SetKeyName(104, "Filter.png");
            this.Bradelio_Images_02.Images.SetKeyName(105, "FilterApply.png");
            this.Bradelio_Images_02.Images.SetKeyName(106, "FilterDelete.png");
            this.Bradelio_Images_02.Images.SetKeyName(107, "FilterEdit.png");
            this.Bradelio_Images_02.Images.SetKeyName(108, "FilterNew.png");
            this.Bradelio_Images_02.Images.SetKeyName(109, "FolderCard.png");
            this.Bradelio_Images_02.Images.SetKeyName(110, "FolderClosed.png");
            this.Bradelio_Images_02.Images.SetKeyName(111, "FolderMoveTo.png");
            this.Bradelio_Images_02.Images.SetKeyName(112, "FolderNew.png");
            this.Bradelio_Images_02.Images.SetKeyName(113, "FolderOpen.png");
            this.Bradelio_Images_02.Images.SetKeyName(114, "FolderSecurity.png");
            this.Bradelio_Images_02.Images.SetKeyName(115, "FolderWithDoc.png");
            this.Bradelio_Images_02.Images.SetKeyName(116, "Funds.png");
            this.Bradelio_Images_02.Images.SetKeyName(117, "FundsApprove.png");
            this.Bradelio_Images_02.Images.SetKeyName(118, "Gear.png");
            this.Bradelio_Images_02.Images.SetKeyName(119, "Globe.png");
            this.Bradelio_Images_02.Images.SetKeyName(120, "Go.png");
            this.Bradelio_Images_02.Images.SetKeyName(121, "GreenFlag.png");
            this.Bradelio_Images_02.Images.SetKeyName(122, "Hand.png");
            this.Bradelio_Images_02.Images.SetKeyName(123, "Harddrive.png");
            this.Bradelio_Images_02.Images.SetKeyName(124, "Help.png");
            this.Bradelio_Images_02.Images.SetKeyName(125, "Home2.png");
            this.Bradelio_Images_02.Images.SetKeyName(126, "Home.png");
            this.Bradelio_Images_02.Images.SetKeyName(127, "Hotel.png");
            this.Bradelio_Images_02.Images.SetKeyName(128, "Hourglass.png");
            this.Bradelio_Images_02.Images.SetKeyName(129, "HTMLDocument.png");
            this.Bradelio_Images_02.Images.SetKeyName(130, "Hyperlink.png");
            this.Bradelio_Images_02.Images.SetKeyName(131, "Info.png");
            this.Bradelio_Images_02.Images.SetKeyName(132, "Key.png");
            this.Bradelio_Images_02.Images.SetKeyName(133, "Layout.png");
            this.Bradelio_Images_02.Images.SetKeyName(134, "LayoutPageWithTitle.png");
            this.Bradelio_Images_02.Images.SetKeyName(135, "LayoutParagraph.png");
            this.Bradelio_Images_02.Images.SetKeyName(136, "LayoutTable.png");
            this.Bradelio_Images_02.Images.SetKeyName(137, "LayoutTableTwoColumn.png");
            this.Bradelio_Images_02.Images.SetKeyName(138, "LcdScreen.png");
            this.Bradelio_Images_02.Images.SetKeyName(139, "LightBulb.png");
            this.Bradelio_Images_02.Images.SetKeyName(140, "LilacFlag.png");
            this.Bradelio_Images_02.Images.SetKeyName(141, "Linegraph.png");
            this.Bradelio_Images_02.Images.SetKeyName(142, "Link.png");
            this.Bradelio_Images_02.Images.SetKeyName(143, "Linkbreak.png");
            this.Bradelio_Images_02.Images.SetKeyName(144, "MagicWand.png");
            this.Bradelio_Images_02.Images.SetKeyName(145, "Mail2.png");
            this.Bradelio_Images_02.Images.SetKeyName(146, "Mail2New.png");
            this.Bradelio_Images_02.Images.SetKeyName(147, "Mail.png");
            this.Bradelio_Images_02.Images.SetKeyName(148, "MailNew.png");
            this.Bradelio_Images_02.Images.SetKeyName(149, "MailTools.png");
            this.Bradelio_Images_02.Images.SetKeyName(150, "Minus.png");
            this.Bradelio_Images_02.Images.SetKeyName(151, "Mobile.png");
            this.Bradelio_Images_02.Images.SetKeyName(152, "MousePointer.png");
            this.Bradelio_Images_02.Images.SetKeyName(153, "MoveDown.png");
            this.Bradelio_Images_02.Images.SetKeyName(154, "MoveLeft.png");
            this.Bradelio_Images_02.Images.SetKeyName(155, "MoveRight.png");
            this.Bradelio_Images_02.Images.SetKeyName(156, "MoveUp.png");
            this.Bradelio_Images_02.Images.SetKeyName(157, "Navigateback.png");
            this.Bradelio_Images_02.Images.SetKeyName(158, "NavigateForward.png");
            this.Bradelio_Images_02.Images.SetKeyName(159, "NoAccess.png");
            this.Bradelio_Images_02.Images.SetKeyName(160, "Note.png");
            this.Bradelio_Images_02.Images.SetKeyName(161, "NoteNew.png");
            this.Bradelio_Images_02.Images.SetKeyName(162, "Notepage.png");
            this.Bradelio_Images_02.Images.SetKeyName(163, "NotePageNew.png");
            this.Bradelio_Images_02.Images.SetKeyName(164, "OK.png");
            this.Bradelio_Images_02.Images.SetKeyName(165, "OpenFile.png");
            this.Bradelio_Images_02.Images.SetKeyName(166, "OrangeFlag.png");
            this.Bradelio_Images_02.Images.SetKeyName(167, "Orgchart.png");
            this.Bradelio_Images_02.Images.SetKeyName(168, "PageHeight.png");
            this.Bradelio_Images_02.Images.SetKeyName(169, "PageWidth.png");
            this.Bradelio_Images_02.Images.SetKeyName(170, "Paste.png");
            this.Bradelio_Images_02.Images.SetKeyName(171, "Pen.png");
            this.Bradelio_Images_02.Images.SetKeyName(172, "Pencil.png");
            this.Bradelio_Images_02.Images.SetKeyName(173, "PersonalDocuments.png");
            this.Bradelio_Images_02.Images.SetKeyName(174, "Photo.png");
            this.Bradelio_Images_02.Images.SetKeyName(175, "PhotoNew.png");
            this.Bradelio_Images_02.Images.SetKeyName(176, "Piechart.png");
            this.Bradelio_Images_02.Images.SetKeyName(177, "Plus.png");
            this.Bradelio_Images_02.Images.SetKeyName(178, "Pointgraph.png");
            this.Bradelio_Images_02.Images.SetKeyName(179, "Preview.png");
            this.Bradelio_Images_02.Images.SetKeyName(180, "Printer.png");
            this.Bradelio_Images_02.Images.SetKeyName(181, "ProjectTracking.png");
            this.Bradelio_Images_02.Images.SetKeyName(182, "Radioactive.png");
            this.Bradelio_Images_02.Images.SetKeyName(183, "RecordDel.png");
            this.Bradelio_Images_02.Images.SetKeyName(184, "RecordNew.png");
            this.Bradelio_Images_02.Images.SetKeyName(185, "RecordNext.png");
            this.Bradelio_Images_02.Images.SetKeyName(186, "RecordPrevious.png");
            this.Bradelio_Images_02.Images.SetKeyName(187, "Recycle.png");
            this.Bradelio_Images_02.Images.SetKeyName(188, "RedFlag.png");
            this.Bradelio_Images_02.Images.SetKeyName(189, "Redo.png");
            this.Bradelio_Images_02.Images.SetKeyName(190, "Refresh.png");
            this.Bradelio_Images_02.Images.SetKeyName(191, "Relationship.png");
            this.Bradelio_Images_02.Images.SetKeyName(192, "Remember.png");
            this.Bradelio_Images_02.Images.SetKeyName(193, "Report.png");
            this.Bradelio_Images_02.Images.SetKeyName(194, "Reportbook.png");
            this.Bradelio_Images_02.Images.SetKeyName(195, "ReportTools.png");
            this.Bradelio_Images_02.Images.SetKeyName(196, "Restart.png");
            this.Bradelio_Images_02.Images.SetKeyName(197, "RowDelete.png");
            this.Bradelio_Images_02.Images.SetKeyName(198, "RowHeight.png");
            this.Bradelio_Images_02.Images.SetKeyName(199, "Save.png");
            this.Bradelio_Images_02.Images.SetKeyName(200, "Search.png");
            this.Bradelio_Images_02.Images.SetKeyName(201, "SearchDocument.png");
            this.Bradelio_Images_02.Images.SetKeyName(202, "SearchNReplace.png");
            this.Bradelio_Images_02.Images.SetKeyName(203, "Server.png");
            this.Bradelio_Images_02.Images.SetKeyName(204, "ServerExecute.png");
            this.Bradelio_Images_02.Images.SetKeyName(205, "ServerSchedule.png");
            this.Bradelio_Images_02.Images.SetKeyName(206, "Speaker.png");
            this.Bradelio_Images_02.Images.SetKeyName(207, "SpellCheck.png");
            this.Bradelio_Images_02.Images.SetKeyName(208, "Stamp.png");
            this.Bradelio_Images_02.Images.SetKeyName(209, "StandBy.png");
            this.Bradelio_Images_02.Images.SetKeyName(210, "Sync.png");
            this.Bradelio_Images_02.Images.SetKeyName(211, "Table.png");
            this.Bradelio_Images_02.Images.SetKeyName(212, "TableExport.png");
            this.Bradelio_Images_02.Images.SetKeyName(213, "TableImport.png");
            this.Bradelio_Images_02.Images.SetKeyName(214, "TableNew.png");
            this.Bradelio_Images_02.Images.SetKeyName(215, "TableSearch.png");
            this.Bradelio_Images_02.Images.SetKeyName(216, "TableSelectAll.png");
            this.Bradelio_Images_02.Images.SetKeyName(217, "TableSelectColumn.png");
            this.Bradelio_Images_02.Images.SetKeyName(218, "TableSelectRow.png");
            this.Bradelio_Images_02.Images.SetKeyName(219, "TaskBoard.png");
            this.Bradelio_Images_02.Images.SetKeyName(220, "TaskChecked.png");
            this.Bradelio_Images_02.Images.SetKeyName(221, "TaskList.png");
            this.Bradelio_Images_02.Images.SetKeyName(222, "TaskNew.png");
            this.Bradelio_Images_02.Images.SetKeyName(223, "TextCenter.png");
            this.Bradelio_Images_02.Images.SetKeyName(224, "TextJustify.png");
            this.Bradelio_Images_02.Images.SetKeyName(225, "TextLeft.png");
            this.Bradelio_Images_02.Images.SetKeyName(226, "TextRight.png");
            this.Bradelio_Images_02.Images.SetKeyName(227, "Tools.png");
            this.Bradelio_Images_02.Images.SetKeyName(228, "Tunes.png");
            this.Bradelio_Images_02.Images.SetKeyName(229, "Undo.png");
            this.Bradelio_Images_02.Images.SetKeyName(230, "Up.png");
            this.Bradelio_Images_02.Images.SetKeyName(231, "User2.png");
            this.Bradelio_Images_02.Images.SetKeyName(232, "User2Delete.png");
            this.Bradelio_Images_02.Images.SetKeyName(233, "User2New.png");
            this.Bradelio_Images_02.Images.SetKeyName(234, "User3.png");
            this.Bradelio_Images_02.Images.SetKeyName(235, "User4.png");
            this.Bradelio_Images_02.Images.SetKeyName(236, "User5.png");
            this.Bradelio_Images_02.Images.SetKeyName(237, "User.png");
            this.Bradelio_Images_02.Images.SetKeyName(238, "UserBlue.png");
            this.Bradelio_Images_02.Images.SetKeyName(239, "UserDelete.png");
            this.Bradelio_Images_02.Images.SetKeyName(240, "UserDeleteBlue.png");
            this.Bradelio_Images_02.Images.SetKeyName(241, "UserDeleteGreen.png");
            this.Bradelio_Images_02.Images.SetKeyName(242, "UserDenyAccess.png");
            this.Bradelio_Images_02.Images.SetKeyName(243, "UserEdit.png");
            this.Bradelio_Images_02.Images.SetKeyName(244, "UserEditBlue.png");
            this.Bradelio_Images_02.Images.SetKeyName(245, "UserEditGreen.png");
            this.Bradelio_Images_02.Images.SetKeyName(246, "UserGreen.png");
            this.Bradelio_Images_02.Images.SetKeyName(247, "UserGroup.png");
            this.Bradelio_Images_02.Images.SetKeyName(248, "UserNew.png");
            this.Bradelio_Images_02.Images.SetKeyName(249, "UserNewBlue.png");
            this.Bradelio_Images_02.Images.SetKeyName(250, "UserNewGreen.png");
            this.Bradelio_Images_02.Images.SetKeyName(251, "WebServer.png");
            this.Bradelio_Images_02.Images.SetKeyName(252, "Window.png");
            this.Bradelio_Images_02.Images.SetKeyName(253, "WindowFullscreen.png");
            this.Bradelio_Images_02.Images.SetKeyName(254, "WindowHorizontalSplit.png");
            this.Bradelio_Images_02.Images.SetKeyName(255, "WindowList.png");
            this.Bradelio_Images_02.Images.SetKeyName(256, "WindowVerticalSplit.png");
            this.Bradelio_Images_02.Images.SetKeyName(257, "WordExport.png");
            this.Bradelio_Images_02.Images.SetKeyName(258, "YellowFlag.png");
            this.Bradelio_Images_02.Images.SetKeyName(259, "Zoom11.png");
            this.Bradelio_Images_02.Images.SetKeyName(260, "ZoomIn.png");
            // 
            // Default_Images
            // 
            this.Default_Images.ImageStream = (ImageListStreamer)resources.GetObject("Default_Images.ImageStream");
            this.Default_Images.TransparentColor = Color.Transparent;
            this.Default_Images.Images.SetKeyName(0, "");
            // 
            // ApplicationImages
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(292, 266);
            this.Name = "ApplicationImages";
            this.Text = "Images";
            this.ResumeLayout(false);
        }
        #endregion
    }
}
