/*
 * Builds one Excel index workbook per drawing component from the navigator's SheetMetadata table.
 * Context turns each table row into a Sheet, parses its number and groups it under a Component
 * chosen by name, with the folder taken from the sheet's sequence code. CreateComponentReports
 * copies a template workbook into each component's project folder. It then writes one row per run
 * of neighbouring sheets that share a description and number prefix. GetComponents and the
 * name-based overload both rebuild the Context from the table on every call, so the result follows
 * the table's current rows.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;
using System.Text.RegularExpressions;
using BRIVABEX.Helpers;
using System.IO;

namespace BRIVABEX.SheetInfo.Excel
{  
    // Allow a user to export one or more component reports
    public class ComponentReports
    {
        // Trigger from the UI...
        public static string[] GetComponents()
        {
            // Only components whose sequence code maps to a folder exist in the Context, so only
            // those names are offered.
            DataTable sheets = Application.Instance.NavigatorDataSet.Tables["SheetMetadata"];
            Context context = new Context();
            context.AddSheets(sheets);
            return context.Components.Select(c=>c.Name).ToArray();
        }

        // ...trigger from the UI
        public static void CreateComponentReports(string[] componentNames)
        {
            DataTable sheets = Application.Instance.NavigatorDataSet.Tables["SheetMetadata"];
            Context context = new Context();
            context.AddSheets(sheets);
            // Names are compared exactly and are case-sensitive. A requested name with no matching
            // component is dropped without notice.
            List<Component> components = context.Components.Where(c=>componentNames.Contains(c.Name)).ToList();
            CreateComponentReports(components);
        }

        // Trigger from both the front-end and the back-end
        public static void CreateComponentReports(List<Component> components)
        {
            // Writing starts at worksheet row 2. Column 1 receives the sheet number or range and
            // column 2 the description.
            int R = 2;
            int firstColumnLetter = 1;
            int secondColumnLetter = 2;

            string sourceFile = Application.Instance.AssemblyFolderPath + "SheetInfo.ComponentIndex.xlsx";
            string desFile, folder;
            foreach (Component c in components)
            {
                folder = Application.Instance.ProjectFolderPath + c.FolderName;
                if (!Directory.Exists(folder)) { Directory.CreateDirectory(folder); }

                desFile = folder + "\\ComponentIndex.xlsx";
                // Overwriting replaces any earlier report in the folder. Resetting the attributes
                // to Normal lets the copy be opened and saved even when the template is read-only.
                File.Copy(sourceFile, desFile, true);
                File.SetAttributes(desFile, FileAttributes.Normal);

                BRIVABEX.Helpers.ExcelDocument exceldoc = new ExcelDocument();
                exceldoc.Load(desFile, false, false);
                // Sheets are ordered by their PrintOrder text. Merging below only joins sheets
                // that are next to each other in this order.
                c.Sheets = c.Sheets.OrderBy(a => a.PrintOrder).ToList();
                
                ComponentReports.Sheet start, end;
                int row = R;
                int indexmerged;
                // The step i = indexmerged + 1 skips every sheet already folded into the row just
                // written, so each sheet lands in exactly one row.
                for (int i = 0; i < c.Sheets.Count; i=indexmerged + 1)
                {
                    start = c.Sheets[i];
                    indexmerged = i;

                    // find how manged cells can be merged
                    for (int x = i; x < c.Sheets.Count; x++)
                    {
                        end = c.Sheets[x];
                        if (end.Description.ToLower().Trim() != start.Description.ToLower().Trim()) { break; }
                        if (end.NumPrefix() != start.NumPrefix()) { break; }
                        indexmerged = x;
                    }

                    string number;
                    // A single sheet, or a run whose first and last numbers are equal, shows one
                    // number. Otherwise the first and last numbers are joined with " - ".
                    if (start.Number == c.Sheets[indexmerged].Number)
                    {
                        number = start.Number;
                    }
                    else
                    {
                        number = start.Number + " - " + c.Sheets[indexmerged].Number;
                    }


                    exceldoc.SetCellValue(number, row, firstColumnLetter);
                    // The description written is the first sheet's, in its original case.
                    exceldoc.SetCellValue(start.Description, row, secondColumnLetter);

                    row++;
                }
                exceldoc.Save();
                exceldoc.Exit();
            }
        }

        // Everything beyond this point is for processing the sheetmetadata data table and building 
        // the components and sheets to create the excel reports from.

        public class Context
        {
            public void AddSheets(DataTable sheetTable)
            {
                foreach (DataRow r in sheetTable.Rows)
                {
                    AddSheet(r);
                }
            }


            public void AddSheet(DataRow r)
            {
                Sheet s = new Sheet(this);
                s.Number = r["SheetNumber"].ToString();
                // The two description lines are joined with one space. An empty second line leaves
                // a trailing space, which the merge comparison trims.
                s.Description = r["SheetDescription1"].ToString().Trim() + " " + r["SheetDescription2"].ToString().Trim();
                s.PrintOrder = r["SheetPrintOrder"].ToString();
                // A number with no digits makes Num return -1. The row is then dropped and joins
                // no component.
                if (s.Num() == -1) { return; }
                AddComponent(s, r);

                // A sheet whose sequence maps to no folder is still kept in Sheets, but its
                // Component stays null.
                Sheets.Add(s);
            }

            private void AddComponent(Sheet s, DataRow r)
            {
                r["Filename"].ToString();
                string componentName = r["SheetComponent"].ToString();
                string sequence = r["SheetComponentSequence"].ToString();

                string componentFolder = "";

                // Only the exact texts "1" through "10" map to a folder. Empty, padded or other
                // values leave componentFolder empty.
                switch (sequence)
                {
                    case "1": componentFolder = "ROADWAY"; break;
                    case "2": componentFolder = "SIGNING"; break;
                    case "3": componentFolder = "SIGNALS"; break;
                    case "4": componentFolder = "ITS"; break;
                    case "5": componentFolder = "LIGHTING"; break;
                    case "6": componentFolder = "LANDSCP"; break;
                    case "7": componentFolder = "ARCH"; break;
                    case "8": componentFolder = "STRUCT"; break;
                    case "9": componentFolder = "UTILS"; break;
                    case "10": componentFolder = "RWMAP"; break;
                }

                if (componentFolder == "") { return; }

 
                // Components are keyed by exact name. The first sheet seen for a name fixes its
                // FolderName, and later sheets with that name join it even when their sequence
                // maps to a different folder.
                Component component = Components.FirstOrDefault(c => c.Name == componentName);
                if (component == null)
                {
                    component = new Component(this);
                    component.Name = componentName;
                    component.FolderName = componentFolder;
                    Components.Add(component);
                }

                s.Component = component;
                component.Sheets.Add(s);
            }


            private string GetComponentName(string fileName)
            {
                fileName = fileName.Replace('/', '\\');
                fileName = fileName.Trim().TrimStart(new char[] { '\\' });
                if (!fileName.Contains('\\')) { return ""; }
                return fileName.Split(new char[] { '\\' })[0];
            }

            public List<Sheet> Sheets = new List<Sheet>();
            public List<Component> Components = new List<Component>();
        }       

        public class Component
        {
            public Component(Context c)
            {
                Context = c;
            }
            Context Context;
            public string Name = "";
            public string FolderName = "";
            public List<Sheet> Sheets = new List<Sheet>();            
        }

        public class Sheet
        {
            public Sheet(Context c) 
            {
                Context = c;
            }

            public Component Component;
            Context Context;
            public string Number="";
            public string Description="";
            public string PrintOrder="";

            public string NumPrefix()
            {
                string prefix;
                int suffix;
                string suffix2;
                NumSuffixPrefix(out prefix, out suffix, out suffix2);
                return prefix;
            }

            public int Num()
            {
                string prefix;
                int suffix;
                string suffix2;
                NumSuffixPrefix(out prefix, out suffix, out suffix2);
                return suffix;
            }

            public string NumSuffix()
            {
                string prefix;
                int suffix;
                string suffix2;
                NumSuffixPrefix(out prefix, out suffix, out suffix2);
                return suffix2;
            }

            /// <summary>
            /// Only the first run of digits counts: the text before it is the prefix, its value the
            /// suffix, and the rest suffix2. Example: "C-12A" gives "C-", 12, "A", while "ABC"
            /// leaves "", -1, "". A digit run too large for int makes TryParse set suffix to 0.
            /// </summary>
            private void NumSuffixPrefix(out string prefix, out int suffix, out string suffix2)
            {
                prefix = "";
                suffix = -1;
                suffix2 = "";
                MatchCollection mm = Regex.Matches(Number, "[0-9]+");
                foreach (Match m in mm)
                {
                    if (m.Index > 0)
                    {
                        prefix = Number.Substring(0, m.Index);
                    }
                    int.TryParse(m.Value, out suffix);
                    if (m.Index + m.Length < Number.Length)
                    {
                        suffix2 = Number.Substring(m.Index + m.Length);
                    }
                    return;
                }
            }
        }
    }
}
