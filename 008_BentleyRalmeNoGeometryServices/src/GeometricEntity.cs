using Bentley.RalmeNo.LinearGeometry;

namespace Bentley.RalmeNo.Geometry.Services
{
    /// <summary>
    /// Base class for a geometric entity 
    /// </summary>
    public abstract class GeometricEntity
    {
        /// <summary>
        /// The elevation used when an entity is invalid
        /// </summary>
        public const double InvalidElevation = 1E-99;

        /// <summary>
        /// Gets or sets the entity name
        /// </summary>
        public abstract string Name { get; set; }

        /// <summary>
        /// Gets or sets the entity description
        /// </summary>
        public abstract string Description { get; set; }

        /// <summary>
        /// The name of the feature from which this entity was constructed
        /// </summary>
        public abstract string Feature { get; set; }

        /// <summary>
        /// Gets an optional ID used to refer to the entity - often used to look up
        /// an entity from a GeometryModel
        /// </summary>
        public virtual string ID { get { return Name; } }

        /// <summary>
        /// Gets the type of the entity
        /// </summary>
        public abstract GeometricEntityType GeometricType { get; }

        /// <summary>
        /// Gets a value indicating of starting station is adjusted for cant.
        /// </summary>
        public virtual bool StartStationAdjustedCant 
        {
            // The base getter always reports no cant adjustment, so callers only see true from an
            // override, whatever cant tables the entity holds.
            get 
            {
                return false;
            }
        }

        /// <summary>
        /// Gets the native object of the underlying Geometry model implementation
        /// </summary>
        public abstract object NativeObject { get; }
    }

    /// <summary>
    /// Abstract base class wrapping an unknown entity (unreadable, unsupported or corrupt)
    /// </summary>
    public abstract class UnsupportedEntity : GeometricEntity
    {
        /// <summary>
        /// Reason the geometry is unsupported by the Alignments API
        /// </summary>
        public enum UnsupportedReason
        {
            /// <summary>
            /// The geometry is corrupt
            /// </summary>
            Corrupted = 0,

            /// <summary>
            /// The geometry is unsupported
            /// </summary>
            Unsupported = 1,

            /// <summary>
            /// The geometry is not geometric
            /// </summary>
            NonGeometric = 2
        }

        /// <summary>
        /// Reason entity is unsupported
        /// </summary>
        public abstract UnsupportedReason Reason { get; }
    }

    /// <summary>
    /// Describes a linear element (linestring) associated with an alignment
    /// </summary>
    public abstract class PlanLinearEntity : GeometricEntity
    {
        /// <summary>
        /// Gets the geometry of the entity
        /// </summary>
        public abstract LinearElement Geometry { get; }

        /// <summary>
        /// Sets the geometry of the entity
        /// </summary>
        /// <param name="value">The geometry value</param>
        public abstract void SetGeometry(LinearElement value);
    }

    /// <summary>
    /// Defines a horizontal geometric alignment
    /// </summary>
    public abstract class HorizontalAlignment : PlanLinearEntity
    {
        /// <summary>
        /// Get/set the stationing for the roadway
        /// </summary>
        public abstract Stationing Stationing { get; set; }
    }

    /// <summary>
    /// Describes a linear element (linestring) which is a component of an alignment - typically a '2D' geopath with an optional start station
    /// </summary>
    public abstract class HorizontalAlignmentComponent : PlanLinearEntity
    {
    }

    /// <summary>
    /// Describes a profile (vertical profile)
    /// </summary>
    public abstract class VerticalAlignment : GeometricEntity
    {
        /// <summary>
        /// Gets the geometry of the vertical alignment
        /// </summary>
        public abstract ProfileElement Geometry { get; }

        /// <summary>
        /// Gets or sets the roadway stationing
        /// </summary>
        public abstract Stationing Stationing { get; set; }

        /// <summary>
        /// The associated horizontal alignment.  May be a compound alignment or portion (design story).
        /// </summary>
        public abstract GeometricEntity AssociatedEntity { get; }
    }

    /// <summary>
    /// Abstract base class wrapping an vertical entity (unreadable, unsupported or corrupt)
    /// </summary>
    public abstract class UnsupportedVerticalEntity : VerticalAlignment
    {
        /// <summary>
        /// Defines reasons an geometry is unsupported by the Alignments API
        /// </summary>
        public enum UnsupportedReason
        {
            /// <summary>
            /// The geometry is corrupt
            /// </summary>
            Corrupted = 0,

            /// <summary>
            /// The geometry is unsupported
            /// </summary>
            Unsupported = 1,

            /// <summary>
            /// The geometry is not geometric
            /// </summary>
            NonGeometric = 2
        }

        /// <summary>
        /// Reason entity is unsupported
        /// </summary>
        public abstract UnsupportedReason Reason { get; }
    }

    /// <summary>
    /// Compound alignment represents a complex geometric horizontal alignment composed of one or more elements
    /// </summary>
    public abstract class CompoundAlignment : HorizontalAlignment
    {
        /// <summary>
        /// Gets the default vertical profile of the compound alignment
        /// </summary>
        public abstract VerticalAlignment DefaultVertical { get; }

        /// <summary>
        /// Gets the vertical alignment profiles associated with a compound alignment
        /// </summary>
        public abstract System.Collections.Generic.List<VerticalAlignment> Verticals { get; }

        /// <summary>
        /// Gets the SpeedTable associated with this compound alignment
        /// </summary>
        public abstract SpeedTable SpeedTable { get; }

        /// <summary>
        /// Gets the cants associated with the compound horizontal alignment
        /// </summary>
        public abstract System.Collections.Generic.IEnumerable<CantAlignment> Cants { get; }
    }

    /// <summary>
    /// Describes a horizontal parcel 
    /// </summary>
    public abstract class ParcelEntity : PlanLinearEntity
    {

    }

    /// <summary>
    /// Describes a horizontal survey monument
    /// </summary>
    public abstract class SurveyStationEntity : PlanLinearEntity
    {

    }

    /// <summary>
    /// Describes a point list (cloud or swarm) entity
    /// </summary>
    public abstract class PointListEntity : GeometricEntity
    {
        /// <summary>
        /// Gets the coordinates of the point list
        /// </summary>
        public abstract Bentley.GeometryNET.DPoint3d[] Coordinates { get; }

        /// <summary>
        /// Sets the point list entries
        /// </summary>
        /// <param name="value">The entry value</param>
        public abstract void SetCoordinates(Bentley.GeometryNET.DPoint3d[] value);
    }

    /// <summary>
    /// Describes an Design Speed entity
    /// </summary>
    public abstract class SpeedTable : GeometricEntity
    {
        /// <summary>
        /// The name of the parent object that this speed table applies to.
        /// </summary>
        public abstract string ParentName { get; }

        /// <summary>
        /// The available speed table entries.  Speed is in m/s.
        /// </summary>
        public abstract System.Collections.Generic.IEnumerable<SpeedEntry> Entries { get; }

        /// <summary>
        /// Speed table entry which applied between start and end stations.
        /// </summary>
        public class SpeedEntry
        {
            /// <summary>
            /// Station at which the speed applies.
            /// </summary>
            public double Station;

            /// <summary>
            /// Speed in m/s
            /// </summary>
            public double Speed;
        }
    }

    /// <summary>
    /// Describes a Cant entity.
    /// </summary>
    public abstract class CantAlignment : GeometricEntity
    {
        /// <summary>
        /// The name of the parent calignment/compound that this entity applies to.
        /// </summary>
        public abstract string ParentName { get; }

        /// <summary>
        /// Default gauge length in m
        /// </summary>
        public virtual double Gauge { get { return 1.5; } }

        /// <summary>
        /// Default equilibrium constant in m/s^2
        /// </summary>
        public virtual double EquilibriumConstant { get { return 10.14; } }

        /// <summary>
        /// Default axis of rotation for applied cant.
        /// </summary>
        public virtual CantCalculator.RotateAbout RotationPoint { get { return default(CantCalculator.RotateAbout); } }

        /// <summary>
        /// The available entries in the cant table.
        /// </summary>
        public abstract System.Collections.Generic.IEnumerable<CantPoint> Points { get; }

        /// <summary>
        /// Convenience function for accessing cant point information.
        /// </summary>
        public class CantPoint
        {
            /// <summary>
            /// Station along the parent horizontal alignment in meters.
            /// </summary>
            public double Station;

            /// <summary>
            /// Applied cant at this station in m.  Positive cant values indicate rotation about the inside rail.   Sign of cant in output arrays matches convention of roadway/alignment orientation.  (Positive y offset means negative cant).
            /// </summary>
            public double AppliedCant;

            /// <summary>
            /// The design speed at this station in meters/second.
            /// </summary>
            public double DesignSpeed;

            /// <summary>
            /// Indicates whether this cant point is adverse.
            /// </summary>
            public bool Adverse;

            /// <summary>
            /// Scissors crossing of cant
            /// </summary>
            public bool Scissors;
        }

        /// <summary>
        /// Indicates if a gauge was assigned to this particular entity
        /// </summary>
        /// <returns>The result</returns>
        public virtual bool HasGauge()
        {
            // False tells callers that Gauge is only the class default of 1.5 m. An override that
            // returns an entity-specific gauge should also override this to return true, or
            // callers cannot tell an assigned gauge from the default.
            return false;
        }

        /// <summary>
        /// Indicates if an EquilibriumConstant was assigned to this particular entity
        /// </summary>
        /// <returns>The result</returns>
        public virtual bool HasEquilibriumConstant()
        {
            // This pairs with EquilibriumConstant the way HasGauge pairs with Gauge. False means
            // the reported value is the shared default of 10.14 m/s^2, not a value stored on this
            // entity.
            return false;
        }

        /// <summary>
        /// Indicates if an RotationPoint was assigned to this particular entity
        /// </summary>
        /// <returns>The result</returns>
        public virtual bool HasRotationPoint()
        {
            // False means RotationPoint is default(CantCalculator.RotateAbout), the enum member
            // whose value is zero, and not a value assigned to this entity.
            return false;
        }
    }

    /// <summary>
    /// Describes a text geometric element
    /// </summary>
    public abstract class TextEntity : GeometricEntity
    {
        /// <summary>
        /// Stores information about a text item
        /// </summary>
        public class Info
        {
            /// <summary>
            /// Info is a plain mutable holder with no validation. A new instance has a zero point,
            /// zero height, zero angle and null text until each is set.
            /// </summary>
            private Bentley.GeometryNET.DPoint3d point;
            /// <summary>
            /// There is no range check, so zero or negative heights are stored as given.
            /// </summary>
            private double height;
            /// <summary>
            /// The angle is stored as given without normalization, so values beyond one full turn
            /// are kept unchanged.
            /// </summary>
            private double angle;
            /// <summary>
            /// Text stays null until assigned, so readers of Text must handle null as well as
            /// empty.
            /// </summary>
            private string text;

            /// <summary>
            /// Gets or sets the 3d Location of the text
            /// </summary>
            public Bentley.GeometryNET.DPoint3d Point
            {
                get { return point; }
                set { point = value; }
            }

            /// <summary>
            /// Gets or sets the text value
            /// </summary>
            public string Text
            {
                get { return text; }
                // Any string, including null or empty, is accepted. Info never trims or checks it.
                set { text = value; }
            }

            /// <summary>
            /// Gets or sets the display text height in wc
            /// </summary>
            public double Height
            {
                get { return height; }
                set { height = value; }
            }

            /// <summary>
            /// Gets or sets the angle measured from x axis
            /// </summary>
            public double Angle
            {
                get { return angle; }
                set { angle = value; }
            }
        }

        /// <summary>
        /// Gets the text element infos for this instance
        /// </summary>
        public abstract Info[] Text { get; }

        /// <summary>
        /// Sets the text element info values
        /// </summary>
        /// <param name="value">The element info value</param>
        public abstract void SetText(Info[] value);
    }
}
