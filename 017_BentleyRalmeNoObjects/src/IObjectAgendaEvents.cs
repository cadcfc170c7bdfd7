namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// Interface that defines callback notifications on an ObjectAgenda.
	/// </summary>
	public interface IObjectAgendaEvents
	{
		/// <summary>
		/// Called during the transaction so that you can make additional changes to the agenda 
		/// which must be included as part of the transaction. The ObectSet agenda during that call 
		/// becomes read-only after this method returns. Any insertion and invalidation changes 
		/// made within the function are included as part of the transaction. 
		/// </summary>
		/// <param name="agenda">the agenda.</param>
		/// <param name="opType">the operation type.</param>
		/// <param name="modify">the modify type.</param>
		bool DoModifyAgendaEntries(IObjectSet agenda, AgendaOperation opType, AgendaModify modify);
		/// <summary>
		/// Called just before the transaction begins, but after you did the ModifyAgendaEntries 
		/// (although it is rarely needed, there are requirements where at this point you want to 
		/// get a chance to add more entries to the agenda). When you add entries to the agenda here, 
		/// they are analyzed as part of the transaction initiation, but you will not get notification 
		/// about the inserted or invalidated objects. 
		/// </summary>
		/// <param name="agenda">the agenda.</param>
		/// <param name="opType">the operation type.</param>
		/// <param name="modify">the modify type.</param>
		/// <param name="isGroupOperation">indicates that there are more than one operation operation to be processed.</param>
		void OnPreModifyAgenda(IObjectSet agenda, AgendaOperation opType, AgendaModify modify, bool isGroupOperation);
		/// <summary>
		/// Called after the transaction and after AgendaModify state restore so that you can do any additional 
		/// cleanup. Generally this is called after all of the other agendas that were part of the same transaction 
		/// have notified as well. Generally, DB updates are not allowed in the context of this call. In the rare 
		/// cases when the actual operation (called "Post Operation") is allowed to make DB updates, this call is 
		/// not restricted from making its own. 
		/// </summary>
		/// <param name="agenda">the agenda.</param>
		/// <param name="opType">the operation type.</param>
		/// <param name="modify">the modify type.</param>
		/// <param name="isGroupOperation">indicates that there are more than one operation operation to be processed.</param>
		void OnPostModifyAgenda(IObjectSet agenda, AgendaOperation opType, AgendaModify modify, bool isGroupOperation);
	}
}
