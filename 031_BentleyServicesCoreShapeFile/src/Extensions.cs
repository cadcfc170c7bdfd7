/*
 * Converts ints and doubles to and from bytes in a chosen byte order, and wraps those conversions
 * as BinaryReader and BinaryWriter extensions used by the shape file header code. It also provides
 * helpers that skip or emit runs of padding bytes.
 */
using System;
using System.IO;
using System.Linq;
using System.Text;

namespace Bentley.Services.Core.ShapeFile
{
    internal static class Extensions
    {
        public static byte[] ToBytes(this int i, BitOrder bitOrder)
        {
            // isBigEndian is true when bitOrder is LittleEndian, so the comparison reverses the
            // BitConverter bytes only when the machine's order differs from bitOrder; e.g. 1 with
            // BigEndian on a little-endian machine gives 01 00 00 00, reversed to 00 00 00 01.
            bool isBigEndian = bitOrder == BitOrder.LittleEndian;
            byte[] data = BitConverter.GetBytes(i);
            if (BitConverter.IsLittleEndian != isBigEndian)
            {
                data = data.Reverse().ToArray();
            }
            return data;
        }

        public static byte[] ToBytes(this double d, BitOrder bitOrder)
        {
            bool isBigEndian = bitOrder == BitOrder.LittleEndian;
            byte[] data = BitConverter.GetBytes(d);
            if (BitConverter.IsLittleEndian != isBigEndian)
            {
                data = data.Reverse().ToArray();
            }
            return data;
        }

        /// <summary>
        /// Copies exactly 4 bytes from startIndex into a new array before any reversal, so the
        /// caller's array is left untouched; Array.Copy throws if fewer than 4 bytes remain after
        /// startIndex.
        /// </summary>
        public static int ToInt32(this byte[] bytes, BitOrder bitOrder, int startIndex)
        {
            bool isBigEndian = bitOrder == BitOrder.LittleEndian;
            var data = new byte[4];
            Array.Copy(bytes, startIndex, data, 0, 4);
            if (BitConverter.IsLittleEndian != isBigEndian)
            {
                data = data.Reverse().ToArray();
            }
            return BitConverter.ToInt32(data, 0);
        }

        public static double ToDouble(this byte[] bytes, BitOrder bitOrder, int startIndex)
        {
            bool isBigEndian = bitOrder == BitOrder.LittleEndian;
            var data = new byte[8];
            Array.Copy(bytes, startIndex, data, 0, 8);
            if (BitConverter.IsLittleEndian != isBigEndian)
            {
                data = data.Reverse().ToArray();
            }
            return BitConverter.ToDouble(data, 0);
        }

        /// <summary>
        /// BinaryReader.ReadBytes returns a shorter array at end of stream, in which case the copy
        /// in ToInt32 throws rather than returning a partial value.
        /// </summary>
        public static int ReadInt32(this BinaryReader reader, BitOrder bitOrder)
        {
            var bytes = reader.ReadBytes(4);
            return bytes.ToInt32(bitOrder, 0);
        }

        public static double ReadDouble(this BinaryReader reader, BitOrder bitOrder)
        {
            var bytes = reader.ReadBytes(8);
            return bytes.ToDouble(bitOrder, 0);
        }

        public static void ReadPaddingBytes(this BinaryReader reader, int count)
        {
            reader.ReadBytes(count);
        }

        public static void WriteInt32(this BinaryWriter writer, int i, BitOrder bitOrder)
        {
            byte[] bytes = i.ToBytes(bitOrder);
            writer.Write(bytes);
        }

        public static void WriteDouble(this BinaryWriter writer, double d, BitOrder bitOrder)
        {
            byte[] bytes = d.ToBytes(bitOrder);
            writer.Write(bytes);
        }

        /// <summary>
        /// A new byte array is zero-filled, so count zero bytes are written; ReadPaddingBytes
        /// discards the same count on reading.
        /// </summary>
        public static void WritePaddingBytes(this BinaryWriter writer, int count)
        {
            var bytes = new byte[count];
            writer.Write(bytes);
        }
    }
}
