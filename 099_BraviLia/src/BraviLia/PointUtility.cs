/*
 * Converts points between the two point types, scaling between master units and meters with
 * factors read once when the type initializes.
 */
using Bentley.DgnPlatformNET;
using Bentley.GeometryNET;
using Bentley.Interop.MicroStationDGN;

namespace BraviLia
{
    public class PointUtility
    {
        /// <summary>
        /// Master-units-to-meters factor, read once from the format settings.
        /// </summary>
        private static double m_defaultUnitsToMeters = Bentley.RalmeNo.Formatting.FormatSettingsConstants.GetMasterUnitsToMeters();


        //3D Point Conversions
        public static Point3d ConvertNetPoint3dToComPoint3d(DPoint3d pt)
        {

            // Copies coordinates without any unit scaling.
            Point3d pt2 = new Point3d() { X = pt.X, Y = pt.Y, Z = pt.Z };

            return pt2;
        }


        public static DPoint3d ConvertComPointToNetPoint(Point3d Point)
        {
            // Multiplies each coordinate by the factor; for example, a factor of 0.3048 turns 10
            // into 3.048.
            return new DPoint3d(ConvertMasterToMeter(Point.X), ConvertMasterToMeter(Point.Y), ConvertMasterToMeter(Point.Z));
        }

        public static Point3d ConvertNetPointToComPoint(DPoint3d pt)
        {
            Point3d pt2 = SignsApp.microstation.Point3dZero();
            pt2.X = (ConvertMeterToMaster(pt.X));
            pt2.Y = (ConvertMeterToMaster(pt.Y));
            pt2.Z = (ConvertMeterToMaster(pt.Z));
            return pt2;
        }

        public static Bentley.GeometryNET.DPoint3d ConvertNetPointMastertoMeter(Bentley.GeometryNET.DPoint3d Point)
        {
            // Same scaling as above, but the input is already a DPoint3d.
            return new Bentley.GeometryNET.DPoint3d(PointUtility.ConvertMasterToMeter(Point.X), PointUtility.ConvertMasterToMeter(Point.Y), PointUtility.ConvertMasterToMeter(Point.Z));
        }


        //General Functions
        public static double ConvertMasterToMeter(double masterValue)
        {
            return masterValue * m_defaultUnitsToMeters;
        }
        /// <summary>
        /// Read from the active model during type initialization.
        /// </summary>
        private static double m_defaultUorsToMeters = Bentley.RalmeNo.Formatting.FormatSettingsConstants.GetUorPerMeter(SignsApp.GetActiveDgnModel());


        public static double ConvertMeterToMaster(double meterValue)
        {
            // Inverse of ConvertMasterToMeter: it divides by the same factor.
            return meterValue / m_defaultUnitsToMeters;
        }

    }
}
