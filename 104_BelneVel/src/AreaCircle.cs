/*
 * Circle area as pi times radius squared; the second argument is ignored.
 */
namespace SignsCommon;

public class AreaCircle : IAreaCalculation
{
    public double Area(double radius, double notused)
    {
        return System.Math.PI * radius * radius;
    }
}
