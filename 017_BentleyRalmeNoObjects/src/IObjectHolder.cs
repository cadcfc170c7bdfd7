namespace Bentley.RalmeNo.Objects
{
  #region IObjectHolder interface

  /// <summary>
  /// The IObjectHolder interface
  /// </summary>
  public interface IObjectHolder
  {
      /// <summary>
      /// Gets or sets the object reference.
      /// </summary>
      /// <value>The object reference.</value>     
      object ObjectReference { get; set; }
      /// <summary>
      /// Gets a boolean value indicating if Reference is Defined.
      /// </summary>
      /// <value>Reference Defined</value>  
      bool IsReferenceDefined { get;}
      /// <summary>
      /// Gets a boolean value indicating if Reference is Unresolved.
      /// </summary>
      /// <value>Reference Unresolved</value>  
      bool IsReferenceUnresolved { get; }
      /// <summary>
      /// Gets the name.
      /// </summary>
      /// <value>The name.</value>       
      string Name { get; }
  }
  #endregion

}
