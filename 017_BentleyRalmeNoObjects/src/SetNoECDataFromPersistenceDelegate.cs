using Bentley.RalmeNo.Objects.Engine;

namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// A delegate to restore the internal state of an object from the PersistenceBag read from the ECDB.
	/// </summary>
	/// <param name="instance">The object instance.</param>
	/// <param name="proxy">The PersistenceBag which contains internal states of the instance.</param>
	public delegate void SetNoECDataFromPersistenceDelegate(object instance, PersistenceBag proxy);
}
