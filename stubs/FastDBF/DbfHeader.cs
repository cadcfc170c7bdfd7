// Stand-in for SocialExplorer.IO.FastDBF.DbfHeader: a dBase III header (fields, record count) and its bytes.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace SocialExplorer.IO.FastDBF
{
    public class DbfHeader
    {
        private readonly List<DbfColumn> m_columns = new List<DbfColumn>();

        /// <summary>
        /// A column can be added here at any time, even after records are written; FastDBF locks
        /// its header once it is written and refuses that.
        /// </summary>
        public void AddColumn(DbfColumn column)
        {
            m_columns.Add(column);
        }

        public IList<DbfColumn> Columns
        {
            get { return m_columns.AsReadOnly(); }
        }

        public int RecordCount { get; internal set; }

        /// <summary>Header bytes: 32, then 32 a field, then the terminator.</summary>
        public int HeaderLength
        {
            get { return 32 + 32 * m_columns.Count + 1; }
        }

        /// <summary>Record bytes: the deletion flag, then every field's width.</summary>
        public int RecordLength
        {
            get
            {
                int length = 1;
                foreach (var column in m_columns)
                    length += column.Length;
                return length;
            }
        }

        internal void Write(BinaryWriter writer, Encoding encoding)
        {
            DateTime today = DateTime.Today;
            writer.Write((byte)0x03);
            writer.Write((byte)(today.Year - 1900));
            writer.Write((byte)today.Month);
            writer.Write((byte)today.Day);
            writer.Write(RecordCount);
            writer.Write((short)HeaderLength);
            writer.Write((short)RecordLength);
            writer.Write(new byte[20]);
            foreach (var column in m_columns)
            {
                var name = new byte[11];
                encoding.GetBytes(column.Name, 0, column.Name.Length, name, 0);
                writer.Write(name);
                writer.Write((byte)column.TypeCode);
                writer.Write(new byte[4]);
                writer.Write((byte)column.Length);
                writer.Write((byte)column.DecimalCount);
                writer.Write(new byte[14]);
            }
            writer.Write((byte)0x0D);
        }
    }
}
