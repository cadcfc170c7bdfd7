namespace Bentley.Services.Core.Utilities
{
    /// <summary>
    ///     Describes the scope of coverage of a linearly continuous value
    ///     between a given minimum and maximum location.
    /// </summary>
    /// <remarks>
    ///     This class is designed to be used by its companion classes
    ///     <see cref="InterpolationSet" /> and <see cref="Interpolator" />.
    /// </remarks>
    public class InterpolationRange
    {
        /// <summary>
        /// The key points must have different locations. Equal locations divide by zero, giving an
        /// infinite or NaN slope.
        /// </summary>
        internal InterpolationRange(InterpolationKeyPoint start, InterpolationKeyPoint end)
        {
            StartKeyPoint = start;
            EndKeyPoint = end;
            ValuePerUnitLocation = (end.Value - start.Value)/(end.Location - start.Location);
            IsAfterEnd = false;
            IsBeforeStart = false;
        }

        /// <summary>
        /// An open range before the start point, extrapolating at the given rate. EndKeyPoint is
        /// null, so only StartKeyPoint may be used.
        /// </summary>
        internal InterpolationRange(double extrapolationFactor, InterpolationKeyPoint start)
        {
            StartKeyPoint = start;
            EndKeyPoint = null;
            ValuePerUnitLocation = extrapolationFactor;
            IsAfterEnd = false;
            IsBeforeStart = true;
        }

        /// <summary>
        /// An open range after the end point. StartKeyPoint is null here.
        /// </summary>
        internal InterpolationRange(InterpolationKeyPoint end, double extrapolationFactor)
        {
            StartKeyPoint = null;
            EndKeyPoint = end;
            ValuePerUnitLocation = extrapolationFactor;
            IsAfterEnd = true;
            IsBeforeStart = false;
        }

        /// <summary>
        ///     Gets the value and location of the first known <see cref="InterpolationKeyPoint" />.
        /// </summary>
        public InterpolationKeyPoint StartKeyPoint { get; internal set; }

        /// <summary>
        ///     Gets the value and location of the second known <see cref="InterpolationKeyPoint" />.
        /// </summary>
        public InterpolationKeyPoint EndKeyPoint { get; internal set; }

        /// <summary>
        ///     Gets a value indicating whether the <see cref="InterpolationRange" /> is before the start <see cref="InterpolationKeyPoint" />
        /// </summary>
        public bool IsBeforeStart { get; internal set; }

        /// <summary>
        ///     Gets a value indicating whether the <see cref="InterpolationRange" /> is after the end <see cref="InterpolationKeyPoint" />
        /// </summary>
        public bool IsAfterEnd { get; internal set; }

        /// <summary>
        ///     Gets the interpolated or extrapolated Value factor per unit distance.
        /// </summary>
        /// <value>The value per unit location.</value>
        public double ValuePerUnitLocation { get; internal set; }

        /// <summary>
        ///     Calculates the interpolated or extrapolated value at a given location.
        /// </summary>
        /// <param name="location">Interpolation distance</param>
        /// <returns>Value at location or <see cref="double.NaN" /> if the location is out of range.</returns>
        public double LocationToValue(double location)
        {
            // Open ranges are checked first because the bounded check below dereferences both key
            // points. Each open range covers its key point itself, so at a shared boundary
            // location both the open and the bounded range answer.
            if (IsAfterEnd)
            {
                if (location < EndKeyPoint.Location) return double.NaN;
                return EndKeyPoint.Value + ValuePerUnitLocation*(location - EndKeyPoint.Location);
            }

            if (IsBeforeStart)
            {
                if (location > StartKeyPoint.Location) return double.NaN;
                return StartKeyPoint.Value + ValuePerUnitLocation*(location - StartKeyPoint.Location);
            }

            // Bounds are inclusive. For example, (0, 10) to (10, 30) gives a slope of 2, so
            // location 4 returns 18.
            if (location < StartKeyPoint.Location || location > EndKeyPoint.Location) return double.NaN;
            return StartKeyPoint.Value + ValuePerUnitLocation*(location - StartKeyPoint.Location);
        }

        /// <summary>
        ///     Calculates the interpolated or extrapolated location given a value.
        /// </summary>
        /// <param name="value">Sample value.</param>
        /// <returns>Location or <see cref="double.NaN" /> if the location is out of range.</returns>
        public double ValueToLocation(double value)
        {
            double returnLocation;

            if (IsAfterEnd)
            {
                // A zero slope divides to infinity or NaN. Infinity passes the bound check below,
                // while NaN falls through as NaN.
                returnLocation = EndKeyPoint.Location + (value - EndKeyPoint.Value)/ValuePerUnitLocation;
                return returnLocation < EndKeyPoint.Location ? double.NaN : returnLocation;
            }

            if (IsBeforeStart)
            {
                returnLocation = StartKeyPoint.Location + (value - StartKeyPoint.Value)/ValuePerUnitLocation;
                return returnLocation > StartKeyPoint.Location ? double.NaN : returnLocation;
            }

            // With a negative slope the inverse still works. For example, (0, 30) to (10, 10) with
            // value 20 gives location 5.
            returnLocation = StartKeyPoint.Location + (value - StartKeyPoint.Value)/ValuePerUnitLocation;

            return (returnLocation < StartKeyPoint.Location || returnLocation > EndKeyPoint.Location)
                ? double.NaN
                : returnLocation;
        }

        public override string ToString()
        {
            // The arrow points towards the open side, with the rate on that side.
            if (IsBeforeStart) return string.Format("{0} <= {1}", ValuePerUnitLocation, StartKeyPoint);
            if (IsAfterEnd) return string.Format("{0} => {1}", EndKeyPoint, ValuePerUnitLocation);
            return string.Format("{0} <> {1}", StartKeyPoint, EndKeyPoint);
        }
    }
}
