using System;
using System.Reflection;
using Xunit;

namespace Bentley.DgnPlatform.Tests
{
    // The controls are WPF, which does not run under Mono: only the library's plain helpers run here, reached as the
    // controls reach them (MathUtilities is internal to the library).
    public class MathUtilitiesTests
    {
        private static double Clamp(double value, double min, double max)
        {
            Type utilities = Assembly.Load("Bentley.DgnPlatform.UI").GetType("Bentley.DgnPlatform.MathUtilities", true);
            return (double)utilities.GetMethod("Clamp", BindingFlags.Public | BindingFlags.Static).Invoke(null, new object[] { value, min, max });
        }

        [Fact]
        public void ClampKeepsAValueWithinItsRange()
        {
            // A slider drag past either end stops at the end; inside it the value is kept.
            Assert.Equal(0, Clamp(-3.5, 0, 255));
            Assert.Equal(255, Clamp(300, 0, 255));
            Assert.Equal(103.5, Clamp(103.5, 0, 255));
            Assert.Equal(1, Clamp(1, 0, 1));
            // Reversed bounds give the lower bound; NaN passes through.
            Assert.Equal(10, Clamp(5, 10, 0));
            Assert.True(double.IsNaN(Clamp(double.NaN, 0, 1)));
        }
    }
}
