/*
 * Holds a shared, indented tree logger and the cell and row model for tables. Logging keeps one
 * static writer and an indent depth. CreateDocument must run first; each NewMethod then opens a
 * nested level that a matching Finished closes, and Entry writes lines at the current depth. These
 * three calls do nothing while no writer is open. Cell carries size, upper-cased text, border
 * flags and alignment, and Row keeps an ordered list of named cells whose height it can set all at
 * once.
 */
using System.Collections.Generic;

namespace TRNSport
{
    class Logging
    {
        /// <summary>
        /// Null until CreateDocument succeeds and again after CloseDocument; NewMethod, Entry and
        /// Finished check it before doing anything.
        /// </summary>
        static internal System.IO.StreamWriter LogFileWriter = null;
        static internal string LogFilePath = "";
        /// <summary>
        /// Nesting depth. Each level adds one "|  " to the front of every written line, and a
        /// negative depth gives no prefix.
        /// </summary>
        static internal int Indents = 0;

        /// <summary>
        /// Flushes before closing so buffered lines reach the file, then clears the writer so later
        /// log calls become no-ops.
        /// </summary>
        internal static void CloseDocument()
        {
            if (LogFileWriter != null)
            {
                LogFileWriter.Flush();
                LogFileWriter.Close();
                LogFileWriter = null;
            }
        }

        /// <summary>
        /// Starts a fresh log: any old file is deleted, a header line is saved, and the file is
        /// reopened for appending so later writes follow the header.
        /// </summary>
        internal static void CreateDocument(string logFilePath)
        {
            try
            {
                LogFilePath = logFilePath;
                Indents = 0;
                if (System.IO.File.Exists(LogFilePath))
                {
                    System.IO.File.Delete(LogFilePath);
                }

                string xml_text = "ApplicationLogging";
                xml_text += " date=\"" + System.DateTime.Now.ToLongDateString() + "\"";
                xml_text += " time=\"" + System.DateTime.Now.ToLongTimeString() + "\"";
                xml_text += "\r\n";

                BRIVABEX.Helpers.StringHelper.SaveToFile(xml_text, LogFilePath );

                System.IO.FileInfo LogFileInfo = new System.IO.FileInfo(LogFilePath);
                LogFileWriter = LogFileInfo.AppendText();
            }
            catch (System.Exception e )
            {
                System.Windows.Forms.MessageBox.Show(e.Message);
                LogFilePath = "";
            }
        }

        /// <summary>
        /// Writes the method as a branch at the current depth, then deepens the indent, so a
        /// Finished call must follow. For example, with Indents 2, ("a.cs", "Run") writes "|  |  |-
        /// Run [a.cs]" and leaves Indents at 3.
        /// </summary>
        internal static void NewMethod(string fileName, string methodName)
        {
            try
            {
                if (LogFileWriter == null)
                {
                    return;
                }

                string indents = "";
                for (int i = 0; i < Indents; i++)
                    indents += "|  ";
                System.Text.StringBuilder builder = new System.Text.StringBuilder();
                builder.Append(indents + "|- " + methodName + " [" + fileName + "]\r\n");
                LogFileWriter.Write(builder.ToString());

                Indents++;
            }
            catch 
            {

            }
        }

        /// <summary>
        /// Writes one line prefixed by the current indent, ending in CRLF; write errors are
        /// swallowed.
        /// </summary>
        internal static void Entry(string logEntry)
        {
            try
            {
                if (LogFileWriter == null)
                {
                    return;
                }

                string indents = "";
                for (int i = 0; i < Indents; i++)
                    indents += "|  ";

                logEntry = logEntry += "\r\n";

                System.Text.StringBuilder builder = new System.Text.StringBuilder();
                builder.Append(indents + logEntry);
                LogFileWriter.Write(builder.ToString());
            }
            catch
            {
            }
        }

        /// <summary>
        /// Undoes one NewMethod level. It is skipped when no writer is open, so the depth is
        /// unchanged then.
        /// </summary>
        internal static void Finished()
        {
            try
            {
                if (LogFileWriter == null)
                {
                    return;
                }
                Indents--;
            }
            catch
            {
            
            }
        }
    }

    class Lines
    {
        /// <summary>
        /// Border flags, all on by default.
        /// </summary>
        public bool Top = true;
        public bool Bottom = true;
        public bool Left = true;
        public bool Right = true;
    }

    class Cell
    {
        public double Width;
        public double Height;
        public bool fixed_cell;
        string value_private;
        /// <summary>
        /// Stored upper-cased, so a null value fails in ToUpper.
        /// </summary>
        public string value
        {
            get { return value_private; }
            set { value_private = value.ToUpper(); }
        }

        public Lines DrawLines = null;

        public double Buffer_factor_horiz = 1;
        public double Buffer_factor_vert = 1;
        public double Vertical_Buffer = 0;
        public double Horizontal_Buffer = 0;

        public TextAlignment align = TextAlignment.Middle;
        public TextAlignment text_align = TextAlignment.Left;

        public bool header_cell = false;

        public Cell( string Value, bool Fixed_Cell, double width, double height ) 
        {
            value = Value;
            fixed_cell = Fixed_Cell;
            Width = width;
            Height = height;
            // Every new cell starts with all four borders on.
            DrawLines = new Lines();
        }
    }

    class Row
    {
        public int row;
        double height;
        /// <summary>
        /// Setting the height also copies it to every cell already in the list. Cells added later
        /// keep their own Height.
        /// </summary>
        public double Height 
        {
            get { return height; }
            set 
            {
                foreach (KeyValuePair<string, Cell> kvp in cells)
                {
                    kvp.Value.Height = value;
                }
                height = value;
            }
        }
        public bool No_Columns = false;

        /// <summary>
        /// A list of pairs rather than a dictionary, so insertion order is kept.
        /// </summary>
        public List<KeyValuePair< string, Cell> > cells;

        public Row(int Row)
        {
            row = Row;
            cells = new List<KeyValuePair<string, Cell>>();
        }

        /// <summary>
        /// Linear scan that returns the first cell with the name, or null when none matches.
        /// </summary>
        public Cell GetCell( string column_name )
        {
            foreach (KeyValuePair<string, Cell> kvp in cells)
            {
                if (kvp.Key == column_name)
                    return kvp.Value;
            }

            return null;
        }

        /// <summary>
        /// Replaces the cell for a non-empty name, so names stay unique when cells are added only
        /// here. The replaced cell moves to the end of the list. An empty name removes nothing, so
        /// empty-named cells accumulate.
        /// </summary>
        public void SetCell(string column_name, Cell cell)
        {
            if (column_name != "")
            {
                for (int i = 0; i < cells.Count; i++)
                {
                    KeyValuePair<string, Cell> kvp = cells[i];
                    if (kvp.Key == column_name)
                        cells.Remove(kvp);
                }
            }

            KeyValuePair<string, Cell> new_kvp = new KeyValuePair<string, Cell>(column_name, cell);

            cells.Add(new_kvp);
        }
    }


}
