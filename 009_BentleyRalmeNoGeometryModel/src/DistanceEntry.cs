namespace Bentley.RalmeNo.GeometryModel
{
    using Bentley.RalmeNo.Formatting;
    using Bentley.RalmeNo.Model;
    using Bentley.RalmeNo.Objects;
    using Bentley.RalmeNo.Objects.Data;
    using Bentley.RalmeNo.Objects.RuleManagement;
    using Bentley.ECObjects.Instance;
    using Bentley.ECObjects.Schema;
    using Bentley.ECObjects.XML;
    using Bentley.EC.Persistence;
    using Bentley.EC.Persistence.Management;
    using Bentley.EC.Persistence.Query;
    using Bentley.GeometryNET;
    using System;
    using System.Linq;

		/// <summary>
		/// Distance entry whose value lives in a referenced DistanceParameter and whose Format
		/// integer is stored as a schema property, so it survives persistence.
		/// </summary>
		[Serializable]
		public class DistanceEntry : BaseDoubleEntry, IFormatFlagsProvider
		{
			//Schema property names for distance entries loaded from the DAL
			private const string PROP_Format = "Format";

			#region Registration
			/// <summary>
			/// Register DistanceEntry with CIF so it can create parameterized object from ECInstance stored on database.
			/// </summary>
			/// <param name="schema">Distance entry schema</param>
			internal static void Register(IECSchema schema)
			{
				//------------------ Distance Entry ------------
				//              ECClass.ECProperties
				// ModelRelationshipInfoInstance
				//              DistanceEntry
				// DistanceEntry.Format : Integer
				//              .Value - normal base property
				// ---------------------------------------------
				ModelRelationshipInfoInstance.AddClass<DistanceEntry>
					(
					schema,
					() => new DistanceEntry())
					.AddProperty(PROP_Format, ECObjects.ECObjects.IntegerType);
			}

			/// <summary>
			/// Construct DistanceEntry object.
			/// </summary>
			protected DistanceEntry() { }

			/// <summary>
			/// Factory used by registration; the entry has no referenced parameter until one is
			/// assigned, so Value would fail on a parameterless instance.
			/// </summary>
			internal static DistanceEntry Create()
			{
				return new DistanceEntry();
			}
			#endregion

			#region Constructors

			/// <summary>
			/// Always holds the referenced entity; use the overload with holdParameter when the
			/// entry must not keep the parameter alive.
			/// </summary>
			protected DistanceEntry(Entity referencedEntity, int format)
				: base(referencedEntity, true)
			{
				SetIntProperty(PROP_Format, format);
			}

			protected DistanceEntry(Entity referencedEntity, int format, bool holdParameter)
				: base(referencedEntity, holdParameter)
			{
				SetIntProperty(PROP_Format, format);
			}

			/// <summary>
			/// Create a distance entry.
			/// </summary>
			/// <param name="distance">Value of distance.</param>
			public DistanceEntry(double distance)
				: this(new DistanceParameter(distance), 0)
			{

			}

			/// <summary>
			/// Create a distance entry.
			/// </summary>
			/// <param name="distance">Value of distance.</param>
			/// <param name="format">Indicates how the distance is formatted in UI.</param>
			internal DistanceEntry(double distance, int format)
				: this(new DistanceParameter(distance), format)
			{

			}

			/// <summary>
			/// Create a distance entry with format = 0.
			/// </summary>
			/// <param name="parameter">Referenced distance parameter</param>
			internal DistanceEntry(DistanceParameter parameter)
				: this(parameter, 0) { }

			/// <summary>
			/// Create a distance entry with format = 0.
			/// </summary>
			/// <param name="parameter">Referenced distance parameter</param>
			/// <param name="holdParameter">true if the Distance Entry should hold on to the boundparameter</param>
			internal DistanceEntry(DistanceParameter parameter, bool holdParameter)
				: this(parameter, 0, holdParameter)
			{
				// Redundant with the chained constructor, which already sets Format to 0; harmless
				// because the value is the same.
				SetIntProperty(PROP_Format, 0);
			}


			#endregion

			#region CreateForUI Static Factory Methods

			/// <summary>
			/// Create a distance entry for UI purpose (does not register memory model).
			/// </summary>
			/// <param name="initialValue">Value of distance parameter.</param>
			public static DistanceEntry CreateForUI(double initialValue)
			{
				// Wraps the value in a fresh DistanceParameter, so a negative input is stored as
				// its absolute value.
				return new DistanceEntry(initialValue);
			}
			#endregion

			#region Value
			/// <summary>
			/// Get and set distance value.
			/// </summary>
			public override double Value
			{
				get
				{
					// Throws if the referenced object is missing or is not a DistanceParameter;
					// the setter behaves the same way.
					return (ReferencedObject as DistanceParameter).Distance;
				}
				set
				{
					(ReferencedObject as DistanceParameter).Distance = value;
				}
			} 
			#endregion

			#region IFormatFlagsProvider
			/// <summary>
			/// Get/Set the format flags value that should be used for Distance Entry
			/// </summary>
			int IFormatFlagsProvider.FormatFlags
			{
				get
				{
					return Format;
				}
				set
				{
					Format = value;
				}
			}
			#endregion

			#region properties

			/// <summary>
			/// Referenced DistanceParameter (may be null)
			/// </summary>
			public DistanceParameter DistanceParameter
			{
				get
				{
					return ReferencedObject as DistanceParameter;
				}
			}

			/// <summary>
			/// Format distance value.
			/// </summary>
			public int Format
			{
				get
				{
					return GetIntProperty(PROP_Format);
				}

				set
				{
					SetIntProperty(PROP_Format, value);
				}
			}
			#endregion

			#region Copy/Equality methods

			/// <summary>
			/// Base data is copied first, then Format; Format is only copied when the source is
			/// also a DistanceEntry.
			/// </summary>
			protected override void Assign(object assignFrom)
			{
				base.Assign(assignFrom);

				DistanceEntry theFromEntry = assignFrom as DistanceEntry;
				if (theFromEntry != null)
				{
					this.Format = theFromEntry.Format;
				}
			}

			/// <summary>
			/// Assigns data from fromEntry to this instance.
			/// </summary>
			/// <param name="fromEntry">From entry where we will pull all internal members from.</param>
			public void AssignFrom(DistanceEntry fromEntry)
			{
				Assign(fromEntry);
			}

			/// <summary>
			/// Create a new Distance entry based on "this" instance by using same EntityReference. This is a shallow copy.
			/// </summary>
			/// <returns></returns>
			public override Entry ShallowCopy()
			{
				return this.Copy(true);
			}

			/// <summary>
			/// Clone a Distance entry based on "this" instance by cloning the EntityReference. This is a deep copy.
			/// </summary>
			/// <returns></returns>
			public override Entry DeepCopy()
			{
				return this.Copy(false);
			}

			/// <summary>
			/// Format takes part in equality only when both sides are DistanceEntry, so entries
			/// differing only in Format are unequal.
			/// </summary>
			public override bool Equals(object obj)
			{
				bool equals = base.Equals(obj);
				DistanceEntry entry = obj as DistanceEntry;
				if (entry != null)
					return (entry.Format == this.Format) && equals;
				return equals;
			}

			public override int GetHashCode()
			{
				// Format is left out of the hash so equal entries still hash alike; entries
				// differing only in Format collide, which is allowed.
				return base.GetHashCode();
			}

		    #region helper methods

		    /// <summary>
		    /// Create a new Distance entry based on "this" instance and specify if it should hold on to the DistanceParameter.
		    /// </summary>
		    /// <returns></returns>
		    Entry Copy(bool preserveParameter)
		    {
		        // Shallow copy shares the same parameter and keeps the held flag; deep copy makes
		        // a new parameter from the distance value, so later changes to either copy do not
		        // reach the other.
		        DistanceEntry copiedEntry = preserveParameter ? new DistanceEntry(this.Parameter, IsEntityHeld) : new DistanceEntry(this.Parameter.Distance);
		        // Format is set after construction because both constructors used here reset it to
		        // 0.
		        copiedEntry.Format = this.Format;

		        return copiedEntry;
		    }

		    #endregion
		    #endregion

		    private DistanceParameter Parameter => ReferencedObject as DistanceParameter;

		    internal void SetParameter(DistanceParameter parameter)
			{
				this.SetReferencedObject(parameter);
			}
				
		}

     /// <summary>
		/// DistanceParameter holds a non-negative distance value.
		/// This parameter is very similar to DoubleParameter except DistanceParameter is an entity in the model.
		/// </summary>
		[Serializable]
		public class DistanceParameter : Parameter
		{
			#region Constructors
			/// <summary>
			/// Construct DistanceParameter object.
			/// </summary>
			protected DistanceParameter() { }

			/// <summary>
			/// Parameterless factory for registration and loading; the distance starts at 0.
			/// </summary>
			internal static DistanceParameter Create()
			{
				return new DistanceParameter();
			}
			/// <summary>
			/// Construct DistanceParameter object.
			/// </summary>
			/// <param name="distance">Distance value.</param>
			public DistanceParameter(double distance)
			{
				// Sign is dropped, so -2.5 is stored as 2.5; the setter keeps the same rule.
				this.m_distance = Math.Abs(distance);
			}
			#endregion


			#region Properties

			double m_distance;
			/// <summary>
			/// Get and set distance value. The value is stored as an absolute value.
			/// </summary>
			public double Distance
			{
				get
				{
					return this.m_distance;
				}
				set
				{
					this.m_distance = Math.Abs(value);
				}
			} 
			#endregion

		}
}
