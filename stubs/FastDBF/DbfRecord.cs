// Stand-in for SocialExplorer.IO.FastDBF.DbfRecord: one record's field values, formatted to the fields' widths. Numbers
// are dBase text, whatever the culture: digits with a point before the decimals.
using System;
using System.Globalization;
using System.Text;

namespace SocialExplorer.IO.FastDBF
{
    public class DbfRecord
    {
        private readonly DbfHeader m_header;
        private readonly string[] m_values;

        public DbfRecord(DbfHeader header)
        {
            m_header = header;
            m_values = new string[header.Columns.Count];
        }

        /// <summary>When set, a number with more decimals than its field holds is rounded to fit instead of refused.</summary>
        public bool AllowDecimalTruncate { get; set; }

        public string this[int index]
        {
            get { return m_values[index]; }
            // The value is stored as given and only checked and formatted when the record is
            // written, so a bad value fails in DbfFile.Write; FastDBF formats it as it is set.
            set { m_values[index] = value; }
        }

        internal void Clear()
        {
            Array.Clear(m_values, 0, m_values.Length);
        }

        internal byte[] ToBytes(Encoding encoding)
        {
            var text = new StringBuilder(" ");
            for (int i = 0; i < m_values.Length; i++)
                text.Append(Format(m_header.Columns[i], m_values[i] ?? string.Empty));
            return encoding.GetBytes(text.ToString());
        }

        private string Format(DbfColumn column, string value)
        {
            if (column.ColumnType == DbfColumn.DbfColumnType.Character)
                return value.Length > column.Length ? value.Substring(0, column.Length) : value.PadRight(column.Length);
            if (value.Trim().Length == 0)
                return new string(' ', column.Length);
            double number = double.Parse(value, NumberStyles.Float, CultureInfo.InvariantCulture);
            int decimals = DecimalsOf(value.Trim());
            if (decimals > column.DecimalCount && !AllowDecimalTruncate)
                throw new ArgumentException("The value " + value + " has more decimals than its field holds.");
            string formatted = number.ToString("F" + column.DecimalCount, CultureInfo.InvariantCulture);
            if (formatted.Length > column.Length)
                throw new ArgumentException("The value " + value + " does not fit its field of " + column.Length + " characters.");
            return formatted.PadLeft(column.Length);
        }

        private static int DecimalsOf(string value)
        {
            string separator = CultureInfo.InvariantCulture.NumberFormat.NumberDecimalSeparator;
            int at = value.IndexOf(separator, StringComparison.Ordinal);
            if (at < 0)
                return 0;
            int end = value.IndexOfAny(new[] { 'e', 'E' }, at);
            return (end < 0 ? value.Length : end) - at - separator.Length;
        }
    }
}
