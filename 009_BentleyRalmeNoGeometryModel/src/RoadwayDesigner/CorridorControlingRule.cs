using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.GeometryModel;
using Bentley.RalmeNo.Interop;
using Bentley.RalmeNo.Model;
using Civil = Bentley.Civil;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner
	{
	/// <summary>
	/// Abstract class CorridorControlingRule.	
	/// </summary>
	public abstract class CorridorControlingRule : BaseLinElemHorizontalRule
		{		
		/// <summary>
		/// Only code in this assembly can use this constructor, and it passes no civil model or
		/// target element to the base rule. Subclasses in other assemblies must chain to one of the
		/// public constructors, which all require a civil model.
		/// </summary>
		internal CorridorControlingRule(){}
		/// <summary>
		/// Creates an instance of CorridorControlingRule.
		/// </summary>
		/// <param name="civilModel">The parent civil model instance for this rule.</param>
		/// <param name="targetLinearElement">The linear element this rule will control.</param>
		public CorridorControlingRule (CivilModel civilModel, LinearEntity2d targetLinearElement)
				: base(civilModel, targetLinearElement)
			{}
		/// <summary>
		/// Creates an instance of CorridorControlingRule.
		/// </summary>
		/// <param name="civilModel">The parent civil model instance for this rule.</param>
		/// <param name="targetLinearElement">The linear element this rule will control.</param>
		/// <param name="targetIsOwned">If true, the rule will take ownership of the target linear element given. If false, will not.</param>
		public CorridorControlingRule (CivilModel civilModel, LinearEntity2d targetLinearElement, bool targetIsOwned)
				: base(civilModel, targetLinearElement, targetIsOwned)
			{}
		/// <summary>
		/// Creates an instance of CorridorControlingRule.
		/// </summary>
		/// <param name="civilModel">The parent civil model instance for this rule.</param>
		public CorridorControlingRule (CivilModel civilModel)
				: base(civilModel)
			{}
		}
	}
