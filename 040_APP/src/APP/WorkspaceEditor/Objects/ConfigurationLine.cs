/*
 * Parses one line of configuration text into a classified record. Blank lines and lines starting
 * with '[' stay None. A leading '#' makes the line a Comment, and a leading '%' makes it a
 * preprocessor directive. Any other line is a variable definition, split at its first operator
 * character. The constructor parses at once, so the public fields hold their final values as soon
 * as the object exists. A trailing '#' comment is moved into Comment before either of the last two
 * paths runs.
 */
using System;

using APP.WorkspaceEditor;
using APP.WorkspaceEditor.Objects;

namespace APP.WorkspaceEditor.Objects
{
    public enum ConfigurationLineTypes
    {
        None,
        Error,
        Comment,
        Definition,
        If,
        Elif,
        Else,
        Endif,
        Stop,
        Include,
        Lock,
        Unlock,
        Undef,
        Ifdef,
        Ifndef,
        Level,
        Unknown
    }

    /// <summary>
    /// AppendNewConfigVarOperationNode stores these members by their ToString names, and
    /// UpdateConfigVarNode compares against those names. Renaming a member therefore changes the
    /// operation type strings.
    /// </summary>
    public enum VariableOperations
    {
        None,
        Equals,
        EqualsIfUndefined,
        Append,
        Prepend,
        Lock,
        Unlock
    }

    public class ConfigurationLine
    {
        public ConfigurationLineTypes LineType = ConfigurationLineTypes.None;
        public VariableOperations VariableOperation = VariableOperations.None;

        public string Text = "";
        public string Comment = "";

        public string VariableName = "";
        public string VariableValue = "";

        /// <summary>
        /// Holds the text after a directive keyword, such as an include's file name or an if's
        /// condition; it stays "" for definitions.
        /// </summary>
        public string PreprocessorValue = "";

        public ConfigurationLine(string text)
        {
            this.Text = text;

            ParseConfigurationLine();
        }

        private void ParseConfigurationLine()
        {
            if (this.Text == null)
                return;
            if (this.Text.Length <= 0)
                return;

            // A line whose trimmed text starts with '[' returns here with LineType still None.
            if (this.Text.Trim().ToUpper().StartsWith( "[" ))
                return;

            String l_Text = this.Text;
            Int32 l_value_index = 0;

            // l_Text is passed by ref, and the checks below read it as the helper leaves it; the
            // returned length is not used further.
            int leading_ws_lenght = BRIVABEX.Helpers.StringHelper.SplitToFirstNonWhiteSpace( ref l_Text ).Length;

            if (l_Text.Length <= 0)
            {
                this.LineType = ConfigurationLineTypes.None;
                return;
            }

            if (l_Text[0].ToString() == "#")
            {
                this.LineType = ConfigurationLineTypes.Comment;
                this.Comment = l_Text;
                return;
            }

            // Any '#' ends the usable text, even one inside a value: "A = x#y" keeps "#y" as
            // Comment and parses "A = x". Position 0 is not '#' at this point, so the cut never
            // leaves l_Text empty.
            l_value_index = l_Text.IndexOf("#");
            if (l_value_index >= 0)
            {
                this.Comment = l_Text.Substring(l_value_index);
                l_Text = l_Text.Substring(0, l_value_index);
            }

            if (l_Text[0].ToString() == "%")
            {
                ParsePreprocessorLine(l_Text);
                return;
            }

            this.LineType = ConfigurationLineTypes.Definition;

            // The first of '=', ':', '>' or '<' decides the operation. So "A : c:/x" is
            // EqualsIfUndefined with name "A" and value "c:/x", and "B > d" is Append. A line with
            // none of these characters is marked Error.
            l_value_index = 0;
            for ( ; l_value_index < l_Text.Length; l_value_index++)
            {
                if (l_Text[l_value_index] == '=')
                {
                    this.VariableOperation = VariableOperations.Equals;
                    break;
                }

                if (l_Text[l_value_index] == ':')
                {
                    this.VariableOperation = VariableOperations.EqualsIfUndefined;
                    break;
                }

                if (l_Text[l_value_index] == '>')
                {
                    this.VariableOperation = VariableOperations.Append;
                    break;
                }

                if (l_Text[l_value_index] == '<')
                {
                    this.VariableOperation = VariableOperations.Prepend;
                    break;
                }
            }

            if (VariableOperation != VariableOperations.None)
            {
                this.VariableName = l_Text.Substring(0, l_value_index);

                // When the operator is the last character, VariableValue stays "".
                if ((l_value_index + 1) < l_Text.Length)
                    this.VariableValue = l_Text.Substring(l_value_index + 1);
            }
            else
            {
                this.LineType = ConfigurationLineTypes.Error;
                return;
            }

            this.VariableName = this.VariableName.Trim();
            this.VariableValue = this.VariableValue.Trim();
        }

        /// <summary>
        /// The type starts as Error, so a line that is too short or has an unmatched keyword keeps
        /// it. After the '%' and leading spaces are removed, keywords are tested in order. Most
        /// tests trim a fixed-length slice before comparing, so the keyword needs whitespace after
        /// it. That is why "%if x" becomes If, while in "%ifdef x" the slice "ifd" fails and the
        /// line goes on to the Ifdef test.
        /// </summary>
        private void ParsePreprocessorLine(String textline)
        {
            this.LineType = ConfigurationLineTypes.Error;

            if (textline.Length <= 2)
                return;

            textline = textline.Substring(1);
            textline = textline.TrimStart(' ');

            if ( (textline.Length > 3) && (textline.Substring(0, 3).Trim().ToUpper() == "IF") )
            {
                this.LineType = ConfigurationLineTypes.If;
                this.PreprocessorValue = textline.Substring(3).Trim();
                return;
            }

            // "ERROR" alone or followed by whitespace gives Stop, with the rest of the text as the
            // value; "%errorx" keeps Error.
            if ( (textline.Length >= 5) && (textline.Substring(0, 5).ToUpper() == "ERROR") )
            {
                if ( (textline.Length > 5) && (textline.Substring(0, 6).Trim().ToUpper() != "ERROR") )
                    return;

                this.LineType = ConfigurationLineTypes.Stop;

                if (textline.Length > 5)
                    this.PreprocessorValue = textline.Substring(5).Trim();
                else
                    this.PreprocessorValue = "";

                return;
            }

            // ENDIF and ELSE match as plain prefixes with no separator needed, and any text after
            // them is dropped.
            if ((textline.Length >= 5) && (textline.Substring(0, 5).ToUpper() == "ENDIF"))
            {
                this.LineType = ConfigurationLineTypes.Endif;
                this.PreprocessorValue = "";
                return;
            }

            if ((textline.Length >= 4) && (textline.Substring(0, 4).ToUpper() == "ELSE"))
            {
                this.LineType = ConfigurationLineTypes.Else;
                this.PreprocessorValue = "";
                return;
            }

            if ((textline.Length > 5) && (textline.Substring(0, 5).Trim().ToUpper() == "ELIF"))
            {
                this.LineType = ConfigurationLineTypes.Elif;
                this.PreprocessorValue = textline.Substring(5).Trim();
                return;
            }

            // For example, "%include a.cfg" leaves "include a.cfg", nine characters. Its first
            // eight trim to INCLUDE, so the value is "a.cfg".
            if ((textline.Length > 8) && (textline.Substring(0, 8).Trim().ToUpper() == "INCLUDE"))
            {
                this.LineType = ConfigurationLineTypes.Include;
                this.PreprocessorValue = textline.Substring(8).Trim();
                return;
            }

            if ((textline.Length > 5) && (textline.Substring(0, 5).Trim().ToUpper() == "LOCK"))
            {
                this.LineType = ConfigurationLineTypes.Lock;
                this.PreprocessorValue = textline.Substring(5).Trim();
                return;
            }

            if ((textline.Length > 7) && (textline.Substring(0, 7).Trim().ToUpper() == "UNLOCK"))
            {
                this.LineType = ConfigurationLineTypes.Unlock;
                this.PreprocessorValue = textline.Substring(7).Trim();
                return;
            }

            // UNDEF lines are given the Undef type here.
            if ((textline.Length > 6) && (textline.Substring(0, 6).Trim().ToUpper() == "UNDEF"))
            {
                this.LineType = ConfigurationLineTypes.Undef;
                this.PreprocessorValue = textline.Substring(6).Trim();
                return;
            }

            if ((textline.Length > 6) && (textline.Substring(0, 6).Trim().ToUpper() == "IFDEF"))
            {
                this.LineType = ConfigurationLineTypes.Ifdef;
                this.PreprocessorValue = textline.Substring(6).Trim();
                return;
            }

            if ((textline.Length > 7) && (textline.Substring(0, 7).Trim().ToUpper() == "IFNDEF"))
            {
                this.LineType = ConfigurationLineTypes.Ifndef;
                this.PreprocessorValue = textline.Substring(7).Trim();
                return;
            }

            if ((textline.Length > 6) && (textline.Substring(0, 6).Trim().ToUpper() == "LEVEL"))
            {
                this.LineType = ConfigurationLineTypes.Level;
                this.PreprocessorValue = textline.Substring(6).Trim();
                return;
            }
        }
    }
}
