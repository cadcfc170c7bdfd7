/*
 * Named drawing scale, where Value holds a scale definition's prescale for combo binding.
 */
namespace ORDGeotechnicalTools
{
    public class Scale
    {
        public string Name { get; set; }
        public double Value { get; set; }
    }
}
