using System.Linq;

namespace Bentley.RalmeNo.Objects
	{
    /// <summary>
    /// Encapsulates information about the dependency change cycle and its mode.
    /// </summary>
    public class DependencyCycleInfo
        {
        /// <summary>
        /// Enumerates the Processing modes.
        /// </summary>
        public enum ProcessingMode
            {
			/// <summary>
			/// Transient mode is used during OnObjectCreated
			/// </summary>
			Transient	=	0,

			/// <summary>
			/// Persisting is used while processing all of the transient changes so that relationships,
			/// resource or transient classed can be persisted.
			/// </summary>
			Persisting	=	1,

			/// <summary>
			/// Resolved means all persisting is done. 
			/// </summary>
			Resolved	=	2,
			
			/// <summary>
			/// ReferenceReload means the references are being reloaded from one file to another.
			/// </summary>
			ReferenceReload	=	3,

			/// <summary>
			/// Deferred resolution (migration of the changes a previous session left)
			/// </summary>
			ResolveDeferred	=	4,

			/// <summary>
			/// A full evaluation, not driven by changes (a rule forced to evaluate with no change events)
			/// </summary>
			ProcessAll	=	5,

			Mode1	=	Persisting,
            } private ProcessingMode m_mode;

        /// <summary>
        /// Initializes a new instance of the <see cref="DependencyCycleInfo" /> class.
        /// </summary>
        /// <param name="mode">The mode.</param>
        public DependencyCycleInfo(ProcessingMode mode)
            {
            // The mode is fixed at construction, and a new DependencyCycleInfo is needed to report
            // a different phase.
            m_mode = mode;
            }

        /// <summary>
        /// Gets the Processing mode.
        /// </summary>
        public ProcessingMode Mode { get { return m_mode; } }
        }
	}
