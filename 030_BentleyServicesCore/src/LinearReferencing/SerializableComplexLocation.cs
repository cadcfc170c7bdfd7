/*
 * Holds a serializable form of a complex location: an anchor simple location, a final simple
 * location and a stored offset. Both constructors leave the two sub-locations non-null, putting in
 * empty ones where the source has none, so CheckValidity can read IsNull directly. CheckValidity
 * checks the final location first and then the anchor. Only when both pass does it rebuild a
 * ComplexLocation from them against the given feature table and compare that object's offset with
 * the stored one.
 */
using System.Collections.Generic;



namespace Bentley.Services.Core.LinearReferencing
{
    using System;


    [Serializable]
    public class SerializableComplexLocation
    {
        private double offset;
        private SerializableSimpleLocation finalLocation;
        private SerializableSimpleLocation anchorLocation;

        public SerializableComplexLocation()
        {
            AnchorLocation = new SerializableSimpleLocation();
            FinalLocation = new SerializableSimpleLocation();
        }

        /// <summary>
        /// Copies a ComplexLocation, replacing a null anchor or final part with an empty
        /// SerializableSimpleLocation; a null complexLocation argument throws on the first member
        /// access.
        /// </summary>
        public SerializableComplexLocation(ComplexLocation complexLocation)
        {
            AnchorLocation = complexLocation.AnchorLocation == null ? new SerializableSimpleLocation() : new SerializableSimpleLocation(complexLocation.AnchorLocation);
            FinalLocation  = complexLocation.FinalLocation == null  ? new SerializableSimpleLocation() : new SerializableSimpleLocation(complexLocation.FinalLocation);
            Offset         = complexLocation.Offset;

        }

        public double Offset
        {
            get
            {
                return offset;
            }
            set
            {
                offset = value;
            }
        }

        public SerializableSimpleLocation FinalLocation
        {
            get
            {
                return finalLocation;
            }
            set
            {
                finalLocation = value;
            }
        }

        public SerializableSimpleLocation AnchorLocation
        {
            get
            {
                return anchorLocation;
            }
            set
            {
                anchorLocation = value;
            }
        }

        /// <summary>
        /// Returns the first problem found, or Ok. LocationIsNull is returned here only when both
        /// parts are null; a single null part is left to the checks below.
        /// </summary>
        public LocationValidity CheckValidity(Dictionary<string,LinearFeature>  linearFeatures)
        {
            if (AnchorLocation.IsNull && FinalLocation.IsNull)
                return LocationValidity.LocationIsNull;

            var anchorLocationValidity = AnchorLocation.CheckValidity(linearFeatures);
            var finalLocationValidity  =  FinalLocation.CheckValidity(linearFeatures);

            // A failure in the final location is returned unchanged and takes priority over any
            // anchor failure.
            switch (finalLocationValidity)
            {
            case LocationValidity.InvalidPoint:
            case LocationValidity.OffsetPointOnly:
            case LocationValidity.FeatureDoesNotExist:
            case LocationValidity.InvalidStation:
            case LocationValidity.InvalidStationOffsetCombination:
            case LocationValidity.PointsDoNotMatch:
            case LocationValidity.LocationIsNull:
                return finalLocationValidity;
            default:
                break;
            }

            // Every listed anchor failure is folded into InvalidAnchorPoint, so callers cannot
            // tell which anchor check failed.
            switch (anchorLocationValidity)
            {
            case LocationValidity.InvalidPoint:
            case LocationValidity.OffsetPointOnly:
            case LocationValidity.FeatureDoesNotExist:
            case LocationValidity.InvalidStation:
            case LocationValidity.InvalidStationOffsetCombination:
            case LocationValidity.PointsDoNotMatch:
            case LocationValidity.LocationIsNull:
                return LocationValidity.InvalidAnchorPoint;
            default:
                break;
            }
            // Both parts passed the listed checks, so each is resolved into a SimpleLocation
            // against linearFeatures, and the resulting ComplexLocation's Offset is compared with
            // the stored value.
            var complexLocation = new ComplexLocation
                                    {
                                        AnchorLocation = new SimpleLocation(linearFeatures, AnchorLocation, true),
                                        FinalLocation  = new SimpleLocation(linearFeatures, FinalLocation, true)
                                    };
            // Offsets within 0.001 count as equal, so 12.3455 stored against 12.3458 computed is
            // accepted; a wider gap gives ComplexOffsetDoesNotMatch.
            if (Math.Abs(complexLocation.Offset - Offset) > 0.001) 
                return LocationValidity.ComplexOffsetDoesNotMatch;
            // Reached only when neither part hit a listed failure and the two offsets agree within
            // tolerance.
            return LocationValidity.Ok;
        }
    }
}
