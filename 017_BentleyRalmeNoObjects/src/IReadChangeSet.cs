using Bentley.EC.Persistence;
using Bentley.ECObjects.Instance;
using System.Collections.Generic;

namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// A read-only view on the instances of a change set.
	/// </summary>
	public interface IReadChangeSet : IEnumerable<IECInstance>
	{
		/// <summary>
		/// Gets the state of an instance in the change set.
		/// </summary>
		/// <param name="instance">The instance.</param>
		/// <returns>The change state.</returns>
		ChangeSetElementState GetState(IECInstance instance);
	}
}
