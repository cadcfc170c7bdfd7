using Bentley.RalmeNo.Graphics;
using Bentley.RalmeNo.Objects.DataAccess;
using Bentley.RalmeNo.Objects.Engine;
using Bentley.EC.Persistence;
using Bentley.EC.Persistence.Query;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using System;
using System.Collections.Generic;

namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// Interface that defines an ObjectSpace.
	/// </summary>
	public interface IObjectSpace : IObjectTracker, IDisposable
	{
		/// <summary>
		/// Gets a collection of ECObjects from a collection of ObjectKeys.
		/// </summary>
		/// <param name="ecKeys">The collection of ObjectKeys.</param>
		/// <returns>The collection of ECObjects.</returns>
		IEnumerable<object> GetObjects(IEnumerable<ObjectKey> ecKeys);

		/// <summary>
		/// Gets the ObjectSet of a given CLR .Net type in the ObjectSpace.
		/// </summary>
		/// <param name="type">The .Net type(obj.GetType()) of the objects to look for.</param>
		/// <returns>The ObjectSet with all the objects stored into the ObjectSpace matching the type.</returns>
		ObjectSet GetObjectSet(Type type);
		/// <summary>
		/// Gets the cached ObjectSet of a given CLR .Net type in the ObjectSpace.
		/// </summary>
		/// <param name="type">The .Net type(obj.GetType()) of the objects to look for.</param>
		/// <returns>The ObjectSet with all the objects stored into the ObjectSpace matching the type.</returns>
		ObjectSet GetCachedObjectSet(Type type);

		/// <summary>
		/// Gets the ObjectSet of specific ModelScanningCriteria and or filter.
		/// </summary>
		/// <param name="criteria">The ModelScanningCriteria.</param>
		/// <param name="filter">The filter.</param>
		/// <returns>The ObjectSet with all the objects stored into the ObjectSpace matching the criteria and filter.</returns>
		ObjectSet GetObjectSet(ModelScanningCriteria criteria, ObjectTypeFilter filter);

		/// <summary>
		/// Gets the ObjectSet of a given object type selection filter.
		/// </summary>
		/// <param name="filter">The filter.</param>
		/// <returns>The ObjectSet with all the objects stored into the ObjectSpace matching the filter.</returns>
		ObjectSet GetObjectSet(ObjectTypeFilter filter);

		/// <summary>
		/// To close a current transaction
		/// </summary>
		void CloseCurrentTransaction();
		/// <summary>
		/// Gets the handles of the schemas contained into the ObjectSpace.
		/// </summary>
		IECSchema[] Schemas { get; }

		/// <summary>
		/// It retruns true if there is a registererd user exception handler, false otherwise.
		/// </summary>
		bool NoException { get; }

		/// <summary>
		/// Gets the CLR .Net type corresponding to a given ECClass by using the RegistryManager to resolve the ECClass to CLR type mapping.
		/// </summary>
		/// <param name="ecClass">The handle to the ECClass to resolve.</param>
		/// <returns>The CLR type corresponding to the ECClass.</returns>
		Type GetCLRType(IECClass ecClass);

		/// <summary>
		/// Dumps the content of the ObjectSpace
		/// </summary>
		void Dump();
		/// <summary>
		/// Creates an "isolated" ObjectSpace from this ObjectSpace.
		/// An isolated ObjectSpace is similar to the ObjectSpace from which it is derived, but manage her own set of objects.
		/// </summary>
		/// <returns></returns>
		IObjectSpace GetIsolated();
		/// <summary>
		/// Checks the integrity of the specified object against persistence.
		/// </summary>
		/// <param name="obj">The object to check.</param>
		/// <param name="checkPersistence">If true, it searches db and checks the persistence of the object.</param>
		/// <returns>A ModelIntegrityReport.</returns>
		ModelIntegrityReport CheckIntegrity(object obj, bool checkPersistence);

		/// <summary>
		/// Repairs all the invalid objects detected by ObjectSpace.CheckIntegrity() method
		/// </summary>
		void RepairAll();
		/// <summary>
		/// Erases all.
		/// </summary>
		void EraseAll();

		/// <summary>
		/// <see cref="DataAccess.DataConnection.StartTransientMode()"/>
		/// </summary>
		void StartTransientMode();
		/// <summary>
		/// <see cref="DataAccess.DataConnection.PersistTransients()"/>
		/// </summary>
		void PersistTransients();
		/// <summary>
		/// <see cref="DataAccess.DataConnection.ReleaseTransients()"/>
		/// </summary>
		void ReleaseTransients();
		/// <summary>
		/// <see cref="DataAccess.DataConnection.DetachTransientObject(object instance)"/>
		/// </summary>
		/// <param name="obj"></param>
		void DetachTransientObject(object obj);
		/// <summary>
		/// <see cref="DataAccess.DataConnection.GetTransientECInstances()"/>
		/// </summary>
		/// <returns></returns>
		IEnumerable<IECInstance> GetTransientECInstances();

		/// <summary>
		/// Allows to call a InitializeInstance callback from the Handler.
		/// </summary>
		/// <param name="rootObject"></param>
		/// <param name="handler"></param>
		void Scan(object rootObject, IObjectScannerHandler handler);

		/// <summary>
		/// Returns true if the object space is related to (i.e. has the same logical connection) an other objectspace.
		/// </summary>
		bool IsRelatedTo(IObjectSpace objectSpace);
		/// <summary>
		/// Gets true for the master object space (i.e. The object space connected to the master dataconnection).
		/// </summary>
		/// <returns></returns>
		bool IsMasterObjectSpace { get; }
		/// <summary>
		/// Gets true is this object space has been disposed.
		/// </summary>
		bool IsDisposed { get; }

		/// <summary>
		/// To start dynamic mode. <see cref="DataAccess.DataConnection.StartBulkMode()"/>
		/// </summary>
		void StartBulkMode();

		/// <summary>
		/// To persist changes in dynamic mode. <see cref="DataAccess.DataConnection.PersistBulk()"/>
		/// </summary>
		void PersistBulk();
		/// <summary>
		/// To persist changes in dynamic mode, but do not propagate to depedent objects of this ObjectSpace.
		/// </summary>
		void PersistBulkNoDependencyProcessing();
		/// <summary>
		/// Gets a boolean value indicating if the ObjectSpace is manipulating resources as read-only. To set a ObjectSpace to read-only, the ObjectSpace need to be attached to], a connection in read-only mode.
		/// </summary>
		bool ReadOnly { get; }
		/// <summary>
		/// Suspend the dependency processings.
		/// </summary>
		void SuspendDependencyProcessing();
		/// <summary>
		/// Resume the dependency processings.
		/// </summary>
		void ResumeDependencyProcessing();
		/// <summary>
		/// <see cref="DataAccess.DataConnection.ClearAll()"/>
		/// </summary>
		void ClearAll();
		/// <summary>
		/// Cleared event. Triggered when clear is called on ObjectSpace
		/// </summary>
		event ClearedEventHandler Cleared;
		/// <summary>
		/// TransientModeChanged event. Triggered when the transient mode is starting, persisting or releasing. 
		/// </summary>
		event TransientModeChangedEventHandler TransientModeChanged;
		/// <summary>
		/// ObjectsChanged event. Triggered when the object has changed.
		/// </summary>
		event ObjectsChangedEventHandler ObjectsChanged;

		/// <summary>
		/// Calls the ObjectSpace's UndoRedoFinished event handlers
		/// </summary>
		event System.EventHandler<UndoRedoFinishedEventArgs> UndoRedoFinished;

		/// <summary>
		/// Sets the opportunity to filter obsolete rules upon ObjectPersist in the RuleEngine.
		/// </summary>
		/// <param name="ruleFilter"></param>
		void SetRuleEvaluatorFilter(RuleEvaluatorFilter ruleFilter);

		/// <summary>
		/// Releases the rules which were filtered on during ObjectPersist in the RuleEngine.
		/// </summary>
		void ReleaseFilteredRules();
	}
}
