using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry;

namespace Bentley.RalmeNo.GeometryModel
	{
	/// <summary>
	/// Base class for rules, that produce two-dimensional <see cref="GeometryNET.CurveVector"/> target geometries.
	/// </summary>
	public abstract class BaseEntity2dRule : BaseGeometricRule
		{
		/// <summary>
		/// Protected internal constructor for internal derived implementations.
		/// </summary>
		protected internal BaseEntity2dRule()
			{
			}

		/// <summary>
		/// Constructor to be used by all the derived rule implementations, that want to support the OWNED and DRIVEN object
		/// functionalities, with initial model insertion and target geometry set operations.
		/// </summary>
		/// <param name="civilModel">Specifies the target model, where the <see cref="EnhancedRule"/>-based rule is
		/// to be inserted into, and that will store it as long as its <see cref="EnhancedRule.IsFlaggedForDeletion"/>
		/// property is set to false.
		/// </param>
		public BaseEntity2dRule(CivilModel civilModel) : base(civilModel)
			{
			}

		/// <summary>
		/// Gets the <see cref="TwoDSpace"/> (depending on the implementation) geometric space that is
		/// set in the OWNED and/or DRIVEN target.
		/// </summary>
		public abstract TwoDSpace TargetTwoDSpace
			{
			// Null is allowed where the target has no TwoDSpace, as the LinearEntity2d override
			// shows.
			get;
			}
		}
	}
