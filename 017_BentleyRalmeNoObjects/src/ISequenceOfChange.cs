using System;

namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// An interface to manage begin and end of sequence of changes on a CIF instance. It is useful when it is implemented together with IExtendedDataProvider.
	/// ISequenceOfChange and IExtendedDataProvider are distinct so that an extended data provider could only support one of the two. An extended data provider can not be 
	/// present while the corresponding instance is being created or being destroyed. An ISequenceOfChange event may appear duing any CIF object lifetime. IRegistryExtension.GetSequenceOfChangeManager() is responsible to provide the handle opened after ISequenceOfChange.BeforeObjectChangedSequence event has been triggered.
	/// wrapper for calling BeginSequenceOfChanges and EndSequenceOfChanges
	/// <example>
	/// <code source="..\..\..\Cif\Framework\Objects\Samples\Sample.cs" lang="cs" title="Getting the underlying bentley.Element from a CIF instance" />
	/// </example>
	/// </summary>
	public interface ISequenceOfChange
	{
		/// <summary>
		/// This event occurs just after the instance has been initialized and when the properties are still held. This realises synchronization between a CIF instance and a persitable external entity. The synchronization is always performed after a sequence is started. Extended data Providers are not allowed during this operation. This method raises the BeforeObjectChangeSequence event. Handlers for BeforeObjectChanged are responsible to open databse of create a transaction if needed.
		/// </summary>
		event EventHandler BeforeObjectChangedSequence;
		/// <summary>
		/// This event occurs just after a sequence of change has been ended. Handlers for BeforeObjectChanged are responsible to open databse of create a transaction if needed. This method raises the AfterObjectChangeSequence event.
		/// </summary>
		event EventHandler AfterObjectChangedSequence;

		/// <summary>
		/// Called at the start of the E/R transaction. Implementors should installing all verifications that will be doing when sequences will receive Changes methods until EndSequenceOfChanges is called. Typically, this will open a database or create a transaction if needed and prepare rollback. The implementation should also add objects to the objectspace if need by calling IObjectSpace.PersistChanges. No other changes may be done by the implementation :  modifying CIF instance properties or their underlying persistable entity counterpart, modifying associations between instances. If it a scan is needed, Implementors are reponsible to start the scan just before returning and to wait until Synchronize is called to perform the synchronization having close the scan (aka the scanned entities should be scopped to a sequence of change). This is crutial that all changes have been made after Synchronize operation to properly fire AfterObjectChangedSequence.
		/// </summary>
		void BeginSequenceOfChanges();


		/// <summary>
		/// Called at the start of the E/R transaction. Implementor should undo all verifications performed between BeginSequenceOfChanges and EndSequenceOfChanges numbers. This will commits and close the file if file is opened and create a trasnaction. The main reason for EndSequenceOfChanges to exist, is that changes should be considered outside the context of the E/R transaction. Some ECDB objects may have been added to the persistence storage previously. It is crutial that no changes are made after the syhchronize.
		/// </summary>
		void EndSequenceOfChanges();
	}
}
