/*
 * Tests saving and reading shapefiles through ShapeFileDataTable. Saving a point table is checked
 * byte by byte across the .shp, .shx and .dbf files it writes: the shapefile headers hold
 * big-endian words read with BigEndian, while the other numbers are read little-endian with
 * BitConverter. Further tests save under a culture with a comma decimal separator and field names
 * that clash when cut short, then check that a failed read leaves .dbf files as they were and that
 * reading requires all three files. Each test gets its own temporary folder.
 */
using System;
using System.Globalization;
using System.IO;
using System.Text;
using System.Threading;
using Bentley.Services.Core.Geometry;
using Bentley.Services.Core.ShapeFile;
using Xunit;

namespace ShapeFile.Tests
{
    public class ShapeFileTests : IDisposable
    {
        private readonly string m_folder = Path.Combine(Path.GetTempPath(), "shp031-" + Guid.NewGuid().ToString("N"));

        public ShapeFileTests()
        {
            Directory.CreateDirectory(m_folder);
        }

        public void Dispose()
        {
            Directory.Delete(m_folder, true);
        }

        private static int BigEndian(byte[] bytes, int at)
        {
            // Joins four bytes with the most significant first, as the shapefile header stores its
            // file code and length.
            return (bytes[at] << 24) | (bytes[at + 1] << 16) | (bytes[at + 2] << 8) | bytes[at + 3];
        }

        [Fact]
        public void SaveWritesGeometryIndexAndAttributes()
        {
            // Point3D tables hold one 3D point per row, set through the row's geometry.
            var table = new ShapeFileDataTable(ShapeFileType.Point3D);
            table.Columns.Add("Name", typeof(string));
            table.Columns.Add("Elevation", typeof(double));
            foreach (var (name, x, y, z) in new[] { ("MH1", 100.0, 200.0, 10.5), ("MH2", 110.0, 190.0, 12.25) })
            {
                var row = (ShapeFileDataRow)table.NewRow();
                row["Name"] = name;
                row["Elevation"] = z;
                row.Geometry.Add(new Point3D(x, y, z));
                table.Rows.Add(row);
            }

            string path = Path.Combine(m_folder, "manholes.shp");
            table.Save(path);

            byte[] shp = File.ReadAllBytes(path);
            Assert.Equal(9994, BigEndian(shp, 0));
            // The header's file length counts 16-bit words, so it is half the byte count.
            Assert.Equal(shp.Length / 2, BigEndian(shp, 24));
            // Shape type 11 is the format's PointZ.
            Assert.Equal(11, BitConverter.ToInt32(shp, 32));
            Assert.Equal(100.0, BitConverter.ToDouble(shp, 36));
            Assert.Equal(190.0, BitConverter.ToDouble(shp, 44));
            Assert.Equal(110.0, BitConverter.ToDouble(shp, 52));
            // The bounding box is Xmin 100, Ymin 190, Xmax 110, Ymax 200, taken across (100, 200)
            // and (110, 190).
            Assert.Equal(200.0, BitConverter.ToDouble(shp, 60));

            byte[] shx = File.ReadAllBytes(Path.ChangeExtension(path, "shx"));
            // The index is a 100-byte header plus 8 bytes for each of the two records.
            Assert.Equal(100 + 2 * 8, shx.Length);
            // The first record's offset is 50 words, byte 100, just after the .shp header.
            Assert.Equal(50, BigEndian(shx, 100));

            byte[] dbf = File.ReadAllBytes(Path.ChangeExtension(path, "dbf"));
            Assert.Equal(2, BitConverter.ToInt32(dbf, 4));
            int headerLength = BitConverter.ToInt16(dbf, 8), recordLength = BitConverter.ToInt16(dbf, 10);
            // The .dbf header is 32 bytes, plus 32 per field descriptor, plus a 1-byte terminator:
            // 97.
            Assert.Equal(32 + 2 * 32 + 1, headerLength);
            // Each record is a 1-byte deletion flag, then the 64-wide text field, then the 15-wide
            // number.
            Assert.Equal(1 + 64 + 15, recordLength);
            Assert.Equal("Name", Encoding.ASCII.GetString(dbf, 32, 4));
            Assert.Equal((byte)'C', dbf[32 + 11]);
            Assert.Equal((byte)'N', dbf[64 + 11]);
            string second = Encoding.ASCII.GetString(dbf, headerLength + recordLength, recordLength);
            // Record two: a blank flag, the text left-aligned, the number right-aligned with seven
            // decimals.
            Assert.Equal(" " + "MH2".PadRight(64) + "12.2500000".PadLeft(15), second);
            // The .dbf ends with the format's 0x1A end-of-file byte.
            Assert.Equal(0x1A, dbf[dbf.Length - 1]);
        }

        [Fact]
        public void SaveUnderACommaCultureWithAClashingShortName_WritesPointNumbersAndUniqueFields()
        {
            var table = new ShapeFileDataTable(ShapeFileType.Point3D);
            table.Columns.Add("DepthBelowGround", typeof(double));
            table.Columns.Add("DepthBelow", typeof(string));
            var row = (ShapeFileDataRow)table.NewRow();
            row["DepthBelowGround"] = 1.5;
            row["DepthBelow"] = "x";
            row.Geometry.Add(new Point3D(1, 2, 3));
            table.Rows.Add(row);

            string path = Path.Combine(m_folder, "pipes.shp");
            var culture = Thread.CurrentThread.CurrentCulture;
            // de-DE uses a comma as its decimal separator.
            Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE");
            try
            {
                table.Save(path);
            }
            finally
            {
                // Restored in finally so other tests keep the thread's culture even if saving
                // fails.
                Thread.CurrentThread.CurrentCulture = culture;
            }

            byte[] dbf = File.ReadAllBytes(Path.ChangeExtension(path, "dbf"));
            // Field names hold at most 10 characters; "DepthBelowGround" would shrink to the other
            // column's name, so it becomes "DepthBelo2".
            Assert.Equal("DepthBelo2", Encoding.ASCII.GetString(dbf, 32, 10));
            Assert.Equal("DepthBelow", Encoding.ASCII.GetString(dbf, 64, 10));
            // The number is written with a point despite the culture, and the fields follow the
            // columns' order.
            Assert.Equal(" " + "1.5000000".PadLeft(15) + "x".PadRight(64), Encoding.ASCII.GetString(dbf, 32 + 2 * 32 + 1, 1 + 15 + 64));
        }

        [Fact]
        public void ReadingThatFails_LeavesTheDbfFilesAsTheyWere()
        {
            string path = Path.Combine(m_folder, "roads.shp");
            // Files that are not a valid shapefile, so reading throws.
            File.WriteAllBytes(path, new byte[100]);
            File.WriteAllBytes(Path.ChangeExtension(path, "shx"), new byte[100]);
            File.WriteAllText(Path.ChangeExtension(path, "dbf"), "roads");
            File.WriteAllText(Path.Combine(m_folder, "tabname.dbf"), "other");

            Assert.ThrowsAny<Exception>(() => new ShapeFileDataTable(path));
            Assert.Equal("roads", File.ReadAllText(Path.ChangeExtension(path, "dbf")));
            // A failed read must not change the shapefile's own .dbf or any other .dbf in the
            // folder.
            Assert.Equal("other", File.ReadAllText(Path.Combine(m_folder, "tabname.dbf")));
        }

        [Fact]
        public void ReadingNeedsAllThreeFiles()
        {
            string path = Path.Combine(m_folder, "missing.shp");
            File.WriteAllBytes(path, new byte[100]);
            var error = Assert.Throws<FileNotFoundException>(() => new ShapeFileDataTable(path));
            // With only the .shp present, the missing file reported is the .shx.
            Assert.Equal(Path.ChangeExtension(path, "shx"), error.FileName);
        }
    }
}
