/*
 * Keeps the workspace as one XML document with three lists. Files holds a node per file with Lines
 * and Operations children, and Includes is a tree of File and List nodes. Variables holds Variable
 * nodes, each with value, level and locked attributes and an ordered Operations list.
 * AppendNewConfigVarOperationNode finds or creates a Variable and appends one Operation. It then
 * calls UpdateConfigVarNode, which replays the whole list to recompute the three attributes. The
 * create methods catch their own exceptions and return null, or the node built so far, instead of
 * throwing.
 */
using System;
using System.Collections.Generic;

using APP.WorkspaceEditor.Methods;

namespace APP.WorkspaceEditor.Objects
{
    public class WorkspaceDocument
    {
        /// <summary>
        /// The three node fields below point into XmlDoc and are set once by the constructor; every
        /// lookup and creation uses them as roots.
        /// </summary>
        public System.Xml.XmlDocument XmlDoc;

        public System.Xml.XmlNode FilesNode;
        public System.Xml.XmlNode IncludesNode;
        public System.Xml.XmlNode VariablesNode; 

        public WorkspaceDocument()
        {
            XmlDoc = new System.Xml.XmlDocument();
            XmlDoc.LoadXml("<WorkspaceDocument><Files/><Includes/><Variables/></WorkspaceDocument>");
            FilesNode = XmlDoc.SelectSingleNode("/WorkspaceDocument/Files");
            IncludesNode = XmlDoc.SelectSingleNode("/WorkspaceDocument/Includes");
            VariablesNode = XmlDoc.SelectSingleNode("/WorkspaceDocument/Variables");
        }

        /// <summary>
        /// With no parent the new node goes straight under Includes; otherwise it nests under
        /// include_node, which builds the include tree. list_type picks a List element instead of
        /// File. On any exception, null is returned.
        /// </summary>
        public System.Xml.XmlNode CreateIncludeNode(System.Xml.XmlNode include_node, bool list_type, int file_id, int line_id, string specification, string resolved)
        {
            System.Xml.XmlNode new_include_node = null;

            string node_type = "File";
            if (list_type)
                node_type = "List";

            try
            {
                if (include_node == null)
                {
                    new_include_node = BRIVABEX.Helpers.XmlHelper.CreateChildNode(IncludesNode, node_type);
                }
                else
                {
                    new_include_node = BRIVABEX.Helpers.XmlHelper.CreateChildNode(include_node, node_type);
                }

                BRIVABEX.Helpers.XmlHelper.AppendAttribute(new_include_node, "file_id", file_id.ToString());
                BRIVABEX.Helpers.XmlHelper.AppendAttribute(new_include_node, "specification", specification);
                BRIVABEX.Helpers.XmlHelper.AppendAttribute(new_include_node, "resolved", resolved);
            }
            catch
            {
                new_include_node = null;
            }

            return (new_include_node);
        }

        /// <summary>
        /// The File node gets its ref_id, the bare file name and the full path, plus empty Lines
        /// and Operations children. If a step throws, the node built so far (or null) is returned.
        /// </summary>
        public System.Xml.XmlNode CreateFileNode(int ref_id, string filepath)
        {
            System.Xml.XmlNode new_file_node = null;

            try
            {
                new_file_node = BRIVABEX.Helpers.XmlHelper.CreateChildNode(FilesNode, "File");

                BRIVABEX.Helpers.XmlHelper.AppendAttribute(new_file_node, "ref_id", ref_id.ToString());
                string filename = System.IO.Path.GetFileName(filepath);
                BRIVABEX.Helpers.XmlHelper.AppendAttribute(new_file_node, "filename", filename);
                BRIVABEX.Helpers.XmlHelper.AppendAttribute(new_file_node, "filepath", filepath);

                BRIVABEX.Helpers.XmlHelper.CreateChildNode(new_file_node, "Lines");
                BRIVABEX.Helpers.XmlHelper.CreateChildNode(new_file_node, "Operations");
            }
            catch
            { }

            return (new_file_node);
        }

        /// <summary>
        /// The line goes under the Lines child of file_node, with the text stored as inner text. A
        /// null file_node, or one without Lines, throws inside the try and null is returned.
        /// </summary>
        public System.Xml.XmlNode CreateFileLineNode(System.Xml.XmlNode file_node, int ref_id, string text)
        {
            System.Xml.XmlNode filelines_node = null;

            try
            {
                filelines_node = BRIVABEX.Helpers.XmlHelper.CreateChildNode(file_node.SelectSingleNode("./Lines"), "Line");

                BRIVABEX.Helpers.XmlHelper.AppendAttribute(filelines_node, "ref_id", ref_id.ToString());

                filelines_node.InnerText = text;
            }
            catch
            { }

            return (filelines_node);
        }

        /// <summary>
        /// Names compare without case: XPath translate upper-cases the stored name, mapping only
        /// a-z, and ToUpper upper-cases the searched name. So "Path" and "PATH" find the same node.
        /// The first match in document order is returned, or null when nothing matches or the query
        /// throws.
        /// </summary>
        public System.Xml.XmlNode GetConfigVarNode(string var_name)
        {
            System.Xml.XmlNode variable_node = null;

            try
            {
                string selectNodePath = "./Variable[translate(@name, 'abcdefghijklmnopqrstuvwxyz', 'ABCDEFGHIJKLMNOPQRSTUVWXYZ')='" + var_name.ToUpper() + "']";

                variable_node = VariablesNode.SelectSingleNode(selectNodePath);
            }
            catch
            { }

            return (variable_node);
        }

        /// <summary>
        /// Writes value, level and locked directly, creating the Variable when it is missing, but
        /// adds no Operation. The next AppendNewConfigVarOperationNode for that name recomputes
        /// these attributes from the Operations list and replaces them. Locked is stored as "True"
        /// or "False".
        /// </summary>
        public System.Xml.XmlNode SetConfigVarNode(string var_name, string var_value, int var_level, bool var_locked)
        {
            System.Xml.XmlNode variable_node = GetConfigVarNode(var_name);

            if (variable_node == null)
            {
                try
                {
                    variable_node = BRIVABEX.Helpers.XmlHelper.CreateChildNode(VariablesNode, "Variable");

                    BRIVABEX.Helpers.XmlHelper.AppendAttribute(variable_node, "name", var_name);

                    BRIVABEX.Helpers.XmlHelper.AppendAttribute(variable_node, "value", var_value);
                    BRIVABEX.Helpers.XmlHelper.AppendAttribute(variable_node, "level", var_level.ToString());
                    BRIVABEX.Helpers.XmlHelper.AppendAttribute(variable_node, "locked", var_locked.ToString());
                }
                catch
                { }

                return (variable_node);
            }

            try
            {
                BRIVABEX.Helpers.XmlHelper.SetAttributeValue(variable_node, "value", var_value);
                BRIVABEX.Helpers.XmlHelper.SetAttributeValue(variable_node, "level", var_level.ToString());
                BRIVABEX.Helpers.XmlHelper.SetAttributeValue(variable_node, "locked", var_locked.ToString());
            }
            catch
            { }

            return (variable_node);
        }

        public System.Xml.XmlNode AppendNewConfigVarOperationNode(string var_name, VariableOperations var_operation, string var_value, int var_level, string file_id, string line_id)
        {
            System.Xml.XmlNode operations_node = null;

            System.Xml.XmlNode variable_node = GetConfigVarNode(var_name);

            if (variable_node != null)
                operations_node = variable_node.SelectSingleNode("./Operations");

            if (operations_node == null)
            {
                try
                {
                    // A new Variable starts with empty value, level and locked attributes, which
                    // UpdateConfigVarNode fills at the end of this call.
                    if (variable_node == null)
                    {
                        variable_node = BRIVABEX.Helpers.XmlHelper.CreateChildNode(VariablesNode, "Variable");

                        BRIVABEX.Helpers.XmlHelper.AppendAttribute(variable_node, "name", var_name);

                        BRIVABEX.Helpers.XmlHelper.AppendAttribute(variable_node, "value", "");
                        BRIVABEX.Helpers.XmlHelper.AppendAttribute(variable_node, "level", "");
                        BRIVABEX.Helpers.XmlHelper.AppendAttribute(variable_node, "locked", "");
                    }

                    operations_node = BRIVABEX.Helpers.XmlHelper.CreateChildNode(variable_node, "Operations");
                }
                catch
                { }
            }

            try
            {
                System.Xml.XmlNode new_operation_node = BRIVABEX.Helpers.XmlHelper.CreateChildNode(operations_node, "Operation");

                // The type attribute is the enum member name that UpdateConfigVarNode compares
                // against. file_id and line_id are stored as passed, which is "" for variables
                // added without a source line.
                BRIVABEX.Helpers.XmlHelper.AppendAttribute(new_operation_node, "type", var_operation.ToString());
                BRIVABEX.Helpers.XmlHelper.AppendAttribute(new_operation_node, "value", var_value);
                BRIVABEX.Helpers.XmlHelper.AppendAttribute(new_operation_node, "level", var_level.ToString());

                BRIVABEX.Helpers.XmlHelper.AppendAttribute(new_operation_node, "file_id", file_id);
                BRIVABEX.Helpers.XmlHelper.AppendAttribute(new_operation_node, "line_id", line_id);
            }
            catch
            { }

            UpdateConfigVarNode(variable_node);

            return (variable_node);
        }

        /// <summary>
        /// Replays the operations in the order they were added, with the current level starting at
        /// -2. An operation applies only while the variable is unlocked and its level is at least
        /// the current level; it then raises the current level to its own. Example: Equals "a" at
        /// -2 gives "a", and Append "b" at 0 gives "a;b" at level 0. A later Equals "c" at -1 is
        /// skipped, since -1 is below 0, so value "a;b" and level 0 remain.
        /// </summary>
        public void UpdateConfigVarNode(System.Xml.XmlNode configvar_node)
        {
            System.Xml.XmlNodeList operation_nodes = configvar_node.SelectNodes("./Operations/Operation");
            if (operation_nodes == null)
                return;

            int cur_operation_level = -2;

            string cur_value = "";
            bool cur_locked = false;
            bool value_defined = false;

            foreach (System.Xml.XmlNode operation_node in operation_nodes)
            {
                string operation_type = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(operation_node, "type");

                string operation_value = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(operation_node, "value");

                // -99 is passed as the fallback. An operation whose level reads as -99 is below
                // the starting -2, so it is never applied.
                int operation_level = BRIVABEX.Helpers.XmlHelper.GetAttributeValueAsInt(operation_node, "level", -99);

                // A Lock makes every following operation ignored until an Unlock, and the Lock
                // itself is also skipped. An Unlock that passes the level check sets the current
                // level to its own.
                if (operation_type == VariableOperations.Lock.ToString())
                    cur_locked = true;

                if (operation_type == VariableOperations.Unlock.ToString())
                    cur_locked = false;

                if (cur_locked == false)
                {
                    if (operation_level >= cur_operation_level)
                    {
                        // Values are trimmed before use. Append and Prepend join with ';' and
                        // ignore an empty value, though they still mark the variable as defined.
                        operation_value = operation_value.Trim();

                        if (operation_type == VariableOperations.Append.ToString())
                        {
                            if (operation_value.Length > 0)
                            {
                                if (cur_value.Length > 0)
                                    cur_value = cur_value + ";" + operation_value;
                                else
                                    cur_value = operation_value;
                            }

                            value_defined = true;
                        }

                        if (operation_type == VariableOperations.Prepend.ToString())
                        {
                            if (operation_value.Length > 0)
                            {
                                if (cur_value.Length > 0)
                                    cur_value = operation_value + ";" + cur_value;
                                else
                                    cur_value = operation_value;
                            }

                            value_defined = true;
                        }    
                    
                        if (operation_type == VariableOperations.Equals.ToString())
                        {
                            cur_value = operation_value;

                            value_defined = true;
                        }

                        // This operation changes the value only when no applied Equals, Append,
                        // Prepend or EqualsIfUndefined came before it.
                        if (operation_type == VariableOperations.EqualsIfUndefined.ToString())
                        {
                            if (!value_defined)
                                cur_value = operation_value;

                            value_defined = true;
                        }

                        cur_operation_level = operation_level;
                    }
                }
            }

            // The results are written back even when nothing applied: value "", level -2, and
            // locked as the final flag.
            BRIVABEX.Helpers.XmlHelper.SetAttributeValue(configvar_node, "value", cur_value);
            BRIVABEX.Helpers.XmlHelper.SetAttributeValue(configvar_node, "level", cur_operation_level.ToString());
            BRIVABEX.Helpers.XmlHelper.SetAttributeValue(configvar_node, "locked", cur_locked.ToString());
        }

        /// <summary>
        /// Returns the File node whose ref_id matches file_id, or null when there is none.
        /// </summary>
        public System.Xml.XmlNode GetFileNode(int file_id)
        {
            string xpath = "./File[@ref_id='" + file_id.ToString() + "']";

            return FilesNode.SelectSingleNode(xpath);
        }
    }
}
