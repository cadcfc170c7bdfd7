/*
 * Declares shape kinds and the byte orders for binary fields. The kind numbers differ from record
 * type codes: PolyLine2D is 2 here, but 3 in records.
 */
namespace Bentley.Services.Core.ShapeFile
{
    public enum ShapeFileType
    {
        Null = 0,
        Point2D = 1,
        PolyLine2D = 2,
        Polygon2D = 3,
        Point3D = 4,
        PolyLine3D = 5,
        Polygon3D = 6,
        Unsupported = 7
    }

    enum BitOrder
    {
        BigEndian = 0,
        LittleEndian = 1,
    }
}
