/*
 * Placement settings for a group of cells, such as insertion point, spacing, buffer, centre cell
 * and offset, alignment association and database locations. They round-trip through an XML string.
 * SerialzeToString writes the current values and Create rebuilds an instance from such text, so
 * settings can be stored as plain text and restored later.
 */
using System;
using System.IO;

using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.EditorInput;

using AcDb = Autodesk.AutoCAD.DatabaseServices;
using AcGe = Autodesk.AutoCAD.Geometry;
using AcAp = Autodesk.AutoCAD.ApplicationServices.Application;
using AeccDb = Autodesk.Aec.DatabaseServices;
using Autodesk.Aec.DatabaseServices;
using System.Xml.Serialization;

namespace Common
{
    /// <summary>
    /// The root element is named DrawCellGroup, and each property is written as a child element
    /// with its own name.
    /// </summary>
    [Serializable]
    [XmlRoot( "DrawCellGroup" )]
    public class DrawCellGroupParams
    {
        [XmlElement( "GraphicGroup" )]
        public int GraphicGroup { get; set; }

        [XmlElement( "ElementId" )]
        public string ElementId { get; set; }

        [XmlElement( "ViewIndex" )]
        public int ViewIndex { get; set; }

        [XmlElement( "PointX" )]
        public double PointX { get; set; }

        [XmlElement( "PointY" )]
        public double PointY { get; set; }

        [XmlElement( "PointZ" )]
        public double PointZ { get; set; }

        [XmlElement( "BeginBuffer" )]
        public double BeginBuffer { get; set; }

        [XmlElement( "Spacing" )]
        public double Spacing { get; set; }

        [XmlElement( "SpacingStyle" )]
        public string SpacingStyle { get; set; }

        [XmlElement( "CenterCell" )]
        public string CenterCell { get; set; }

        [XmlElement( "CenterOffset" )]
        public double CenterOffset { get; set; }

        [XmlElement( "SelectedAlignment" )]
        public string SelectedAlignment { get; set; }

        [XmlElement( "AssocAlignment" )]
        public bool AssocAlignment { get; set; }

        [XmlElement( "CenterDisplayMember" )]
        public string CenterDisplayMember { get; set; }

        [XmlElement( "PayItemDatabaseLocation" )]
        public string PayItemDatabaseLocation { get; set; }

        [XmlElement( "AECMergeDatabaseLocation" )]
        public string AECMergeDatabaseLocation { get; set; }

        [XmlElement( "AngleType" )]
        public string AngleType { get; set; }

        /// <summary>
        /// XmlSerializer needs this public parameterless constructor to create instances in Create.
        /// </summary>
        public DrawCellGroupParams()
        {

        }

        /// <summary>
        /// StringWriter reports UTF-16, so the XML declaration in the result names utf-16 as its
        /// encoding.
        /// </summary>
        public string SerialzeToString()
        {
            var serializer = new XmlSerializer( typeof( DrawCellGroupParams ) );
            using ( var writer = new StringWriter() )
            {
                serializer.Serialize( writer, this );
                return writer.ToString();
            }
        }

        /// <summary>
        /// Elements missing from the text leave their properties at default values, and malformed
        /// XML makes Deserialize throw InvalidOperationException.
        /// </summary>
        public static DrawCellGroupParams Create( string unparsed )
        {
            var serializer = new XmlSerializer( typeof( DrawCellGroupParams ) );
            using ( var reader = new StringReader( unparsed ) )
            {
                return ( DrawCellGroupParams ) serializer.Deserialize( reader );
            }
        }

    }
}
