using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using System;

namespace Bentley.RalmeNo.GeometryModel
	{
	/// <summary>
	/// Listing IValueProvider again lets this class give its own explicit ValueClrType.
	/// ValueAsObject still maps to the explicit implementation inherited from RatioEntry.
	/// </summary>
	public class NaturalRatioEntry : RatioEntry, IValueProvider<Ratio>, IValueProvider
		{
		/// <summary>
		/// This hides RatioEntry.Register and does not chain to it. Each class must be registered
		/// separately, or the schema cannot create that type.
		/// </summary>
		internal static new void Register(IECSchema schema)
		{
			ModelRelationshipInfoInstance.AddClass<NaturalRatioEntry>(schema, () => new NaturalRatioEntry());
		}

		/// <summary>
		/// Constructor for CIF<see cref="ModelRelationshipInfoInstance"/>s.
		/// </summary>
		protected NaturalRatioEntry()
		{
		}

		/// <summary>
		/// Constructor for CIF<see cref="ModelRelationshipInfoInstance"/>s.
		/// </summary>
		/// <returns>A <see cref="NaturalRatioEntry"/>.</returns>
		internal new static NaturalRatioEntry Create()
		{
			// This hides RatioEntry.Create, so a call through the base type still makes a plain
			// RatioEntry.
			return new NaturalRatioEntry();
		}

		#region NaturalRatioEntry
		/// <summary>
		/// Initializes a new instance of the <see cref="NaturalRatioEntry"/> class.
		/// </summary>
		/// <param name="ratio">A <see cref="Ratio"/> representing the intended value.</param>
		internal NaturalRatioEntry(Ratio ratio)
			: base(ratio)
		{
		}
		#endregion

		#region NaturalRatioEntry
		/// <summary>
		/// Initializes a new instance of the <see cref="NaturalRatioEntry"/> class.
		/// </summary>
		/// <param name="parameter">A <see cref="RatioParameter"/>.</param>
		internal NaturalRatioEntry(RatioParameter parameter)
			: base(parameter)
		{
		}
		#endregion

		#region NaturalRatioEntry
		/// <summary>
		/// Initializes a new instance of the <see cref="NaturalRatioEntry"/> class.
		/// </summary>
		/// <param name="parameter">A <see cref="RatioParameter"/>.</param>
		/// <param name="holdParameter">If this flag is specified then <paramref name="parameter"/> will become the property's value; otherwise a copy will be made.</param>
		internal NaturalRatioEntry(RatioParameter parameter, bool holdParameter)
			: base(parameter, holdParameter)
		{
		}

		#endregion

        /// <summary>
        /// Static GridlocUI specific method for backwards compatability that creates instances of <see cref="NaturalRatioEntry"/> class
        /// </summary>
        /// <param name="ratioValue">A <see cref="Ratio"/> representing the intended value</param>
        /// <returns>A new instance of the <see cref="NaturalRatioEntry"/> class</returns>
        /// <remarks>Developed for GridlocUI, do not use</remarks>
        public static new NaturalRatioEntry CreateForUI(Ratio ratioValue)
            {
            return new NaturalRatioEntry(ratioValue);
            }

        #region Copy

        /// <summary>
        /// Copies another object to this object.
        /// </summary>
        /// <param name="preserveParameter">Indicates whether a shallow copy is being performed.</param>
        /// <returns>A shallow copy of another <see cref="NaturalRatioEntry"/>.</returns>
        protected override Entry Copy(bool preserveParameter)
		{
			// Overriding Copy makes the inherited ShallowCopy and DeepCopy return a
			// NaturalRatioEntry rather than a plain RatioEntry.
			if (!preserveParameter)
				return new NaturalRatioEntry(Parameter.Ratio);
			else
				return new NaturalRatioEntry(Parameter, IsEntityHeld);
		}
		#endregion

		#region IValueProvider Members

		/// <summary>
		/// This reports the same CLR type as the base, so callers exchange values as Ratio for both
		/// entry kinds.
		/// </summary>
		Type IValueProvider.ValueClrType
		{
			get { return typeof(Ratio); }
		}
		#endregion
	}
}
