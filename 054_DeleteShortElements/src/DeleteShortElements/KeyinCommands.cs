/*
 * Opens a modal form from a key-in and, when the form's delete button fires, removes arcs, lines
 * and line strings from the active model whose summed length in master units is below a typed
 * limit. The handler reads the limit and checkboxes from the sending form and walks every model
 * element. It flags elements by their concrete class, deletes the flagged ones, then refreshes the
 * views and reports the count.
 */
using System;
using System.Collections.Generic;
using Bentley.MstnPlatformNET;
using System.Windows.Forms;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.Interop.MicroStationDGN;
using Runtime = System.Runtime.InteropServices;
using MDLAddinKeyin;
using Bentley.GeometryNET;

namespace DeleteShortElements
{
    class KeyinCommands
    {
        public static void MDLAddinKeyinCommand(string unparsed)
        {
            // Removing the handler before adding it keeps only one copy on the static event, so
            // repeated key-ins don't delete and report twice.
            MainForm.DeleteButtonPushed -= new EventHandler<CustomEventArgs>(DeleteButtonPushed);
            MainForm.DeleteButtonPushed += new EventHandler<CustomEventArgs>(DeleteButtonPushed);
            MainForm mainform = new MainForm();
            mainform.AttachAsTopLevelForm(DeleteShortElements.Instance, true);
            mainform.ShowDialog();
        }
        private static void DeleteButtonPushed(object sender, CustomEventArgs e)
        {
            // The sender must be the MainForm that raised the event, because its controls supply
            // every input.
            MainForm mainForm = (MainForm)sender;

            // Lengths come back in UORs, and dividing by this factor gives master units: for
            // example, 2500 UOR / 1000 = 2.5.
            double conversion1 = Session.Instance.GetActiveDgnModel().GetModelInfo().UorPerMaster;
            double minTextLength;
            // Input that can't be parsed, or a negative limit, ends the handler silently with no
            // deletion and no message.
            if (!Double.TryParse(mainForm.textBoxLength.Text, out minTextLength))
            {
                return;
            }
            if (minTextLength < 0)
            {
                return;
            }
            DgnModel dgnModel = Session.Instance.GetActiveDgnModel();
            List<MSElementType> typesToDelete = new List<MSElementType>();

            if (mainForm.checkBoxArcs.Checked)
            {
                typesToDelete.Add(MSElementType.Arc);
            }

            if (mainForm.checkBoxLines.Checked)
            {
                typesToDelete.Add(MSElementType.Line);
            }
                        
            if (mainForm.checkBoxLineStrings.Checked)
            {
                typesToDelete.Add(MSElementType.LineString);
            }
            ModelElementsCollection eleColelction = dgnModel.GetElements();
            int deleteCount = 0;
            foreach (Element element in eleColelction)
            {
                bool deleteFlag = false;
                // Matches on the lowercased runtime class name, so elements of any other class
                // fall to default and are kept.
                switch (element.GetType().Name.ToLower())
                {
                    case "arcelement":
                        ArcElement arcElement = (ArcElement)element;
                        CurveVector arcCurveVector = arcElement.GetCurveVector();
                        // With a factor of 1000 and a limit of 3, an arc of 2500 UOR measures 2.5
                        // and is deleted.
                        if (typesToDelete.Contains(MSElementType.Arc) && arcCurveVector.SumOfLengths()/conversion1 < minTextLength)
                        {
                            deleteFlag = true;
                        }
                        break;
                    case "lineelement":
                        LineElement lineElement = (LineElement)element;
                        CurveVector lineCurveVector = lineElement.GetCurveVector();
                        double looey = lineCurveVector.SumOfLengths();
                        // Zero-length lines are removed only through the points checkbox,
                        // regardless of the typed limit.
                        if (lineCurveVector.SumOfLengths() / conversion1 == 0 && mainForm.checkBoxPoints.Checked)
                        {
                            deleteFlag = true;
                        }
                        // Lines are tested against the checkbox directly, and the strict range 0 <
                        // length < limit keeps zero-length lines out of this test.
                        if (mainForm.checkBoxLines.Checked)
                        {
                            if (lineCurveVector.SumOfLengths() / conversion1 > 0 && lineCurveVector.SumOfLengths() / conversion1 < minTextLength)
                            {
                                deleteFlag = true;
                            }
                        }
                        break;
                    case "linestringelement":
                        Bentley.DgnPlatformNET.Elements.LineStringElement lineStringElement = (LineStringElement)element;
                        CurveVector lineStringCurveVector = lineStringElement.GetCurveVector();
                        if (typesToDelete.Contains(MSElementType.LineString) && lineStringCurveVector.SumOfLengths() / conversion1 < minTextLength)
                        {
                            deleteFlag = true;
                        }
                        break;

                    default:
                        break;
                }
                // Each flagged element is removed from the model at once and counted for the
                // closing message.
                if (deleteFlag)
                {
                    element.DeleteFromModel();
                    deleteCount++;
                }
            }
            Bentley.Interop.MicroStationDGN.Application csApp = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp;
                    // Sends the "update all" key-in so the views redraw without the deleted
                    // elements.
                    csApp.CadInputQueue.SendCommand(@"update all", false);
            string deleteString = deleteCount.ToString() + " Elements deleted";
            System.Windows.Forms.MessageBox.Show(deleteString, "Delete Status", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
        }

    }
}
