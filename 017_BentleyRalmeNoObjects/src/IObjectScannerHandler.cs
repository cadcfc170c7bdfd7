namespace Bentley.RalmeNo.Objects
{
  /// <summary>
  /// Interface defining the Process method to be implemented by clients of the IObjectScanner. This interface is extended by the IObjectHandler interface which manages the persistence of CLR object.
  /// <see cref="IObjectScanner"/>
  /// </summary>
  public interface IObjectScannerHandler
  {
    /// <summary>
    /// Process sub object found in an object graph.
    /// </summary>
    /// <param name="obj">The object. </param>
    /// <returns>True if the object was initialized, else false.</returns>
    bool Process(object obj);
  }
}
