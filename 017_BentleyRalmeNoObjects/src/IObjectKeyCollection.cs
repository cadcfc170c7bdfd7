using System.Collections;
using System.Collections.Generic;

namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// The interface to an Collection of ObjectKeys.
	/// </summary>
	public interface IObjectKeyCollection: IEnumerable<ObjectKey>
	{
		/// <summary>
		/// Gets the count of the ObjectKeys in this collection.
		/// </summary>
		/// <returns>The number of ObjectKeys in this collection.</returns>
		int Count { get; }
	}
}
