/*
 * Static helpers open the navigator form and read or change the active model of the active design
 * file through the COM application object. Dialog creates the form bound to the add-in singleton.
 * The other methods list models by type, report the active model's name, or activate a model by
 * name.
 */
using Bentley.MstnPlatformNET.InteropServices;
using System;
using System.Collections.Generic;
using System.Linq;
using Bentley.Interop.MicroStationDGN;
using Bentley.MstnPlatformNET;
using System.Windows.Forms;

namespace ModelNavigator
{
    /// <summary>  Setting, building and keying in commands.  These commands can be keyed into Micro Station from the Key-In 
    /// command dialog box or a key-in file </summary>
    class KeyinCommands
    {
        // Opens the model navigator form as a top level form of the add-in.
        public static void Dialog(string unparsed)
        {
            FormNavigator form = new FormNavigator(Program.Instance);
            form.AttachAsTopLevelForm(Program.Instance, true);
            form.Show();
        }
        /// <summary>
        /// Each model has a single Type, so it is added at most once, in collection order; with all
        /// three flags false the list is empty.
        /// </summary>
        public static List<string> GetModelNames(bool design, bool drawing, bool sheet)
        {
            List<string> models = new List<string>();
            foreach (ModelReference model in Utilities.ComApp.ActiveDesignFile.Models)
            {
                if (design)
                {
                    if (model.Type == MsdModelType.Normal)
                    {
                        models.Add(model.Name);
                    }
                }
                if (drawing)
                {
                    if (model.Type == MsdModelType.Drawing)
                    {
                        models.Add(model.Name);
                    }
                }
                if (sheet)
                {
                    if (model.Type == MsdModelType.Sheet)
                    {
                        models.Add(model.Name);
                    }
                }
            }
            return models;
        }
        public static string GetCurrentModelName()
        {
            return Utilities.ComApp.ActiveModelReference.Name;
        }
        public static void ActivateModel(string modelName)
        {
            foreach (ModelReference model in Utilities.ComApp.ActiveDesignFile.Models)
            {
                // Names are matched exactly with string equality. Only the first match is
                // activated. An unknown name leaves the active model unchanged.
                if (modelName == model.Name)
                {
                    model.Activate();
                    break;
                }
            }
        }
        /// <summary>
        /// Returns the same value as GetCurrentModelName.
        /// </summary>
        public static string GetActiveModelName()
        {
            return Utilities.ComApp.ActiveModelReference.Name;
        }
    }
}
