namespace Bentley.RalmeNo.Objects
{
  #region IObjectHolderWithProperties interface

  /// <summary>
  /// The IObjectHolderWithProperties interface.
  /// </summary>
	public interface IObjectHolderWithProperties
	{
		/// <summary>
		/// Gets or sets the object reference.
		/// </summary>
		/// <value>The object reference.</value>
		object ObjectReference { get; set; }

		/// <summary>
		/// Gets or sets the model relationship info.
		/// </summary>
		/// <value>The model relationship info.</value>
		ModelRelationshipInfo ModelRelationshipInfo { get; set; }

	}

	/// <summary>
	/// The IObjectHolderWithProperties generic interface
	/// </summary>
	/// <typeparam name="TObject">Generic type of the Object</typeparam>
	public interface IObjectHolderWithProperties<TObject>
	{
		/// <summary>
		/// Gets or sets the object reference.
		/// </summary>
		/// <value>The object reference.</value>
		TObject ObjectReference { get; set; }

		/// <summary>
		/// Gets or sets the model relationship info.
		/// </summary>
		/// <value>The model relationship info.</value>
		ModelRelationshipInfo ModelRelationshipInfo { get; set; }

	}
  #endregion
}
