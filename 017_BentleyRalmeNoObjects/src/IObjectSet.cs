using System.Collections.Generic;

namespace Bentley.RalmeNo.Objects
{
  /// <summary>
  /// The interface to an ObjectSet.
  /// </summary>
  public interface IObjectSet : IObjectKeyCollection, IEnumerable<ObjectKey>
  {
    /// <summary>
    /// Adds a new ObjectKey to the ObjectSet.
    /// </summary>
    /// <param name="key">The ObjectKey to insert.</param>
    void Insert(ObjectKey key);

    /// <summary>
    /// Drop the invalid entries in the Agenda.
    /// </summary>
    void DropInvalidEntries();

    /// <summary>
    /// Sets the capacity of the ObjectSet.
    /// </summary>
    /// <param name="size">The new size.</param>
    void SetCapacity(int size);

    /// <summary>
    /// Clears the ObjectKeys out of the ObjectSet.
    /// </summary>
    void Clear();

    /// <summary>
    /// Gets an ObjectKey for the entry at the given index.
    /// </summary>
    /// <param name="index">The index of the entry</param>
    /// <returns>The ObjectKey at the given index.</returns>
    ObjectKey GetEntry(int index);

    /// <summary>
    /// Gets a boolean indicating if the entry at the given index is native or not.
    /// </summary>
    /// <param name="index">index to the entry.</param>
    /// <returns>True if the entry is native, default is false.</returns>
    bool IsEntryNative(int index);

    /// <summary>
    /// Invalidates the entry at the given index.
    /// </summary>
    /// <param name="index"></param>
    void InvalidateEntry(int index);

    /// <summary>
    /// Invalidates the entry with the given object key.
    /// </summary>
    /// <param name="key">The object key.</param>
    /// <returns>True if an entry was invalidated.</returns>
    bool InvalidateEntryByKey(ObjectKey key);

    /// <summary>
    /// Sends notifications to registered entities specific to the current ObjectSet ModifyOperation and Event.
    /// </summary>
    /// <param name="operation">The ModifyOperation to be performed.</param>
    /// <param name="agendaModify">Flavor of the ModifyOperation to be performed.</param>
    /// <param name="agendaEvent">The event that triggered these notifications.</param>
    bool NotifyListeners(AgendaOperation operation, AgendaModify agendaModify, AgendaEvent agendaEvent);

    /// <summary>
    /// Gets an index into the agenda for the given object key.
    /// </summary>
    /// <param name="key">The object key.</param>
    /// <returns>An agenda index.</returns>
    int GetIndexFromKey(ObjectKey key);
  }
}
