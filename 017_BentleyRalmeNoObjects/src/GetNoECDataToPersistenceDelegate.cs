using Bentley.RalmeNo.Objects.Engine;

namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// A delegate to obtain the PersistenceBag delegate to store interried attributes of the object in the ECDB. It is called at PersistChanges time and used to store internal state to the db. Return null if you want instance to not be persisted,.
	/// </summary>
	/// <param name="instance">The object instance.</param>
	/// <returns>The PersistenceBag which contains internal states of the instance.</returns>
	public delegate PersistenceBag GetNoECDataToPersistenceDelegate(object instance);
}
