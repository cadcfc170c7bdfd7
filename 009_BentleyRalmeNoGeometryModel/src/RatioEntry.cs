using System;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel
	{
	/// <summary>
	/// The <see cref="RatioEntry"/> provides convenient access to instances of <see cref="RatioParameter"/> .
	/// </summary>
	[ValueProvider(typeof(Ratio))]
	public class RatioEntry : Entry, IValueProvider<Ratio>, IValueProvider, IComparable
		{
		/// <summary>
		/// Registers the class with the schema through a factory that calls the parameterless
		/// constructor. An entry built that way has no RatioParameter until one is referenced, so
		/// Parameter and Value depend on that happening first.
		/// </summary>
		internal static void Register (IECSchema schema)
			{
			ModelRelationshipInfoInstance.AddClass<RatioEntry> (schema, () => new RatioEntry ());
			}

		/// <summary>
		/// Constructor for CIF<see cref="ModelRelationshipInfoInstance"/>s
		/// </summary>
		protected RatioEntry ()
			{
			}

		/// <summary>
		/// Constructor for CIF<see cref="ModelRelationshipInfoInstance"/>s
		/// </summary>
		/// <returns>A <see cref="RatioEntry"/>.</returns>
		internal static RatioEntry Create ()
			{
			return new RatioEntry ();
			}

		#region RatioEntry
		/// <summary>
		/// Initializes a new instance of the <see cref="RatioEntry"/> class.
		/// </summary>
		/// <param name="ratio">A <see cref="Ratio"/> representing the intended value.</param>
		internal RatioEntry (Ratio ratio)
			: base (new RatioParameter (ratio), true)
			{
			}
		#endregion

		#region RatioEntry
		/// <summary>
		/// Initializes a new instance of the <see cref="RatioEntry"/> class.
		/// </summary>
		/// <param name="parameter">A <see cref="RatioParameter"/>.</param>
		internal RatioEntry (RatioParameter parameter)
			: base (parameter, true)
			{
			}
		#endregion

		#region RatioEntry
		/// <summary>
		/// Initializes a new instance of the <see cref="RatioEntry"/> class.
		/// </summary>
		/// <param name="parameter">A <see cref="RatioParameter"/>.</param>
		/// <param name="holdParameter">If this flag is specified then <paramref name="parameter"/> will become the property's value; otherwise a copy will be made.</param>
		internal RatioEntry (RatioParameter parameter, bool holdParameter)
			: base (parameter, holdParameter)
			{
			}

		#endregion

        /// <summary>
        /// Static GridlocUI specific method for backwards compatability that creates instances of <see cref="RatioEntry"/> class.
        /// </summary>
        /// <param name="ratioValue">A <see cref="Ratio"/> representing the intended value.</param>
        /// <returns>A new instance of the <see cref="RatioEntry"/> class.</returns>
        /// <remarks>Developed for GridlocUI, do not use.</remarks>
        public static RatioEntry CreateForUI (Ratio ratioValue)
            {
            return new RatioEntry (ratioValue);
            }

        #region Parameter

        /// <summary>
		/// Gets the <see cref="RatioParameter"/> represented by this <see cref="RatioEntry"/>.
		/// </summary>
		/// <value>The<see cref="RatioParameter"/> represented by this <see cref="RatioEntry"/>.</value>
		public RatioParameter Parameter
			{
			// Returns null when the referenced object is missing or is not a RatioParameter.
			get { return ReferencedObject as RatioParameter; }
			}
		#endregion

		#region Value

		/// <summary>
		/// Gets or sets the value of the <see cref="RatioParameter"/>.
		/// </summary>
		/// <value>The <see cref="Ratio"/> value.</value>
		public Ratio Value
			{
			// Both accessors dereference the cast result directly, so they throw
			// NullReferenceException when the referenced object is not a RatioParameter.
			get { return (ReferencedObject as RatioParameter).Ratio; }
			set { (ReferencedObject as RatioParameter).Ratio = value; }
			}
		#endregion


		#region IDuplicable Members

		/// <summary>
		/// Shallow copy this <see cref="RatioEntry"></see>.
		/// </summary>
		/// <returns>Another RatioEntry object.</returns>
		public override Entry ShallowCopy ()
			{
			// Copy is virtual, so a subclass that overrides it gets copies of its own type from
			// ShallowCopy and DeepCopy.
			return Copy (true); ;
			}

		/// <summary>
		/// Makes a deep copy of this <see cref="RatioEntry"></see>.
		/// </summary>
		/// <returns>A <see cref="RatioEntry"></see>.</returns>
		public override Entry DeepCopy ()
			{
			return Copy (false);
			}

		/// <summary>
		/// Assigns this object to another.
		/// </summary>
		/// <param name="assignFrom">The entity from which the assignment is made.</param>
		protected override void Assign (object assignFrom)
			{
			base.Assign (assignFrom);
			}
		#endregion

		#region Copy

		/// <summary>
		/// Copies another object to this object.
		/// </summary>
		/// <param name="preserveParameter">Indicates whether a shallow copy is being performed.</param>
		/// <returns>A shallow copy of another <see cref="RatioEntry"/>.</returns>
		protected virtual Entry Copy (bool preserveParameter)
			{
			// A deep copy builds a fresh RatioParameter from the Ratio value and holds it. A
			// shallow copy shares this entry's parameter object and keeps the same held flag, so a
			// change made through either entry shows in both.
			if (!preserveParameter)
				return new RatioEntry (Parameter.Ratio);
			else
				return new RatioEntry (Parameter, IsEntityHeld);
			}

		#endregion

		#region IComparable Members

		/// <summary>
		/// Compares the current instance with another object of the same type and returns an integer that indicates whether the current instance precedes, 
		/// follows, or occurs in the same position in the sort order as the other object.
		/// </summary>
		/// <param name="obj">An object to compare with this instance.</param>
		/// <returns>A signed integer that indicates the relative values of this instance and the other parameter, as shown in the following table.</returns>
		/// <remarks>Less than zero: This instance precedes the other in the sort order.
		/// <para>Zero: This instance occurs in the same position in the sort order as the other.</para>
		/// <para>Greater than zero: This instance follows the other in the sort order. Null is considered to be less than any instance, that is, any instance comes after a null instance.</para></remarks>
		int IComparable.CompareTo (object obj)
			{
			// Entries are ordered only by DecimalRatio, so two ratios with the same decimal value
			// compare as equal whatever their form.
			RatioEntry ratioEntry = obj as RatioEntry;
			if (ratioEntry != null)
				return Value.DecimalRatio.CompareTo (ratioEntry.Value.DecimalRatio);
			// Anything that is not a RatioEntry, including null, yields -1, so this instance sorts
			// before it.
			return -1;
			}

		#endregion

		#region IValueProvider Members

		Type IValueProvider.ValueClrType
			{
			get { return typeof (Ratio); }
			}

		object IValueProvider.ValueAsObject
			{
			get { return Value; }
			// The cast throws InvalidCastException for a value that is not a Ratio.
			set { Value = (Ratio)value; }
			}

		#endregion

		}
	}
