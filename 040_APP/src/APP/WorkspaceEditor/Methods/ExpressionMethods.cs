/*
 * Expands configuration expressions against the workspace's variables and function table. Expand
 * resolves $(...) references and Explode only ${...} references; both split text through
 * ExpressionHelper and pass each bare reference to ExpandSimpleConfigExpression, which looks up a
 * variable or calls a named function. ExpandConfigurationExpression is a separate scanner that
 * resolves ${...} and then $(...) terms itself. It routes function-like terms to the standard or
 * custom expander, and the custom one lists subfolders of a folder variable.
 */
using System;
using System.IO;
using APP.WorkspaceEditor.Objects;
using BRIVABEX.Helpers;


namespace APP.WorkspaceEditor.Methods
{
	internal class ExpressionMethods
	{
		#region Public Interfaces

		internal APP.WorkspaceEditor.Objects.Workspace Workspace;

		// ********************************************************************
		internal ExpressionMethods(APP.WorkspaceEditor.Objects.Workspace workspace)
		{
		    Workspace = workspace;
		}

		internal string Expand(string expression)
		{
			return Expand(expression, false);
		}

		/// <summary>
		/// With inner set, the joined text is a variable name or call to resolve rather than
		/// literal output. Any exception returns what was built so far.
		/// </summary>
		private string Expand(string expression, bool inner)
		{
			string rvalue = "";

			try
			{
				// process the individual terms of the logical expression
				string[] terms = ExpressionHelper.SplitLogicalExpression(expression, "$(", "(", ")");

				if (terms == null)
				{
					return expression;
				}

				// process against configuration variables and/or standard functions
				foreach(string term in terms)
				{
					if (term[0] == '-')
					{
						rvalue += term.Substring(1);
					}

					// A '+' term holds a reference: Substring(3, Length - 4) drops the marker, the
					// opener and the closing bracket, so "+$(HOME)" yields "HOME".
					if (term[0] == '+')
					{
						string term_expression = term.Substring(3, term.Length - 4);
						if (term_expression.Length > 0)
						{
							rvalue += Expand(term_expression, true);
						}
					}
				}

				// The name is kept so the test below can spot a value that mentions its own
				// variable, as in X = "$(X)/bin", which would otherwise recurse without end.
				string name = rvalue;
				if (inner)
				{
					rvalue = ExpandSimpleConfigExpression(rvalue, true);
				}

				// The result is expanded again while a "$(" is followed somewhere by ")"; a
				// value that contains its own reference, or a result whose first reference the
				// expression already held, is returned as it is.
				int begin_index = rvalue.IndexOf("$(");
				int end_index = rvalue.IndexOf(")");

				if ((begin_index >= 0) && (end_index > begin_index))
				{
					string self_ref = inner ? "$(" + name + ")" : rvalue.Substring(begin_index, end_index - begin_index + 1);
					if ((inner ? rvalue : expression).IndexOf(self_ref) < 0)
					{
						return Expand(rvalue);
					}
				}
			}
			catch
			{
			}

			return rvalue;
		}

		internal string Explode(string expression)
		{
			return Explode(expression, false);
		}

		/// <summary>
		/// Mirrors Expand for ${...}, but parentheses are not treated as calls, so "${name(x)}"
		/// looks up a variable literally named name(x); the result is not re-expanded, and
		/// exceptions reach the caller.
		/// </summary>
		private string Explode(string expression, bool inner)
		{
			string rvalue = "";

			// process the individual terms of the logical expression
			string[] terms = ExpressionHelper.SplitLogicalExpression(expression, "${", "{", "}");

			if (terms == null)
			{
				return expression;
			}

			// process against configuration variables and/or standard functions
			foreach(string term in terms)
			{
				if (term[0] == '-')
				{
					rvalue += term.Substring(1);
				}

				if (term[0] == '+')
				{
					string term_expression = term.Substring(3, term.Length - 4);
					if (term_expression.Length > 0)
					{
						rvalue += Explode(term_expression, true);
					}
				}
			}

			if (inner)
			{
				rvalue = ExpandSimpleConfigExpression(rvalue, false);
			}

			return rvalue;
		}

		/// <summary>
		/// Text containing '{', or '(' when allow_parenthesis is set, is a call: its name is the
		/// text before that bracket, upper-cased, and its arguments run to the last closing bracket
		/// of the same kind, so "fn(a)" calls FN with "a". Other text is a variable name. An empty
		/// name or empty arguments give an empty string.
		/// </summary>
		internal string ExpandSimpleConfigExpression(string expression, bool allow_parenthesis)
		{
			bool standard_function = false;

			int pos = 0;
			pos = expression.IndexOf("{");
			if (pos >= 0)
			{
				standard_function = true;
			}
			else if (allow_parenthesis)
			{
				pos = expression.IndexOf("(");
			}

			if (pos < 0)
			{
				return Workspace.GetConfigValue(expression);
			}

			string funcname = expression.Substring(0, pos).Trim().ToUpper();
			if (funcname.Length <= 0)
			{
				return "";
			}

			pos++;
			int endpos = 0;
			if (standard_function)
			{
				endpos = expression.LastIndexOf("}");
			}
			else
			{
				endpos = expression.LastIndexOf(")");
			}

			if (endpos < 0)
			{
				return "";
			}

			int length = endpos - pos;
			string args = expression.Substring(pos, length);

			// Nested arguments are resolved first, braces recursively and parentheses through
			// ExpandFunctionArguments; a bracket at index 0 is not treated as nested.
			if (args.IndexOf("{") > 0)
			{
				args = ExpandSimpleConfigExpression(args, allow_parenthesis);
			}

			else if (args.IndexOf("(") > 0)
			{
				args = ExpandFunctionArguments(args);
			}

			if (args.Length <= 0)
			{
				return "";
			}

			return Workspace.ConfigFunctions.Call(funcname, args);
		}

		/// <summary>
		/// Resolves the group ending at the first ')', splices its value back in double quotes, and
		/// recurses until no ')' follows a '('. "(NAME)" is a variable looked up and passed through
		/// Expand, while "fn(...)" goes to ExpandSimpleConfigExpression. For "a, (X)" with X = v
		/// the term starts at index 2, so the result is a,"v" with the space dropped.
		/// </summary>
		internal string ExpandFunctionArguments(string expression)
		{
			int pos,pos_prev,begin_count,end_count;
			pos = 0;
			pos_prev = -1;
			begin_count = 0;
			end_count = 0;

			string rvalue = expression;

			int length = expression.Length;

			for (int i=0; i<length; ++i)
			{
				char ch = expression[i];

				if (ch == '(')
				{
					begin_count++;
					pos_prev = pos;
					pos = i;
				}
				else if ((ch == ')') && (begin_count > 0))
				{
					end_count++;

					// If the last comma lies before the previous '(', it belongs to an outer list
					// and the term starts at the innermost '(' itself: in "x,fn(g(b))" the comma
					// is at 1 and the previous '(' at 4, so the term is "(b)".
					int startpos = expression.LastIndexOf(",", pos) + 1;
					if (startpos < pos_prev)
					{
						startpos = pos;
					}

					int endpos = i;

					string term = expression.Substring(startpos, endpos - startpos + 1);
					term = term.Trim();

					string term_value = "";

					if (term.StartsWith("("))
					{
						term = term.TrimStart(new char[] { '(' });
						term = term.TrimEnd(new char[] { ')' });
						term_value = Workspace.GetConfigValue(term);
						term_value = Expand(term_value);
					}
					else
					{
						term_value = ExpandSimpleConfigExpression(term, true);
					}

					string value_prefix = expression.Substring(0, startpos);
					string value_suffix = expression.Substring(endpos + 1);

					string value = value_prefix + "\"" + term_value + "\"" + value_suffix;

					rvalue = ExpandFunctionArguments(value);

					break;
				}
			}

			return rvalue;
		}

		internal string ExpandConfigurationExpression(string config_expression)
		{
			return ExpandConfigurationExpression(config_expression, true, true, true, false);
		}

		internal string ExpandConfigurationExpression(string config_expression, bool expand_parenthesis)
		{
			return ExpandConfigurationExpression(config_expression, expand_parenthesis, true, true, false);
		}


		/// <summary>
		/// The parenthesis pass runs over the output of the brace pass, so a braced value that
		/// contains $(...) is expanded too.
		/// </summary>
		internal string ExpandConfigurationExpression(string config_expression,
								 bool expand_parenthesis,
								 bool expand_config_variables,
								 bool expand_standard_functions,
								 bool expand_custom_functions)
		{
			// first expand curly brackets
			string rvalue = ExpandConfigurationExpression(config_expression, '{', '}', expand_config_variables, expand_standard_functions, expand_custom_functions);

			// now expand parenthesis
			if (expand_parenthesis)
			{
				rvalue = ExpandConfigurationExpression(rvalue, '(', ')', expand_config_variables, expand_standard_functions, expand_custom_functions);
			}

			return rvalue;
		}

		/// <summary>
		/// Copies text outside "$" + ch_open terms, replaces each term found by counting nesting to
		/// its matching ch_close, and trims semicolons from both ends. For "a$(X)b" with X = 1 the
		/// result is "a1b".
		/// </summary>
		internal string ExpandConfigurationExpression(string config_expression,
													 char ch_open,
													 char ch_close,
													 bool expand_config_variables,
													 bool expand_standard_functions,
													 bool expand_custom_functions)
		{
			string rvalue = "";

			// The scan below counts ch_open and ch_close.
			string cfg_open = "$" + ch_open.ToString();

			int left_pos = config_expression.IndexOf(cfg_open);

			if (left_pos < 0)
			{
				rvalue = config_expression.Trim(new char[] { ';'});
				return rvalue;
			}

			if (left_pos > 0)
			{
				rvalue = config_expression.Substring(0, left_pos);
			}

			int pos = 0;

			while(left_pos >= 0)
			{
				int count = 0;
				int right_pos = 0;
				bool found = false;

				for (right_pos = left_pos; right_pos < config_expression.Length; right_pos++)
				{
					if (config_expression[right_pos] == ch_open)
					{
						count++;
					}

					if (config_expression[right_pos] == ch_close)
					{
						count--;
						if (count == 0)
						{
							// $(xxxxxxxxxx)
							int len = right_pos-(left_pos+2);

							string expression = config_expression.Substring(left_pos+2, len);

							if (expression.IndexOf("(") > 0)
							{
								if (!expand_standard_functions && !expand_custom_functions)
								{
									expression = "$(" + expression + ")";
								}

								// ExpandStandardFunction returns an empty string, so with the
								// default flags a function term contributes nothing.
								if (expand_standard_functions)
								{
									expression = ExpandStandardFunction(expression);
									if (expand_config_variables)
									{
										while(expression.IndexOf("$(") >= 0)
										{
											expression = ExpandConfigurationExpression(expression);
										}
									}
								}

								if (expand_custom_functions)
								{
									expression = ExpandCustomFunction(expression);
									if (expand_config_variables)
									{
										while(expression.IndexOf("$(") >= 0)
										{
											expression = ExpandConfigurationExpression(expression);
										}
									}
								}
							}
							else
							{
								// A variable's value is expanded until no $( is left, stopping
								// early when it contains $(name) itself so a self-referencing
								// value cannot loop.
								if (expand_config_variables)
								{
									string name = expression;
									expression = Workspace.GetConfigValue(expression);

									while((expression.IndexOf("$(") >= 0) && (expression.IndexOf("$(" + name + ")") < 0))
									{
										expression = ExpandConfigurationExpression(expression);
									}
								}
								else
								{
									expression = "$(" + expression + ")";
								}
							}

							rvalue += expression;
							found = true;

							break;
						}
					}
				}

				if (!found)
				{
					if (left_pos+3 >= config_expression.Length)
					{
						break;
					}

					rvalue += config_expression.Substring(left_pos + 3);

					break;
				}

				pos = right_pos+1;

				left_pos = config_expression.IndexOf(cfg_open, pos);

				if (left_pos < 0)
				{
					rvalue += config_expression.Substring(pos);
				}

				if (left_pos > pos)
				{
					rvalue += config_expression.Substring(pos, left_pos - pos);
				}
			}

			rvalue = rvalue.Trim(new char[] { ';'});
			return rvalue;
		}

		internal string ExpandStandardFunction(string function)
		{
			return "";
		}

		/// <summary>
		/// Only names starting with pritevex_getsubfolders, in any case, are handled; anything else
		/// comes back rewrapped as $(...) and so stays in the output.
		/// </summary>
		internal string ExpandCustomFunction(string function)
		{
			if (function.Trim().ToLower().StartsWith("pritevex_getsubfolders"))
			{
				return PriteVex_GetSubFolders(function);
			}

			return ("$(" + function + ")");
		}

		/// <summary>
		/// Reads "VAR:LEVEL" between the first '(' and the next ')'. LEVEL limits depth: empty, "*"
		/// or unparsable means -1, no limit, and 0 returns just $(VAR). Otherwise $(VAR) must
		/// expand to an existing folder, and ROOT:1 with subfolders a and b gives
		/// "$(ROOT)/a/;$(ROOT)/b/".
		/// </summary>
		internal string PriteVex_GetSubFolders(string function)
		{
			int left_pos = function.IndexOf("(") + 1;
			if (left_pos < 0)
			{
				return "";
			}

			int right_pos = function.IndexOf(")", left_pos);
			if (right_pos < 0)
			{
				return "";
			}

			string expression = function.Substring(left_pos, right_pos - left_pos);
			expression = expression.Trim();
			if (expression.Length <= 0)
			{
				return "";
			}

			string[] args = expression.Split(':');

			string folder_expression = "";
			string level_expression = "";

			if (args == null)
			{
				return "";
			}
			if (args.Length == 0)
			{
				return "";
			}

			folder_expression = args[0].Trim();

			if (args.Length > 1)
			{
				level_expression = args[1].Trim();
			}

			if (folder_expression.Length <= 0)
			{
				return "";
			}

			if (level_expression.Length <= 0)
			{
				level_expression = "*";
			}

			int level = -1;

			if (level_expression == "*")
			{
				level = -1;
			}
			else
			{
				try
				{
					level = int.Parse(level_expression);
				}
				catch
				{
				}
			}

			string config_expression = "$(" + folder_expression + ")";

			if (level == 0)
			{
				return config_expression;
			}

			string parent_folder_path = ExpandConfigurationExpression(config_expression);
			parent_folder_path = parent_folder_path.Trim();
			if (!Directory.Exists(parent_folder_path))
			{
				return "";
			}

			// Listed paths keep the unexpanded $(VAR) prefix, so they resolve only when expanded
			// later.
			string prefix = config_expression;

			if (!parent_folder_path.EndsWith("/") && !parent_folder_path.EndsWith("\\"))
			{
				prefix += "/";
			}

			return (GetSubFolders(prefix, parent_folder_path, level).Trim(new char[] {';'}));
		}

		/// <summary>
		/// The level is decremented first, so 1 lists only direct children and -1 never reaches 0
		/// and lists every depth. Each child is followed at once by its own descendants, each entry
		/// ending in "/;".
		/// </summary>
		internal string GetSubFolders(string prefix, string parent_folder_path, int folder_level)
		{
			string rvalue = "";

			folder_level--;

			parent_folder_path = parent_folder_path.TrimEnd(new char[] {'/'});
			parent_folder_path = parent_folder_path.TrimEnd(new char[] {'\\'});
			DirectoryInfo parent_folder = new DirectoryInfo(parent_folder_path);

			if (parent_folder == null)
			{
				return "";
			}

			foreach (DirectoryInfo folder in parent_folder.GetDirectories())
			{
				rvalue += (prefix + folder.Name + "/" + ";");
				if (folder_level != 0)
				{
					rvalue += GetSubFolders(prefix + folder.Name + "/", parent_folder_path + "\\" + folder.Name, folder_level);
				}
			}

			return (rvalue);
		}

		#endregion




    }
}
