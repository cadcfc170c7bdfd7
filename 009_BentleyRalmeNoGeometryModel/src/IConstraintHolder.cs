namespace Bentley.RalmeNo.GeometryModel
    {
    /// <summary>
    /// A rule that holds the construction constraint its target is built in (the reverse transition controller asks a
    /// rule for it).
    /// </summary>
    public interface IConstraintHolder
        {
        ConstructionConstraint TargetTwoDSpace { get; }
        }
    }
