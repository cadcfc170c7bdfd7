// Stand-in for the host's COM data block (Bentley.Interop.MicroStationDGN.DataBlock): bytes read at an offset.
namespace Bentley.Interop.MicroStationDGN
{
    public partial class DataBlock
    {
        private readonly byte[] bytes;

        internal DataBlock(byte[] bytes)
        {
            this.bytes = bytes;
        }

        public int Offset { get; set; }

        /// <summary>Reads (CopyToDataBlock false) the double at the offset and moves past it.</summary>
        public void CopyDouble(ref double Value, bool CopyToDataBlock)
        {
            if (CopyToDataBlock)
                System.BitConverter.GetBytes(Value).CopyTo(bytes, Offset);
            else
                Value = System.BitConverter.ToDouble(bytes, Offset);
            Offset += 8;
        }
    }
}
