/*
 * Places a 2D point at a distance along, and an offset from, one 2D linear entity's base geometry.
 * Distance and offset are stored as entries under EntryTag keys, and the linear entity is the sole
 * mandatory reference. Two settings decide how ConstructTarget reads the entries. The distance
 * type chooses between an absolute length and a ratio of the element's length. The offset-fixed
 * flag chooses between the stored offset and one measured from the target's current position.
 */
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects;
using Bentley.Logging;
using Bentley.ECSystem.Logging;

namespace Bentley.RalmeNo.GeometryModel
  {
  public class Pnt2dToLinElemPositionOffsetRule : BasePointEntity2dRule
    {
    /// <summary>
    /// Absolute takes the distance entry as a length; Ratio multiplies it by the base geometry's
    /// length.
    /// </summary>
    public enum DistanceType { Absolute, Ratio }

    public enum EntryTag : int { DistanceAlong = 0, Offset = 1 }

    private enum ReferenceTag : int
      {
      ReferencedLinearElement = 0
      }

    private ILogger m_logger;
    /// <summary>
    /// When false, the offset entry is ignored and the offset is re-measured from the target's
    /// current coordinates.
    /// </summary>
    private bool m_offsetFixed = false;

    /// <summary>
    /// Defaults to Ratio, but the DistanceEntry constructors override it to Absolute.
    /// </summary>
    private OptionEntry<DistanceType> m_distanceType = new OptionEntry<DistanceType>(DistanceType.Ratio);

    protected Pnt2dToLinElemPositionOffsetRule()
       {
       }
    internal static Pnt2dToLinElemPositionOffsetRule Create()
       { return new Pnt2dToLinElemPositionOffsetRule(); }

    /// <summary>
    /// DistanceEntry overloads always use an absolute distance and a fixed offset; the factory
    /// variant builds a new target with CreateGeometry, and the target variant updates the given
    /// one.
    /// </summary>
    public Pnt2dToLinElemPositionOffsetRule (LinearEntity2d referenceLinElem, DistanceEntry distanceAlong, DistanceEntry offset, IPointEntity2dFactory factory)
      {
      AddMandatoryReferenceEntity ((uint) ReferenceTag.ReferencedLinearElement, referenceLinElem);
      AddEntry((uint)EntryTag.DistanceAlong, distanceAlong);
      AddEntry((uint)EntryTag.Offset, offset);
      m_distanceType.Value = DistanceType.Absolute;
      m_offsetFixed = true;
      CreateGeometry (factory);
      }

    public Pnt2dToLinElemPositionOffsetRule(LinearEntity2d referenceLinElem, DistanceEntry distanceAlong, DistanceEntry offset, PointEntity2d target)
       : base (target)
      {
      AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedLinearElement, referenceLinElem);
      AddEntry((uint)EntryTag.DistanceAlong, distanceAlong);
      AddEntry((uint)EntryTag.Offset, offset);
      m_distanceType.Value = DistanceType.Absolute;
      m_offsetFixed = true;
      UpdateGeometry();
      }

    /// <summary>
    /// These overloads take the distance type and offset mode from the caller instead of forcing
    /// them.
    /// </summary>
    public Pnt2dToLinElemPositionOffsetRule(LinearEntity2d referenceLinElem, DistanceAlongEntry distanceAlong, OffsetEntry offset, OptionEntry<DistanceType> distanceType, bool isOffsetFixed, IPointEntity2dFactory factory)
      {
      AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedLinearElement, referenceLinElem);
      AddEntry((uint)EntryTag.DistanceAlong, distanceAlong);
      AddEntry((uint)EntryTag.Offset, offset);
      m_distanceType = distanceType;
      m_offsetFixed = isOffsetFixed;
      CreateGeometry(factory);
      }

    public Pnt2dToLinElemPositionOffsetRule(LinearEntity2d referenceLinElem, DistanceAlongEntry distanceAlong, OffsetEntry offset, OptionEntry<DistanceType> distanceType, bool isOffsetFixed, PointEntity2d target)
      : base(target)
      {
      AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedLinearElement, referenceLinElem);
      AddEntry((uint)EntryTag.DistanceAlong, distanceAlong);
      AddEntry((uint)EntryTag.Offset, offset);
      m_distanceType = distanceType;
      m_offsetFixed = isOffsetFixed;
      UpdateGeometry();
      }

    public DistanceEntry Offset { get { return (DistanceEntry)GetEntry((uint)EntryTag.Offset); } }
    public DistanceEntry Distance { get { return (DistanceEntry)GetEntry((uint)EntryTag.DistanceAlong); } }

    public bool IsOffsetFixed { get { return m_offsetFixed; } set { m_offsetFixed = value; } }

    public OptionEntry<DistanceType> DistanceTypeOption { get { return m_distanceType; } set { m_distanceType = value; } }

    public LinearEntity2d ReferenceLinearElement { get { return GetReferenceEntity<LinearEntity2d>((uint)ReferenceTag.ReferencedLinearElement); } }

    private ILogger Log
      {
      get
        {
        if (null == m_logger)
          {
          m_logger = LoggerManager.CreateLogger(GetType ().ToString ());
          }
        return m_logger;
        }
      }

    protected override GeometryNET.DPoint3d ConstructTarget()
      {
      double offsetValue;
      // A free offset keeps the target on its current side of the line and at its current distance
      // from it, while only the position along the line is recomputed.
      if (!m_offsetFixed)
        {
        // Compute Offset
        LinearPoint ptOnLine = ReferenceLinearElement.BaseGeometry.ProjectPointOnPerpendicular(TargetPointEntity2d.Coordinates, 0.0);
        // The signed perpendicular offset of the projection is taken.
        offsetValue = ptOnLine.Offset;
        } 
      else 
        {
        offsetValue = Offset.Value;
        }

      double distValue;
      // Ratio example: a base geometry 200 long with a distance value of 0.25 gives 200 * 0.25 =
      // 50 along the element.
      if (m_distanceType.Value == DistanceType.Ratio)
        {
        distValue = ReferenceLinearElement.BaseGeometry.Length * Distance.Value;
        }
      else
        {
        distValue = Distance.Value;
        }
      // Both the distance along and the offset are resolved before the point is taken from the
      // same base geometry.
      LinearPoint newPoint = ReferenceLinearElement.BaseGeometry.GetPointAtDistanceOffset(distValue, offsetValue, 0.0);
      return newPoint.Coordinates;
      }

    /// <summary>
    /// Logs each missing piece separately after the base checks.
    /// </summary>
    protected override void CheckIntegrity (Bentley.RalmeNo.Objects.ModelIntegrityReport report)
      {
      base.CheckIntegrity (report);
      if (ReferenceLinearElement == null)
        {
        report.AddLog (true, this, " : Missing ReferenceLinearElement.");
        }
      if (Distance == null)
        {
        report.AddLog (true, this, " : Missing Distance.");
        }
      if (Offset == null)
        {
        report.AddLog (true, this, " : Missing Offset.");
        }
      }
    }
  } // Bentley.RalmeNo.GeometryModel
