/*
 * Provides the element picker tool. It waits for a data button, locates an element and gathers the
 * EC properties of its head element into "access|value|type" strings, as KeyinCommands does. If
 * any are found, it shows them in FormECProperties. A reset exits the tool, and a restart installs
 * a fresh instance. OnElementModify reports Error for any element it is given.
 */
using System.Collections.Generic;
using Bentley.DgnPlatformNET.DgnEC;

namespace PELTELIN.ECPropertyInspector
{
    // Simple element picker tool
    internal class FindInstancesOnElementTool : Bentley.DgnPlatformNET.DgnElementSetTool
    {
        /// <summary>
        /// Private, so instances come only from InstallNewInstance.
        /// </summary>
        private FindInstancesOnElementTool() : base()
        {
        }

        protected override bool OnDataButton(Bentley.DgnPlatformNET.DgnButtonEvent ev)
        {
            // Yields null when nothing is found at the click point, and then no form is shown.
            Bentley.DgnPlatformNET.HitPath path = DoLocate(ev, true, 1);

            List<string> myProperties = new List<string>();
            if (path != null)
            {
                // For a hit on a complex element, the properties are read from its head element.
                DgnECInstanceCollection pptyCol = DgnECManager.Manager.GetElementProperties(path.GetHeadElement(), ECQueryProcessFlags.Standard|ECQueryProcessFlags.CustomAttributes);
                foreach (IDgnECInstance instance in pptyCol)
                {
                    foreach (Bentley.ECObjects.Instance.IECPropertyValue pVal in instance)
                    {
                        // A property that throws while being read is skipped silently.
                        try
                        {
                            if (pVal.AccessString != null)
                            {
                                if (pVal.XmlStringValue != null)
                                {
                                    myProperties.Add(pVal.AccessString + "|" + pVal.XmlStringValue +"|"+pVal.Type.ToString());
                                }
                                else
                                {
                                    // A null value is written as "null" so the later three-way
                                    // split still works.
                                    myProperties.Add(pVal.AccessString + "|null" +"|" +pVal.Type.ToString());
                                }
                            }
                        }
                        catch
                        {
                        }
                    }
                }
                if(myProperties.Count > 0)
                {
                    FormECProperties form = new FormECProperties();
                    form.AttachAsTopLevelForm(FDOTECPropertyInspector.Instance(), true);
                    form.labelPropertyCount.Text = "Property Count: " + myProperties.Count.ToString();
                    foreach (string property in myProperties)
                    {
                        // The three parts map to the Property, Value and Data Type columns.
                        string[] propsplit = property.Split('|');
                        form.dataGridViewECProperties.Rows.Add(
                            propsplit[0],
                            propsplit[1],
                            propsplit[2]);
                    }
                    form.ShowDialog();
                }
            }
            // Returns true whether or not an element was found, so the tool stays active for
            // another pick.
            return true;
        }

        public override Bentley.DgnPlatformNET.StatusInt OnElementModify(Bentley.DgnPlatformNET.Elements.Element element)
        {
            // Reports failure for every element, so this tool leaves elements unchanged.
            return Bentley.DgnPlatformNET.StatusInt.Error;
        }

        protected override void OnRestartTool()
        {
            // Restart replaces the tool with a new instance rather than resetting this one.
            FindInstancesOnElementTool.InstallNewInstance();
        }

        protected override bool OnResetButton(Bentley.DgnPlatformNET.DgnButtonEvent ev)
        {
            // A reset click ends the tool.
            ExitTool();
            return true;
        }

        public static void InstallNewInstance()
        {
            FindInstancesOnElementTool tool = new FindInstancesOnElementTool();
            tool.InstallTool();
        }
    }
}
