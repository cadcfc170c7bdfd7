/*
 * Holds the user-adjustable defaults for placing, labelling and browsing signs. Each setting is a
 * public property given a starting value in the constructor. SignAssembly shares one instance: it
 * writes the General, Panel and Post label settings into assembly files, reads them back when
 * asked, and uses userBrowse as the save dialog's starting folder. Settings such as decimal
 * places, layers and zoom view are stored as text.
 */
using System.Windows;
namespace SignsAdminCommon
{
    public class SignDefaultProperties
    {
        //Rotation
        public double userAngle { get; set; }
        public string userRotation { get; set; }

        //General
        public bool userAddLabelShapes { get; set; }
        /// <summary>
        /// The label shapes and grouping flags are saved as the Shapes and Group elements in the
        /// General part of an assembly's Label section.
        /// </summary>
        public bool userGroupPanels { get; set; }

        //Sign
        public string userJustification { get; set; }
        public string userPlaceType { get; set; }

        //Text Labeling
        public bool userLabelPanelName { get; set; }
        /// <summary>
        /// The drag and text style values are stored and restored as plain text, with no check
        /// against a list of allowed values.
        /// </summary>
        public string userLabelDrag { get; set; }
        public bool userLabelPanelSize { get; set; }
        public string userLabelPanelLayer { get; set; }
        /// <summary>
        /// The spacing values are round-tripped through assembly files in invariant-culture form,
        /// so a value such as 1.5 reads back the same in any locale.
        /// </summary>
        public double userLabelPanelSpacing { get; set; }

        public bool userLabelPostPayItem { get; set; }
        /// <summary>
        /// Stored as the State element under Panel in the Label section, alongside the panel name
        /// and size flags.
        /// </summary>
        public bool userLabelPanelState { get; set; }
        public bool userLabelPostStation { get; set; }
        public bool userLabelPostState { get; set; }
        public string userLabelPostLayer { get; set; }
        public double userLabelPostSpacing { get; set; }

        /// <summary>
        /// Not part of the Label section that SignAssembly writes, so an assembly file never
        /// changes this value.
        /// </summary>
        public bool userLabelWarning { get; set; }
        public string userLabelTextStyle { get; set; }

        public bool userHighlight { get; set; }
        public bool userTwist { get; set; }

        public bool userZoomUsed { get; set; }
        public double userZoom { get; set; }

        //Misc
        public string userDecimalPlaces { get; set; }
        public string userCustomGuide { get; set; }
        public string userSorting { get; set; }
        public bool userConnectorLayerUsed { get; set; }
        public string userConnectorLayer { get; set; }

        public string userAssemblyNamePrefix { get; set; }
        /// <summary>
        /// XMLSave uses this only as the save dialog's initial directory; the chosen folder is not
        /// written back.
        /// </summary>
        public string userBrowse { get; set; }
        public string userPanelBlockFolder { get; set; }
        public string userPostBlockLib { get; set; }

        public bool userConnectOnPlace { get; set; }

        public bool userUpdateAlignmentAngle { get; set; }

        public bool userAlignmentRemove { get; set; }
        public bool userAlignmentWarning { get; set; }
        public bool userAlignmentMove { get; set; }

        public string userTabAlignment { get; set; }

        public string userZoomView { get; set; }

        /// <summary>
        /// These defaults are applied to every new instance. XMLOpen with loadSettings later
        /// overwrites only the label-related properties, not rotation, placement, alignment or
        /// folder settings.
        /// </summary>
        public SignDefaultProperties()
        {
            userAngle = 0.0;
            userRotation = "Absolute";

            //General
            userAddLabelShapes = true;
            userGroupPanels = true;

            //Sign
            userJustification = "Left";
            userPlaceType = "Entity";

            //Text Labeling
            userLabelPanelName = true;
            userLabelDrag = "Left";
            userLabelPanelSize = true;
            // Layer names are kept as text, so "0" is a string value rather than a number.
            userLabelPanelLayer = "0";
            userLabelPanelSpacing = 1.0;
            userLabelPostPayItem = true;
            userLabelPanelState = true;
            userLabelPostStation = true;
            userLabelPostState = true;
            userLabelPostLayer = "0";
            userLabelPostSpacing = 1.0;
            userLabelWarning = false;
            userLabelTextStyle = "PELTELIN";

            userHighlight = true;

            userZoomUsed = true;
            // userZoom is a double and userZoomView is a string, even though both hold numbers
            // here.
            userZoom = 2.0;

            //Misc
            userDecimalPlaces = "2";
            userCustomGuide = @"C:\FDOTSS4\RESOURCES\Cell\gswksp.dgn";
            userSorting = "Name";
            userConnectorLayerUsed = false;
            userConnectorLayer = "0";

            userAssemblyNamePrefix = "gdsign";
            userBrowse = @"C:\FDOTSS4\";

            userPanelBlockFolder = @"C:\FDOTSS4\RESOURCES\Cell\";
            userPostBlockLib = @"C:\FDOTSS4\RESOURCES\Cell\PavementMarkings.cel";

            userConnectOnPlace = true;

            userUpdateAlignmentAngle = true;

            userAlignmentRemove = true;
            userAlignmentWarning = true;
            userAlignmentMove = true;

            userTabAlignment = "Right";

            userZoomView = "4";
        }
    }
}
