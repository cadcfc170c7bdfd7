using Bentley.Services.Core.Geometry;

using System;
using System.Collections.Generic;
using System.IO;

namespace Bentley.Services.Core.NationalGrid
{
    /// <summary>
    /// Represents an NTF digital files
    /// </summary>
    public class NtfTile
    {
        private int _ntfDatumHeight;
        private readonly Point3D[] _ntfCoordinates = new Point3D[4];
        private double _ntfTileSizeX;
        private double _ntfTileSizeY;
        private int _xyLen;
        private double _xyMult;
        private double _zMult;
        private NtfTileType _ntfTileType;

        /// <summary>
        /// Initializes a new instance of the <see cref="NtfTile"/> class from the specified file path 
        /// </summary>
        /// <param name="fileName"> The path and name of the tile (e.g. "D:\Data\SomeFlle.ntf")</param>
        public NtfTile(string fileName) : this(new FileInfo(fileName))
        {
        }

        /// <summary>
        /// Initializes an NTF tile from the given file information
        /// </summary>
        /// <param name="fileInfo">A <see cref="FileInfo"/> object with details of the file to read from</param>
        public NtfTile(FileInfo fileInfo) : this(fileInfo.Open(FileMode.Open, FileAccess.Read))
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="NtfTile"/> from the specified stream object 
        /// </summary>
        /// <param name="stream"> The stream object referencing NTF data to load</param>
        public NtfTile(Stream stream)
        {
            LineData = new List<List<Point3D>>();
            PointData = new List<Point3D>();
            ReadFromStream(stream);
        }

        /// <summary>
        /// Gets the type of the NTF tile. Only certain types are supported
        /// </summary>
        protected NtfTileType NtfTileType
        {
            get { return _ntfTileType; }
            set { _ntfTileType = value; }
        }

        /// <summary>
        /// Gets the lines found in the tile.
        /// </summary>
        /// <value>A list of lines</value>
        public List<List<Point3D>> LineData
        {
            get;
            private set;
        }

        /// <summary>
        /// Gets the points in the tile.
        /// </summary>
        /// <value>A list of points</value>
        public List<Point3D> PointData
        {
            get;
            private set;
        }

        /// <summary>
        /// Metadata is read in a first pass, then the stream is rewound and read again for
        /// coordinates, so the stream must be seekable. The reader's buffer is discarded after the
        /// seek, otherwise stale buffered text would be returned instead of the start of the file.
        /// </summary>
        private void ReadFromStream(Stream stream)
        {
            using (StreamReader reader = new StreamReader(stream))
            {
                // read record 02 and 07 of NTF data.
                ReadMetaData(reader);

                stream.Seek(0, SeekOrigin.Begin);
                reader.DiscardBufferedData();

                // read record 50 which is the actual coordinate data.
                ReadCoordinateData(reader);

                reader.Close();
            }
        }
        
        /// <summary>
        /// Parses the tile's records in order, and the state set by one record carries into the
        /// ones after it. A "23" or "15" record sets a flag and a height, and the "21", "14" and
        /// "22" records that follow use them. Each "23" or "15" record starts a new feature and
        /// clears both flags first.
        /// </summary>
        private void ReadCoordinateData(StreamReader reader)
        {
            if (reader.EndOfStream)
                return;

            // For grid tiles, x begins at the tile origin and moves forward by one column spacing
            // for each "51" record, so every record is treated as one column.
            double x = _ntfCoordinates[0].X;
            double y = 0.0;
            bool contourLabelRecord = false;
            bool pointRecord = false;
            int numPoints = 0;
            string[] points = new string[0];

            do
            {
                string ntfRecord = ReadNtfRecord(reader);
                switch (ntfRecord.Substring(0, 2))
                {
                    case "51": // contour line dtm type
                        double yPos = _ntfCoordinates[0].Y;
                        List<Point3D> line = new List<Point3D>();
                        LineData.Add(line);

                        // the number of points in each row depends on the type of data.
                        // we're interested in height which is index 4 of row 51 for panoramas and 21 for landform.
                        int indexStart = 0;
                        // The Landform grid record holds 34 rows: the first row has 12 values
                        // starting at offset 18, the middle rows have 15 each, and the last row
                        // has 9. That gives 12 + 32*15 + 9 = 501 five-character heights, and each
                        // row skips a 4-character separator.
                        switch (this.NtfTileType)
                        {
                            case NtfTileType.LandformProfileDtm:
                                for (int row = 0; row < 34; row++)
                                {
                                    switch (row)
                                    {
                                        case 0:
                                            numPoints = 12;
                                            indexStart = 18;
                                            break;
                                        case 33:
                                            numPoints = 9;
                                            indexStart += 4;
                                            break;
                                        default:
                                            numPoints = 15;
                                            indexStart += 4;
                                            break;
                                    }
                                    for (int pnt = 0; pnt < numPoints; pnt++)
                                    {
                                        y = double.Parse(ntfRecord.Substring(indexStart, 5)) * _zMult;
                                        var point = new Point3D(x * _xyMult, yPos * _xyMult, y + _ntfDatumHeight);
                                        line.Add(point);
                                        indexStart += 5;
                                        yPos += _ntfTileSizeY;
                                    }
                                }
                                break;
                            case NtfTileType.LandrangerPanoramaDtm:
                                // Heights begin 4 characters after the second "1%" continuation
                                // marker. That marker appears because ReadNtfRecord joins
                                // continuation lines and keeps their trailing "1%".
                                indexStart = ntfRecord.IndexOf("1%", ntfRecord.IndexOf("1%") + 2) + 4;
                                for (int indx = 0; indx < 22; indx++)
                                {
                                    // There are 21 groups of 19 values plus a final group of 2,
                                    // giving 401 heights. Each value is 4 characters and is
                                    // followed by 4 characters that are skipped.
                                    numPoints = (indx == 21) ? 2 : 19;
                                    for (int pnt = 0; pnt < numPoints; pnt++)
                                    {
                                        y = double.Parse(ntfRecord.Substring(indexStart, 4)) * _zMult;
                                        var point = new Point3D(x * _xyMult, yPos * _xyMult, y + _ntfDatumHeight);
                                        line.Add(point);
                                        indexStart += 4;
                                        yPos += _ntfTileSizeY;
                                        indexStart += 4;// skip three digit offset data (+4 for % character)
                                    }
                                    indexStart += 4; // skip end of record (+4 for % character)
                                }
                                break;
                        }

                        x += _ntfTileSizeX;
                        break;
                    case "23": // contour label type
                        contourLabelRecord = false;
                        pointRecord = false;
                        switch (this.NtfTileType)
                        {
                            case NtfTileType.LandformProfileContour:
                                switch (ntfRecord.Substring(16, 4))
                                {
                                    case "0075": // index contours - 750
                                    case "1361": // index contours - 1360 (1360 doesn't exist?!)
                                    case "0059": // coast lines
                                        contourLabelRecord = true;
                                        break;
                                }
                                break;
                            case NtfTileType.LandrangerPanoramaContour:
                                switch (ntfRecord.Substring(16, 4))
                                {
                                    case "0201": // 10m 200
                                    case "0203": // 10m 300
                                    case "0204": // 10m 400
                                    case "0205": // 10m 500
                                    case "0207": // 10m 700
                                        contourLabelRecord = true;
                                        y = double.Parse(ntfRecord.Substring(10, 6)) * _zMult;
                                        break;
                                }
                                break;
                            default:
                                throw new ArgumentOutOfRangeException();
                        }
                        break;
                    case "21": // poly line type
                        if (contourLabelRecord)
                        {
                            // The point count comes from characters 9 to 12. The rest of the
                            // record has its 3-character tail removed and its "1%00" continuation
                            // joins taken out, and it is then split on whitespace into packed XY
                            // tokens of 2*_xyLen characters each.
                            numPoints = int.Parse(ntfRecord.Substring(9, 4));
                            ntfRecord = ntfRecord.Substring(13);
                            ntfRecord = ntfRecord.Substring(0, ntfRecord.Length - 3);
                            ntfRecord = ntfRecord.Replace("1%00", "");
                            points = ntfRecord.Split();
                          
                                if (NtfTileType == NtfTileType.LandrangerPanoramaContour)
                                {
                                    List<Point3D> ltemp = new List<Point3D>();
                                    LineData.Add(ltemp);


                                    for (int i = 0; i < numPoints; i++)
                                    {
                                        var point = new Point3D(
                                            double.Parse(points[i].Substring(0, _xyLen)) * _xyMult + _ntfCoordinates[0].X,
                                            double.Parse(points[i].Substring(_xyLen, _xyLen)) * _xyMult + _ntfCoordinates[0].Y,
                                            y + _ntfDatumHeight);
                                        ltemp.Add(point);
                                    }
                                }
                            
                        }
                        else
                        {
                            // points in line 
                            // we'll add what we find to the current line
                            if (pointRecord)
                            {
                                // Both coordinates are read as _xyLen characters, from fixed
                                // offsets 13 and 23. The point takes its height from the most
                                // recent "15" record.
                                Point3D point = new Point3D(
                                    double.Parse(ntfRecord.Substring(13, _xyLen)) * _xyMult + _ntfCoordinates[0].X,
                                    double.Parse(ntfRecord.Substring(23, _xyLen)) * _xyMult + _ntfCoordinates[0].Y,
                                    y + _ntfDatumHeight);

                                PointData.Add(point);
                                
                            }
                        }
                        break;
                    case "14": // at the moment, contour label type seems to precede the line no matter what line type is about to follow
                        if (contourLabelRecord)
                        {
                            // The contour height is taken from this record. The points are the
                            // ones parsed from the earlier "21" record, and numPoints and points
                            // still hold that record's values.
                            y = double.Parse(ntfRecord.Substring(10, _xyLen)) * _zMult;
                            line = new List<Point3D>();
                            LineData.Add(line);

                            for (int i = 0; i < numPoints; i++)
                            {
                                Point3D pnt = new Point3D(
                                    double.Parse(points[i].Substring(0, _xyLen)) * _xyMult + _ntfCoordinates[0].X,
                                    double.Parse(points[i].Substring(_xyLen, _xyLen)) * _xyMult + _ntfCoordinates[0].Y,
                                    y + _ntfDatumHeight);
                                
                                line.Add(pnt);
                            }
                        }
                        break;
                    case "15": // single point
                        pointRecord = false;
                        contourLabelRecord = false;
                        switch (this.NtfTileType)
                        {
                            case NtfTileType.LandformProfileContour:
                                if (ntfRecord.Substring(16, 4) == "0027")
                                {
                                    pointRecord = true;
                                }
                                break;
                            case NtfTileType.LandrangerPanoramaContour:
                                if (ntfRecord.Substring(16, 4) == "0200")
                                {
                                    pointRecord = true;
                                    y = double.Parse(ntfRecord.Substring(10, 6)) * _zMult;
                                }
                                break;
                        }
                        break;
                    case "22": // major point data record containing also x, and y data           
                        if (pointRecord)
                        {
                            // Eastings and northings are 6 characters each and the height starts
                            // at offset 26. All three are scaled by the header multipliers from
                            // the "07" record, and the datum height is added to the height.
                            x = double.Parse(ntfRecord.Substring(13, 6)) * _xyMult + _ntfCoordinates[0].X;
                            yPos = double.Parse(ntfRecord.Substring(19, 6)) * _xyMult + _ntfCoordinates[0].Y;
                            y = double.Parse(ntfRecord.Substring(26, 6)) * _zMult;
                            PointData.Add(new Point3D(x, yPos, y + _ntfDatumHeight));
                        }
                        break;
                }
            } while (!reader.EndOfStream);
        }
        /// <summary>
        /// Reads records until it has enough metadata. For contour tiles it stops after the "07"
        /// record, because those tiles need no grid spacing. For grid tiles it continues to the
        /// first "50" record to work out the spacing.
        /// </summary>
        private void ReadMetaData(StreamReader reader)
        {
            if (reader.EndOfStream)
                return;

            // Reset indices and types for the coordinate plane.
            for (int i = 0; i < 4; i++)
            {
                // The four corners are indexed in this order: 0 is the origin, 1 is the origin x
                // with the far y, 2 is the far corner, and 3 is the far x with the origin y.
                _ntfCoordinates[i] = Point3D.Invalid;
            }

            do
            {
                string ntfRecord = ReadNtfRecord(reader);

                // keep reading until we find what we need.
                switch (ntfRecord.Substring(0, 2))
                {
                    // Each type test runs independently, so if a header matches more than one
                    // name, the last match wins.
                    case "02":// file header record
                        if (ntfRecord.Contains("L-F_PROFILE_CON"))
                        {
                            _ntfTileType = NtfTileType.LandformProfileContour;
                        }
                        if (ntfRecord.Contains("OS_LANDRANGER_CONT"))
                        {
                            _ntfTileType = NtfTileType.LandrangerPanoramaContour;
                        }
                        if (ntfRecord.Contains("L-F_PROFILE_DTM"))
                        {
                            _ntfTileType = NtfTileType.LandformProfileDtm;
                        }
                        if (ntfRecord.Contains("OS_LANDRANGER_DTM"))
                        {
                            _ntfTileType = NtfTileType.LandrangerPanoramaDtm;
                        }
                        break;
                    case "07": // map tile record
                        // A coordinate field width of 0 is read as 10 characters. The multipliers
                        // are given in thousandths, so a field of 1000 means a scale of 1.0.
                        _xyLen = int.Parse(ntfRecord.Substring(14, 5));
                        if (_xyLen == 0)
                            _xyLen = 10;

                        _xyMult = double.Parse(ntfRecord.Substring(20, 10)) / 1000.0;
                        _zMult = double.Parse(ntfRecord.Substring(36, 10)) / 1000.0;
                        _ntfCoordinates[0].X = int.Parse(ntfRecord.Substring(46, 10));
                        _ntfCoordinates[0].Y = int.Parse(ntfRecord.Substring(56, 10));
                        int offset = ntfRecord.IndexOf("1%") + 1;
                        // The far-corner extents are measured from just past the first "1%" join,
                        // so this record must contain a continuation.
                        _ntfCoordinates[2].X = _ntfCoordinates[0].X + int.Parse(ntfRecord.Substring(offset + 22, 10));
                        _ntfCoordinates[2].Y = _ntfCoordinates[0].Y + int.Parse(ntfRecord.Substring(offset + 32, 10));
                        _ntfCoordinates[1].X = _ntfCoordinates[0].X;
                        _ntfCoordinates[1].Y = _ntfCoordinates[2].Y;
                        _ntfCoordinates[3].X = _ntfCoordinates[2].X;
                        _ntfCoordinates[3].Y = _ntfCoordinates[0].Y;
                        _ntfDatumHeight = int.Parse(ntfRecord.Substring(66, 10));

                        if (NtfTileType == NtfTileType.LandformProfileContour || NtfTileType == NtfTileType.LandrangerPanoramaContour)
                            return;
                        break;
                    case "50": // coordinate record 
                        switch (this.NtfTileType)
                        {
                            case NtfTileType.LandformProfileContour:
                                // these types have no tile sizing 
                                // because we have specific x/y coordinates for every point
                                break;
                            case NtfTileType.LandrangerPanoramaContour:
                                _ntfTileSizeX = double.Parse(ntfRecord.Substring(38, 4));
                                _ntfTileSizeY = double.Parse(ntfRecord.Substring(42, 4));
                                break;
                            case NtfTileType.LandformProfileDtm:
                            case NtfTileType.LandrangerPanoramaDtm:
                                // number of points
                                int xCount = int.Parse(ntfRecord.Substring(12, 4));
                                int yCount = int.Parse(ntfRecord.Substring(16, 4));
                                // The spacing is the extent divided by the number of intervals.
                                // For example, a 10000 extent with 401 points gives 25 per step. A
                                // count of 1 divides by zero and gives infinity or NaN.
                                _ntfTileSizeX = (_ntfCoordinates[3].X - _ntfCoordinates[0].X) / (xCount - 1.0);
                                _ntfTileSizeY = (_ntfCoordinates[1].Y - _ntfCoordinates[0].Y) / (yCount - 1.0);
                                break;
                        }
                        return;
                    case "99":
                        System.Console.WriteLine("Record 50");
                        return;
                }
            } while (!reader.EndOfStream);
        }
        /// <summary>
        /// Joins a line to the lines that follow it for as long as each line ends in "1%", and the
        /// markers are kept in the result. A null line or an empty line ends the record and returns
        /// an empty string.
        /// </summary>
        private static string ReadNtfRecord(TextReader reader)
        {
            // Some NTF data of interest splits over multiple lines (as in they're terminated by a carriage return)
            // We're going to append lines with a trailing '1%' to facilitate easier parsing of variable length strings.
            string line = reader.ReadLine();
            if (string.IsNullOrEmpty(line))
            {
                return string.Empty;
            }

            if (line.EndsWith("1%"))
            {
                line = line + ReadNtfRecord(reader);
            }
            return line;
        }
    }
}
