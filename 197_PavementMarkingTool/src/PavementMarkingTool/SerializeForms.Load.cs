/*
 * Reloads panel values from the settings file last opened. ReadDocument deserializes the XML file
 * named by Settings.Default.userDocumentLocation into a PMTSerialize. Each load method reads that
 * file again and copies its fields onto one panel reached through Program.mainform: striping,
 * separation or diverge. When no file can be read, each method shows a message and returns before
 * touching any control.
 */
using System.Collections.ObjectModel;
using System.IO;
using System.Xml.Serialization;
using PavementMarkingTool.Properties;

namespace PavementMarkingTool
{
    /// <summary>
    /// The Open window's parts: each tick loads one panel's values from the settings file last
    /// opened (Settings.userDocumentLocation), as loadUIControls loads them all.
    /// </summary>
    public partial class SerializeForms
    {
        /// <summary>The file last opened, read back; null when none was opened or it is gone.</summary>
        private static PMTSerialize ReadDocument()
        {
            string fileName = Settings.Default.userDocumentLocation;
            // An empty path and a path to a missing file are handled alike, with a message and
            // null. No exception is raised for them, and callers treat null as "change nothing".
            if (string.IsNullOrEmpty(fileName) || !File.Exists(fileName))
            {
                Active.InfoMessage("Open a settings file first.");
                return null;
            }
            // The using block closes the file even when Deserialize throws on content that is not
            // a valid PMTSerialize document. That exception is not caught here and passes to the
            // caller.
            using (StreamReader reader = new StreamReader(fileName))
                return (PMTSerialize)new XmlSerializer(typeof(PMTSerialize)).Deserialize(reader);
        }

        public void loadStripingControls()
        {
            // The file is read on every call rather than cached, so each panel gets the file's
            // contents as they are at that moment.
            PMTSerialize temp = ReadDocument();
            if (temp == null)
                return;
            StripingControl striping = Program.mainform.stripingUC;
            // The saved pay item display strings are written as combo box text. They are not
            // matched against the panel's history lists here.
            striping.ComboBoxStripe00.Text = temp.StripingPayItemDisplay00;
            striping.ComboBoxStripe01.Text = temp.StripingPayItemDisplay01;
            striping.ComboBoxStripe02.Text = temp.StripingPayItemDisplay02;
            striping.ComboBoxStripe03.Text = temp.StripingPayItemDisplay03;
            striping.ComboBoxStripe04.Text = temp.StripingPayItemDisplay04;
            striping.ComboBoxStripe05.Text = temp.StripingPayItemDisplay05;
            striping.ComboStripingMethod.Text = temp.userStripingMethod;
            striping.LabelElementValue.Text = temp.userStripeElementId;
            striping.LabelStartPointValue.Text = temp.userStripeStartPoint;
            striping.LabelEndPointValue.Text = temp.userStripeEndPoint;
            striping.tbStripeSpacing00.Text = temp.StripingSpacing00;
            striping.tbStripeSpacing01.Text = temp.StripingSpacing01;
            striping.tbStripeSpacing02.Text = temp.StripingSpacing02;
            striping.tbStripeSpacing03.Text = temp.StripingSpacing03;
            striping.tbStripeSpacing04.Text = temp.StripingSpacing04;
            striping.tbStripeSpacing05.Text = temp.StripingSpacing05;
            // The stripe check box states and the equal-distances flag go into the user settings,
            // not onto the striping controls.
            Settings.Default.userStripe01 = temp.StripeCheckBox01;
            Settings.Default.userStripe02 = temp.StripeCheckBox02;
            Settings.Default.userStripe03 = temp.StripeCheckBox03;
            Settings.Default.userStripe04 = temp.StripeCheckBox04;
            Settings.Default.userStripe05 = temp.StripeCheckBox05;
            Settings.Default.userMakeAllDistancesEqual = temp.MakeAllDistancesEqualCheckBox;
            // Each saved list is wrapped in a new ObservableCollection, which copies its items, so
            // later edits in a panel do not change the deserialized object. A null list in the
            // file makes the collection constructor throw.
            striping.APC00.ExtraPayItems = new ObservableCollection<PavementMarking>(temp.extraStripingPayItems1);
            striping.APC01.ExtraPayItems = new ObservableCollection<PavementMarking>(temp.extraStripingPayItems2);
            striping.APC02.ExtraPayItems = new ObservableCollection<PavementMarking>(temp.extraStripingPayItems3);
            striping.APC03.ExtraPayItems = new ObservableCollection<PavementMarking>(temp.extraStripingPayItems4);
            striping.APC04.ExtraPayItems = new ObservableCollection<PavementMarking>(temp.extraStripingPayItems5);
            striping.APC05.ExtraPayItems = new ObservableCollection<PavementMarking>(temp.extraStripingPayItems6);
        }

        public void loadSeparationControls()
        {
            PMTSerialize temp = ReadDocument();
            if (temp == null)
                return;
            SeparationControl separation = Program.mainform.separationUC;
            // This covers the same fields SeparationControl's constructor reads from the user
            // settings, plus the placement mode. Here they are set straight on the controls.
            separation.ComboBoxSeperatorStripe.Text = temp.SeparationPayitemDisplay;
            separation.LabelStartPointValue.Text = temp.userSeparationStartPoint;
            separation.LabelEndPointValue.Text = temp.userSeparationEndPoint;
            separation.TextBoxDistanceBetweenStripes.Text = temp.SeparationDistance;
            separation.TextBoxStripeAngle.Text = temp.SeparationAngle;
            separation.ComboBoxStripeType.Text = temp.SeparationAngleType;
            separation.ComboBoxPlacementMode.Text = temp.SeparationPlacementMethod;
            separation.additionalPayItems.ExtraPayItems = new ObservableCollection<PavementMarking>(temp.extraSeparationPayItems);
        }

        public void loadDivergeControls()
        {
            PMTSerialize temp = ReadDocument();
            if (temp == null)
                return;
            DivergeControl diverge = Program.mainform.divergeUC;
            diverge.ComboBoxChevronStripe.Text = temp.DivergePayitemDisplay;
            diverge.ComboBoxChevronType.Text = temp.userDivergeType;
            diverge.ComboBoxPlacementMethod.Text = temp.userDivergeMode;
            diverge.TextBoxDistanceBetweenStripes.Text = temp.DivergeDistance;
            // As on the other panels, the additional pay items replace the panel's list wholesale
            // instead of being merged with it.
            diverge.additionalPayItems.ExtraPayItems = new ObservableCollection<PavementMarking>(temp.extraDivergePayItems);
        }
    }
}
