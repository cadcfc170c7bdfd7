/*
 * Pairs a known value with its location; ordering compares Location only, so two points at the
 * same location compare as equal whatever their values.
 */
using System;

namespace Bentley.Services.Core.Utilities
{
    /// <summary>
    ///     Describes a known Value at a known location
    /// </summary>
    public class InterpolationKeyPoint : IComparable<InterpolationKeyPoint>
    {
        public InterpolationKeyPoint(double location, double value)
        {
            Location = location;
            Value = value;
        }

        public double Location { get; private set; }
        public double Value { get; private set; }

        public int CompareTo(InterpolationKeyPoint other)
        {
            return Location.CompareTo(other.Location);
        }

        public override string ToString()
        {
            // Value comes first, then location, for example "[5 @ 10]".
            return string.Format("[{0} @ {1}]", Value, Location);
        }
    }
}
