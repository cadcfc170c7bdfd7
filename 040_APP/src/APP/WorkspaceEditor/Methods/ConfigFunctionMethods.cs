/*
 * Evaluates the three functions that configuration expressions can call. Each function takes its
 * raw argument text and returns a string, or "" when the name is unknown or the input can't be
 * used. Call picks the function by exact, case-sensitive name. BUILD and CONCAT split their
 * argument on commas, take quoted parts as literals and bare parts as variable names. PARENTDEVDIR
 * cuts a variable's path back to a parent folder. All lookups and expansions go through the
 * Workspace given to the constructor.
 */
using System;

using APP.WorkspaceEditor.Objects;

namespace APP.WorkspaceEditor.Methods
{
    class ConfigFunctionMethods
    {
        internal APP.WorkspaceEditor.Objects.Workspace Workspace;

        internal ConfigFunctionMethods(APP.WorkspaceEditor.Objects.Workspace workspace)
        {
            Workspace = workspace;
        }

        /// <summary>
        /// Only the first and last comma-separated parts are used, so "A, B, C" combines A with C
        /// and B is ignored. A quoted part has its quotes trimmed, while a bare part is expanded as
        /// $(name). So "\"C:/base\", SUB" combines C:/base with the expansion of $(SUB), after both
        /// Clean helpers have run.
        /// </summary>
        internal string Build(string parameters_string)
        {
            if (parameters_string.Length <= 2)
                return "";

            if (parameters_string.IndexOf(",") < 0)
                return "";

            string[] arg_array = parameters_string.Split(',');

            if (arg_array.Length < 2)
                return "";

            string absolutePath = arg_array[0].Trim();

            if (absolutePath[0] == '"')
            {
                absolutePath = absolutePath.Trim(new char[] { '"' });
            }
            else
            {
                absolutePath = Workspace.ExpandConfigExpression("$(" + absolutePath + ")");
            }

            string relativePath = arg_array[arg_array.Length - 1].Trim();

            if (relativePath[0] == '"')
            {
                relativePath = relativePath.Trim(new char[] { '"' });
            }
            else
            {
                relativePath = Workspace.ExpandConfigExpression("$(" + relativePath + ")");
            }

            absolutePath = BRIVABEX.Helpers.FileSystemHelper.CleanAbsolutePath(absolutePath);
            relativePath = BRIVABEX.Helpers.FileSystemHelper.CleanRelativePath(relativePath);

            string combined_path = "";

            try
            {
                // Path.Combine returns the second argument alone when it is rooted. If Combine
                // throws, the exception is swallowed and "" is returned.
                combined_path = System.IO.Path.Combine(absolutePath, relativePath);
            }
            catch
            { }

            return (combined_path);
        }

        internal string Concat(string parameters_string)
        {
            string concat_string = "";

            // Every comma splits, even one inside quotes, and the parts are joined in order. For
            // example, "\"pre_\", NAME" with NAME holding x yields "pre_x".
            string[] args = parameters_string.Split(',');

            foreach (string arg in args)
            {
                string parameter = arg.Trim();

                if (parameter.StartsWith("\""))
                {
                    parameter = parameter.Trim(new char[] { '"' });
                    concat_string += parameter;
                }
                else
                {
                    // A bare name is read with GetConfigValue, which returns the stored value
                    // without expanding any $(...) inside it, and "" for an undefined name.
                    concat_string += Workspace.GetConfigValue(parameter);
                }
            }

            return (concat_string);
        }

        /// <summary>
        /// Only '/' counts as a separator, and when the variable has no value the argument itself
        /// is used as the path. For "d:/a/b/c/" the last slash is at index 8 and the one before it
        /// at 6, so "d:/a/b/" is returned. A path with a single slash is cut just after it, and a
        /// path with none comes back whole.
        /// </summary>
        internal string ParentDevDir(string config_name)
        {
            string full_path = Workspace.GetConfigValue(config_name);
            if (full_path.Length <= 0)
                full_path = config_name;

            int last_slash = full_path.LastIndexOf("/");
            if (last_slash < 0)
                return (full_path);

            int slash2 = full_path.LastIndexOf("/", last_slash - 1);
            if (slash2 < 0)
                return (full_path.Substring(0, last_slash + 1));

            return (full_path.Substring(0, slash2 + 1));
        }

        /// <summary>
        /// Names must match exactly in upper case, and any other name yields "".
        /// </summary>
        internal string Call(string function_name, string function_argument)
        {
            if (function_name == "PARENTDEVDIR")
                return ParentDevDir(function_argument);

            if (function_name == "CONCAT")
                return Concat(function_argument);

            if (function_name == "BUILD")
                return Build(function_argument);

            return "";
        }
    }
}
