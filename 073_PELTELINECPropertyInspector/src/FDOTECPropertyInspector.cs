/*
 * Runs a MicroStation add-in that shows EC properties of a picked element, of the active model or
 * of the active file in a grid form. The host constructs the add-in, and the constructor stores it
 * in a static field so the static key-in handlers can reach it. InspectElement hands off to the
 * element picker tool. InspectModel and InspectFile query EC instances themselves and flatten each
 * property value into an "access|value|type" string. If any were collected, they split the strings
 * back into rows of FormECProperties and show it modally.
 */
using System;
using System.Collections.Generic;
using Bentley.MstnPlatformNET;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.DgnEC;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.XML;
using Bentley.DgnPlatformNET.Elements;
using System.Windows.Forms;



namespace PELTELIN.ECPropertyInspector
{
    [Bentley.MstnPlatformNET.AddInAttribute(MdlTaskID = "FDOTECPropertyInspector")]
    internal sealed class FDOTECPropertyInspector : AddIn
    {
        /// <summary>
        /// Stays null until the host runs the constructor, so Instance() and MyAddin return null
        /// before that.
        /// </summary>
        public static FDOTECPropertyInspector s_addin = null;
        private FDOTECPropertyInspector(System.IntPtr mdlDesc) : base(mdlDesc)
        {
            s_addin = this;
        }

        /// <summary>
        /// Does no work and returns 0; the features are reached through the static methods of
        /// KeyinCommands.
        /// </summary>
        protected override int Run(String[] commandLine)
        {

            return 0;
        }

        internal static FDOTECPropertyInspector MyAddin
        {
            get
            {
                return s_addin;
            }
        }

        internal static FDOTECPropertyInspector Instance()
        {
            return s_addin;
        }
        /// <summary>
        /// Installs a fresh picker tool, which then drives the rest of the element inspection
        /// itself.
        /// </summary>
        internal void FindAllInstancesOnElement()
        {
            FindInstancesOnElementTool.InstallNewInstance();
        }
    }

    class KeyinCommands
    {


        /// <summary>
        /// The key-in argument is ignored.
        /// </summary>
        public static void  InspectElement(string unparsed)
        {
            FDOTECPropertyInspector.Instance().FindAllInstancesOnElement();
            
        }

        public static void InspectModel (string unparsed)
        {
            // The flags ask for standard instances together with custom attribute instances of the
            // active model.
            DgnECInstanceCollection myCol = DgnECManager.Manager.GetModelProperties(Session.Instance.GetActiveDgnModel(), ECQueryProcessFlags.Standard | ECQueryProcessFlags.CustomAttributes);
            List<string> myProperties= new List<string>();
            foreach (IDgnECInstance instance in myCol)
            {
                foreach (Bentley.ECObjects.Instance.IECPropertyValue pVal in instance)
                {
                    // Any exception while reading a property is swallowed, so that property is
                    // skipped and the loop goes on with the next one.
                    try
                    {
                        if (pVal.AccessString != null)
                        {
                            if (pVal.XmlStringValue != null)
                            {
                                // Joining with '|' lets the display loop split each entry back
                                // into exactly three parts, e.g. access "Width" with value "2.5"
                                // gives "Width|2.5|" followed by the type text.
                                myProperties.Add(pVal.AccessString + "|" + pVal.XmlStringValue + "|" + pVal.Type.ToString());
                            }
                            else
                            {
                                // A null value is stored as the literal text "null" so the entry
                                // still splits into three parts.
                                myProperties.Add(pVal.AccessString + "|null" + "|" + pVal.Type.ToString());
                            }
                        }
                    }
                    catch
                    {
                    }
                }
            }
            // With no collected properties no form is shown at all.
            if (myProperties.Count > 0)
            {
                FormECProperties form = new FormECProperties();
                // Attaches the form to this add-in as a top-level window before it is filled and
                // shown.
                form.AttachAsTopLevelForm(FDOTECPropertyInspector.Instance(), true);
                form.labelPropertyCount.Text = "Property Count: " + myProperties.Count.ToString();
                foreach (string property in myProperties)
                {
                    // Index 0, 1 and 2 match the grid columns Property, Value and Data Type in
                    // that order.
                    string[] propsplit = property.Split('|');
                    form.dataGridViewECProperties.Rows.Add(
                        propsplit[0],
                        propsplit[1],
                        propsplit[2]);
                }
                // Blocks until the user closes the form.
                form.ShowDialog();
            }
        }

        public static void InspectFile(string unparsed)
        {
            // Same flow as InspectModel, but the instances come from the active DGN file instead
            // of the active model.
            DgnECInstanceCollection myCol = DgnECManager.Manager.GetFileProperties(Session.Instance.GetActiveDgnFile(), ECQueryProcessFlags.Standard | ECQueryProcessFlags.CustomAttributes);
            List<string> myProperties = new List<string>();
            foreach (IDgnECInstance instance in myCol)
            {
                foreach (Bentley.ECObjects.Instance.IECPropertyValue pVal in instance)
                {
                    try
                    {
                        if (pVal.AccessString != null)
                        {
                            if (pVal.XmlStringValue != null)
                            {
                                myProperties.Add(pVal.AccessString + "|" + pVal.XmlStringValue + "|" + pVal.Type.ToString());
                            }
                            else
                            {
                                myProperties.Add(pVal.AccessString + "|null" + "|" + pVal.Type.ToString());
                            }
                        }
                    }
                    catch
                    {
                    }
                }
            }
            if (myProperties.Count > 0)
            {
                FormECProperties form = new FormECProperties();
                form.AttachAsTopLevelForm(FDOTECPropertyInspector.Instance(), true);
                form.labelPropertyCount.Text = "Property Count: " + myProperties.Count.ToString();
                foreach (string property in myProperties)
                {
                    string[] propsplit = property.Split('|');
                    form.dataGridViewECProperties.Rows.Add(
                        propsplit[0],
                        propsplit[1],
                        propsplit[2]);
                }
                form.ShowDialog();
            }
        }
    }
}
