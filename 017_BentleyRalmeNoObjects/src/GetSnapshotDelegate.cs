namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// A delegate used to retrieve the ObjectSnapShot. If it is defined, it allows CIF to compare the state of the object attribute after a call to SynchronizeInstanceDelegate is being called. In this case, if the state has changed, CIF will call PersistChanges. If it is not defined we will call CallPersistChanges anyway to updateit. Attribute used for relationship shortcut are not cached into snapshot. 
	/// </summary>
	/// <param name="instance">The object.</param>
	/// <returns>The ObjectSnapShot.</returns>
	public delegate ObjectSnapShot GetSnapshotDelegate(object instance);
}
