namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// A delegate to ask the dependent object to an object for their list of dependents. It is just triggered if they are no other associated heavyweight object list defined. 
	/// </summary>
	/// <param name="obj">The object.</param>
	/// <param name="gatherer">The dependent object gatherer.</param>
	public delegate void GetDependentDelegate(object obj, DependentObjectsGatherer gatherer);
}
