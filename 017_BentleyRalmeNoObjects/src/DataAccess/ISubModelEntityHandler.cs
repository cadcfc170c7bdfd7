namespace Bentley.RalmeNo.Objects.DataAccess
{
	/// <summary>
	/// Provides a mechanism to the main entityhandler to "delegate" certain homomorphic operations to a child entity handler based on the type of entity provided. 
	/// The child entity handler this interface provides must be homomorphic to the CallerName of the main entity handler. If you are not sure, use the 
	/// child =TargetRegistryManger.GetRelatedClassHandler(mainhandler.ArbitraryClassName,
	/// obj.GetType()) as Entityhandler as your ISubModelEntity return parameter.
	/// </summary>
	public interface ISubModelEntityHandler
	{
		/// <summary>
		/// Gets the related type e.g. LogicalElements vs Physical Elements, etc.
		/// </summary>
		/// <param name="obj">The obj.</param>
		/// <returns>The child entity handler.</returns>
		ModelEntityHandler GetSubHandlerForObject(object obj);
	}
}
