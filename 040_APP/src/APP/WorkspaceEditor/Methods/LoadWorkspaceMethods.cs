/*
 * Reads a configuration file line by line, records each file, line and include in the workspace
 * document, and interprets directive lines: conditions, level changes, variable definitions, locks
 * and includes. Each include calls back into ProcessConfigurationFile at the point it appears, so
 * included files are processed depth first. The condition stack and CurrentLevel are shared by all
 * files in one Load. The current file and folder paths are saved and restored around each file so
 * relative includes resolve against the including file.
 */
using System;
using System.Collections;
using System.IO;
using System.Windows.Forms;
using System.Xml;
using BRIVABEX.Helpers;
using APP.WorkspaceEditor.Objects;


namespace APP.WorkspaceEditor.Methods
{
	internal class LoadWorkspaceMethods
	{
		#region Public Interfaces
		internal APP.WorkspaceEditor.Objects.Workspace Workspace;
		/// <summary>
		/// Numbers file nodes in opening order, from 1 on each Load.
		/// </summary>
		internal int ProcessedFilesCounter;
        /// <summary>
        /// Unlike the paths below, this is not restored when a file ends, so a level set in an
        /// included file carries on in the including file.
        /// </summary>
        internal int CurrentLevel = -1;
        internal string CurrentFolderPath = ""; 
	    internal string CurrentFilePath = ""; 
 
		// ********************************************************************
		internal LoadWorkspaceMethods(APP.WorkspaceEditor.Objects.Workspace workspace)
		{
	        Workspace = workspace;
		}

		#endregion






		#region Internal Interfaces
		/// <summary>
		/// Stack of condition results, the top telling whether lines are active; it is not reset
		/// per file, so a block opened in one file spans the files it includes.
		/// </summary>
		internal ArrayList IfBlock;

  	    internal void Load(string filepath)
	    {
		    ProcessedFilesCounter = 0;
		    IfBlock = new ArrayList();

		    if (!File.Exists(filepath))
		    {
				return;
		    }

		    CurrentLevel = 0;

		    ProcessConfigurationFile(null, filepath);
    	}

		/// <summary>
		/// Any failure, such as an unreadable file, is swallowed and ends only this file; lines
		/// already read stay recorded, and the finally block restores the paths so the including
		/// file continues with its own folder.
		/// </summary>
		private void ProcessConfigurationFile(XmlNode parent_include_node, string filepath)
		{
			string previous_file_path = CurrentFilePath;
			string previous_folder_path = CurrentFolderPath;

			try
			{
				CurrentFilePath = filepath;
				CurrentFolderPath = Path.GetDirectoryName(filepath);

		    	ProcessedFilesCounter++;

			    XmlNode fileNode = Workspace.Document.CreateFileNode(ProcessedFilesCounter, filepath);

			    // The id read back from the new file node tags the definitions and locks from this
			    // file.
			    int ref_id = Int32.Parse(fileNode.Attributes["ref_id"].Value);

			    XmlNode include_node = Workspace.Document.CreateIncludeNode(parent_include_node, false, ref_id, 0, filepath, filepath);

			    StreamReader file = File.OpenText(filepath);

		        try
		        {
				    string textline = null;
					int line_counter = 0;

				    while ((textline = file.ReadLine()) != null)  
				    {
					    line_counter++;

					    Workspace.Document.CreateFileLineNode(fileNode, line_counter, textline);

					    ProcessConfigurationLine(include_node, ref_id.ToString().Trim(), line_counter, textline);
				    }
			    }
		    	finally
		    	{
			    	if (file != null)
			    	{
				    	file.Close();
			    	}
		    	}
			}
			catch
			{
			}
			finally
			{
				CurrentFilePath = previous_file_path;
				CurrentFolderPath = previous_folder_path;
			}
		}


		/// <summary>
		/// Unparsable lines are reported before the condition test, so even inside an inactive
		/// block; if, else and endif also come first because they must be tracked while a block is
		/// inactive.
		/// </summary>
		private void ProcessConfigurationLine(XmlNode include_node, string file_id, int line_counter, string textline)
	    {
	        ConfigurationLine line = new ConfigurationLine(textline);

		    if (line.LineType == ConfigurationLineTypes.Error)
		    {
			    MessageBox.Show(
				    		"" + "The following text line from one of the configuration files" + "\n" +
				    		  "was unable to be parsed and will be skipped:" + "\n\n" +
						    "Line#:  " + line_counter.ToString().Trim() + "\n" +
						    "File:      " + CurrentFilePath + "         " + "\n" +
						    "Text:    " + textline + "\n",
						    "Workspace Editor [Parsing Error]");
				return;
	        }

		    if (line.LineType == ConfigurationLineTypes.Unknown)
		    {
			    return;
	        }

		    if (line.LineType == ConfigurationLineTypes.If)
		    {
			    // Under an inactive block a nested if is pushed as false without evaluating its
			    // expression.
			    if (IfBlock.Count > 0)
			    {
				    bool ifTest = (bool)IfBlock[IfBlock.Count - 1];
				    if (!ifTest)
					    {
						    IfBlock.Add(false);
						    return;
					    }
			    }

			    string exp = ResolveIfExpression(line.PreprocessorValue);
			    // Only "1" counts as true; "0" and the empty string of a failed evaluation push
			    // false.
			    if (exp == "1")
			    {
				    IfBlock.Add(true);
					    return;
			    }
			    IfBlock.Add(false);
					    return;
        	}

		    if (line.LineType == ConfigurationLineTypes.Else)
		    {
		    	// An else flips the top entry only when the enclosing block is active; under an
		    	// inactive parent it stays false.
		    	if (IfBlock.Count > 1)
		    	{
				    bool ifTest = (bool)IfBlock[IfBlock.Count - 2];
				    if (!ifTest)
				    {
					    IfBlock[IfBlock.Count - 1] = false;
					    return;
				    }
			    }

			    if ((bool)IfBlock[IfBlock.Count - 1])
			    {
				    IfBlock[IfBlock.Count - 1] = false;
					    return;
        		}
					    
			    IfBlock[IfBlock.Count - 1] = true;
					    return;
		    }

		    if (line.LineType == ConfigurationLineTypes.Endif)
		    {
					if (IfBlock.Count > 0)
					{
					    IfBlock.RemoveAt(IfBlock.Count-1);
					}

					return;
		    }
	
		    // Every other line type is skipped while the innermost block is inactive.
		    if (IfBlock.Count > 0)
		    {
				bool ifTest = (bool)IfBlock[IfBlock.Count - 1];
				if (!ifTest)
				{
					return;
				}
		    }

		    if (line.LineType == ConfigurationLineTypes.Level)
		    {
				try
				{
					// An unparsable level is ignored and the previous level stays.
					CurrentLevel = Int32.Parse(line.PreprocessorValue);
				}
				catch
				{
				}
				return;
		    }

		    if (line.LineType == ConfigurationLineTypes.Definition)
		    {
				try
				{
					string my_var_value = line.VariableValue;

					// ${...} references are resolved now, while $(...) references stay in the
					// stored value.
					my_var_value = Workspace.ExpressionMethods.Explode(my_var_value);

					Workspace.Document.AppendNewConfigVarOperationNode(line.VariableName,
																	   line.VariableOperation,
																	   my_var_value,
																	   CurrentLevel,
																	   file_id,
				                                                       line_counter.ToString().Trim());
				}
				catch
				{
					MessageBox.Show("Parsing Error (ConfigurationLineTypes.Definition):\n\n" + textline);
				}

				return;
		    }


		    if (line.LineType == ConfigurationLineTypes.Lock)
		    {
				try
				{
					Workspace.Document.AppendNewConfigVarOperationNode(line.PreprocessorValue,
					                                                   VariableOperations.Lock,
					                                                   "",
					                                                   CurrentLevel,
					                                                   file_id,
				                                                       line_counter.ToString().Trim());
				}
				catch
				{
					MessageBox.Show("Parsing Error (ConfigurationLineTypes.Lock):\n\n" + textline);
				}
				return;
		    }


		    if (line.LineType == ConfigurationLineTypes.Include)
		    {
				string file_and_folder_path = line.PreprocessorValue;

				// -99 means no level option.
				int include_level = -99;

				try
				{
					// check if there is a level specified
					int level_pos = file_and_folder_path.ToLower().LastIndexOf(" level ");
					if (level_pos > 0)
					{
				    	try
				    	{
							include_level = Int32.Parse(file_and_folder_path.Substring(level_pos + 7, 1));
				    	}
				    	catch
				    	{
							include_level = -99;
				    	}

				    	file_and_folder_path = file_and_folder_path.Substring(0, level_pos);
					}
				}
				catch
				{
					return;
				}


				try
				{
			    	// resolve any variables in the filepath
					string resolved_file_and_folder_path = Workspace.ExpandConfigExpression(file_and_folder_path);

					// A result with no separator is a bare file name, taken relative to the folder
					// of the file being read.
					if ((resolved_file_and_folder_path.IndexOf("/") < 0) && (resolved_file_and_folder_path.IndexOf("\\") < 0))
					{
						resolved_file_and_folder_path = Path.Combine(CurrentFolderPath, resolved_file_and_folder_path);
					}

					// if single file
	 				if (resolved_file_and_folder_path.IndexOf("*") < 0)
				    {
						if (!File.Exists(resolved_file_and_folder_path))
						{
							string s = "";
							s += CurrentFilePath + ", Line#" + line_counter.ToString() + "\n";
							s += textline + "\n\n";
							resolved_file_and_folder_path = resolved_file_and_folder_path.Replace("/", "\\");
							s += "Unable to include file [" + resolved_file_and_folder_path + "]\n";
							s += "File doesn't exist.";
							return;
						}

						if (include_level != -99)
						{
						    CurrentLevel = include_level;
						}

				    	ProcessConfigurationFile(include_node, resolved_file_and_folder_path);
						return;
				    }

				    // A wildcard include gets its own include node holding the unresolved pattern,
				    // and matching files are recorded under it.
				    XmlNode new_include_node = Workspace.Document.CreateIncludeNode(include_node, true, 0, 0, file_and_folder_path, "");

				    // determine folder_path and file_pattern
				    string folder_path = "";
				    string file_pattern = "";

				    FileSystemHelper.GetPathInfo(resolved_file_and_folder_path, out folder_path, out file_pattern);

				    if (folder_path.Length <= 0 || file_pattern.Length <= 0)
				    {
				        return;
				    }

				    // resolved_file_and_folder_path contains a wildcard 
				    if (!Directory.Exists(folder_path))
				    {
				        return;
				    }

				    string[] included_files = Directory.GetFiles(folder_path, file_pattern);

				    foreach (string included_file in included_files)
				    {
				        if (File.Exists(included_file))
				        {
							// The level is set again before each match because a level line in the
							// previous match would otherwise carry over.
							if (include_level != -99)
							{
							    CurrentLevel = include_level;
							}

				            ProcessConfigurationFile(new_include_node, included_file);
				        }
				    }
				}
				catch (Exception ex)
				{
					string s = "";
					s += CurrentFilePath + ", Line#" + line_counter.ToString() + "\n";
					s += textline + "\n\n";
					s += "Exception: " + ex.Message;

					MessageBox.Show(s, "Workspace Editor");
				}
		    }
        }

        #endregion


		#region Private Methods

		/// <summary>
		/// Turns a condition into "1" or "0": ${...} references are resolved first, then each
		/// defined(NAME) becomes 1 or 0 by whether the variable is defined, then each exists(PATH)
		/// by whether the expanded path, or a wildcard match, is an existing file, and
		/// ExpressionHelper evaluates the rest. For example "defined(A)" with A defined becomes
		/// "1". A failed evaluation returns an empty string.
		/// </summary>
		private string ResolveIfExpression(string expression)
		{
			expression = expression.Trim();

			expression = Workspace.ExpressionMethods.Explode(expression);

			try
			{
				// resolve all defined() expressions
				string[] terms = ExpressionHelper.SplitLogicalExpression(expression, "defined", "(", ")", false);
				// The expression is rebuilt term by term; on a parse failure the message is shown
				// and the partly rebuilt text goes to the next stage.
				expression = "";

				// process against configuration variables and/or standard functions
				foreach(string term in terms)
				{
					if (term[0] == '-')
					{
						expression += term.Substring(1);
					}
					else
					{
						// A keyword term without brackets or without a name counts as 0.
						int pos1 = term.IndexOf("(");
						if (pos1 < 0)
						{
							expression += "0";
						}
						else
						{
							pos1++;

							int pos2 = term.IndexOf(")", pos1);
							if (pos2 < 0)
							{
								expression += "0";
							}
							else
							{
								pos2--;
								int len = pos2-pos1+1;
								if (len <= 0)
								{
									expression += "0";
								}
								else
								{
									string var_name = term.Substring(pos1, len);

									if (Workspace.IsConfigVarDefined(var_name))
									{
										expression += "1";
									}
									else
									{
										expression += "0";
									}
								}
							}
						}
					}
				}
			}
			catch
			{
				MessageBox.Show("Parsing Error (ConfigurationLineTypes.IfDefined):\n\n" + expression);
			}

			// resolve all exists() expressions
			try
			{
				string[] terms = ExpressionHelper.SplitLogicalExpression(expression, "exists", "(", ")", false);
				expression = "";

				// process against configuration variables and/or standard functions
				foreach(string term in terms)
				{
					if (term[0] == '-')
					{
						expression += term.Substring(1);
					}
					else
					{
						int pos1 = term.IndexOf("(");
						if (pos1 < 0)
						{
							expression += "0";
						}
						else
						{
							pos1++;

							// Unlike defined(), the path ends at the last ')', so it may itself
							// contain parentheses.
							int pos2 = term.LastIndexOf(")");
							if (pos2 < 0)
							{
								expression += "0";
							}
							else
							{
								pos2--;
								int len = pos2-pos1+1;
								if (len <= 0)
								{
									expression += "0";
								}
								else
								{
									string exp = term.Substring(pos1, len);
									exp = Workspace.ExpandConfigExpression(exp);

									bool exists = false;

						    		// if a wildcard is present then search for matching files
									if (exp.IndexOf("*") >= 0)
									{
							    		// determine folder_path and file_pattern
							    		string folder_path = "";
							    		string file_pattern = "";

							    		// A wildcard path counts as existing when its folder
							    		// exists and at least one file matches.
							    		FileSystemHelper.GetPathInfo(exp, out folder_path, out file_pattern);

							    		if (folder_path.Length > 0 && file_pattern.Length > 0 && Directory.Exists(folder_path))
							    		{
											string[] matching_files = Directory.GetFiles(folder_path, file_pattern);

											foreach (string matching_file in matching_files)
											{
												if (File.Exists(matching_file))
												{
													exists = true;
													expression += "1";
													break;
												}
											}
							    		}
									}
									else if (File.Exists(exp))
									{
										exists = true;
										expression += "1";
									}

									if (!exists)
									{
										expression += "0";
									}
								}
							}
						}
					}
				}
			}
			catch (Exception ex)
			{
				MessageBox.Show(ex.Message);
				MessageBox.Show("Parsing Error (ConfigurationLineTypes.IfExists):\n\n" + expression);
			}

			try
			{
				if (ExpressionHelper.EvaluateComplexLogicalExpression(expression))
				{
					return "1";
				}

				return "0";
			}
			catch
			{
					MessageBox.Show("Parsing Error (ConfigurationLineTypes.If):\n\n" + expression);
			}

			return "";
		}


		#endregion
    }
}
