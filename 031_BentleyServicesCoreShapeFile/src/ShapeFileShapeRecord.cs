/*
 * Holds one record of a shapefile's main file as a flat list of points. The record is built either
 * from caller points plus a type code, or by reading a record from a binary stream. Write sends it
 * back out, and SetRowGeometry hands the points on to a data row. RecordLength is counted in
 * 16-bit words. Polygon paths recompute it for the single-part layout the writers emit, while
 * other kinds keep the given or stored value. The header's record number and length use big-endian
 * order, and everything after uses little-endian.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Bentley.Services.Core.Geometry;

namespace Bentley.Services.Core.ShapeFile
{
    class ShapeFileShapeRecord
    {
        /// <summary>
        /// Points in record order. Every kind, single points included, keeps its points here, and
        /// the point writers index entry 0 directly, so they need at least one entry.
        /// </summary>
        private readonly List<Point3D> _geometry = new List<Point3D>();

        /// <summary>
        /// Copies the given points, then sets RecordLength in 16-bit words from the type code.
        /// Example: a 2D polyline of 4 points gives 24 + 8*4 = 56 words, or 112 bytes: 4 for the
        /// type, 32 for the box, 8 for the two counts, 4 for the one part index and 16 per point.
        /// Codes not in the switch leave RecordLength at 0.
        /// </summary>
        public ShapeFileShapeRecord(IEnumerable<Point3D> geometry, int recordNumber, int shapeFileTypeCode)
        {
            RecordNumber = recordNumber;
            ShapeTypeCode = shapeFileTypeCode;
            CopyGeometry(geometry);
            // Set record lengths
            switch (ShapeTypeCode)
            {
                case (0):
                    // Only the 4-byte type code follows the header, which makes 2 words.
                    RecordLength = 2;
                    break;
                case (1):
                    RecordLength = 10;
                    break;
                case (3):
                    RecordLength = 24 + 8 * _geometry.Count;
                    break;
                case (5):
                    // Closes an open ring by appending a new point made from the first one when
                    // the last point lies more than 1e-6 away. This runs before the length is
                    // computed, so the extra point is counted.
                    if (_geometry.Count > 1 && _geometry[_geometry.Count - 1].DistanceTo(_geometry[0]) > .000001)
                        _geometry.Add(new Point3D(_geometry[0]));
                    RecordLength = 24 + 8 * _geometry.Count;
                    break;
                case (8):
                    throw new NotImplementedException("2D Multipoint Shapes Not Implemented");
                case (11):
                    // X, Y and Z plus one 8-byte measure after the 4-byte type make 36 bytes, or
                    // 18 words.
                    RecordLength = 18;
                    break;
                case (13):
                    // 3D lines carry X/Y, a Z range and Z values, plus an M range and M values
                    // that Write fills with zeros: 48 + 16n + 16 + 8n + 16 + 8n bytes = 40 + 16n
                    // words.
                    RecordLength = 40 + 16 * _geometry.Count;
                    break;
                case (15):
                    if (_geometry.Count > 1 && _geometry[_geometry.Count - 1].DistanceTo(_geometry[0]) > .000001)
                        _geometry.Add(new Point3D(_geometry[0]));
                    RecordLength = 40 + 16 * _geometry.Count;
                    break;
                case (18):
                    throw new NotImplementedException("3D Multipoint Shapes Not Implemented");
                case (21):
                    throw new NotImplementedException("2D PointM Shapes Not Implemented");
                case (23):
                    throw new NotImplementedException("2D PolylineM Shapes Not Implemented");
                case (25):
                    throw new NotImplementedException("2D PolygonM Shapes Not Implemented");
                case (28):
                    throw new NotImplementedException("2D MultipointM Shapes Not Implemented");
                case (31):
                    throw new NotImplementedException("2D Multipatch Shapes Not Implemented");
            }
        }

        /// <summary>
        /// Reads the header and shape body at the current stream position, leaving the reader at
        /// the end of the record. RecordLength is taken as stored, except for polygons of more than
        /// one point, where it is recomputed for the single-part layout that Write produces.
        /// </summary>
        public ShapeFileShapeRecord(BinaryReader shpReader)
        {
            RecordNumber = shpReader.ReadInt32(BitOrder.BigEndian);
            RecordLength = shpReader.ReadInt32(BitOrder.BigEndian);
            // Only the two header fields are big-endian; the type code and the body are read
            // little-endian.
            ShapeTypeCode = shpReader.ReadInt32(BitOrder.LittleEndian);
            switch (ShapeTypeCode)
            {
                case (0):
                    break;
                case (1):
                    Read2DPoint(shpReader);
                    break;
                case (3):
                    Read2DPolyline(shpReader);
                    break;
                case (5):
                    Read2DPolygon(shpReader);
                    break;
                case (8):
                    throw new NotImplementedException("2D Multipoint Shapes Not Implemented");
                case (11):
                    Read3DPoint(shpReader);
                    break;
                case (13):
                    Read3DPolyline(shpReader);
                    break;
                case (15):
                    Read3DPolygon(shpReader);
                    break;
                case (18):
                    throw new NotImplementedException("3D Multipoint Shapes Not Implemented");
                case (21):
                    throw new NotImplementedException("2D PointM Shapes Not Implemented");
                case (23):
                    throw new NotImplementedException("2D PolylineM Shapes Not Implemented");
                case (25):
                    throw new NotImplementedException("2D PolygonM Shapes Not Implemented");
                case (28):
                    throw new NotImplementedException("2D MultipointM Shapes Not Implemented");
                case (31):
                    throw new NotImplementedException("2D Multipatch Shapes Not Implemented");
            }
        }

        public int ShapeTypeCode { get; private set; }
        public int RecordLength { get; private set; }
        public int RecordNumber { get; set; }

        /// <summary>
        /// Skips the stored 2D box and reads the part and point counts. It then skips every part
        /// start index, so all parts merge into one point list. Next it reads the X/Y pairs, skips
        /// the Z range, and fills each point's Z in list order.
        /// </summary>
        private void Read3DPolygon(BinaryReader shpReader)
        {
            shpReader.ReadPaddingBytes(32);
            int numParts = shpReader.ReadInt32(BitOrder.LittleEndian);
            int numPoints = shpReader.ReadInt32(BitOrder.LittleEndian);
            for (int i = 0; i < numParts; ++i)
                shpReader.ReadPaddingBytes(4);

            for (int i = 0; i < numPoints; ++i)
            {
                var point = Point3D.Origin;
                point.X = shpReader.ReadDouble(BitOrder.LittleEndian);
                point.Y = shpReader.ReadDouble(BitOrder.LittleEndian);
                _geometry.Add(point);
            }
            shpReader.ReadPaddingBytes(16);
            foreach (var point in _geometry)
                point.Z = shpReader.ReadDouble(BitOrder.LittleEndian);
            // Skips the measure range and per-point measures when the record holds them; measures
            // are not kept.
            if (RecordLength * 2 > 60 + 4 * numParts + 24 * numPoints)
            {
                shpReader.ReadPaddingBytes(16);
                foreach (var point in _geometry)
                    shpReader.ReadPaddingBytes(8);
            }
            // A list of zero or one point is neither closed nor re-measured, so RecordLength stays
            // as stored.
            if (_geometry.Count <= 1)
                return;
            if (_geometry[_geometry.Count - 1].DistanceTo(_geometry[0]) > .000001)
                _geometry.Add(new Point3D(_geometry[0]));
            // Example: a closed 3D polygon of 5 points gives 40 + 16*5 = 120 words, the size
            // Write3DPolygon produces with one part and zeroed measures.
            RecordLength = 40 + 16 * _geometry.Count;
        }

        /// <summary>
        /// Same layout as Read3DPolygon, except that no closing point is added and RecordLength
        /// keeps the stored value.
        /// </summary>
        private void Read3DPolyline(BinaryReader shpReader)
        {
            shpReader.ReadPaddingBytes(32);
            int numParts = shpReader.ReadInt32(BitOrder.LittleEndian);
            int numPoints = shpReader.ReadInt32(BitOrder.LittleEndian);
            for (int i = 0; i < numParts; ++i)
                shpReader.ReadPaddingBytes(4);

            for (int i = 0; i < numPoints; ++i)
            {
                var point = Point3D.Origin;
                point.X = shpReader.ReadDouble(BitOrder.LittleEndian);
                point.Y = shpReader.ReadDouble(BitOrder.LittleEndian);
                _geometry.Add(point);
            }
            shpReader.ReadPaddingBytes(16);
            foreach (var point in _geometry)
                point.Z = shpReader.ReadDouble(BitOrder.LittleEndian);
            // The record holds RecordLength * 2 bytes, and anything past 60 + 4 per part + 24 per
            // point is taken as measure data. Example: 1 part and 3 points give 136 bytes without
            // measures. A stored length of 88 words (176 bytes) adds 40 bytes: a 16-byte range and
            // 8 per point.
            if (RecordLength * 2 > 60 + 4 * numParts + 24 * numPoints)
            {
                shpReader.ReadPaddingBytes(16);
                foreach (var point in _geometry)
                    shpReader.ReadPaddingBytes(8);
            }
        }

        /// <summary>
        /// Reads X, Y and Z, then skips the trailing 8-byte measure.
        /// </summary>
        private void Read3DPoint(BinaryReader shpReader)
        {
            var point = Point3D.Origin;
            point.X = shpReader.ReadDouble(BitOrder.LittleEndian);
            point.Y = shpReader.ReadDouble(BitOrder.LittleEndian);
            point.Z = shpReader.ReadDouble(BitOrder.LittleEndian);
            shpReader.ReadPaddingBytes(8);
            _geometry.Add(point);
        }

        /// <summary>
        /// Reads the 2D layout as Read2DPolyline does, with the box and part indices skipped and
        /// the parts merged. It then closes the ring and re-measures it, as the first constructor
        /// does for code 5.
        /// </summary>
        private void Read2DPolygon(BinaryReader shpReader)
        {
            shpReader.ReadPaddingBytes(32);
            int numParts = shpReader.ReadInt32(BitOrder.LittleEndian);
            int numPoints = shpReader.ReadInt32(BitOrder.LittleEndian);
            for (int i = 0; i < numParts; ++i)
                shpReader.ReadPaddingBytes(4);

            for (int i = 0; i < numPoints; ++i)
            {
                var point = Point3D.Origin;
                point.X = shpReader.ReadDouble(BitOrder.LittleEndian);
                point.Y = shpReader.ReadDouble(BitOrder.LittleEndian);
                _geometry.Add(point);
            }

            // With zero or one point there is no ring to close, and the stored RecordLength is
            // kept.
            if (_geometry.Count <= 1)
                return;
            if (_geometry[_geometry.Count - 1].DistanceTo(_geometry[0]) > .000001)
                _geometry.Add(new Point3D(_geometry[0]));
            // Example: 4 points with an open ring become 5, giving 24 + 8*5 = 64 words.
            RecordLength = 24 + 8 * _geometry.Count;
        }

        /// <summary>
        /// Skips the box and then the part start indices, so a multi-part line becomes one point
        /// list. RecordLength stays as stored.
        /// </summary>
        private void Read2DPolyline(BinaryReader shpReader)
        {
            shpReader.ReadPaddingBytes(32);
            int numParts = shpReader.ReadInt32(BitOrder.LittleEndian);
            int numPoints = shpReader.ReadInt32(BitOrder.LittleEndian);
            for (int i = 0; i < numParts; ++i)
                shpReader.ReadPaddingBytes(4);

            for (int i = 0; i < numPoints; ++i)
            {
                var point = Point3D.Origin;
                point.X = shpReader.ReadDouble(BitOrder.LittleEndian);
                point.Y = shpReader.ReadDouble(BitOrder.LittleEndian);
                _geometry.Add(point);
            }
        }

        /// <summary>
        /// Only X and Y are read, so Z is whatever Point3D.Origin holds.
        /// </summary>
        private void Read2DPoint(BinaryReader shpReader)
        {
            var point = Point3D.Origin;
            point.X = shpReader.ReadDouble(BitOrder.LittleEndian);
            point.Y = shpReader.ReadDouble(BitOrder.LittleEndian);
            _geometry.Add(point);
        }

        /// <summary>
        /// Adds a new Point3D made from each input point. An empty sequence leaves the list empty,
        /// and a null one throws when the foreach enumerates it.
        /// </summary>
        private void CopyGeometry(IEnumerable<Point3D> geometry)
        {
            foreach (var point in geometry)
                _geometry.Add(new Point3D(point));
        }

        /// <summary>
        /// Appends one new point per stored point to row.Geometry without clearing it first, so a
        /// second call adds the points again.
        /// </summary>
        public void SetRowGeometry(ShapeFileDataRow row)
        {
            foreach (var point in _geometry)
            {
                row.Geometry.Add(new Point3D(point));
            }
        }

        /// <summary>
        /// Writes the 8-byte header, then the body for the type code. RecordLength is written as
        /// held, so it must already match what the chosen writer emits.
        /// </summary>
        public void Write(BinaryWriter shpWriter)
        {
            // Record Header
            shpWriter.WriteInt32(RecordNumber, BitOrder.BigEndian);
            shpWriter.WriteInt32(RecordLength, BitOrder.BigEndian);

            shpWriter.WriteInt32(ShapeTypeCode, BitOrder.LittleEndian);
            switch (ShapeTypeCode)
            {
                case (0):
                    break;
                case (1):
                    Write2DPoint(shpWriter);
                    break;
                case (3):
                    Write2DPolyline(shpWriter);
                    break;
                case (5):
                    Write2DPolygon(shpWriter);
                    break;
                case (8):
                    throw new NotImplementedException("2D Multipoint Shapes Not Implemented");
                case (11):
                    Write3DPoint(shpWriter);
                    break;
                case (13):
                    Write3DPolyline(shpWriter);
                    break;
                case (15):
                    Write3DPolygon(shpWriter);
                    break;
                case (18):
                    throw new NotImplementedException("3D Multipoint Shapes Not Implemented");
                case (21):
                    throw new NotImplementedException("2D PointM Shapes Not Implemented");
                case (23):
                    throw new NotImplementedException("2D PolylineM Shapes Not Implemented");
                case (25):
                    throw new NotImplementedException("2D PolygonM Shapes Not Implemented");
                case (28):
                    throw new NotImplementedException("2D MultipointM Shapes Not Implemented");
                case (31):
                    throw new NotImplementedException("2D Multipatch Shapes Not Implemented");
            }
        }

        private void Write3DPolygon(BinaryWriter shpWriter)
        {
            // The box is recomputed from the points rather than kept from a read. Every polygon
            // and polyline writer emits one part that starts at index 0.
            var boundingBox = new BoundingBox3D(_geometry.Cast<IBoundable3D>());
            shpWriter.WriteDouble(boundingBox.MinX, BitOrder.LittleEndian);
            shpWriter.WriteDouble(boundingBox.MinY, BitOrder.LittleEndian);
            shpWriter.WriteDouble(boundingBox.MaxX, BitOrder.LittleEndian);
            shpWriter.WriteDouble(boundingBox.MaxY, BitOrder.LittleEndian);
            shpWriter.WriteInt32(1, BitOrder.LittleEndian);   // # parts
            shpWriter.WriteInt32(_geometry.Count, BitOrder.LittleEndian);    //# points
            shpWriter.WriteInt32(0, BitOrder.LittleEndian);   //# index for part

            foreach (var point in _geometry)
            {
                shpWriter.WriteDouble(point.X, BitOrder.LittleEndian);
                shpWriter.WriteDouble(point.Y, BitOrder.LittleEndian);
            }

            // The Z range comes from the same box, and it is written between the X/Y pairs and the
            // per-point Z values.
            shpWriter.WriteDouble(boundingBox.MinZ, BitOrder.LittleEndian);
            shpWriter.WriteDouble(boundingBox.MaxZ, BitOrder.LittleEndian);

            foreach (var point in _geometry)
                shpWriter.WriteDouble(point.Z, BitOrder.LittleEndian);

            // The measure range and one measure per point are written as zeros, which matches the
            // 40 + 16n words set for this kind.
            shpWriter.WriteDouble(0.0, BitOrder.LittleEndian);
            shpWriter.WriteDouble(0.0, BitOrder.LittleEndian);
            foreach (var _ in _geometry)
                shpWriter.WriteDouble(0.0, BitOrder.LittleEndian);
        }

        private void Write3DPolyline(BinaryWriter shpWriter)
        {
            var boundingBox = new BoundingBox3D(_geometry.Cast<IBoundable3D>());
            shpWriter.WriteDouble(boundingBox.MinX, BitOrder.LittleEndian);
            shpWriter.WriteDouble(boundingBox.MinY, BitOrder.LittleEndian);
            shpWriter.WriteDouble(boundingBox.MaxX, BitOrder.LittleEndian);
            shpWriter.WriteDouble(boundingBox.MaxY, BitOrder.LittleEndian);
            shpWriter.WriteInt32(1, BitOrder.LittleEndian);   // # parts
            shpWriter.WriteInt32(_geometry.Count, BitOrder.LittleEndian);    //# points
            shpWriter.WriteInt32(0, BitOrder.LittleEndian);   //# index for part

            foreach (var point in _geometry)
            {
                shpWriter.WriteDouble(point.X, BitOrder.LittleEndian);
                shpWriter.WriteDouble(point.Y, BitOrder.LittleEndian);
            }

            shpWriter.WriteDouble(boundingBox.MinZ, BitOrder.LittleEndian);
            shpWriter.WriteDouble(boundingBox.MaxZ, BitOrder.LittleEndian);

            foreach(var point in _geometry)
                shpWriter.WriteDouble(point.Z, BitOrder.LittleEndian);

            shpWriter.WriteDouble(0.0, BitOrder.LittleEndian);
            shpWriter.WriteDouble(0.0, BitOrder.LittleEndian);
            foreach (var _ in _geometry)
                shpWriter.WriteDouble(0.0, BitOrder.LittleEndian);
        }

        private void Write3DPoint(BinaryWriter shpWriter)
        {
            // Uses only the first point, so an empty list throws from the indexer.
            shpWriter.WriteDouble(_geometry[0].X, BitOrder.LittleEndian);
            shpWriter.WriteDouble(_geometry[0].Y, BitOrder.LittleEndian);
            shpWriter.WriteDouble(_geometry[0].Z, BitOrder.LittleEndian);
            shpWriter.WritePaddingBytes(8);
        }

        /// <summary>
        /// Layout: box, part count 1, point count, index 0, then the X/Y pairs. That is 48 + 16n
        /// bytes, the 24 + 8n words set for this kind.
        /// </summary>
        private void Write2DPolygon(BinaryWriter shpWriter)
        {
            var boundingBox = new BoundingBox2D(_geometry.Cast<IBoundable2D>());
            shpWriter.WriteDouble(boundingBox.MinX, BitOrder.LittleEndian);
            shpWriter.WriteDouble(boundingBox.MinY, BitOrder.LittleEndian);
            shpWriter.WriteDouble(boundingBox.MaxX, BitOrder.LittleEndian);
            shpWriter.WriteDouble(boundingBox.MaxY, BitOrder.LittleEndian);
            shpWriter.WriteInt32(1, BitOrder.LittleEndian);   // # parts
            shpWriter.WriteInt32(_geometry.Count, BitOrder.LittleEndian);    //# points
            shpWriter.WriteInt32(0, BitOrder.LittleEndian);   //# index for part

            foreach (var point in _geometry)
            {
                shpWriter.WriteDouble(point.X, BitOrder.LittleEndian);
                shpWriter.WriteDouble(point.Y, BitOrder.LittleEndian);
            }
        }

        private void Write2DPolyline(BinaryWriter shpWriter)
        {
            var boundingBox = new BoundingBox2D(_geometry.Cast<IBoundable2D>());
            shpWriter.WriteDouble(boundingBox.MinX, BitOrder.LittleEndian);
            shpWriter.WriteDouble(boundingBox.MinY, BitOrder.LittleEndian);
            shpWriter.WriteDouble(boundingBox.MaxX, BitOrder.LittleEndian);
            shpWriter.WriteDouble(boundingBox.MaxY, BitOrder.LittleEndian);
            shpWriter.WriteInt32(1, BitOrder.LittleEndian);   // # parts
            shpWriter.WriteInt32(_geometry.Count, BitOrder.LittleEndian);    //# points
            shpWriter.WriteInt32(0, BitOrder.LittleEndian);   //# index for part

            foreach (var point in _geometry)
            {
                shpWriter.WriteDouble(point.X, BitOrder.LittleEndian);
                shpWriter.WriteDouble(point.Y, BitOrder.LittleEndian);
            }
        }

        /// <summary>
        /// Writes 16 bytes after the 4-byte type, matching a RecordLength of 10.
        /// </summary>
        private void Write2DPoint(BinaryWriter shpWriter)
        {
            shpWriter.WriteDouble(_geometry[0].X, BitOrder.LittleEndian);
            shpWriter.WriteDouble(_geometry[0].Y, BitOrder.LittleEndian);
        }

    }
}
