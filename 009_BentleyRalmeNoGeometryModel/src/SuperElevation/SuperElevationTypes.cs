/*
 * Enumerations, one transition record and string constants describe superelevation cross sections:
 * the kind, side and application of a superelevation, overlap adjustment, transition curve shapes
 * and distance or slope constraints. TransitionData gathers one transition's settings as a mutable
 * struct, while the static classes hold text forms for transition types, unit names and pivot
 * codes.
 */
using Bentley.RalmeNo.Model;
using Bentley.Logging;

namespace Bentley.RalmeNo.GeometryModel.SuperElevation
{
    public enum SuperElevationType
    {
        Primary,
        Auxiliary
    }

    public enum SuperElevationSide
    {
        Left,
        Right
    }

    public enum SuperElevationApplication
    {
        None,
        Constant,
        FollowAdjacent
    }

    public enum SuperElevationOverlapAdjustmentType
    {
        None,
        Planar,
        Shorten,
        Slide,
        ReverseCrown,
        Custom,
    }

    // Note: Update the corresponding TransitionType string constants below if this enum is updated.
    public enum SuperElevationTransitionType
    {
        Linear,
        Parabolic,
        ReverseParabolic,
        ReverseBiquadratic,
        ReverseCubic,
        ReverseParabolicSymmetrical,
        ReverseParabolicNonSymmetrical1,
        ReverseParabolicNonSymmetrical2
    }

    public enum SuperElevationDistanceConstraintType
    {
        /// <summary>
        /// None comes first and so has value 0, which means a default or unset field of this type
        /// reads as None.
        /// </summary>
        None,
        DistanceOffset,
        VectorSlope
    }

    public enum SuperElevationSlopeConstraintType
    {
        None,
        CrossSlope,
        MirrorCrossSlope,
        MatchSuperElevation,
        VectorSlope
    }

    public enum ShoulderRollupTransition
    {
        SpecifiedLength,
        MatchTransitionSlope
    }


    public enum UnitType
    {
        Meters,
        Foot,
        US_SurveyFoot
    }

    public enum VariableType
    {
        StringVariable,
        IntegerVariable,
        DoubleVariable,
        BooleanVariable
    }


    //--------------------------------------------------------
    // Structures used by SuperElevation Cross Section
    //--------------------------------------------------------
    public struct TransitionData
    {
        /// <summary>
        /// In a default TransitionData every number is 0 and every flag false, TransitionType reads
        /// as Linear, both constraint types read as None, and the four parent strings are null.
        /// </summary>
        public SuperElevationTransitionType TransitionType;
        public RDSuperPointType PointType;
        public double Station;
        public double Value;
        public double NonLinearCurveLength;
        /// <summary>
        /// The flag is kept separately from DistanceConstraintType, so code reading the record
        /// should check both; the same holds for IsSlopeConstrained and SlopeConstraintType.
        /// </summary>
        public bool IsDistanceConstrained;
        public SuperElevationDistanceConstraintType DistanceConstraintType;
        public double DistanceConstraintValue;
        public bool IsLeftPivot;
        public bool IsSlopeConstrained;
        public SuperElevationSlopeConstraintType SlopeConstraintType;
        public double SlopeConstraintValue;
        public string DistanceConstraintParent1;
        public string DistanceConstraintParent2;
        public string SlopeConstraintParent1;
        public string SlopeConstraintParent2;
    };

    /// <summary>
    /// These texts contain spaces, so they do not equal the enum member names; for example,
    /// SuperElevationTransitionType.ReverseParabolic.ToString() gives "ReverseParabolic", not
    /// "Reverse Parabolic".
    /// </summary>
    public static class TransitionType
    {
        public const string Linear = "Linear";
        public const string Parabolic = "Parabolic";
        public const string ReverseParabolic = "Reverse Parabolic";
        public const string ReverseBiquadratic = "Reverse Biquadratic";
        public const string ReverseCubic = "Reverse Cubic";
        public const string ReverseParabolicNonsymmetrical1 = "Reverse Parabolic Nonsymmetrical 1";
        public const string ReverseParabolicNonsymmetrical2 = "Reverse Parabolic Nonsymmetrical 2";
        public const string ReverseParabolicSymmetrical = "Reverse Parabolic Symmetrical";
    }


    /// <summary>
    /// These texts differ from the UnitType member names in case and spelling, such as
    /// US_SurveyFoot against "US survey foot", so they cannot be produced by the enum's ToString().
    /// </summary>
    public static class UnitName
    {
        public const string Meters = "meter";
        public const string USSurveyFoot = "US survey foot";
        public const string Foot = "foot";
    }


    /// <summary>
    /// The pivot codes are digit strings, not integers, so they compare as text: "0" matches, but 0
    /// or "00" does not.
    /// </summary>
    internal static class XmlPivotType
    {
        public const string Crown = "0";
        public const string Inside = "1";
        public const string Outside = "2";
        public const string Left = "3";
        public const string Right = "4";
        public const string DividedInside = "5";
        public const string Centerline = "6";
    }

}
