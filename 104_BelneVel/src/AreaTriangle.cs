/*
 * Triangle area as half of run times rise; run 4, rise 3 gives 6.
 */
namespace SignsCommon;

public class AreaTriangle : IAreaCalculation
{
    public double Area(double run, double rise)
    {
        return 0.5 * (run * rise);
    }
}
