using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// An interface that allows managing lw relationship properties from the handler; is is not mandatory for the handler of the lw Relationship return any handle of this type at deep copy time. It is just mandatory for the handlers of the source and target type if they want to benefit from this capability.
	/// </summary>
	public interface IManagedRelationship
	{
		/// <summary>
		/// Gets the strength type.
		/// </summary>
		/// <value>The strength type.</value>
		StrengthType StrengthType { get; }
		/// <summary>
		/// Gets the strength direction.
		/// </summary>
		/// <value>The strength direction.</value>
		RelatedInstanceDirection StrengthDirection { get; }
		/// <summary>
		/// Gets the relationship direction.
		/// </summary>
		/// <value>The relation direction.</value>
		RelatedInstanceDirection RelationDirection { get; }
		/// <summary>
		/// Gets a value indicating whether reverse default deep copy processing.
		/// </summary>
		/// <value>
		/// <c>true</c> if reverse default deep copy processing; otherwise, <c>false</c>.
		/// </value>
		bool ReverseDefaultDeepCopyProcessing { get; }
		/// <summary>
		/// Gets the name of the relation.
		/// </summary>
		/// <value>The name of the relation.</value>
		string RelationName { get; }

	}
}
