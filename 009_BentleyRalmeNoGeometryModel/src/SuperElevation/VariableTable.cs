using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using Bentley.RalmeNo.GeometryModel.SuperElevation;

namespace Bentley.RalmeNo.GeometryModel.SuperElevation
    {
    /// <summary>
    /// Contains variables used by the Parser
    /// </summary>
    public class VariableTable
        {
        private DataTable table;
        private const string COL_NAME = "Name";
        private const string COL_EVAL = "Evaluated";
        private const string COL_ISCONST = "Constant";
        private const string COL_EQ = "Equation";
        private const string COL_VALUE = "Value";
        private const string COL_DESC = "Description";
        private const string COL_STR = "String";
        private const string COL_VAR = "Variable Object";

        /// <summary>
        /// Initializes a blank verison of the VariableTable class
        /// </summary>
        public VariableTable()
            {
            this.SetUpTable();
            }

        /// <summary>
        /// Initializes a VariableTable class populated with the variables in the List
        /// </summary>
        /// <param name="variables">List of variables</param>
        public VariableTable(List<Variable> variables)
            {
            this.SetUpTable();
            this.AddMultiple(variables);
            }

        /// <summary>
        /// Initialize the table to hold the variables
        /// </summary>
        private void SetUpTable()
            {
            table = new DataTable();

            DataColumn[] PrimaryKeys = new DataColumn[1];
            // The name is the primary key, so Rows.Find and Rows.Contains are keyed lookups. A
            // second row with the same name would throw from DataTable.
            PrimaryKeys[0] = table.Columns.Add(COL_NAME, typeof(string));
            table.Columns[COL_NAME].DefaultValue = "";
            table.Columns.Add(COL_EVAL, typeof(bool));
            table.Columns[COL_EVAL].DefaultValue = false;
            table.Columns.Add(COL_ISCONST, typeof(bool));
            table.Columns[COL_ISCONST].DefaultValue = false;
            table.Columns.Add(COL_EQ, typeof(string));
            table.Columns[COL_EQ].DefaultValue = "";
            table.Columns.Add(COL_VALUE, typeof(string));
            table.Columns[COL_VALUE].DefaultValue = "";
            table.Columns.Add(COL_DESC, typeof(string));
            table.Columns[COL_DESC].DefaultValue = "";
            // This column holds the Variable object itself, which is needed for lookup-table
            // evaluation in GetValue. Rows added by name alone leave it null.
            table.Columns.Add(COL_VAR, typeof(Variable));
            table.Columns[COL_VAR].DefaultValue = null;
            table.Columns.Add(COL_STR, typeof(bool));
            table.Columns[COL_STR].DefaultValue = false;

            table.PrimaryKey = PrimaryKeys;
            }

        /// <summary>
        /// Method to add a Dictionary of constants to the Parser
        /// </summary>
        /// <param name="constants">Constants</param>
        public void AddConstants(Dictionary<string, string> constants)
            {
            foreach (KeyValuePair<string, string> entry in constants)
                {
                // An existing name is only overwritten and flagged as constant; no duplicate error
                // is raised. A new name is added with the value as its equation, then flagged.
                if (this.Contains(entry.Key))
                    {
                    this.SetConstant(entry.Key, entry.Value);
                    }
                else
                    {
                    this.Add(entry.Key, entry.Value);
                    this.SetConstant(entry.Key, entry.Value);
                    }
                }
            }

        /// <summary>
        /// Method to add a String type variable
        /// </summary>
        /// <param name="varname">Variable name</param>
        /// <param name="value">Variable value</param>
        public void AddStringVariable(string varname, string value)
            {
            // String variables may not reuse any existing name, constant or not.
            if (this.Contains(varname))
                {
                throw new Exception(StringLocalizer.Instance.GetLocalizedString("SuperXML_Error_IllegalVariableName") + " " + varname + ". " + StringLocalizer.Instance.GetLocalizedString("SuperXML_Error_VarNameInUse"));
                }
            else
                {
                this.Add(varname, value);
                this.SetStringType(varname, true);
                }
            }

        /// <summary>
        /// Method to add a Variable to the Parser
        /// </summary>
        /// <param name="var">Variable</param>
        public void Add(Variable var)
            {
            // Duplicate names are rejected, with a message that tells a constant apart from an
            // ordinary variable.
            if (this.Contains(var.Name))
                {
                if (IsConstant(var.Name))
                    throw new Exception(StringLocalizer.Instance.GetLocalizedString("SuperXML_Error_IllegalVariableName") + " " + var.Name + ". " + StringLocalizer.Instance.GetLocalizedString("SuperXML_Error_VarNameIsConstant"));
                else
                    throw new Exception(StringLocalizer.Instance.GetLocalizedString("SuperXML_Error_IllegalVariableName") + " " + var.Name + ". " + StringLocalizer.Instance.GetLocalizedString("SuperXML_Error_VarNameInUse"));
                }

            // Values are positional: name, evaluated, constant, equation, value, description,
            // object. The string-flag column falls back to its default of false.
            table.Rows.Add(new Object[] { var.Name, false, false, var.Equation, "", var.Description, var });
            }

        /// <summary>
        /// Method to add a Variable to the Parser
        /// </summary>
        /// <param name="variableName">Variable name</param>
        /// <param name="equation">Equation</param>
        public void Add(string variableName, string equation)
            {
            Add(variableName, equation, "");
            }

        /// <summary>
        /// Method to add a Variable to the VariableTable
        /// </summary>
        /// <param name="variableName">Variable</param>
        /// <param name="equation">Equation</param>
        /// <param name="description">Description</param>
        public void Add(string variableName, string equation, string description)
            {
            if (this.Contains(variableName))
                {
                if (IsConstant(variableName))
                    throw new Exception(StringLocalizer.Instance.GetLocalizedString("SuperXML_Error_IllegalVariableName") + " " + variableName + ". " + StringLocalizer.Instance.GetLocalizedString("SuperXML_Error_VarNameIsConstant"));
                else
                    throw new Exception(StringLocalizer.Instance.GetLocalizedString("SuperXML_Error_IllegalVariableName") + " " + variableName + ". " + StringLocalizer.Instance.GetLocalizedString("SuperXML_Error_VarNameInUse"));
                }

            // No Variable object is stored for this row.
            table.Rows.Add(new Object[] { variableName, false, false, equation, "", description });
            }

        /// <summary>
        /// Method to add a List of Variables to the VariableTable
        /// </summary>
        /// <param name="varList"></param>
        public void AddMultiple(List<Variable> varList)
            {
            // Adding stops at the first duplicate and throws. Variables before it stay in the
            // table.
            foreach (Variable var in varList)
                {
                this.Add(var);
                }
            }

        /// <summary>
        /// Method to set the Variable's value
        /// </summary>
        /// <param name="varName">Variable to set the value for</param>
        /// <param name="value">Value of the Variable</param>
        public void SetValue(string varName, string value)
            {
            DataRow row = table.Rows.Find(varName);
            if (row != null)
                {
                // Setting a value always marks the row evaluated, so GetValue returns it as is. An
                // unknown name is ignored.
                row["Value"] = value;
                row["Evaluated"] = true;
                }
            }

        /// <summary>
        /// Method to create a constant in the VariableTable
        /// </summary>
        /// <param name="varName">Constant name</param>
        /// <param name="varValue">Constant value</param>
        public void SetConstant(string varName, string varValue)
            {
            DataRow row = table.Rows.Find(varName);
            if (row != null)
                {
                row["Value"] = varValue;
                // The evaluated flag is not changed here.
                row["Constant"] = true;
                }
            }

        /// <summary>
        /// Method to get a variable value from the VariableTable
        /// </summary>
        /// <param name="varName">Variable</param>
        /// <returns>Variable's value</returns>
        public string GetValue(string varName)
            {
            DataRow row = table.Rows.Find(varName);

            // Unknown names give an empty string rather than throwing. Callers cannot tell this
            // apart from an empty value.
            if (row == null)
                {
                return "";
                }
            // A row with an empty equation and no cached value gets its value from the stored
            // Variable's lookup table, keyed by the current value of that table's input variable.
            // Once computed, the value is cached so later calls skip the lookup.
            if (row[COL_EQ].ToString() == "" && Convert.ToBoolean(row["Evaluated"]) == false)
                {
                Variable var = row["Variable Object"] as Variable;
                if (var != null && var.HasTable())
                    {
                    // The lookup input is resolved through GetValue, so a chain of table-driven
                    // variables is evaluated on demand. The result is written with the invariant
                    // culture so it reads back the same way under any user locale, for example
                    // 0.02 rather than 0,02.
                    string value = var.Value(this.GetValue(var.TableInputVariable())).ToString(CultureInfo.InvariantCulture);
                    this.SetValue(varName, value);
                    // SetValue already marks the row evaluated, so this assignment only restates
                    // that flag.
                    row["Evaluated"] = true;
                    return value;
                    }
                else
                    {
                    // A variable with neither an equation nor a table has no value to give, so the
                    // caller gets an empty string, the same as for an unknown name.
                    return "";
                    }
                }

            return row["Value"].ToString();
            }

        /// <summary>
        /// Method to get the Variable's equation
        /// </summary>
        /// <param name="varName">Variable</param>
        /// <returns>Variable's equation</returns>
        public string GetEquation(string varName)
            {
            DataRow row = table.Rows.Find(varName);

            if (row == null)
                {
                return "";
                }

            return row["Equation"].ToString();
            }

        /// <summary>
        /// Method to get the description of the Variable
        /// </summary>
        /// <param name="varName">Variable</param>
        /// <returns>Variable's description</returns>
        public string GetDescription(string varName)
            {
            DataRow row = table.Rows.Find(varName);

            if (row == null)
                {
                return "";
                }
            else
                {
                return row["Description"].ToString();
                }
            }

        /// <summary>
        /// Method to check that a variable is in the VariableTable
        /// </summary>
        /// <param name="varName">Variable</param>
        /// <returns>True or False</returns>
        public bool Contains(string varName)
            {
            return table.Rows.Contains(varName);
            }

        /// <summary>
        /// Method to check if a variable has been evaluated
        /// </summary>
        /// <param name="varName">Variable</param>
        /// <returns>True or False</returns>
        public bool IsEvaluated(string varName)
            {
            DataRow row = table.Rows.Find(varName);

            if (row == null)
                {
                return false;
                }
            else
                {
                return Convert.ToBoolean(row[COL_EVAL]);
                }
            }

        /// <summary>
        /// Method to check if a variable is a constant
        /// </summary>
        /// <param name="varName">Variable</param>
        /// <returns>True or False</returns>
        public bool IsConstant(string varName)
            {
            DataRow row = table.Rows.Find(varName);

            if (row == null)
                {
                return false;
                }
            else
                {
                return Convert.ToBoolean(row[COL_ISCONST]);
                }
            }

        /// <summary>
        /// Method to check if a variable has a description
        /// </summary>
        /// <param name="varName">Variable</param>
        /// <returns>True or False</returns>
        public bool HasDescription(string varName)
            {
            DataRow row = table.Rows.Find(varName);

            if (row == null)
                {
                return false;
                }
            else
                {
                if (row[COL_DESC].ToString() != "")
                    {
                    return true;
                    }
                else
                    {
                    return false;
                    }
                }
            }

        /// <summary>
        /// Method to check if a variable has a LOOKUP table
        /// </summary>
        /// <param name="varName">Variable</param>
        /// <returns>True or False</returns>
        public bool HasTable(string varName)
            {
            DataRow row = table.Rows.Find(varName);

            if (row == null)
                {
                return false;
                }
            else
                {
                // An empty equation is read as meaning the value comes from a LOOKUP table. The
                // stored Variable itself is not checked here.
                if (row[COL_EQ].ToString() == "")
                    {
                    return true;
                    }
                else
                    {
                    return false;
                    }
                }
            }

        /// <summary>
        /// Method to check if a variable is a String type
        /// </summary>
        /// <param name="varName">Variable</param>
        /// <returns>True or False</returns>
        public bool IsStringType(string varName)
            {
            DataRow row = table.Rows.Find(varName);

            if (row == null)
                {
                return false;
                }

            // This guards against a null cell, whose text is empty, before converting it to a
            // bool.
            if (row[COL_STR].ToString() == "")
                {
                return false;
                }
            else
                {
                return Convert.ToBoolean(row[COL_STR]);
                }
            }

        /// <summary>
        /// Method to set the string type of a variable
        /// </summary>
        /// <param name="varName">Variable</param>
        /// <param name="strtype">String type</param>
        private void SetStringType(string varName, bool strtype)
            {
            DataRow row = table.Rows.Find(varName);

            if (row == null)
                {
                return;
                }

            // Always sets the flag to true.
            row[COL_STR] = true;
            }

        /// <summary>
        /// Method to retrieve the variable object
        /// </summary>
        /// <param name="varName">Variable</param>
        /// <returns>Variable object from the VariableTable</returns>
        public Variable GetVariable(string varName)
            {
            DataRow row = table.Rows.Find(varName);

            if (row == null)
                {
                // An unknown name gives a new empty Variable rather than null. A row without a
                // stored object still gives null through the cast.
                return new Variable("", "","");
                }

            return row[COL_VAR] as Variable;
            }

        /// <summary>
        /// Method to remove all of the variables from the table
        /// </summary>
        public void ResetVariables()
            {
            // All rows are removed, constants included. The column layout and key stay in place.
            table.Rows.Clear();
            }
        }
    }
