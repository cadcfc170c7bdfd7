using System.Collections;

namespace Bentley.RalmeNo.Objects
{
  /// <summary>
  /// The INamedList interface.
  /// </summary>
  public interface INamedList : System.Collections.ICollection
  {
    /// <summary>
    /// Adds the specified value.
    /// </summary>
    /// <param name="value">The value.</param>
    /// <param name="name">The name.</param>
    /// <returns></returns>
    int Add(object value, string name);
    /// <summary>
    /// Determines whether the specified name exists.
    /// </summary>
    /// <param name="name">The name.</param>
    /// <returns></returns>
    bool ExistName(string name);
    /// <summary>
    /// Gets from name.
    /// </summary>
    /// <param name="name">The name.</param>
    /// <returns></returns>
    object GetFromName(string name);
    /// <summary>
    /// Gets the name from object.
    /// </summary>
    /// <param name="obj">The object.</param>
    /// <returns></returns>
    string GetNameFromObject(object obj);
    /// <summary>
    /// Gets the next available name.
    /// </summary>
    /// <param name="prefix">The prefix.</param>
    /// <param name="suffix">The suffix.</param>
    /// <returns></returns>
    string GetNextAvailableName(string prefix, string suffix);
    /// <summary>
    /// Gets the name of the unique.
    /// </summary>
    /// <param name="name">The name.</param>
    /// <returns></returns>
    string GetUniqueName(string name);
    /// <summary>
    /// Gets the name of the incremental.
    /// </summary>
    /// <param name="rootName">Name of the root.</param>
    /// <returns></returns>
    string GetIncrementalName(string rootName);
    /// <summary>
    /// Gets the name of the unique.
    /// </summary>
    /// <param name="name">The name.</param>
    /// <param name="suffix">The suffix.</param>
    /// <returns></returns>
    string GetUniqueName(string name, string suffix);
    /// <summary>
    /// Inserts the specified index.
    /// </summary>
    /// <param name="index">The index.</param>
    /// <param name="value">The value.</param>
    /// <param name="name">The name.</param>
    void Insert(int index, object value, string name);
    /// <summary>
    /// Removes from name.
    /// </summary>
    /// <param name="name">The name.</param>
    void RemoveFromName(string name);
    /// <summary>
    /// Renames the specified old name.
    /// </summary>
    /// <param name="oldName">The old name.</param>
    /// <param name="newName">The new name.</param>
    void Rename(string oldName, string newName);
    /// <summary>
    /// Clears this instance.
    /// </summary>
    void Clear();
    /// <summary>
    /// Gets the <see cref="System.Object"/> with the specified index.
    /// </summary>
    /// <param name="index">The index.</param>
    /// <returns></returns>
    object this[int index] { get; }
    /// <summary>
    /// Gets the <see cref="System.Object"/> with the specified name.
    /// </summary>
    /// <param name="name">The name.</param>
    /// <returns></returns>
    object this[string name] { get; }
  }

  /// <summary>
  /// The INamedObjectHolder interface.
  /// </summary>
  public interface INamedObjectHolder
  {
    /// <summary>
    /// Gets or sets the object reference.
    /// </summary>
    /// <value>
    /// The object reference.
    /// </value>
    object ObjectReference { get; set; }
    /// <summary>
    /// Gets or sets the name.
    /// </summary>
    /// <value>
    /// The name.
    /// </value>
    string Name { get; set; }
  }

  /// <summary>
  /// Generic version of the INamedObjectHolder interface.
  /// </summary>
  /// <typeparam name="TObject">The type of the object.</typeparam>
  public interface INamedObjectHolder<TObject>
  {
    /// <summary>
    /// Gets or sets the object reference.
    /// </summary>
    /// <value>
    /// The object reference.
    /// </value>
    TObject ObjectReference { get; set; }
  }
}
