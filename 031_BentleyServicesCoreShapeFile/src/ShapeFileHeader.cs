/*
 * Models the fixed 100-byte header at the start of .shp and .shx files: one constructor builds
 * write defaults from a ShapeFileType, the other reads the fields from a stream, and Write emits
 * them in the same order. The file code and file length are big-endian, every other field
 * little-endian, and 20 zero bytes follow the file code. The ShapeFileType getter maps the numeric
 * code back to the enum.
 */
using System;
using System.IO;

namespace Bentley.Services.Core.ShapeFile
{
    internal class ShapeFileHeader
    {
        /// <summary>
        /// LengthInWords 50 is the header alone, 100 bytes in 16-bit words. Unsupported throws, and
        /// an enum value no case names leaves ShapeTypeCode at 0.
        /// </summary>
        public ShapeFileHeader(ShapeFileType shapeFileType)
        {
            FileCode = 9994;
            LengthInWords = 50;
            Version = 1000;
            switch (shapeFileType)
            {
                case ShapeFileType.Null:
                    ShapeTypeCode = 0;
                    break;
                case ShapeFileType.Point2D:
                    ShapeTypeCode = 1;
                    break;
                case ShapeFileType.PolyLine2D:
                    ShapeTypeCode = 3;
                    break;
                case ShapeFileType.Polygon2D:
                    ShapeTypeCode = 5;
                    break;
                case ShapeFileType.Point3D:
                    ShapeTypeCode = 11;
                    break;
                case ShapeFileType.PolyLine3D:
                    ShapeTypeCode = 13;
                    break;
                case ShapeFileType.Polygon3D:
                    ShapeTypeCode = 15;
                    break;
                case ShapeFileType.Unsupported:
                    throw new NotImplementedException("Unsupported Shape File Type");
            }
            // Defaults kept when nothing replaces them: X and Y 0, Z min and max both
            // Double.MinValue, M from Double.MinValue to Double.MaxValue; Save overwrites the M
            // range and, when rows exist, the box.
            MinX = 0;
            MinY = 0;
            MaxX = 0;
            MaxY = 0;
            MinZ = Double.MinValue;
            MaxZ = Double.MinValue;
            MinM = Double.MinValue;
            MaxM = Double.MaxValue;
        }

        /// <summary>
        /// Consumes exactly 100 bytes, leaving the reader at the first record; the file code,
        /// version and length are taken as read, with no check.
        /// </summary>
        public ShapeFileHeader(BinaryReader shpReader)
        {
            FileCode = shpReader.ReadInt32(BitOrder.BigEndian);
            shpReader.ReadPaddingBytes(20);
            LengthInWords = shpReader.ReadInt32(BitOrder.BigEndian);
            Version = shpReader.ReadInt32(BitOrder.LittleEndian);
            ShapeTypeCode = shpReader.ReadInt32(BitOrder.LittleEndian);
            MinX = shpReader.ReadDouble(BitOrder.LittleEndian);
            MinY = shpReader.ReadDouble(BitOrder.LittleEndian);
            MaxX = shpReader.ReadDouble(BitOrder.LittleEndian);
            MaxY = shpReader.ReadDouble(BitOrder.LittleEndian);
            MinZ = shpReader.ReadDouble(BitOrder.LittleEndian);
            MaxZ = shpReader.ReadDouble(BitOrder.LittleEndian);
            MinM = shpReader.ReadDouble(BitOrder.LittleEndian);
            MaxM = shpReader.ReadDouble(BitOrder.LittleEndian);
        }

        public double MaxM { get; set; }

        public double MinM { get; set; }

        public double MaxZ { get; set; }

        public double MinZ { get; set; }

        public double MaxY { get; set; }

        public double MaxX { get; set; }

        public double MinY { get; set; }

        public double MinX { get; set; }

        public int ShapeTypeCode { get; set; }

        public int Version { get; set; }

        public int LengthInWords { get; set; }

        public int FileCode { get; set; }

        /// <summary>
        /// Inverse of the constructor's mapping; any code outside 0, 1, 3, 5, 11, 13 and 15 gives
        /// Unsupported.
        /// </summary>
        public ShapeFileType ShapeFileType
        {
            get
            {
                switch (ShapeTypeCode)
                {
                    case 0: return ShapeFileType.Null;
                    case 1: return ShapeFileType.Point2D;
                    case 3: return ShapeFileType.PolyLine2D;
                    case 5: return ShapeFileType.Polygon2D;
                    case 11: return ShapeFileType.Point3D;
                    case 13: return ShapeFileType.PolyLine3D;
                    case 15: return ShapeFileType.Polygon3D;
                    default: return ShapeFileType.Unsupported;
                }
            }
        }


        /// <summary>
        /// Writes at the writer's current position; Save calls it once at the start and again after
        /// seeking back to offset 0.
        /// </summary>
        public void Write(BinaryWriter shpWriter)
        {
            shpWriter.WriteInt32(FileCode, BitOrder.BigEndian);
            shpWriter.WritePaddingBytes(20);
            shpWriter.WriteInt32(LengthInWords, BitOrder.BigEndian);
            shpWriter.WriteInt32(Version, BitOrder.LittleEndian);
            shpWriter.WriteInt32(ShapeTypeCode, BitOrder.LittleEndian);
            shpWriter.WriteDouble(MinX, BitOrder.LittleEndian);
            shpWriter.WriteDouble(MinY, BitOrder.LittleEndian);
            shpWriter.WriteDouble(MaxX, BitOrder.LittleEndian);
            shpWriter.WriteDouble(MaxY, BitOrder.LittleEndian);
            shpWriter.WriteDouble(MinZ, BitOrder.LittleEndian);
            shpWriter.WriteDouble(MaxZ, BitOrder.LittleEndian);
            shpWriter.WriteDouble(MinM, BitOrder.LittleEndian);
            shpWriter.WriteDouble(MaxM, BitOrder.LittleEndian);
        }
    }
}
