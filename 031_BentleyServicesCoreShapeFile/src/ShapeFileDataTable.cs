/*
 * Loads and saves a shapefile set (.shp, .shx, .dbf) as a DataTable whose rows carry both
 * attribute values and point geometry. Loading fills columns and rows from the .dbf through an OLE
 * DB ACE provider, then reads the .shp header and one shape record per row, in row order, into
 * each row's Geometry. Saving shortens column names, writes the .dbf through FastDBF into a temp
 * file, then writes .shp and .shx together, each header first as a placeholder and again once
 * lengths and bounding box are known. The row-type overrides make every row a ShapeFileDataRow,
 * which both paths cast to.
 */
using System;
using System.Data;
using System.Data.OleDb;
using System.Globalization;
using System.IO;
using System.Linq;
using Bentley.Services.Core.Geometry;
using SocialExplorer.IO.FastDBF;

namespace Bentley.Services.Core.ShapeFile
{
    public class ShapeFileDataTable : DataTable
    {
        /// <summary>
        /// Holds the provider found during loading; stays empty for tables built from a
        /// ShapeFileType.
        /// </summary>
        private string _providerName = "";
        /// <summary>
        /// Starts an empty table of the given type for callers to add columns, rows and geometry to
        /// before Save.
        /// </summary>
        public ShapeFileDataTable(ShapeFileType shapeFileType)
        {
            ShapeFileType = shapeFileType;
        }

        /// <summary>
        /// The extension of fileName is replaced, so a name with any of the three extensions, or
        /// with none, loads the same set; all three must exist, though this constructor opens only
        /// the .shp and the .dbf.
        /// </summary>
        public ShapeFileDataTable(string fileName)
        {
            var shpInputFileName = Path.ChangeExtension(fileName, "shp");
            var shxInputFileName = Path.ChangeExtension(fileName, "shx");
            var dbfInputFileName = Path.ChangeExtension(fileName, "dbf");
            if (!File.Exists(shpInputFileName))
            {
                throw new FileNotFoundException("SHP file not found", shpInputFileName);
            }
            if (!File.Exists(shxInputFileName))
            {
                throw new FileNotFoundException("SHX file not found", shxInputFileName);
            }
            if (!File.Exists(dbfInputFileName))
            {
                throw new FileNotFoundException("DBF file not found", dbfInputFileName);
            }

            // The OLE DB dBase provider addresses a table by file name inside a directory. The dbf
            // is briefly renamed to a short name not already in use, so the query text does not
            // depend on the file's own name, and is moved back after the fill.
            var dbfPath = Path.GetDirectoryName(fileName);
            var thisFileName = Path.GetFileNameWithoutExtension(fileName);
            // When Path.GetDirectoryName gives null, no attributes are loaded, Rows stays empty,
            // and the loop below reads only the .shp header.
            if (dbfPath != null)
            {
                // "tabname" is tried first; while a .dbf of that name exists in the directory, a
                // name of "t" plus seven random hex digits is tried instead.
                var tableName = "tabname";
                var newTablenameDbf = Path.Combine(dbfPath, tableName + ".dbf");
                while (File.Exists(newTablenameDbf))
                {
                    tableName = "t" + Guid.NewGuid().ToString("N").Substring(0, 7);
                    newTablenameDbf = Path.Combine(dbfPath, tableName + ".dbf");
                }

                // Only the ACE OLE DB provider is looked for. Without it, the load fails before the
                // dbf is renamed.
                _providerName = GetProviderName();
                if (_providerName == "")
                {
                    throw new Exception("Provider not found");
                }
                File.Move(dbfInputFileName, newTablenameDbf);

                var connectionString = $"Provider={_providerName};Data Source={dbfPath};Extended Properties=dBase IV";
                // The finally block moves the .dbf back to its own name even when opening or
                // filling fails.
                try
                {
                    using (var cn = new OleDbConnection(connectionString))
                    {
                        cn.Open();
                        OleDbCommand cmd = new OleDbCommand($"select * from {tableName}", cn);
                        OleDbDataAdapter da = new OleDbDataAdapter(cmd);
                        // Fill adds the dbf fields as columns and creates the rows through
                        // NewRowFromBuilder, so each row is a ShapeFileDataRow with an empty
                        // Geometry.
                        da.Fill(this);
                        cn.Close();
                    }
                }
                finally
                {
                    File.Move(newTablenameDbf, dbfInputFileName);
                }
            }

            using (FileStream shpInputFileStream = File.Open(shpInputFileName, FileMode.Open, FileAccess.Read, FileShare.Read))
            {
                using (var shpReader = new BinaryReader(shpInputFileStream))
                {
                    // Reading the header leaves the reader at the first record and sets the
                    // table's type from the file.
                    var header = new ShapeFileHeader(shpReader);
                    ShapeFileType = header.ShapeFileType;
                    // Records are paired with rows purely by position: the n-th record goes to the
                    // n-th dbf row, and any records after the last row are not read.
                    foreach (ShapeFileDataRow row in Rows)
                    {
                        var shp = new ShapeFileShapeRecord(shpReader);
                        shp.SetRowGeometry(row);
                    }
                    shpReader.Close();
                }
                shpInputFileStream.Close();
            }
        }

        /// <summary>
        /// Walks every row the root OLE DB enumerator returns and keeps a SOURCES_NAME value that
        /// starts, ignoring case, with MICROSOFT.ACE.OLEDB.; when several match, the last one
        /// listed wins, and an empty string means none was found.
        /// </summary>
        private string GetProviderName()
        {
            var providerName = "";
            using (OleDbDataReader dr = OleDbEnumerator.GetRootEnumerator())
            {
                while (dr.Read())
                {
                    for (int i = 0; i < dr.FieldCount; i++)
                    {
                        if (dr.GetName(i) == "SOURCES_NAME")
                        {
                            var providerName2 = dr.GetValue(i).ToString();
                            if (providerName2.ToUpper().StartsWith("MICROSOFT.ACE.OLEDB."))
                            {
                                providerName = providerName2;
                            }
                        }
                    }
                }
            }
            return providerName;
        }

        public ShapeFileType ShapeFileType { get; private set; }

        /// <summary>
        /// Only Double and Int32 columns count as numeric; every other type, including other
        /// integer widths, decimal, DateTime and bool, is stored as 64 characters of text.
        /// </summary>
        private static string MapColumnType(DataColumn col)
        {
            if (col.DataType == typeof(Double))
            {
                return "number";
            }
            if (col.DataType == typeof(Int32))
            {
                return "number";
            }
            return "char(64)";
        }
        /// <summary>
        /// Writes the attribute file first and then both geometry files; the renaming done by
        /// CondenseColumnNames changes this table's own column names and lasts after Save returns.
        /// </summary>
        public void Save(string fileName)
        {
            var shpOutputFileName = Path.ChangeExtension(fileName, "shp");
            var shxOutputFileName = Path.ChangeExtension(fileName, "shx");
            var dbfOutputFileName = Path.ChangeExtension(fileName, "dbf");
            // Deleting existing outputs first also lets the later File.Move of the temp .dbf
            // succeed, since File.Move does not overwrite.
            if (File.Exists(shpOutputFileName))
            {
                File.Delete(shpOutputFileName);
            }
            if (File.Exists(shxOutputFileName))
            {
                File.Delete(shxOutputFileName);
            }
            if (File.Exists(dbfOutputFileName))
            {
                File.Delete(dbfOutputFileName);
            }

            //write dbf file
            var tempFileName = Path.GetTempFileName();

            // Trim column names to 10 characters, while preserving uniqueness.
            CondenseColumnNames();
            // Code page 1252 encodes the text written to the .dbf; the file is built under a temp
            // name and moved into place only after it is closed.
            DbfFile file1 = new DbfFile(System.Text.Encoding.GetEncoding(1252));
            file1.Open(tempFileName, FileMode.Create);

            foreach (DataColumn col in this.Columns)
            {
                var colType = DbfColumn.DbfColumnType.Character;
                int colLength = 0;
                int colDecimalCount = 0;
                var colMapped = MapColumnType(col);
                // Numeric columns become N fields 15 wide with 7 decimals, text columns C fields
                // 64 wide; header columns are added in the same order as Columns, so index i
                // matches in the record loop.
                switch (colMapped)
                {
                    case "number":
                        {
                            colType = DbfColumn.DbfColumnType.Number;
                            colLength = 15;
                            colDecimalCount = 7;
                            break;
                        }
                    case "char(64)":
                        {
                            colType = DbfColumn.DbfColumnType.Character;
                            colLength = 64;
                            break;
                        }
                }
                file1.Header.AddColumn(new DbfColumn(col.ColumnName, colType, colLength, colDecimalCount));
            }

            DbfRecord record1 = new DbfRecord(file1.Header);
            record1.AllowDecimalTruncate = true;

            foreach(DataRow row in this.Rows)
            {
                // Example: a Double 2.5 in a numeric column is written as "2.5" whatever the
                // current culture, where a comma culture would give "2,5" through plain ToString.
                for (int i = 0; i < row.ItemArray.Length; i++)
                {
                    // Values are written as text through ToString; numeric columns use the
                    // invariant culture. DBNull becomes an empty string.
                    record1[i] = MapColumnType(Columns[i]) == "number" && row.ItemArray[i] is IFormattable f
                        ? f.ToString(null, CultureInfo.InvariantCulture)
                        : row.ItemArray[i].ToString();
                }
                file1.Write(record1, true);
            }

            file1.WriteHeader();
            file1.Close();
            if (!string.IsNullOrEmpty(tempFileName) && File.Exists(tempFileName))
            {
                File.Move(tempFileName, dbfOutputFileName);
            }

            //write shp and shx files
            using (FileStream shpOutputFileStream = File.Open(shpOutputFileName, FileMode.Create, FileAccess.Write, FileShare.Write))
            {
                using (FileStream shxOutputFileStream = File.Open(shxOutputFileName, FileMode.Create, FileAccess.Write, FileShare.Write))
                {
                    using (var shpWriter = new BinaryWriter(shpOutputFileStream))
                    {
                        using (var shxWriter = new BinaryWriter(shxOutputFileStream))
                        {
                            var shpHeader = new ShapeFileHeader(ShapeFileType);
                            var shxHeader = new ShapeFileHeader(ShapeFileType);
                            BoundingBox3D bbox3d = null;
                            shpHeader.Write(shpWriter);
                            shxHeader.Write(shxWriter);
                            int pos = 1;
                            foreach (ShapeFileDataRow row in this.Rows)
                            {
                                // The first row's points create the box and later rows widen it,
                                // so bbox3d stays null only when the table has no rows.
                                if (bbox3d == null)
                                {
                                    bbox3d = new BoundingBox3D(row.Geometry.Cast<IBoundable3D>());
                                }
                                else
                                {
                                    bbox3d.ExpandToInclude(row.Geometry.Cast<IBoundable3D>());
                                }
                                // Each .shx entry is the record's start in the .shp as a count of
                                // 16-bit words, followed by its length, both big-endian; the first
                                // record follows the 100-byte header, so its offset is 50.
                                int offset = (int) (shpOutputFileStream.Position/2);
                                shxWriter.WriteInt32(offset, BitOrder.BigEndian);
                                var shp = new ShapeFileShapeRecord(row.Geometry, pos, shpHeader.ShapeTypeCode);
                                shp.Write(shpWriter);
                                shxWriter.WriteInt32(shp.RecordLength, BitOrder.BigEndian);
                                pos++;
                            }
                            // Both lengths count 16-bit words over the whole file, header
                            // included; with no rows the bounds keep the header defaults, 0 for X
                            // and Y and Double.MinValue for Z.
                            shpHeader.LengthInWords = (int) (shpOutputFileStream.Position/2);
                            if (bbox3d != null)
                            {
                                shpHeader.MinX = bbox3d.MinX;
                                shpHeader.MaxX = bbox3d.MaxX;
                                shpHeader.MinY = bbox3d.MinY;
                                shpHeader.MaxY = bbox3d.MaxY;
                                shpHeader.MinZ = bbox3d.MinZ;
                                shpHeader.MaxZ = bbox3d.MaxZ;
                            }
                            shpHeader.MinM = 0d;
                            shpHeader.MaxM = 0d;
                            // The .shx holds the 100-byte header plus 8 bytes per record, so 3
                            // rows give 50 + 3 × 4 = 62 words.
                            shxHeader.LengthInWords = (int)(shxOutputFileStream.Position / 2);
                            if (bbox3d != null)
                            {
                                shxHeader.MinX = bbox3d.MinX;
                                shxHeader.MaxX = bbox3d.MaxX;
                                shxHeader.MinY = bbox3d.MinY;
                                shxHeader.MaxY = bbox3d.MaxY;
                                shxHeader.MinZ = bbox3d.MinZ;
                                shxHeader.MaxZ = bbox3d.MaxZ;
                            }
                            shxHeader.MinM = 0d;
                            shxHeader.MaxM = 0d;
                            // The headers are rewritten over their placeholders at offset 0; they
                            // are the same size, so the records after them stay in place.
                            shpOutputFileStream.Seek(0, SeekOrigin.Begin);
                            shpHeader.Write(shpWriter);
                            shxOutputFileStream.Seek(0, SeekOrigin.Begin);
                            shxHeader.Write(shxWriter);
                            shxWriter.Close();
                        }
                        shpWriter.Close();
                    }
                    shxOutputFileStream.Close();
                }
                shpOutputFileStream.Close();
            }
        }


        /// <summary>
        /// Rewrites ColumnName in place on this table, so the shortened names remain after Save;
        /// names of 10 characters or fewer are kept as they are.
        /// </summary>
        private void CondenseColumnNames()
        {
            // Trim column names to 10 characters, while preserving uniqueness.
            var usedColumns = new System.Collections.Generic.List<string>();
            foreach (DataColumn col in this.Columns)
            {
                // A shortened name must not land on a name any column holds, including a later
                // short one, because DataTable rejects a column renamed onto a name already in
                // use.
                if (col.ColumnName.Length > 10)
                {
                    //truncate to 10 characters
                    string newName = col.ColumnName.Substring(0, 10);

                    //if there's a conflict, start appending incrementing integers to the end. 
                    int i = 1;
                    // A shortened name is checked against the names seen before it and against
                    // every current column name.
                    while (usedColumns.Contains(newName) || this.Columns.Contains(newName))
                    {
                        // i is raised before its first use, so the first suffix is 2:
                        // "population_total" becomes "population", then "populatio2",
                        // "populatio3", and from 10 on "populati10", keeping 10 characters in all.
                        i++;
                        var suffix = i.ToString();
                        newName = col.ColumnName.Substring(0, 10 - suffix.Length) + suffix;
                    }
                    //update column
                    col.ColumnName = newName;
                    usedColumns.Add(newName);
                }
                else
                {
                    usedColumns.Add(col.ColumnName);
                }
            }
        }
        /// <summary>
        /// Overriding both row hooks makes NewRow and Fill create ShapeFileDataRow instances, which
        /// the constructor and Save rely on when they cast each row.
        /// </summary>
        protected override DataRow NewRowFromBuilder(DataRowBuilder builder)
        {
            return new ShapeFileDataRow(builder);
        }
        protected override Type GetRowType()
        {
            return typeof(ShapeFileDataRow);
        }
    }
}
