using System.Linq;

#pragma warning disable CS1591

namespace Bentley.RalmeNo.Objects
	{
	/// <summary>
	/// AgendaHandler is the abstract class from which all agenda handlers are derived.
	/// </summary>
	public abstract class AgendaHandler
		{
		/// <summary>
		/// Each handler reports the single agenda operation it processes.
		/// </summary>
		protected internal abstract AgendaOperation		AgendaOperation {get;}

		/// <summary>
		/// Derived handlers must add the dependents of the agenda's entries to the agenda, using
		/// the tracker to resolve objects.
		/// </summary>
		protected internal abstract void			AddDependents ( IObjectSet	agenda,	IObjectTracker objectTracker);
	
		/// <summary>
		/// The default leaves the agenda as it is; override only when entries need to be swapped
		/// for others.
		/// </summary>
		protected internal virtual void			ReplaceEntries ( IObjectSet	agenda,	IObjectTracker objectTracker)
			{
			}
	
		/// <summary>
		/// The default ignores the modify request; override to act on it.
		/// </summary>
		protected internal virtual void			ModifyAgenda ( IObjectSet	agenda,	IObjectTracker objectTracker, AgendaModify	modify)
			{
			}
		}
	}
