using System;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Xml;
using Bentley.GeometryNET;
using System.Globalization;

namespace Bentley.RalmeNo.GeometryModel.SuperElevation
{
    public class EquationParser
    {
        private VariableTable m_varTable;
        private Parser m_Parser;
        private List<String> m_logBuffer = new List<string>();
        private List<string> m_expanding = new List<string>();
        public Bentley.RalmeNo.GeometryModel.SuperElevation.SuperElevationHelpers.LogFileWriter m_logWriter;
        
        //
        // To add a new function call - 
        //
        //  1) Add its OpCode
        //  2) Add  it to the ParseNextToken() within the Parser
        //  3) Add it to the coresponding ComputeNextPriority()

        //constructor
        public EquationParser(VariableTable table)
        {
            m_varTable = table;
            m_Parser = new Parser(m_varTable);
        }

        public EquationParser()
        {
            m_varTable = new VariableTable();
            m_Parser = new Parser(m_varTable);
        }

        public VariableTable VariableTable
        {
            get { return m_varTable; }
        }

        //Addvariables will make the choice whether then incoming variable is a RuntimeVariable type
        //RuntimeVariables are VBs variables which really just treat the incoming information as a string
        //However, These variables must be parsed and evaluated before being added to the variable table
        //Which is what we do down here.  

        //Regular variables can be added to the variable table directly, as they don't need to be parsed, and are already doubles / floats
        //So this function passes all the runtime variables that reside in the variabletable, and evaluates them independantly.
        //Once that's complete, we've initialized all of our runtime variables, which we then call AddVariables(List<Variable>) to finish
        public void AddVariables(List<Variable> varList)
        {
            // These Variables go into the table as given; the runtime-variable overload below
            // sorts string and non-string values.
            m_varTable.AddMultiple(varList);
        }

        public void AddVariables(RuntimeVariables rVars)
        {
            List<Variable> variableList = new List<Variable>();

            if (rVars != null)
            {
                foreach (RuntimeVariable rVar in rVars.RuntimeVariableList.Values)
                {

                    //Log any error that need to be logged, prior to creating the variable
                    if (m_logWriter != null)
                    {
                        try
                        {
                            XmlElement element = m_logWriter.AddElementToCurrentElement("Variable");

                            // The runtime variable's name is used as the attribute name, so a name
                            // that isn't a valid XML name throws and is logged as an error.
                            m_logWriter.AddAttributeToElement(element, rVar.Name, rVar.Value);
                        }
                        catch (Exception e)
                        {
                            string msg = "Error adding variable: " + rVar.Name;
                            m_logWriter.AddErrorElement(msg, e.Message);
                        }
                    }


                    Variable variable = new Variable(rVar.Name, rVar.Value, rVar.Description);

                    //Parse Strings:  If this is a runtimevariable string, parse it, and add the value directly to the variable table
                    if (rVar.Type == VariableType.StringVariable)
                    {
                        m_varTable.AddStringVariable(rVar.Name, rVar.Value);
                    }
                    else
                    {
                        //Otherwise add it to our temporary doubles list
                        variableList.Add(variable);
                    }
                }

                m_varTable.AddMultiple(variableList);
            }
        }

        public void AddConstants(Dictionary<string, string> constants)
        {
            m_varTable.AddConstants(constants);
        }

        public void ResetVariables()
        {
            m_varTable.ResetVariables();
        }

        /// <summary>
        /// Equation parse begins Here
        /// </summary>
        /// <param name="equation"></param>
        /// <returns></returns>
        public string Parse(string equation, SuperElevationHelpers.LogFileWriter logWriter)
        {
            string originalEquation = equation;

            if (logWriter != null)
            {
                m_logWriter = logWriter;
            }
            else
            {
                m_logWriter = new SuperElevationHelpers.LogFileWriter();
            }

            try
            {


                //Parse all Variables first before we parse any constants.
                equation = ReplaceVariables(equation);

                OpCode opcode = m_Parser.Parse(equation);

                if (opcode.EvaluationType == Enums.eEvalType.NumberType)
                {
                    // Numbers are formatted in the invariant culture so
                    // TransitionEquation.Evaluate can read them back with ConvertToDouble.
                    return ((double)opcode.Value).ToString(System.Globalization.CultureInfo.InvariantCulture);
                }
                else
                {
                    return opcode.Value.ToString();
                }
            }
            catch (Exception e)
            {
                if (m_logWriter != null)
                {
                    m_logWriter.AddErrorElement("Parsing Equation: " + originalEquation, e.Message);
                }
                // Any failure is logged and gives "0", so the caller reads a failed parse as zero.
                return "0";
            }
        }

        // 
        // Replacing Variables is the step which evaluates every variable and replaces it with its result
        // We do this by two different criteria:  
        // 
        // 1) Is the variable a table structure
        //      If it is:   1) Evaluate the table's variable, using the key from the table
        //                  Once we do so, we'll either find the output, or we'll find an InterpolationTable
        //                  If its an interpolation table, we'll interpolate the result, and store that result
        //                  If it's an output we already know we'll just store that output.
        //                  Once complete we'll move on to step 2.
        // 2) execute the parser ( which will recursively call ReplaceVariables on any other variables)
        // 
        public string ReplaceVariables(string equation)
        {
            Tokenizer tok = new Tokenizer(equation);
            List<Token> tokenList = new List<Token>();
            string newEquation = "";
            OpCode opcode;
            
            Parser parser = new Parser(m_varTable);
  
            
            Token tok2 = tok.NextToken(false);

            // Each token is copied to the output list, with variable tokens swapped for their
            // values, and the list is then joined back into equation text.
            while (tok.TokenType != Enums.eTokenType.end_of_formula)
            {
                string original = "";
                string name = "";

                if (tok.TokenType == Enums.eTokenType.value_variable)
                {
                    // A variable that was already evaluated uses its stored value, so each
                    // equation is worked out at most once per reset.
                    if (m_varTable.IsEvaluated(tok.m_value.ToString()))
                    {
                        tok2.Value = m_varTable.GetValue(tok.m_value.ToString());
                    }
                    else
                    {
                        newEquation = m_varTable.GetEquation(tok.m_value.ToString());

                        // An empty equation means the variable is either a lookup-table variable
                        // or undefined.
                        if (newEquation == "")
                        {
                            if (m_varTable.HasTable(tok2.Value))
                            {
                                try
                                {
                                    name = tok2.Value;
                                    Variable varTable = m_varTable.GetVariable(name);

                                    if (varTable.Table != null)
                                    {
                                        string input = varTable.Table.InputVariableName;
                                        // The table's input variable is expanded first so it has a
                                        // value before the table's own value is read; the expanded
                                        // text is not used.
                                        input = ReplaceVariables(input);
                                        tok2.Value = m_varTable.GetValue(name);
                                        m_varTable.SetValue(name, tok2.Value);
                                    }
                                    else
                                    {
                                        if (m_logWriter != null)
                                        {
                                            m_logWriter.AddErrorElement("Variable " + tok2.Value + " doesn't have a defined equation.", "");
                                        }
                                    }
                                }
                                catch (Exception e)
                                {
                                    if (m_logWriter != null)
                                    {
                                        m_logWriter.AddErrorElement("Variable " + tok2.Value + " is being processed as an interpolation table and failing to evaluate", e.Message);
                                    }
                                    // After logging, it throws again, so a table failure stops the
                                    // whole replacement rather than keeping a value.
                                    throw new Exception("Variable " + tok2.Value + " is being processed as an interpolation table and failing to evaluate: " + e.Message);
                                }
                            }
                            else
                            {
                                if (m_logWriter != null)
                                {
                                    m_logWriter.AddErrorElement("Variable " + tok2.Value + " doesn't have a defined equation.", "");
                                }
                            }
                        }
                        else
                        {
                            if (m_varTable.IsStringType(tok2.Value))
                            {
                                name = tok2.Value;
                                // String variables are wrapped in quotes so the parser reads them
                                // as string literals, not identifiers.
                                tok2.Value = "'" + newEquation + "'";

                            }
                            else
                            {
                                original   = newEquation;
                                
                                // Variables nested in this variable's equation are expanded
                                // recursively before parsing; a variable that refers back to
                                // itself throws.
                                string expandName = tok.m_value.ToString();
                                if (m_expanding.Contains(expandName))
                                {
                                    throw new Exception("Variable " + expandName + " refers back to itself.");
                                }
                                m_expanding.Add(expandName);
                                try
                                {
                                    newEquation= ReplaceVariables(newEquation);
                                }
                                finally
                                {
                                    m_expanding.Remove(expandName);
                                }
                                opcode     = parser.Parse(newEquation);
                               
                                name = tok2.Value;
                                if (opcode.EvaluationType == Enums.eEvalType.StringType)
                                {
                                    tok2.Value = "'" + opcode.Value.ToString() + "'";
                                }
                                else if (opcode.EvaluationType == Enums.eEvalType.NumberType)
                                {
                                    tok2.Value = ((double)opcode.Value).ToString(CultureInfo.InvariantCulture);
                                }
                                else
                                {
                                    tok2.Value = opcode.Value.ToString();
                                }
                        

                            }
                        }

                        // The result is stored under the token's own name so later references use
                        // it through IsEvaluated.
                        m_varTable.SetValue(tok.m_value.ToString(), tok2.Value.ToString());

                        //Log any error that need to be logged, prior to creating the variable
                        if (m_logWriter != null)
                        {
                            XmlElement element = m_logWriter.AddElementToCurrentElement("Variable");

                            m_logWriter.AddAttributeToElement(element, "name", name);
                            
                            //Don't bother logging these
                            if(!m_varTable.IsConstant(name) && original!="" && !m_varTable.IsStringType(name))
                            {
                                m_logWriter.AddAttributeToElement(element, "equation", original);
                            }

                            m_logWriter.AddAttributeToElement(element, "value", tok2.Value);

                            if (m_varTable.HasDescription(name))
                            {
                                m_logWriter.AddAttributeToElement(element, "description", m_varTable.GetDescription(name));
                            }
                        }
                    }
                }
                

                tokenList.Add(tok2);
                tok2 = tok.NextToken(false);
            }

            newEquation = "";
            foreach (Token tok3 in tokenList)
            {
                // String tokens get their quotes back when rejoined, so the rebuilt text still
                // parses as the same literal.
                if (tok3.Type == Enums.eTokenType.value_string)
                {
                    newEquation = newEquation + "'" + tok3.Value.ToString() + "'";
                }
                else
                {
                    newEquation += tok3.Value.ToString();
                }
                // A space after each token keeps neighbouring tokens apart when the text is
                // tokenised again.
                newEquation += " ";
            }
            return newEquation;

        }
    

        public bool ValidateVariables(List<Variable> variables, Dictionary<string, string> globalVars)
        {
            // Both lists must be non-empty; if either is empty, this logs and throws and never
            // returns false.
            if (variables.Count > 0 && globalVars.Count > 0)
            {

                AddConstants(globalVars);
                AddVariables(variables);
                
                foreach(Variable var in variables)
                {
                    try
                    {
                        //This code snippet checks all variables before we begin processing.
                        //The reason for this is that it will also process all the equations
                        //For all the variables, and if there are problems, it will catch the problems
                        //And make the error log file for us.

                        //We also doubly check the variable to make sure the variable isn't a table structure.
                        //We don't want to check table structures, because  table structure equations are left to null - "".
                        //When developers create a new transition tables, they typically do not give the variable name anymore 
                        //-However, we will check the input named variable of an interpolation table to make sure, the 
                        //-Input variable actually exists.

                        if (var.Equation != "" &  var.HasTable()==false)
                        {
                        
                            string equation = ReplaceVariables(var.Equation);

                            m_Parser.Parse(equation);

                        }
                        else if (var.HasTable() && m_varTable.Contains(var.Table.InputVariableName) == false)
                        {
                            if (m_logWriter != null)
                            {
                                m_logWriter.AddErrorElement("Validating Variables", "Variable " + var.Name + " has an interpolation table with an input variable that does not exist.");
                            }

                            throw new Exception("Variable " + var.Name + " has an interpolation table with an input variable that does not exist.");
                        }
                    }
                    catch(Exception e)
                    {
                        if (m_logWriter != null)
                        {
                            m_logWriter.AddErrorElement("Validating Variables", e.Message);
                        }
                        // Any failure is rethrown with the variable's name, so the first bad
                        // variable stops the check.
                        throw new Exception("Problem with variable " + var.Name + ", check to make sure the equation is correct. " + e.Message);
                    }
                }
                return true;

            }
            else
            {
                if (m_logWriter != null)
                {
                    m_logWriter.AddErrorElement("Validating Variables", "No variables to validate.");
                }

                throw new Exception("No variables to validate.");
            }
        }

        public bool ValidateVariables(List<Variable> variables, Dictionary<string, string> globalVars, RuntimeVariables rVars)
        {
            // Needs at least one runtime variable as well, and throws when rVars is null.
            if (variables.Count > 0 && globalVars.Count > 0 && rVars.RuntimeVariableList.Count > 0)
            {

                AddConstants(globalVars);
                // Runtime variables go in before the plain ones, so the plain variables are added
                // last.
                AddVariables(rVars);
                AddVariables(variables);



                foreach (Variable var in variables)
                {
                    try
                    {
                        if (var.Equation != "" & var.HasTable()==false)
                        {

                            string equation = ReplaceVariables(var.Equation);

                            m_Parser.Parse(equation);

                        }
                        else if (var.HasTable() && m_varTable.Contains(var.Table.InputVariableName) == false)
                        {
                            if (m_logWriter != null)
                            {
                                m_logWriter.AddErrorElement("Validating Variables", "Variable " + var.Name + " has an interpolation table with an input variable that does not exist.");
                            }

                            throw new Exception("Variable " + var.Name + " has an interpolation table with an input variable that does not exist.");
                        }
                    }
                    catch (Exception e)
                    {
                        if (m_logWriter != null)
                        {
                            m_logWriter.AddErrorElement("Validating Variables", e.Message);
                        }
                        // Rethrowing with throw(e) resets the stack trace to this point.
                        throw (e);
                    }
                }
                return true;

            }
            else
            {
                if (m_logWriter != null)
                {
                    m_logWriter.AddErrorElement("Validating Variables", "No variables to validate.");
                }
                throw new Exception("No variables to validate.");
            }
        }


        /// <summary>
        /// Returns true only when the parse doesn't throw; a parse error propagates to the caller
        /// rather than giving false.
        /// </summary>
        public bool ValidateEquation(string equation)
        {
            if (m_varTable != null)
            {
                equation = ReplaceVariables(equation);

                m_Parser.Parse(equation);

                return true;
            }

            return false;
        }


    }



    public class EvalVariable
    {
        private string m_Description;
        private string m_Name;
        private object m_Value;
        private Type m_SystemType;
        private Enums.eEvalType m_EvalType;
        
        /// <summary>
        /// EvaluationType is never set here, so it stays UnknownType whatever systemType is.
        /// </summary>
        public EvalVariable(string name, object origValue, string description, Type systemType)
        {
            m_Name        = name;
            m_Value       = origValue;
            m_Description = description;
            m_SystemType  = systemType;
        }

        public string Description
        {
            get { return m_Description; }
        }

        public string Name
        {
            get { return m_Name; }
        }

        public Enums.eEvalType EvaluationType
        {
            get { return m_EvalType; }
        }

        public Type SystemType
        {
            get { return m_SystemType; }
        }

        public object Value
        {
            get
            {
                return m_Value;
            }
            set
            {
                // Uses reference comparison on object, so a boxed value equal to the old one is
                // still assigned.
                if (m_Value != value)
                {
                    m_Value = value;
                }
            }
        }
    }

    public class OpCode
    {
        public object m_Value;
        public Enums.eEvalType m_Type;

        /// <summary>
        /// Only the target type is checked, not this opcode's own type.
        /// </summary>
        public bool CanReturn(Enums.eEvalType type)
        {
            if (type == Enums.eEvalType.UnknownType)
            {
                return false;
            }
            else
            {
                return true;
            }
        }

        public string Description
        {
            get { return "opCode " + this.GetType().Name; }
        }

        public string Name
        {
            get { return "opCode " + this.GetType().Name; }
        }

        public Enums.eEvalType EvaluationType
        {
            get { return m_Type; }
            set { m_Type = value; }
        }

        public Type SystemType
        {
            get
            {
                switch(EvaluationType)
                {
                    case Enums.eEvalType.BooleanType:
                        return Type.GetType("System.Boolean");

                    case Enums.eEvalType.NumberType:
                        return Type.GetType("System.Double");

                    case Enums.eEvalType.StringType:
                        return Type.GetType("System.String");

                    
                }
                return Type.GetType("System.Object");
            }
        }

        /// <summary>
        /// Gets or sets mValue.
        /// </summary>
        public object Value
        {
            get
            {
                return m_Value;
            }
            set
            {
                m_Value = value;
            }
        }

        public static void Convert(Tokenizer tokenizer, OpCode param, Enums.eEvalType type)
        {
            if (param != null && param.EvaluationType != type && param.CanReturn(type))
            {
                // Reassigning the parameter changes only the local copy, so the caller's reference
                // stays the same.
                param = new OpCodeConvert(tokenizer, param, type);
            }
        }
    }

    public class OpCodeVariable : OpCode
    {
        public OpCodeVariable(EvalVariable var)
        {
            // EvaluationType is not set, so it stays UnknownType.
            m_Value = var;
        }
    }

    public class OpCodeImmediate : OpCode
    {
        public OpCodeImmediate(Enums.eEvalType type, object value)
        {
            m_Type = type;
            m_Value = value;
        }
    }
}
