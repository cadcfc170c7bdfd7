/*
 * Registers the plugin with AutoCAD and exposes its entry points. Initialize sets up logging and
 * stores the log file path in user settings. The PlaceBlockGroup command and two public
 * loader/configure methods open the palette or store database locations. DrawCellGroup draws a
 * single centre block along a curve without any form. It copies its parameters into the user
 * settings, opens the pay item database, resolves the centre pay item from the cell name and
 * display text, and passes one block to BlockGroupUtility. The private helpers match pay items by
 * block name and by the id taken from the last parenthesised part of a display string.
 */
using Common;
using System;
using System.Collections.Generic;
using System.IO;
using System.Text.RegularExpressions;
using System.Windows;
using Autodesk.AutoCAD.Runtime;
using AcApp = Autodesk.AutoCAD.ApplicationServices.Application;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Common.AECObjects;
using System.Collections.ObjectModel;
using PlaceBlockGroup.Forms;
using PlaceBlockGroup.Drawing;

namespace PlaceBlockGroup
{
    /// <summary>
    /// Because the class implements IExtensionApplication, AutoCAD calls Initialize once when the
    /// assembly loads and Terminate when it unloads.
    /// </summary>
    public class ApplicationStartup : IExtensionApplication
    {
        public void Initialize()
        {
            // The next line copies the log path that results into settings, so the path chosen
            // here is the one recorded for the user.
            LogUtility.Initialize(@"\PELTELINPlaceBlockGroupC3D.Log", @"\Phocaz");
            Properties.Settings.Default.userLogFileName = LogUtility.LogFile;
        }

        public void Terminate()
        {
        }

        [CommandMethod("PlaceBlockGroup")]
        public void LoadMainPavementMarkingTool()
        {
            Program.Log("PELTELIN PLACE BLOCK GROUP STARTED");
            // Removing the handler before adding it keeps exactly one SaveSettings subscription.
            // Removing a handler that is not attached has no effect in .NET, so running the
            // command repeatedly never stacks handlers.
            Properties.Settings.Default.PropertyChanged -= Program.SaveSettings;
            Properties.Settings.Default.PropertyChanged += Program.SaveSettings;
            // With no pay item argument, FormLoader shows the existing palette if one was built
            // earlier; otherwise it creates one.
            FormLoader.MainUserForm();
        }

        public void LoadMainPlaceBlockGroupWithPayItem(string payitem)
        {
            Program.Log("PELTELIN LoadMainPlaceBlockGroupWithPayItem STARTED");
            Properties.Settings.Default.PropertyChanged -= Program.SaveSettings;
            Properties.Settings.Default.PropertyChanged += Program.SaveSettings;
            // A non-null pay item makes FormLoader build a new palette and form even when one
            // already exists.
            FormLoader.MainUserForm(payitem);
        }

        public void ConfigurePayItemDatabaseLocation(string payItemDatabaseLocation)
        {
            Program.Log("PELTELIN ConfigurePayItemDatabaseLocation STARTED");
            Properties.Settings.Default.PropertyChanged -= Program.SaveSettings;
            Properties.Settings.Default.PropertyChanged += Program.SaveSettings;
            // Setting the property raises PropertyChanged, which reaches SaveSettings through the
            // subscription made just above.
            Properties.Settings.Default.userPayItemDatabaseLocation = payItemDatabaseLocation;
        }

        public void ConfigureAECMergeDatabaseLocation(string aecMergeDatabaseLocation)
        {
            Program.Log("PELTELIN ConfigureAECMergeDatabaseLocation STARTED");
            Properties.Settings.Default.PropertyChanged -= Program.SaveSettings;
            Properties.Settings.Default.PropertyChanged += Program.SaveSettings;
            Properties.Settings.Default.userAECMergeDatabaseLocation = aecMergeDatabaseLocation;
        }

        /// <summary>
        /// Finds the marker pay item in two passes. The first looks for an exact match of
        /// Description against the display text. The second needs both the block name and the id
        /// parsed from the display text to match. Example: display "Arrow (12)" with cell "ARW"
        /// returns a marker described exactly "Arrow (12)" if there is one. Otherwise it returns
        /// one whose Block is "ARW" and Id is "12". It returns null when neither pass matches.
        /// </summary>
        private PayItem GetMarkerPayItem(PayitemDatabase pid, string cellName, string memberdisplay)
        {
            var pinumber = PiNumberFromMemberDisplay(memberdisplay);

            var markerPIs = pid.GetMarkers();
            foreach (var markerPI in markerPIs)
            {
                if (markerPI.Description == memberdisplay)
                {
                    return markerPI;
                }
            }

            //if the description does not match, look at the cell name and the id only
            foreach (var markerPI in markerPIs)
            {
                if (PIEqualsCellName(markerPI, cellName) && PIMatchSelectedCombo(markerPI, pinumber))
                {
                    return markerPI;
                }
            }

            return null;
        }

        [CommandMethod("PELTELINDrawCellGroup")]
        public void DrawCellGroup()
        {
            Program.Log("PELTELINDrawCellGroup STARTED");
            // All placement inputs come from the PELTELINDrawCellGroup environment variable, which
            // the calling tool sets before running this command.
            DrawCellGroupParams _drawCellGroupParams = DrawCellGroupParams.Create(Environment.GetEnvironmentVariable("PELTELINDrawCellGroup"));
            // This must come first, because the lookups below read the centre cell, display member
            // and alignment from Properties.Settings rather than from the parameters object.
            InitializeUserSettings(_drawCellGroupParams);
            PayitemDatabase _Pid = PayItemDBUtility.InitializePayItemDatabase();
            if (_Pid == null)
            {
                string message = "Could not find the pay item database when launching program. Check that the pay item database exists and try again.";
                System.Windows.Forms.MessageBox.Show(message);
                Program.Log("PBG - ApplicationStartUp.DrawCellGroup()" + message);
                return;
            }

            PayItemDBUtility.InitializeControls();

            // The result is stored in the shared static PayItemUtility.CenterPayItem, not in a
            // local variable.
            PayItemUtility.CenterPayItem = GetMarkerPayItem(_Pid, Properties.Settings.Default.userCenterCell, Properties.Settings.Default.userCenterDisplayMember);

            // With no matching marker the command only logs and returns, so nothing is drawn.
            if (PayItemUtility.CenterPayItem == null)
            {
                Program.Log("Marker Pay Item not found");
                return;
            }
            Curve curve;
            Point3d st, et;
            Point3d placementPoint;
            ObservableCollection<Block> beginBlockCollection;
            ObservableCollection<Block> centerBlockCollection;
            ObservableCollection<Block> endBlockCollection;
            // The element id from the parameters selects the curve. A null curve ends the command
            // with a log entry.
            curve = BlockGroupUtility.GetCurve(_drawCellGroupParams.ElementId);
            if (curve == null)
            {
                Program.Log("No curve found");
                return;
            }
            // Start and end come from the curve itself, while the placement point comes from the
            // parameters' X, Y and Z.
            st = curve.StartPoint;
            et = curve.EndPoint;

            placementPoint = new Point3d(_drawCellGroupParams.PointX, _drawCellGroupParams.PointY, _drawCellGroupParams.PointZ);
            // The begin and end collections stay empty. Only the single centre block, built from
            // the resolved pay item and the selected alignment, is placed.
            beginBlockCollection = new ObservableCollection<Block>();
            centerBlockCollection = new ObservableCollection<Block>();
            endBlockCollection = new ObservableCollection<Block>();

            centerBlockCollection.Add(Block.BuildPIBlock(PayItemUtility.CenterPayItem, Properties.Settings.Default.userSelectedAlignment));

            BlockGroupUtility.AddBlocksToDrawing(curve, beginBlockCollection, centerBlockCollection, endBlockCollection, st, et, placementPoint);
        }

        /// <summary>
        /// Copies eleven parameters into the matching user settings, including both database
        /// locations. Each assignment raises PropertyChanged, which reaches SaveSettings only if a
        /// loader method has subscribed it earlier in the session.
        /// </summary>
        public static void InitializeUserSettings(DrawCellGroupParams drawCellGroupParams)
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
        }

        /// <summary>
        /// Rebuilds the centre list from the category that holds the current centre pay item: first
        /// an empty block, then one block per pay item in that category, all using the selected
        /// alignment. A null category list leaves the collection untouched. A missing category
        /// leaves it cleared and logs. This method also overwrites PayItemUtility.CenterPayItem.
        /// </summary>
        private static void InitializeCenterBlockCollection(List<Category> masterListOfCategories, ObservableCollection<Block> centerBlockCollection)
        {
            if (masterListOfCategories == null)
            {
                return;
            }
            centerBlockCollection.Clear();

            var centerCategory = FindCategoryFromBlockMemberDisplay(masterListOfCategories, Properties.Settings.Default.userCenterDisplayMember, Properties.Settings.Default.userCenterCell);
            if (centerCategory == null)
            {
                Program.Log("Center category not found in Pay Item Database");
                return;
            }

            PayItemUtility.CenterPayItem = FindPayItemFromCellNameAndCategory(centerCategory, Properties.Settings.Default.userCenterCell, Properties.Settings.Default.userCenterDisplayMember);

            // The empty block always sits at index 0, ahead of the category's items.
            centerBlockCollection.Add(Block.CreateEmptyBlock(Properties.Settings.Default.userSelectedAlignment));
            foreach (var item in centerCategory.PayItems)
            {
                centerBlockCollection.Add(Block.BuildPIBlock(item, Properties.Settings.Default.userSelectedAlignment));
            }
        }

        //Helper functions
        private static string PiNumberFromMemberDisplay(string description)
        {
            // RightToLeft starts matching from the end of the string, so the last parenthesised
            // group wins. For example, "Sign (A) (42)" yields "42". A null description makes
            // Regex.Match throw.
            Regex regex = new Regex(@"\((.*?)\)", RegexOptions.RightToLeft);
            return regex.Match(description).Groups[1].Value;
        }

        /// <summary>
        /// Scans categories in list order and returns the first one with an item matching both
        /// block name and parsed id. Nested Categories are not searched, so reaching subcategories
        /// needs a flattened list such as GetCategories builds.
        /// </summary>
        private static Category FindCategoryFromBlockMemberDisplay(List<Category> masterListOfCategories, string memberdisplay, string cellname)
        {

            var pinumber = PiNumberFromMemberDisplay(memberdisplay);

            foreach (var category in masterListOfCategories)
            {
                foreach (var item in category.PayItems)
                {
                    if (PIEqualsCellName(item, cellname) && PIMatchSelectedCombo(item, pinumber))
                    {
                        return category;
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Uses the same two-part match as the category search, limited to one category; a null
        /// category gives null.
        /// </summary>
        private static PayItem FindPayItemFromCellNameAndCategory(Category cat, string cellName, string memberdisplay)
        {
            if (cat == null)
            {
                return null;
            }
            var pinumber = PiNumberFromMemberDisplay(memberdisplay);

            foreach (var item in cat.PayItems)
            {
                if (PIEqualsCellName(item, cellName) && PIMatchSelectedCombo(item, pinumber))
                {
                    return item;
                }
            }
            return null;
        }

        /// <summary>
        /// Compares the Block attribute with the cell name exactly, case-sensitively and ordinally.
        /// A blank Block never matches.
        /// </summary>
        private static bool PIEqualsCellName(PayItem pi, string cellname)
        {
            if (string.IsNullOrWhiteSpace(pi.attributes.Block) || string.IsNullOrEmpty(pi.attributes.Block))
            {
                return false;
            }
            if (pi.attributes.Block.Equals(cellname))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Compares the Id attribute with the parsed number exactly and case-sensitively. A blank
        /// Id never matches, so an empty parsed number can never produce a match.
        /// </summary>
        private static bool PIMatchSelectedCombo(PayItem pi, string pinumber)
        {
            if (string.IsNullOrWhiteSpace(pi.attributes.Id) || string.IsNullOrEmpty(pi.attributes.Id))
            {
                return false;
            }
            if (pi.attributes.Id.Equals(pinumber))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Joins the workspace path with Data\Blocks\ and the BlockLibrary attribute. For example,
        /// workspace C:\WS and library Signs.dwg give C:\WS\Data\Blocks\Signs.dwg. A blank
        /// attribute returns an empty string.
        /// </summary>
        private static string GetCellLibraryPath(PayItem pi)
        {
            if (string.IsNullOrWhiteSpace(pi.attributes.BlockLibrary) || string.IsNullOrEmpty(pi.attributes.BlockLibrary))
            {
                return string.Empty;
            }
            return Path.Combine(OrganizationUtility.PELTELINWorkspacePath(), "Data\\Blocks" + "\\" + pi.attributes.BlockLibrary);
        }

        /// <summary>
        /// Flattens depth-first: each category is appended before its children, so a parent always
        /// precedes its subcategories. A null Categories list on any category makes the foreach
        /// throw.
        /// </summary>
        private static void GetCategories(List<Category> masterListOfCategories, List<Category> cats)
        {
            foreach (var cat in cats)
            {
                masterListOfCategories.Add(cat);
                GetCategories(masterListOfCategories, cat.Categories);
            }
        }
    }
}
