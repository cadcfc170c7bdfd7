using System.Collections.Generic;

namespace Bentley.RalmeNo.Objects
{
  /// <summary>
  /// The IListWithProperties interface
  /// </summary>
  public interface IListWithProperties : System.Collections.IList
  {
    /// <summary>
    /// Gets the model relationships.
    /// </summary>
    /// <returns></returns>
    IEnumerable<ModelRelationshipInfo> GetModelRelationships();
    /// <summary>
    /// Adds the and set properties.
    /// </summary>
    /// <param name="item">The item.</param>
    /// <param name="properties">The properties.</param>
    /// <returns></returns>
    int AddAndSetProperties(object item, ModelRelationshipInfo properties);
    /// <summary>
    /// Insert and set properties.
    /// </summary>
    /// <param name="index">The index.</param>
    /// <param name="item">The item.</param>
    /// <param name="properties">The properties.</param>
    void InsertAndSetProperties(int index, object item, ModelRelationshipInfo properties);

		/// <summary>
		/// Sets the property with a double value.
		/// </summary>
		/// <param name="item"></param>
		/// <param name="nameProperty"></param>
		/// <param name="valueProperty"></param>
		/// <returns></returns>
		bool SetProperty(object item, string nameProperty, double valueProperty);

		/// <summary>
		/// Sets the property with a int value.
		/// </summary>
		/// <param name="item"></param>
		/// <param name="nameProperty"></param>
		/// <param name="valueProperty"></param>
		/// <returns></returns>
		bool SetProperty(object item, string nameProperty, int valueProperty);

		/// <summary>
		/// Sets the property with a Int64 value.
		/// </summary>
		/// <param name="item"></param>
		/// <param name="nameProperty"></param>
		/// <param name="valueProperty"></param>
		/// <returns></returns>
		bool SetProperty(object item, string nameProperty, long valueProperty);

		/// <summary>
		/// Sest the property with a string value.
		/// </summary>
		/// <param name="item"></param>
		/// <param name="nameProperty"></param>
		/// <param name="valueProperty"></param>
		/// <returns></returns>
		bool SetProperty(object item, string nameProperty, string valueProperty);

		/// <summary>
		/// Removes a property from a held relationship.
		/// </summary>
		/// <param name="item"></param>
		/// <param name="nameProperty"></param>
		void RemoveProperty(object item, string nameProperty);
	/// <summary>
	/// Gets the property.
	/// </summary>
	/// <param name="item">The item.</param>
	/// <param name="nameProperty">Name of the property.</param>
	/// <returns></returns>
	object GetProperty(object item, string nameProperty);
    /// <summary>
    /// Gets the model relationship from object.
    /// </summary>
    /// <param name="item">The item.</param>
    /// <returns></returns>
    ModelRelationshipInfo GetModelRelationshipFromObject(object item);
    /// <summary>
    /// Gets the model relationship at.
    /// </summary>
    /// <param name="index">The index.</param>
    /// <returns></returns>
    ModelRelationshipInfo GetModelRelationshipAt(int index);
    /// <summary>
    /// Sets the properties.
    /// </summary>
    /// <param name="item">The item.</param>
    /// <param name="modelRelationshipInfo">The model relationship info.</param>
    void SetProperties(object item, ModelRelationshipInfo modelRelationshipInfo);
    /// <summary>
    /// Gets the object model relationship enumerator.
    /// </summary>
    /// <returns></returns>
    IEnumerator<KeyValuePair<object, ModelRelationshipInfo>> GetObjectModelRelationshipEnumerator();
  }
}
