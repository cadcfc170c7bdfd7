// Stand-in for Autodesk.Civil.DatabaseServices.Surface: a named ground surface. The stand-in's surface is a
// plane: Elevation at the drawing origin, rising GradeX per unit east and GradeY per unit north.
namespace Autodesk.Civil.DatabaseServices
{
    public class Surface : Entity
    {
        private string name = "";
        private double elevation, gradeX, gradeY;

        public string Name { get => name; set { RecordChange(); name = value ?? ""; } }
        public double Elevation { get => elevation; set { RecordChange(); elevation = value; } }
        public double GradeX { get => gradeX; set { RecordChange(); gradeX = value; } }
        public double GradeY { get => gradeY; set { RecordChange(); gradeY = value; } }

        public double FindElevationAtXY(double x, double y) => elevation + gradeX * x + gradeY * y;
    }
}
