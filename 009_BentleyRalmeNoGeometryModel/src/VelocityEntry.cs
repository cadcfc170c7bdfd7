using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Formatting;
using System;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.GeometryModel
  {
  /// <summary>
  ///   An entry class for <see cref="VelocityParameter"/>.
  /// </summary>
  /// <remarks>
  ///   This class is used when the user needs to enter a velocity value.
  /// </remarks> 
  public class VelocityEntry : BaseDoubleEntry
    {
    internal static void Register (IECSchema schema)
      {
      // Registers the class with the schema using a factory that calls the protected parameterless
      // constructor.
      ModelRelationshipInfoInstance.AddClass<VelocityEntry> (schema, () => new VelocityEntry ());
      }

    /// <summary>
    ///   Used for serialization purposes.
    /// </summary>
    /// 
    protected VelocityEntry ()
      : base ()
      {
      }

    internal static VelocityEntry Create ()
      {
      return new VelocityEntry ();
      }

    /// <summary>
    /// Passes true, the same position as holdParameter below, so entries built from a value or a
    /// parameter are held by default.
    /// </summary>
    internal VelocityEntry (double doubleValue) : base (new VelocityParameter (doubleValue), true)                { }

    internal VelocityEntry (VelocityParameter parameter) : base (parameter, true)                                 { }

    internal VelocityEntry (VelocityParameter parameter, bool holdParameter)     : base (parameter, holdParameter) { }

    /// <summary>
    /// Creates a VelocityEntry with an initial value for use on a UI dialog.
    /// </summary>
    /// <param name="velocityValue">Initial Velocity</param>
    /// <returns>A new VelocityEntry</returns>
    public static VelocityEntry CreateForUI(double velocityValue)
    {
        return new VelocityEntry(velocityValue);
    }

    /// <summary>
    /// Gets the <see cref="VelocityParameter"/>.
    /// </summary>
    public VelocityParameter Parameter
      {
      get { return ReferencedObject as VelocityParameter; }
      }

    /// <inheritdoc />
    public override Double Value
      {
      // Reads and writes go straight to the referenced VelocityParameter. Any other referenced
      // object throws NullReferenceException.
      get { return (ReferencedObject as VelocityParameter).Velocity; }
      set { (ReferencedObject as VelocityParameter).Velocity = value; }
      }

    /// <inheritdoc />
    public override Entry ShallowCopy ()
      {
      return Copy (true);
      }

    /// <inheritdoc />
    public override Entry DeepCopy ()
      {
      return Copy (false);
      }

    /// <summary>
    /// There is no format to copy here. A deep copy gets a new parameter from the velocity alone
    /// and is held by default. A shallow copy shares the parameter and its held state.
    /// </summary>
    private Entry Copy (bool preserveParameter)
      {
      if (!preserveParameter)
        {
        return new VelocityEntry (Parameter.Velocity);
        }

      return new VelocityEntry (Parameter, IsEntityHeld);
      }

    internal void SetParameter (VelocityParameter parameter)
      {
      // Replaces the referenced parameter. Shallow copies keep the previous one.
      SetReferencedObject (parameter);
      }
    }
  }
