// Stand-in for the host's COM data block (Bentley.Interop.MicroStationDGN.DataBlock), the members 099_BraviLia's user
// attribute data calls: a 32-bit integer and a string (UTF-16, ended by a zero) read or written at the offset, which
// then moves past them; the bytes written so far (what an element's user attribute data keeps).
namespace Bentley.Interop.MicroStationDGN
{
    public partial class DataBlock
    {
        /// <summary>The size of a block made by CreateObjectInMicroStation (the host bounds user data too).</summary>
        internal const int UserDataCapacity = 1024;

        private int used;

        public void CopyLong(ref int Value, bool CopyToDataBlock)
        {
            if (CopyToDataBlock)
                System.BitConverter.GetBytes(Value).CopyTo(bytes, Offset);
            else
                Value = System.BitConverter.ToInt32(bytes, Offset);
            Offset += 4;
            used = System.Math.Max(used, Offset);
        }

        public void CopyString(ref string Value, bool CopyToDataBlock)
        {
            if (CopyToDataBlock)
            {
                byte[] text = System.Text.Encoding.Unicode.GetBytes((Value ?? string.Empty) + "\0");
                text.CopyTo(bytes, Offset);
                Offset += text.Length;
            }
            else
            {
                int end = Offset;
                while (end + 1 < bytes.Length && (bytes[end] != 0 || bytes[end + 1] != 0))
                    end += 2;
                Value = System.Text.Encoding.Unicode.GetString(bytes, Offset, end - Offset);
                Offset = System.Math.Min(bytes.Length, end + 2);
            }
            used = System.Math.Max(used, Offset);
        }

        /// <summary>The bytes written (or read) so far.</summary>
        internal byte[] Written()
        {
            byte[] result = new byte[System.Math.Max(used, Offset)];
            System.Array.Copy(bytes, result, result.Length);
            return result;
        }
    }
}
