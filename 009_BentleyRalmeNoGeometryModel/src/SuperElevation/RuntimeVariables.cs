using System.Collections.Generic;
using Bentley.Civil.Application;
using Bentley.Civil.Geometry;
using Bentley.DgnPlatformNET;
using Bentley.GeometryNET;
using System.Xml;

namespace Bentley.RalmeNo.GeometryModel.SuperElevation
    {
    /// <summary>
    ///   A list of RuntimeVariables
    /// </summary>
    public class RuntimeVariables
        {
        private System.Xml.XmlElement m_xmlElement = null;
        private SuperelevationCalculator m_parent = null;

        private Dictionary<string, RuntimeVariable> m_runtimeVariables = new Dictionary<string, RuntimeVariable>();

        /// <summary>
        ///   Default Constructor
        /// </summary>
        public RuntimeVariables() { }

        /// <summary>
        /// Alternate Constructor
        /// </summary>
        /// <param name="variable"> A RuntimeVariable</param>
        public RuntimeVariables(RuntimeVariable variable)
            {
            m_runtimeVariables.Add(variable.Name, variable);
            }

        /// <summary>
        /// Alternate Constructor
        /// </summary>
        /// <param name="runVars"> A List or RuntimeVariables</param>
        public RuntimeVariables(List<RuntimeVariable> runVars)
            {
            if (runVars != null)
                {
                foreach (RuntimeVariable variable in runVars)
                    {
                    m_runtimeVariables.Add(variable.Name, variable);
                    }
                }
            }

        /// <summary>
        /// Constructor with xml element.
        /// </summary>
        /// <param name="xmlElement"></param>
        /// <param name="parent"></param>
        public RuntimeVariables(System.Xml.XmlElement xmlElement, SuperelevationCalculator parent)
            {
            m_xmlElement = xmlElement;
            m_parent = parent;
            RuntimeVariables superRuntimeVars = null;
            // Values stored in the rule's runtime variable XML override the values in this
            // element, matched by name.
            if (m_parent.Rule != null && m_parent.Rule.RuntimeVariables != "")
                {
                XmlDocument doc = new XmlDocument();
                doc.LoadXml(m_parent.Rule.RuntimeVariables);
                // Only the first child node of the stored XML is used as the root.
                superRuntimeVars = new RuntimeVariables(doc.ChildNodes[0] as XmlElement);
                }

            var runtimeNodes = m_xmlElement.GetElementsByTagName("RuntimeVariable");
            // The older UserVariable tag is used only when no RuntimeVariable elements exist.
            if (runtimeNodes.Count == 0)
                {
                runtimeNodes = m_xmlElement.GetElementsByTagName("UserVariable");
                }


            foreach (XmlNode node in (runtimeNodes))
                {
                RuntimeVariable tmpVar = new RuntimeVariable(node as XmlElement);
                if (m_parent.Rule != null && superRuntimeVars != null && superRuntimeVars.RuntimeVariableList.ContainsKey(tmpVar.Name))
                    {
                    tmpVar.Value = superRuntimeVars.RuntimeVariableList[tmpVar.Name].Value;
                    }

                // A duplicate name makes Dictionary.Add throw, as it does in the other
                // constructors.
                m_runtimeVariables.Add(tmpVar.Name, tmpVar);
                }
            }

        /// <summary>
        /// Constructor with xml element.
        /// </summary>
        /// <param name="xmlElement"></param>
        public RuntimeVariables(System.Xml.XmlElement xmlElement)
            {
            m_xmlElement = xmlElement;
            foreach (XmlNode node in (m_xmlElement.GetElementsByTagName("RuntimeVariable")))
                {
                RuntimeVariable tmpVar = new RuntimeVariable(node as XmlElement);
                m_runtimeVariables.Add(tmpVar.Name, tmpVar);
                }
            }

        /// <summary>
        /// Add or update an entry
        /// </summary>
        /// <param name="variable"> The variable to add or update</param>
        public void AddOrUpdate(RuntimeVariable variable)
            {
            // Replacing an entry swaps in the whole object, not just its value.
            if (m_runtimeVariables.ContainsKey(variable.Name))
                {
                m_runtimeVariables[variable.Name] = variable;
                }
            else
                {
                m_runtimeVariables.Add(variable.Name, variable);
                }
            }

        /// <summary>
        /// Delete
        /// </summary>
        /// <param name="variableName"> It's name to find in the List to be deleted </param>
        public void Delete(string variableName)
            {
            if (m_runtimeVariables.ContainsKey(variableName))
                {
                m_runtimeVariables.Remove(variableName);
                }
            }

        /// <summary>
        /// Clear all entries
        /// </summary>
        public void Clear()
            {
            m_runtimeVariables.Clear();
            }

        /// <summary>
        /// Returns true if a variable is found of the given type
        /// </summary>
        /// <param name="varType"> It's value</param>
        public bool VariableOverrideExists(OverrideInternalOptionVariableType varType)
            {
            foreach (RuntimeVariable variable in m_runtimeVariables.Values)
                {
                if (variable.OverrideVariable == varType)
                    {
                    return true;
                    }
                }
            return false;
            }

        /// <summary>
        /// Returns the variable associated with a given override type
        /// </summary>
        /// <param name="varType"> It's value</param>
        public RuntimeVariable GetOverrideVariable(OverrideInternalOptionVariableType varType)
            {
            foreach (RuntimeVariable variable in m_runtimeVariables.Values)
                {
                if (variable.OverrideVariable == varType)
                    {
                    return variable;
                    }
                }
            return null;
            }


        /// <summary>
        /// The internal List of User Variables
        /// </summary>
        /// <value> A List of User Variables</value>
        public Dictionary<string, RuntimeVariable> RuntimeVariableList
            {
            get
                {
                return m_runtimeVariables;
                }
            }

        /// <summary>
        /// Write the Xml for the Runtime Variables
        /// </summary>
        public XmlElement CreateXmlElement(XmlDocument doc)
            {
            XmlElement xmlEl;
            xmlEl = doc.CreateElement("RuntimeVariables", "OpenRoads");
            // Elements are written in dictionary order, which is not guaranteed to match the order
            // they were read in.
            foreach (KeyValuePair<string, RuntimeVariable> pair in m_runtimeVariables)
                {
                xmlEl.AppendChild(pair.Value.CreateXmlElement(doc));
                }

            return xmlEl;
            }
        }
    }
