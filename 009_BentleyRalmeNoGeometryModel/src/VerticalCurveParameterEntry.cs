using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Formatting;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.GeometryModel
  {
  /// <summary>
  ///   An entry class for <see cref="VerticalCurveParameter"/>.
  /// </summary>
  /// <remarks>
  ///   This class is used when the user needs to enter a vertical curve reference distance.
  /// </remarks>
  /// 
  public class VerticalCurveParameterEntry  : DistanceEntry
    {
    internal static void Register  (IECSchema schema)
      {
      // Registers the class with the schema using a factory that calls the protected parameterless
      // constructor.
      ModelRelationshipInfoInstance.AddClass<VerticalCurveParameterEntry> (schema, () => new VerticalCurveParameterEntry ());
      }

    /// <summary>
    ///   Used for serialization purposes.
    /// </summary>
    /// 
    protected VerticalCurveParameterEntry ()
      : base ()
      {
      }

    internal static VerticalCurveParameterEntry Create ()
      {
      return new VerticalCurveParameterEntry ();
      }

    /// <summary>
    /// Initializes a new instance of the <see cref="VerticalCurveParameterEntry" /> class.
    /// </summary>
    /// <param name="referencedEntity"></param>
    /// <param name="format"></param>
    /// 
    protected VerticalCurveParameterEntry (Entity referencedEntity, int format)
      : base (referencedEntity, format)
      {
      }

    /// <summary>
    /// Constructor.
    /// </summary>
    /// 
    protected VerticalCurveParameterEntry (Entity referencedEntity, int format, bool holdParameter) : base (referencedEntity, format, holdParameter) { }

    /// <summary>
    /// Initializes a new instance of the <see cref="VerticalCurveParameterEntry" /> class.
    /// </summary>
    /// <param name="distance"></param>
    /// 
    public VerticalCurveParameterEntry (double distance) : base (new VerticalCurveParameter (distance), 0) { }

    /// <summary>
    /// Initializes a new instance of the <see cref="VerticalCurveParameterEntry" /> class.
    /// </summary>
    /// <param name="distance"></param>
    /// <param name="format"></param>
    internal VerticalCurveParameterEntry (double distance, int format) : base (new VerticalCurveParameter (distance), format) { }

    internal VerticalCurveParameterEntry (VerticalCurveParameter parameter) : base (parameter, 0)                             { }

    internal VerticalCurveParameterEntry (VerticalCurveParameter parameter, bool holdParameter) : base (parameter, 0, holdParameter) { }

    /// <summary>
    /// Creates a VerticalCurveParameterEntry with an initial value for use on a UI dialog.
    /// </summary>
    /// <param name="verticalCurveParam">Vertical Curve Parameter</param>
    /// <returns>A new VerticalCurveParameterEntry</returns>
    public static VerticalCurveParameterEntry CreateForUI(double verticalCurveParam)
    {
        return new VerticalCurveParameterEntry(verticalCurveParam);
    }

    /// <summary>
    /// Gets the <see cref="VerticalCurveParameter"/>
    /// </summary>
    public VerticalCurveParameter Parameter
      {
      // Null when the referenced object is not a VerticalCurveParameter.
      get { return ReferencedObject as VerticalCurveParameter; }
      }

    /// <inheritdoc />
    public override Entry ShallowCopy ()
      {
      // The copy references the same VerticalCurveParameter and keeps the held state, so value
      // changes show in both entries.
      return Copy (true);
      }

    /// <inheritdoc />
    public override Entry DeepCopy ()
      {
      // The copy gets a new VerticalCurveParameter built only from Distance, with the default held
      // state.
      return Copy (false);
      }

    /// <inheritdoc />
    protected override void Assign (object assignFrom)
      {
      base.Assign (assignFrom);

      // Format is copied only from another VerticalCurveParameterEntry. Other sources leave it
      // unchanged.
      VerticalCurveParameterEntry other = assignFrom as VerticalCurveParameterEntry;
      if (other != null)
        {
        Format = other.Format;
        }
      }

    private Entry Copy (bool preserveParameter)
      {
      VerticalCurveParameterEntry theCopy;
      if (preserveParameter)
        {
        theCopy = new VerticalCurveParameterEntry (Parameter, IsEntityHeld);
        }
      else
        {
        theCopy = new VerticalCurveParameterEntry (Parameter.Distance);
        }
      // Both constructors above use format 0, so the source format is restored here.
      theCopy.Format = Format;
      return theCopy;
      }

    internal void SetParameter (VerticalCurveParameter parameter)
      {
      // Replaces the referenced parameter. Entries copied with ShallowCopy keep the old object.
      SetReferencedObject (parameter);
      }
    }
  }
