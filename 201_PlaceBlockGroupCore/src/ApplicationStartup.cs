/*
 * Registers AutoCAD commands that open the block-group placement form, open it in
 * position-recovery mode, or draw a marker block along a curve without any dialog. Each entry
 * point first detaches and then reattaches Program.SaveSettings to the settings' PropertyChanged
 * event, so the handler is attached only once. The non-interactive path parses parameters from an
 * environment variable and copies them into the user settings. It then loads the pay item
 * database, finds the marker pay item by cell name and by the number in its display text, finds
 * the curve by its id, and hands the blocks to BlockGroupUtility. The lookup helpers compare pay
 * item attributes by exact string equality.
 */
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using PlaceBlockGroupCore.Drawing;
using PlaceBlockGroupCore.Forms;
using PlaceBlockGroupCore.Properties;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Text.RegularExpressions;
using System.Xml.Serialization;
using WpfMessageBox = System.Windows.MessageBox;

namespace PlaceBlockGroupCore
{
    /// <summary>
    /// AutoCAD entry point for the plug-in: Initialize runs when the assembly loads, and the
    /// CommandMethod members below register the PlaceBlockGroup, PBGRECOVER and
    /// PELTELINDrawCellGroup commands.
    /// </summary>
    public class ApplicationStartup : IExtensionApplication
    {
        #region Public Methods

        #region Interface Methods

        /// <summary>
        /// Runs when AutoCAD loads the assembly; logging is set up here so the commands can log,
        /// and the resolved log file path is kept in the user settings.
        /// </summary>
        public void Initialize()
        {
            Common.LogUtility.Initialize($"\\PELTELINPlaceBlockGroupCore.Log", "\\Renvoto");
            Properties.Settings.Default.userLogFileName = Common.LogUtility.LogFile;

        }//MethodEnd Initialize

        public void Terminate()
        {

        }//MethodEnd Terminate

        #endregion Interface Methods

        [CommandMethod("PlaceBlockGroup")]
        public void LoadMainPavementMarkingTool()
        {
            Common.LogUtility.LogError("PELTELIN PLACE BLOCK GROUP STARTED");
            // Removing the handler before adding it keeps a single subscription however many times
            // the command runs in a session; the same pair appears in each entry point below.
            Properties.Settings.Default.PropertyChanged -= Program.SaveSettings;
            Properties.Settings.Default.PropertyChanged += Program.SaveSettings;
            // A null item list opens the form without any preselected pay items.
            FormLoader.MainUserForm(null,false);

        }//MethodEnd LoadMainPavementMarkingTool

        [CommandMethod("PBGRECOVER")]
        public void LoadMainPBGPositionRecovery()
        {
            Common.LogUtility.LogError("PELTELIN PLACE BLOCK GROUP STARTED");
            Properties.Settings.Default.PropertyChanged -= Program.SaveSettings;
            Properties.Settings.Default.PropertyChanged += Program.SaveSettings;
            FormLoader.MainUserFormRecover();

        }//MethodEnd LoadMainPBGPositionRecovery

        /// <summary>
        /// Each string is expected as "number;description": "A1;Marker;x" yields number "A1" and
        /// description "Marker". Extra tokens are ignored, and a string without a semicolon is
        /// skipped.
        /// </summary>
        public void LoadMainPlaceBlockGroupWithPayItem(List<string> payitems)
        {

            List<MiniPayItem> items = new List<MiniPayItem>();

            foreach (var pi in payitems)
            {
                string[] tokens = pi.Split(';');
                if (tokens.Length > 1) items.Add(new MiniPayItem(tokens[0], tokens[1]));
            }

            // If no string could be parsed, the form is not opened at all.
            if(items.Count < 1)
            {
                Common.LogUtility.LogError("No Pay Items were passed to the Place Block Group command.");
                return;
            }

            Common.LogUtility.LogError("PELTELIN LoadMainPlaceBlockGroupWithPayItem STARTED");
            Properties.Settings.Default.PropertyChanged -= Program.SaveSettings;
            Properties.Settings.Default.PropertyChanged += Program.SaveSettings;
			FormLoader.MainUserForm(items,false);
		}

        /// <summary>
        /// The handler is attached before the assignment so that the PropertyChanged raised by
        /// setting the value reaches Program.SaveSettings.
        /// </summary>
        public void ConfigurePayItemDatabaseLocation(string payItemDatabaseLocation)
        {
            Common.LogUtility.LogError($"PELTELIN ConfigurePayItemDatabaseLocation STARTED");
            Properties.Settings.Default.PropertyChanged -= Program.SaveSettings;
            Properties.Settings.Default.PropertyChanged += Program.SaveSettings;
			Properties.Settings.Default.userPayItemDatabaseLocation = payItemDatabaseLocation;
		}

		/// <summary>
		/// Uses the same order as ConfigurePayItemDatabaseLocation: attach the save handler, then
		/// assign the value.
		/// </summary>
		public void ConfigureAECMergeDatabaseLocation(string aecMergeDatabaseLocation)
		{
			Common.LogUtility.LogError($"PELTELIN ConfigureAECMergeDatabaseLocation STARTED");
			Properties.Settings.Default.PropertyChanged -= Program.SaveSettings;
			Properties.Settings.Default.PropertyChanged += Program.SaveSettings;
			Properties.Settings.Default.userAECMergeDatabaseLocation = aecMergeDatabaseLocation;
		}

	
		#endregion Public Methods

		#region Private Methods

		/// <summary>
		/// Makes two passes over the markers. The first returns the first marker whose Description
		/// equals the display text exactly. Only if none does, the second returns the first marker
		/// whose block name equals cellName and whose Id equals the number in the last parentheses
		/// of the display text. Returns null when both passes fail.
		/// </summary>
		private Common.PayItem GetMarkerPayItem(Common.PayitemDatabase pid, string cellName, string memberdisplay)
        {
            var piNumber = PiNumberFromMemberDisplay(memberdisplay);
            var markers = pid.GetMarkers();
            foreach (var marker in markers) if (marker.Description == memberdisplay) return marker;
            foreach (var marker in markers) if (PIEqualsCellName(marker, cellName) && PIMatchSelectedCombo(marker, piNumber)) return marker;
            return null;
        }

        /// <summary>
        /// Non-interactive entry: all parameters come from the PELTELINDrawCellGroup environment
        /// variable, which DrawCellGroupParams.Create parses, and they overwrite the stored user
        /// settings before drawing.
        /// </summary>
        [CommandMethod("PELTELINDrawCellGroup")]
        public void DrawCellGroup()
        {
            Common.LogUtility.LogError($"PELTELINDrawCellGroup STARTED");
            // The variable is read from this process's environment, so it must be set before the
            // command runs; Create turns it into the parameter object.
            var benv= System.Environment.GetEnvironmentVariable("PELTELINDrawCellGroup");
            var DrawCellGroupParams=Common.DrawCellGroupParams.Create(benv);
            // Settings are overwritten first because the marker lookup and the block built below
            // read the cell, display member and alignment from Settings.Default.
            InitializeUserSettings(DrawCellGroupParams);

            Common.PayitemDatabase pid = Common.PayItemDBUtility.InitializePayItemDatabase();
            if (pid == null)
            {
                string msg = "PayitemDB.xml file not found, file may be created using Entity Manager";
                System.Windows.MessageBox.Show(msg);
                Common.LogUtility.LogError("PBG - ApplicationStartUp.DrawCellGroup()" + msg);
                return;
            }

            // Runs only after the database has loaded; a null database ends the command with a
            // message box and a log entry.
            Common.PayItemDBUtility.InitializeControls();

            PayItemUtility.CenterPayItem = GetMarkerPayItem(pid, Settings.Default.userCenterCell, Settings.Default.userCenterDisplayMember);
            // A missing marker or curve ends the command after logging, before anything is drawn.
            if (PayItemUtility.CenterPayItem == null)
            {
                Common.LogUtility.LogError("Marker Pay Item not found");
                return;
            }
            var section = PlaceBlockGroupCore.Drawing.PlaceBlockGroup2D.GetCurve(DrawCellGroupParams.ElementId);
            if (section == null)
            {
                Common.LogUtility.LogError("No curve found");
                return;
            }

            var startPoint = section.StartPoint;
            var endPoint = section.EndPoint;
            // The group point comes straight from the parameters, while the start and end points
            // come from the curve.
            var groupPoint = new Point3d(DrawCellGroupParams.PointX, DrawCellGroupParams.PointY, DrawCellGroupParams.PointZ);
            var _centerBlockCollection = new ObservableCollection<Common.Block>();
            var _leftBlockCollection = new ObservableCollection<Common.Block>();
            var _rightBlockCollection = new ObservableCollection<Common.Block>();
            // Only the left collection receives a block, built from the marker pay item; the
            // center and right collections are passed empty.
            _leftBlockCollection.Add(Common.Block.BuildPIBlock(PayItemUtility.CenterPayItem, Settings.Default.userSelectedAlignment));
            BlockGroupUtility.AddBlocksToDrawing(section, _centerBlockCollection, _leftBlockCollection, _rightBlockCollection, startPoint, endPoint, groupPoint);


        }//MethodEnd

        /// <summary>
        /// Copies eleven values from the parameters onto the user settings, overwriting whatever
        /// the form last stored. When Program.SaveSettings is attached, each assignment raises
        /// PropertyChanged and reaches it.
        /// </summary>
        public static void InitializeUserSettings(Common.DrawCellGroupParams drawCellGroupParams)
        {
            Properties.Settings.Default.userBeginBuffer = drawCellGroupParams.BeginBuffer;
            Properties.Settings.Default.userSpacingStyle = drawCellGroupParams.SpacingStyle;
            Properties.Settings.Default.userSpacing = drawCellGroupParams.Spacing;
            Properties.Settings.Default.userCenterCell = drawCellGroupParams.CenterCell;
            Properties.Settings.Default.userCenterOffset = drawCellGroupParams.CenterOffset;
            Properties.Settings.Default.userSelectedAlignment = drawCellGroupParams.SelectedAlignment;
            Properties.Settings.Default.userAssocAlignment = drawCellGroupParams.AssocAlignment;
            Properties.Settings.Default.userCenterDisplayMember = drawCellGroupParams.CenterDisplayMember;
            Properties.Settings.Default.userPayItemDatabaseLocation = drawCellGroupParams.PayItemDatabaseLocation;
            Properties.Settings.Default.userAECMergeDatabaseLocation = drawCellGroupParams.AECMergeDatabaseLocation;
            Properties.Settings.Default.userAngleType = drawCellGroupParams.AngleType;
        }//MethodEnd

        /// <summary>
        /// A null master list returns before the collection is cleared, so its old contents stay. A
        /// category that cannot be found leaves the collection empty and CenterPayItem unchanged.
        /// Otherwise CenterPayItem is set, possibly to null, and the collection gets one empty
        /// block followed by one block for each pay item of that category, in order.
        /// </summary>
        private static void InitializeCenterBlockCollection(List<Common.Category> masterListOfCategories, ObservableCollection<Common.Block> centerBlockCollection)
        {
            if (masterListOfCategories == null) return;

            centerBlockCollection.Clear();
            var cat = FindCategoryFromBlockMemberDisplay(masterListOfCategories, Settings.Default.userCenterDisplayMember, Settings.Default.userCenterCell);
            if (cat == null)
            {
                Common.LogUtility.LogError("Center category not found in Pay Item Database");
                return;
            }
            PayItemUtility.CenterPayItem = FindPayItemFromCellNameAndCategory(cat, Settings.Default.userCenterCell, Settings.Default.userCenterDisplayMember);
            centerBlockCollection.Add(Common.Block.CreateEmptyBlock(Settings.Default.userSelectedAlignment));
            foreach (var pi in cat.PayItems) centerBlockCollection.Add(Common.Block.BuildPIBlock(pi, Settings.Default.userSelectedAlignment));
        }//MethodEnd

        /// <summary>
        /// RightToLeft makes the last parenthesized text win: "Marker (A1) (B2)" gives "B2". With
        /// no parentheses the group is empty, and an empty number never matches because
        /// PIMatchSelectedCombo rejects pay items with a blank Id.
        /// </summary>
        private static string PiNumberFromMemberDisplay(string description)
        {
            var reg = new Regex(@"\((.*?)\)", RegexOptions.RightToLeft);
            return reg.Match(description).Groups[1].Value;
        }//MethodEnd
        /// <summary>
        /// Returns the first category in list order that holds a pay item whose block equals
        /// cellname and whose Id equals the number taken from memberdisplay; later categories with
        /// a match are not considered.
        /// </summary>
        private static Common.Category FindCategoryFromBlockMemberDisplay(List<Common.Category> masterListOfCategories, string memberdisplay, string cellname)
        {
            var piNumber = PiNumberFromMemberDisplay(memberdisplay);
            foreach (var cat in masterListOfCategories)
            {
                foreach (var pi in cat.PayItems)
                {
                    if (PIEqualsCellName(pi, cellname) && PIMatchSelectedCombo(pi, piNumber)) return cat;
                }
            }
            return null;
        }//MethodEnd FindCategoryFromBlockMemberDisplay

        /// <summary>
        /// Applies the same block-name and Id test within one category; a null category gives null.
        /// </summary>
        private static Common.PayItem FindPayItemFromCellNameAndCategory(Common.Category cat, string cellName, string memberdisplay)
        {
            if (cat == null) return null;

            var piNumber = PiNumberFromMemberDisplay(memberdisplay);
            foreach (var pi in cat.PayItems) if (PIEqualsCellName(pi, cellName) && PIMatchSelectedCombo(pi, piNumber)) return pi;
            return null;
        }//MethodEnd FindPayItemFromCellNameAndCategory

        /// <summary>
        /// A blank block attribute never matches; otherwise the comparison is ordinal and
        /// case-sensitive, so "Marker" and "marker" differ.
        /// </summary>
        private static bool PIEqualsCellName(Common.PayItem pi, string cellname)
        {
            if (string.IsNullOrWhiteSpace(pi.attributes.Block) || string.IsNullOrEmpty(pi.attributes.Block)) return false;
            if (pi.attributes.Block.Equals(cellname)) return true;
            return false;
        }//MethodEnd

        /// <summary>
        /// The Id follows the same rule: a blank Id never matches, and otherwise the test is
        /// ordinal, case-sensitive equality with the number taken from the display text.
        /// </summary>
        private static bool PIMatchSelectedCombo(Common.PayItem pi, string pinumber)
        {
            if (string.IsNullOrWhiteSpace(pi.attributes.Id) || string.IsNullOrEmpty(pi.attributes.Id)) return false;
            if (pi.attributes.Id.Equals(pinumber)) return true;
            return false;
        }//MethodEnd

        /// <summary>
        /// Library names resolve under the workspace root, so "Signs.dwg" becomes
        /// &lt;root&gt;\Data\Blocks\Signs.dwg; a blank name gives an empty string instead of a
        /// path.
        /// </summary>
        private static string GetCellLibraryPath(Common.PayItem pi)
        {
            if (string.IsNullOrWhiteSpace(pi.attributes.BlockLibrary) || string.IsNullOrEmpty(pi.attributes.BlockLibrary)) return string.Empty;

            var root = OrganizationUtility.PELTELINWorkspacePath();
            var path = System.IO.Path.Combine(root, "Data\\Blocks\\" + pi.attributes.BlockLibrary);
            return path;

        }//MethodEnd

        /// <summary>
        /// Flattens the category tree depth first, adding each category before its children, so
        /// parents come before their subcategories in the master list. Every Categories list must
        /// be non-null, since foreach runs over it.
        /// </summary>
        private static void GetCategories(List<Common.Category> masterListOfCategories, List<Common.Category> cats)
        {
            foreach (var category in cats)
            {
                masterListOfCategories.Add(category);
                GetCategories(masterListOfCategories, category.Categories);
            }
        }//MethodEnd GetCategories

        #endregion Private Methods

        #region Commands

        #endregion Commands

    }//ClassEnd
}
