/*
 * Derives a direction value from two 2D point entities: the start and end points are stored as
 * mandatory references, ConstructTarget wraps the direction of the start-to-end vector in a new
 * DirectionParameter, and CheckIntegrity adds checks for both points to the base target check.
 */
namespace Bentley.RalmeNo.GeometryModel
  {
  public class DirectionParameterToPointEntity2dRule : DirectionParameterRule
    {
    private enum ReferenceTag : int
      {
      StartReferencedPointEntity2d = 0, EndReferencedPointEntity2d = 1
      }

    protected DirectionParameterToPointEntity2dRule() { }
    internal static DirectionParameterToPointEntity2dRule Create ()
      { return new DirectionParameterToPointEntity2dRule (); }

    public DirectionParameterToPointEntity2dRule (PointEntity2d startReferencePnt2d, PointEntity2d endReferencePnt2d)
      {
      AddMandatoryReferenceEntity ((uint) ReferenceTag.StartReferencedPointEntity2d, startReferencePnt2d);
      AddMandatoryReferenceEntity ((uint) ReferenceTag.EndReferencedPointEntity2d, endReferencePnt2d);
      }

    /// <summary>
    /// Builds a new parameter on every call from the current point coordinates; it doesn't touch
    /// the stored target.
    /// </summary>
    public override DirectionParameter ConstructTarget()
      {
      return new DirectionParameter (ComputeDirection ());
      }

    public PointEntity2d StartReferencePoint { get { return GetReferenceEntity<PointEntity2d> ((uint) ReferenceTag.StartReferencedPointEntity2d); } }

    public PointEntity2d EndReferencePoint { get { return GetReferenceEntity<PointEntity2d> ((uint) ReferenceTag.EndReferencedPointEntity2d); } }

    /// <summary>
    /// Calls the base check first, so a missing target and missing points are all logged in one
    /// report.
    /// </summary>
    protected override void CheckIntegrity (Bentley.RalmeNo.Objects.ModelIntegrityReport report)
      {
      base.CheckIntegrity (report);
      if (StartReferencePoint == null)
        {
        report.AddLog (true, this, " : Missing StartReferencePoint.");
        }
      if (EndReferencePoint == null)
        {
        report.AddLog (true, this, " : Missing EndReferencePoint.");
        }
      }

    /// <summary>
    /// Reads both points' coordinates, so both references must be present; the vector runs from
    /// start to end, so swapping the points reverses the vector passed to the helper.
    /// </summary>
    private double ComputeDirection()
      {
      GeometryNET.DPoint3d startPnt = StartReferencePoint.Coordinates;
      GeometryNET.DPoint3d endPnt = EndReferencePoint.Coordinates;
      GeometryNET.DVector3d startToEndVector = new GeometryNET.DVector3d (startPnt, endPnt);
      return LinearGeometry.Helper.GetVectorDirection (startToEndVector);
      }

    protected override Bentley.RalmeNo.Objects.RuleManagement.RuleEvaluationReport Evaluate (Bentley.RalmeNo.Objects.IObjectTracker objectSpace, System.Collections.Generic.IEnumerable<Bentley.RalmeNo.Objects.ObjectChangeInfo> changeEvents, Bentley.RalmeNo.Objects.DependencyCycleInfo info)
      {
      return new Objects.RuleManagement.RuleEvaluationReport ();
      }

    }
  }
