using Bentley.RalmeNo.Graphics;
using Bentley.RalmeNo.Objects.DataAccess;
using Bentley.RalmeNo.Objects.Engine;
using Bentley.EC.Persistence;
using Bentley.ECObjects.Lightweight;
using Bentley.EC.Persistence.Query;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using System;
using System.Collections.Generic;
using Bentley.ECSystem.Repository;

namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// Interface that defines an IObjectTracker. This interface defines all the services provided by the ObjectSpace that apply to 
	/// transient instances because they do not have any identity (and cannot be used in combination with connections). This is useful 
	/// to run CIF dynamic transactions, accessing the ECDB, without impacts objects in the ObjectSpace or making any changes.
	/// </summary>
	public interface IObjectTracker
	{

		/// <summary>
		/// Persists an object in the ECDB.  It also persists ECData such as GeometricData.
		/// </summary>
		/// <param name="obj">The null reference of the object to persist.</param>
		void PersistChanges(object obj);
		/// <summary>
		/// Gets the instance id of a dynamic object.
		/// </summary>
		/// <param name="ecKey">An ObjectKey.</param>
		/// <returns>a string incarnation of the id.</returns>
		string GetDynamicInstanceId(ObjectKey ecKey);

		/// <summary>
		/// Access an object from an Object Key.
		/// </summary>
		/// <param name="ecKey">The ObjectKey to use to rebuild the object.</param>
		/// <returns>An instance of the object.</returns>
		object GetObject(ObjectKey ecKey);

		/// <summary>
		/// Returns the associated Lightweight ECClass to the CLR type parameter.
		/// </summary>
		/// <param name="clrType">The CLR type; which you are trying to retrieve the mapped class in the ObjectSpace.</param>
		/// <returns></returns>
		ModelLightweightClass GetECClass(Type clrType);
		/// <summary>
		/// Gets the ObjectKey associated to an Object.
		/// </summary>
		/// <param name="obj">The object.</param>
		/// <returns>The associated ObjectKey.</returns>
		ObjectKey GetObjectKey(object obj);

		/// <summary>
		/// Mark an object for deletion. it is different from calling Erase on an object: This method just marks the object as deleted meaning the object remains valid but will be deleted at the next PersistChanges.
		/// </summary>
		/// <param name="obj">Object to be marked for deletion.</param>
		void MarkForDeletion(object obj);
		/// <summary>
		/// Determines whether the object is marked for deletion.
		/// </summary>
		/// <param name="obj">The object.</param>
		/// <returns>True if the instance is marked for deletion.</returns>
		bool IsMarkForDeletion(object obj);
		/// <summary>
		/// Builds a ModelIntegrityReport.
		/// </summary>
		/// <param name="obj">The object.</param>
		ModelIntegrityReport GetInstanceReport(object obj);
		/// <summary>
		/// Refetches the modelintegrityreport.
		/// </summary>
		/// <param name="obj">The object.</param>
		/// <returns>A new ModelIntegrityReport.</returns>
		ModelIntegrityReport RefetchInstanceReport(object obj);

		/// <summary>
		/// Gets the current transaction associated with the ObjectSpace.
		/// </summary>
		/// <value>The state of the current transaction.</value>
		TransactionState CurrentTransactionState { get; }

		/// <summary>
		/// Gets all the ObjectChangeInfo for objects referencing the object transmitted as parameter.
		/// </summary>
		/// <param name="chg"></param>
		IEnumerable<ObjectChangeInfo> GetParentsChangeInfos(ObjectChangeInfo chg);

		/// <summary>
		/// Check a boolean indicating if a given object is being tracked by the object space or not(ie if it was loaded through a getobject function or by the CIF infrastructure)
		/// </summary>
		/// <param name="obj">the object.</param>
		/// <returns>boolean indicator.</returns>
		bool IsTracked(object obj);

		/// <summary>
		/// Check a boolean indicating if a given all the content of the object come from an ECDB; no objects in read-only objectspace are using transient yet.
		/// </summary>
		/// <param name="obj">The object.</param>
		/// <returns>boolean indicator.</returns>
		bool IsReadOnly(object obj);

		/// <summary>
		/// Check a boolean indicating if the object comes from the ECDB and is been persisted to the ECDB (ie created by CIF on load).
		/// </summary>
		/// <param name="obj">The object.</param>
		/// <returns>boolean indicator.</returns>
		bool IsNative(object obj);

		/// <summary>
		/// Retrieves the underlying IECInstance for a given object key.
		/// </summary>
		/// <param name="objectKey">The object key.</param>
		/// <returns>
		/// The underlying IECInstance.
		/// </returns>
		IECInstance GetHWInstance(ObjectKey objectKey);

		/// <summary>
		/// Retrieves the underlying LightweightInstance for a given object key.
		/// </summary>
		/// <param name="objectKey">The object key.</param>
		/// <returns>
		/// The underlying LightweightInstance.
		/// </returns>
		LightweightInstance GetLWInstance(ObjectKey objectKey);

		/// <summary>
		/// Returns true is the instance is deleted.
		/// </summary>
		/// <param name="key"></param>
		/// <returns></returns>
		bool IsObjectDeleted(ObjectKey key);

		/// <summary>
		/// Check if the object is in a unresolved state.
		/// </summary>
		/// <param name="obj">the object.</param>
		/// <returns>boolean indicator.</returns>
		bool IsObjectUnresolved(object obj);

		/// <summary>
		/// Called when the object has changed. The Tracker will run through the objects it tracks and inform them on any changes.
		/// </summary>
		event ObjectChangeEventHandler ObjectChanged;

		/// <summary>
		/// To start dynamic transaction.
		/// </summary>
		/// <param name="checkStop">A pointer to a client call back allowing to interrupt processing if nees be.</param>
		void StartDynamicTransaction(CheckStopProcessingRule checkStop = null);

		/// <summary>
		/// To end a dynamic transaction.
		/// </summary>
		void EndDynamicTransaction();
		/// <summary>
		/// Ends dynamic transaction and merge changes.
		/// </summary>
		void EndDynamicTransactionAndMergeChanges();

		/// <summary>
		/// Suspends a dynamic transaction.
		/// </summary>
		void SuspendDynamicTransaction();

		/// <summary>
		/// Resumes a dynamic transaction.
		/// </summary>
		void ResumeDynamicTransaction();

		/// <summary>
		/// Tries to get the extended data attached to the instance.
		/// </summary>
		/// <typeparam name="Type">The type of the extended data</typeparam>
		/// <param name="obj">instance</param>
		/// <param name="data">the extended data</param>
		/// <returns>True if the extended data is attached to the instance, False otherwise</returns>
		bool TryGetExtendedData<Type>(object obj, out Type data) where Type : class;

		/// <summary>
		/// attach the extended data to the instance
		/// </summary>
		/// <typeparam name="Type">the type of the extended data</typeparam>
		/// <param name="obj">instance</param>
		/// <param name="data">the extended data</param>
		void SetExtendedData<Type>(object obj, IExtendedDataProvider<Type> data) where Type : class;

		/// <summary>
		/// IObjectSpace
		/// </summary>
		IObjectSpace ObjectSpace_TempDoNotUse { get; }
		/// <summary>
		/// RepositoryConnection
		/// </summary>
		Bentley.ECSystem.Repository.RepositoryConnection ECConnection { get; }
		/// <summary>
		/// Access the DataConnection.
		/// </summary>
		DataConnection Connection { get; }
		/// <summary>
		/// Creates a strong reference from an object to the ObjectSpace. Persist or Delete of object by Hold/Release will not delete this object. 
		/// Please note that all visible objects get "released" when a model is hidden and "reheld" when it is shown again.
		/// </summary>
		void PinObject(object obj);

		/// <summary>
		/// Gets the ObjectSpace Id
		/// </summary>
		uint ID { get; }
	}
}
