namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// These interfaces allows the customization of the object deletion. It is implemented in the Handler of the object to be deleted. An instance of this interface is provided via CustomObject which has to return it via the OnDelete method.
	/// </summary>
	public interface IDeleteHandler
	{
		/// <summary>
		/// Called at the beginning of the delete action.
		/// </summary>
		/// <param name="objectSpace">The dynamic ObjectSpace.</param>
		/// <param name="agendaOperation">The agenda operation type.</param>
		/// <param name="agendaModify">The agenda modify type.</param>
		/// <returns></returns>
		bool OnInitialize(IObjectSpace objectSpace, AgendaOperation agendaOperation, AgendaModify agendaModify);
		/// <summary>
		/// Called so that you can specify opportunity to reject.
		/// </summary>
		/// <param name="ecTypedkey">The ECTypedKey</param>
		/// <param name="cantAcceptReason">..</param>
		/// <param name="agenda">the agenda.</param>
		/// <returns></returns>
		bool AcceptObject(ObjectKey ecTypedkey, out string cantAcceptReason, IObjectSet agenda);

		/// <summary>
		/// Operation to perform before the object deletion.
		/// </summary>
		/// <param name="ecTypedkey">The ECTypedKey </param>
		/// <returns></returns>
		OnPreDeleteStatus OnPreDelete(ObjectKey ecTypedkey);

		/// <summary>
		/// Called with a view to specifying a special delete behavior where default deletion is suppressed.
		/// </summary>
		/// <param name="ecTypedkey">The ECTypedKey.</param>
		/// <returns></returns>
		OnDeleteStatus OnDelete(ObjectKey ecTypedkey);
		/// <summary>
		/// Called at the end of the delete operation.
		/// </summary>
		void CleanEndOperation();
	}
}
