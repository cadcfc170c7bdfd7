/*
 * Internal contract for computing an area from two numeric inputs.
 */
namespace SignsCommon
{
    interface IAreaCalculation
    {
        double Area(double a, double b);
    }
}
