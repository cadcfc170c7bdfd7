// Stand-in for SocialExplorer.IO.FastDBF.DbfColumn: a dBase field (name of at most 10 characters, type, width,
// decimals).
using System;

namespace SocialExplorer.IO.FastDBF
{
    public class DbfColumn
    {
        /// <summary>
        /// Only Character and Number exist here; FastDBF also has Date, Boolean and other types.
        /// </summary>
        public enum DbfColumnType
        {
            Character = 0,
            Number = 1,
        }

        public DbfColumn(string name, DbfColumnType type, int length, int decimalCount)
        {
            if (string.IsNullOrEmpty(name) || name.Length > 10)
                throw new ArgumentException("A dBase field name has 1 to 10 characters: " + name, "name");
            Name = name;
            ColumnType = type;
            Length = length;
            DecimalCount = decimalCount;
        }

        public string Name { get; }
        public DbfColumnType ColumnType { get; }
        public int Length { get; }
        public int DecimalCount { get; }

        internal char TypeCode
        {
            get { return ColumnType == DbfColumnType.Number ? 'N' : 'C'; }
        }
    }
}
