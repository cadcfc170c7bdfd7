// Stand-in for SocialExplorer.IO.FastDBF.DbfFile: a dBase III file written record by record; the header is written
// before the first record and again, with the final record count, by WriteHeader.
using System.IO;
using System.Text;

namespace SocialExplorer.IO.FastDBF
{
    public class DbfFile
    {
        private readonly Encoding m_encoding;
        private FileStream m_stream;
        private BinaryWriter m_writer;
        private bool m_headerWritten;

        public DbfFile(Encoding encoding)
        {
            m_encoding = encoding;
            Header = new DbfHeader();
        }

        public DbfHeader Header { get; }

        public void Open(string path, FileMode mode)
        {
            m_stream = new FileStream(path, mode, FileAccess.ReadWrite);
            m_writer = new BinaryWriter(m_stream);
        }

        /// <summary>Appends the record (and, with clearAfterWrite, empties it for the next one).</summary>
        public void Write(DbfRecord record, bool clearAfterWrite)
        {
            if (!m_headerWritten)
                WriteHeader();
            m_stream.Seek(Header.HeaderLength + (long)Header.RecordCount * Header.RecordLength, SeekOrigin.Begin);
            m_writer.Write(record.ToBytes(m_encoding));
            Header.RecordCount++;
            if (clearAfterWrite)
                record.Clear();
        }

        public void WriteHeader()
        {
            m_stream.Seek(0, SeekOrigin.Begin);
            Header.Write(m_writer, m_encoding);
            m_headerWritten = true;
        }

        /// <summary>Writes the end-of-file mark after the records and closes the file.</summary>
        public void Close()
        {
            if (!m_headerWritten)
                WriteHeader();
            m_stream.Seek(Header.HeaderLength + (long)Header.RecordCount * Header.RecordLength, SeekOrigin.Begin);
            m_writer.Write((byte)0x1A);
            m_writer.Flush();
            m_stream.SetLength(m_stream.Position);
            m_writer.Close();
        }
    }
}
