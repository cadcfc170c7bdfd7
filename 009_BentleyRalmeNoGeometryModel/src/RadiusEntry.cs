using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Formatting;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.GeometryModel
  {
  /// <summary>
  ///   An entry class for <see cref="RadiusParameter"/>.
  /// </summary>
  /// <remarks>
  ///   This class is used when the user needs to enter an arc's radius length.
  /// </remarks>
  /// 
  public class RadiusEntry : DistanceEntry
    {
    internal static void Register (IECSchema schema)
      {
      // Registers the class with the schema using a factory that calls the protected parameterless
      // constructor.
      ModelRelationshipInfoInstance.AddClass<RadiusEntry> (schema, () => new RadiusEntry ());
      }

    /// <summary>
    ///   Used for serialization purposes.
    /// </summary>
    /// 
    protected RadiusEntry ()
      : base ()
      {
      }

    internal static RadiusEntry Create ()
      {
      return new RadiusEntry ();
      }

    /// <summary>
    /// Constructor.
    /// </summary>
    /// 
    protected RadiusEntry (Entity referencedEntity, int format)              : base (referencedEntity, format)                    {}

    /// <summary>
    /// Constructor.
    /// </summary>
    /// 
    protected RadiusEntry (Entity referencedEntity, int format, bool holdParameter) : base (referencedEntity, format, holdParameter) {}

    /// <summary>
    /// Initializes a new instance of the <see cref="RadiusEntry" /> class.
    /// </summary>
    /// <param name="distance"></param>
    /// 
    public RadiusEntry (double distance)                                     : base (new RadiusParameter (distance), 0)           {}

    /// <summary>
    /// Initializes a new instance of the <see cref="RadiusEntry" /> class.
    /// </summary>
    /// <param name="distance"></param>
    /// <param name="format"></param>
    /// 
    internal RadiusEntry (double distance, int format) : base (new RadiusParameter (distance), format) {}

    /// <summary>
    /// Initializes a new instance of the <see cref="RadiusEntry" /> class.
    /// </summary>
    /// <param name="parameter"></param>
    /// 
    internal RadiusEntry (RadiusParameter parameter)                         : base (parameter, 0)                                {}

    /// <summary>
    /// Initializes a new instance of the <see cref="RadiusEntry" /> class.
    /// </summary>
    /// <param name="parameter"></param>
    /// 
    internal RadiusEntry (RadiusParameter parameter, bool holdParameter)     : base (parameter, 0, holdParameter) {}

    /// <summary>
    /// Creates a RadiusEntry with an initial value for use on a UI dialog.
    /// </summary>
    /// <param name="initialValue">Initial Radius</param>
    /// <returns>A new RadiusEntry</returns>
    public static RadiusEntry CreateForUI(double initialValue)
    {
        return new RadiusEntry(initialValue);
    }

    /// <summary>
    /// Gets the <see cref="RadiusParameter"/>.
    /// </summary>
    public RadiusParameter Parameter
      {
      // Null when the referenced object is not a RadiusParameter.
      get { return ReferencedObject as RadiusParameter; }
      }

    /// <inheritdoc />
    public override Entry ShallowCopy ()
      {
      // The copy shares the same RadiusParameter and keeps the held state, so editing one entry's
      // radius changes the other.
      return Copy (true);
      }

    /// <inheritdoc />
    public override Entry DeepCopy ()
      {
      // The copy gets its own RadiusParameter built only from Distance, with the default held
      // state.
      return Copy (false);
      }

    private Entry Copy (bool preserveParameter)
      {
      RadiusEntry theCopy;
      if (preserveParameter)
        {
        theCopy = new RadiusEntry (Parameter, IsEntityHeld);
        }
      else
        {
        // Only the distance carries over to the new parameter.
        theCopy = new RadiusEntry (Parameter.Distance);
        }
      // The constructors above use format 0, so the source format must be copied over.
      theCopy.Format = Format;
      return theCopy;
      }

    internal void SetParameter (RadiusParameter parameter)
      {
      // Replaces the referenced parameter. Shallow copies keep referencing the previous one.
      SetReferencedObject (parameter);
      }
    }
  }
