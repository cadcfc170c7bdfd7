namespace Bentley.RalmeNo.Objects
{
    using System;
    using System.Collections.Generic;
    using System.Text;
    using System.Collections;
    using System.Diagnostics.CodeAnalysis;
    using System.Linq;

    using Bentley.Collections;
    using Bentley.ECObjects;
    using Bentley.ECObjects.Schema;
    using Bentley.ECObjects.Instance;
    using Bentley.ECObjects.XDomain;
    
    using Bentley.RalmeNo.Objects.Data;
    using Bentley.RalmeNo.Objects.Engine;
    using Bentley.RalmeNo.Objects.Geometry;
    using Bentley.RalmeNo.Objects.Reflection;
    using Bentley.RalmeNo.Interop;
    using Bentley.ECObjects.Instance.XDomain;

    using Bentley.GeometryNET;
    using Bentley.Internal.RalmeNoCommon;
    using Bentley.PowerPlatform.FeatureAspects;


    #region TransientModeException
    /// <summary>
    /// The TransientChangedEventArgs class defines the event arguments fired when an ObjectSpace \passTransientMode 
    /// is changed. It holds the new state of the \passTransient mode (Active or Inactive).
    /// mode.
    /// </summary>
    public class TransientModeChangedEventArgs : EventArgs
    {
        /// <summary>
        /// Set once in the constructor; the event arguments cannot change after they are raised.
        /// </summary>
        TransientModeState m_state;

        public TransientModeState State
        {
            get { return m_state; }
        }

        public TransientModeChangedEventArgs(TransientModeState state)
        {
            m_state = state;
        }
    }

    /// <summary>
    ///  The exception that is used to specify an exceptional condition around \passTransientMode.
    ///  Such an exception may be raised when trying to save/delete an IObject instance in a \passTransientMode.
    /// </summary>
    public sealed class TransientModeException : InvalidOperationException
    {
        public TransientModeException(string message)
            : base(message)
        {
        }
    }

    /// <summary>
    ///  The exception that is used to specify an exceptional condition around the \passPersistenceProtocol.
    ///  Such an exception may be raised \passSaveOperation or when materializing an instance of the model object.
    /// </summary>
    public sealed class PersistChangeException : Exception
    {
        public PersistChangeException(string message) :
            base(message)
        {
        }
    }

    /// <summary>
    /// The UndoRedoFinishedEventArgs class defines the event arguments fired when a Cancel, Undo, or Redo Operation for ObjectSpace finishes.
    /// It holds the information if it was Undo or Redo Operation.
    /// </summary>
    public class UndoRedoFinishedEventArgs : EventArgs
    {
        /// <summary>
        /// True for undo; false covers the other finishing operations.
        /// </summary>
        private bool m_isUndo;

        /// <summary>
        /// Initializes a new instance of the <see cref="UndoRedoFinishedEventArgs"/> class used bo define undo or redo.
        /// </summary>
        /// <param name="isUndo">if set to <c>true</c> [is undo].</param>
        public UndoRedoFinishedEventArgs(bool isUndo)
        {
            m_isUndo = isUndo;
        }

        /// <summary>
        /// Checking that undo operation finished.
        /// </summary>
        /// <returns>Return true when the finished operation was an undo, false when it was a redo.</returns>
        public bool IsUndo
        {
            get { return m_isUndo; }
        }
    }
    #endregion

    #region ObjectSpace Exceptions
    /// <summary>
    /// Base class for all ObjectSpace exceptions
    /// </summary>
    public class ObjectSpaceException : InvalidOperationException
    {
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="nestedException">nested exception</param>
        internal ObjectSpaceException(Exception nestedException) : base(nestedException != null ? nestedException.Message : null, nestedException)
        {
        }
    }

    public class CommitChangeSetException : ObjectSpaceException
    {
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="nestedException">nested exception</param>
        internal CommitChangeSetException(Exception nestedException)
            : base(nestedException)
        {
        }
    }

    /// <summary>
    /// Exception that count for corrupted data in the database.
    /// </summary>
    public class CorruptedDataException : ObjectSpaceException
    {
        ModelIntegrityReport m_report;

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="report">report</param>
        internal CorruptedDataException(ModelIntegrityReport report) : base(null)
        {
            m_report = report;            
        }

        /// <summary>
        /// Return full detail information of corrupted objects.
        /// </summary>
        public override string Message
        {
            get
            {
                // Message is built fresh from the report on every read, so it reflects logs added
                // after the exception was created. The status line is left out because the text
                // already says the operation was cancelled.
                string err = "Objects listed below are corrupted, the persitence operation is cancelled: \n";
                StringBuilder sb = new StringBuilder();
                System.IO.StringWriter sw = new System.IO.StringWriter(sb);
                m_report.DumpNoStatus(sw);
                return err + sb.ToString();               
            }
        }
    }
    #endregion

    #region ModelIntegrityReport, ModelIntegrityStatus, ModelIntegrityLog
    /// <summary>
    /// Wraps a StringWriter with a nesting depth so report dumps can show the parent and child
    /// hierarchy by indentation. Callers must pair each IncrementDeepness with a DecrementDeepness.
    /// </summary>
    internal class LogWriter
        {
        int m_indent;

        System.IO.StringWriter m_sw;

        public LogWriter(System.IO.StringWriter sw) { m_sw = sw; }
        public void IncrementDeepness() { m_indent++; }
        public void DecrementDeepness() { m_indent--; }

        string IndentString 
        {
            get
            {
                string indent = "";
                // Rebuilt on every line written; m_indent counts levels, e.g. 3 gives twelve
                // spaces. A zero or negative count gives no indent.
                for (int i=0; i<m_indent; i++)
                {
                    indent += "    ";
                }
                return indent;
            }
        }
        public void WriteLine(string str) { m_sw.WriteLine(IndentString + str); }
        /// <summary>
        /// The indent is prepended to the format string itself, so it must not contain braces or
        /// string.Format would misread it.
        /// </summary>
        public void WriteLine(string format, object arg1) { m_sw.WriteLine(IndentString + format, arg1); }
        public void WriteLine(string format, object arg1, object arg2) { m_sw.WriteLine(IndentString + format, arg1, arg2); }
        }

    /// <summary>
    /// The <code>ModelIntegrityReport</code> class summarizes the integrity of
    /// the ObjectSpace and contains information that have the details of the 
    /// object. All checking methods return the object of the <code>ModelIntegrityReport</code>.
    /// 
    /// The ModelIntegrityReport contains a \passModelIntegrityStatus and any number of 
    /// integrity issues represented by \pass ModelIntegrityLogs. A \pass ModelIntegrityLog 
    /// may be about a specific instance and reference relation of the object model. 
    /// 
    /// The report is organized in a logical hierarchy. A contained object has navigation references 
    /// to other objects in the same ObjectSpace. The report about the possibly inconsistent
    /// containing object may ask the report of the referenced object to include its own result.
    /// The containing object's <see cref="Status"/> will be upgraded to be consistent with
    /// the contained object.
    /// </summary>
    public class ModelIntegrityReport
    {
        ModelIntegrityStatus m_status;
        IObjectSpace m_objectSpace;
        System.Collections.ArrayList m_logs;

        /// <summary>
        /// Created on first use, like m_logs, so a report with no entries keeps both null; readers
        /// must check for null.
        /// </summary>
        List<ChildReport> m_childs;
        /// <summary>
        /// The <code>ChildReport</code> class holds the information of the relation that point to object in the report.
        /// Additionally it contains the result of object's checks.
        /// </summary>
        struct ChildReport
        {
            /// <summary>
            /// Kept with the child so Dump can name the relationship class through which the child
            /// object was reached.
            /// </summary>
            public DirectedRelationship Relationship;
            public ModelIntegrityReport Report;

            public ChildReport(DirectedRelationship relationship, ModelIntegrityReport report)
            {
                Relationship = relationship;
                Report = report;
            }
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="objectSpace">ObjectSpace</param>
        internal ModelIntegrityReport(IObjectSpace objectSpace)
        {
            m_objectSpace = objectSpace;
            // A new report starts at the lowest severity and is only raised by logs and child
            // reports.
            m_status = ModelIntegrityStatus.Correct;
        }

        /// <summary>
        /// Add log to report
        /// </summary>
        /// <param name="log">log</param>
        void AddLog(ModelIntegrityLog log)
        {
            // Status only ever rises: a log whose severity ranks above the current status replaces
            // it, so the report keeps the worst severity seen. The comparison uses the enum's
            // integer values, so the members must stay declared in order of increasing severity.
            if ((int)log.Severity > (int)m_status)
                m_status = log.Severity;

            if (m_logs == null)
                m_logs = new System.Collections.ArrayList();

            m_logs.Add (log);
        }

        /// <summary>
        /// Merge the others <code>Report</code>
        /// </summary>
        /// <param name="other">Other <code>ModelIntegrityReport</code></param>
        internal void Merge(ModelIntegrityReport other)
        {
            // Only the other report's logs are copied, and each goes through AddLog, so severity
            // escalation still applies. Its children and its status are not carried over, so a
            // report that has children but no logs adds nothing.
            if (other.m_logs == null)
                return;
            foreach (ModelIntegrityLog log in other.m_logs)
            {
                AddLog(log);
            }
        }

        /// <summary>
        /// Add log to report.
        /// </summary>
        /// <param name="severity">integrity status</param>
        /// <param name="ecKey">instance key</param>
        /// <param name="relation">direct relationship</param>
        /// <param name="message">message</param>
        internal void AddLog(ModelIntegrityStatus severity, ObjectKey ecKey, DirectedRelationship relation, string message)
        {
            AddLog (new ModelIntegrityLog (this, severity, message, ecKey, relation));
        }        
        
        /// <summary>
        /// Add log to report.
        /// </summary>
        /// <param name="severity">integrity status</param>
        /// <param name="ecKey">instance key</param>
        /// <param name="relation">direct relationship</param>
        /// <param name="targetKey">target key</param>
        /// <param name="message">message</param>
        internal void AddLog(ModelIntegrityStatus severity, ObjectKey ecKey, DirectedRelationship relation, ObjectKey targetKey, string message)
        {
            AddLog (new ModelIntegrityLog (this, severity, message, ecKey, relation, targetKey));
        }

        /// <summary>
        /// Add log to report.
        /// </summary>
        /// <param name="severity">integrity status</param>
        /// <param name="ecKey">instance key</param>
        /// <param name="relation">direct relationship</param>
        /// <param name="message">message</param>
        /// <param name="userFriendlyDisplay">flag indicating user friendly message</param>
        internal void AddLog(ModelIntegrityStatus severity, ObjectKey ecKey, DirectedRelationship relation, string message, bool userFriendlyDisplay)
        {
            AddLog(new ModelIntegrityLog(this, severity, message, ecKey, relation, userFriendlyDisplay));
        }   
        
        /// <summary>
        /// Add log to report
        /// </summary>
        /// <param name="severity">integrity status</param>
        /// <param name="ecKey">instance key</param>
        /// <param name="message">message</param>
        internal void AddLog (ModelIntegrityStatus severity, ObjectKey ecKey, string message)
        {
            AddLog (new ModelIntegrityLog (this, severity, message, ecKey));
        }

        /// <summary>
        /// Add log to report.
        /// </summary>
        /// <param name="isSevere">check first detected severe inconsistency</param>
        /// <param name="obj">instance of entity</param>
        /// <param name="message">message</param>
        public void AddLog(bool isSevere, object obj, string message)
        {
            // Only two levels are reachable from this public overload: isSevere maps to Abnormal
            // and anything else to Correct, which never raises the status.
            ModelIntegrityStatus status = isSevere ? ModelIntegrityStatus.Abnormal : ModelIntegrityStatus.Correct;

            // A null obj is logged without a key, so GetLogMessages cannot find it by key, but it
            // still prints in Dump.
            if(obj != null)
                AddLog (new ModelIntegrityLog (this, status, message, m_objectSpace.GetObjectKey(obj)));
            else
                AddLog(new ModelIntegrityLog(this, status, message, null));
        }
        
        /// <summary>
        /// Add child {@symbol ModelIntegrityReport} to log.
        /// </summary>
        /// <param name="directRelationship">direct realtionship</param>
        /// <param name="report">child of report</param>
        internal void AddChildReport (DirectedRelationship directRelationship, ModelIntegrityReport report)
        {
            if (m_childs == null)
                m_childs = new List<ChildReport>();

            // The overall status should be dynamically updated
            if ((int) report.Status > (int) m_status)
                m_status = report.Status;

            m_childs.Add (new ChildReport (directRelationship, report));
        }

        /// <summary>
        /// Dump all information from <code>StringWriter</code>
        /// </summary>
        /// <param name="sw">string writer</param>
        public void Dump (System.IO.StringWriter sw)
        {
           // Only the top-level status is written; nested child reports print through the private
           // Dump and show no status line of their own.
           sw.WriteLine( m_status );
           Dump (new LogWriter(sw));
        }

        public void DumpNoStatus (System.IO.StringWriter sw)
        {
            Dump (new LogWriter(sw));
        }

        void Dump (LogWriter sw)
        {
            // Each nesting level adds one indent of four spaces, and the finally block restores it
            // even if a log or child throws. For example, a child's own logs print two levels
            // deep, eight spaces.
            sw.IncrementDeepness();
            try
            {
                if (m_logs != null)
                {
                    foreach (ModelIntegrityLog log in m_logs)
                    {
                        log.Dump (sw);
                    }
                }
                if (m_childs != null)
                {
                    foreach (ChildReport child in m_childs)
                    {
                        // The child header prints at the parent's indent; the child's Dump then
                        // indents its own entries one level further.
                        sw.WriteLine("CHILD via {0} Relationship ", child.Relationship.RelationshipClass.Name  );
                        child.Report.Dump (sw);
                    }
                    return;
                }
            }
            finally
            {
                sw.DecrementDeepness();
            }
        }

        /// <summary>
        /// Gets <see cref="ModelIntegrityStatus"/>.
        /// </summary>
        public ModelIntegrityStatus Status { get { return m_status; } }

        /// <summary>
        /// Return all available <code>ModelIntegrityLog</code>
        /// </summary>
        public System.Collections.ArrayList Logs { get { return m_logs; } }

        /// <summary>
        /// Return all message logs base on a key
        /// </summary>
        /// <param name="objKey">ObjectKey</param>
        /// <param name="userFriendlyOnly">Indicating that only user friendly logs are used</param>
        /// <returns></returns>
        public List<string> GetLogMessages(ObjectKey objKey, bool userFriendlyOnly)
        {
            return GetLogMessages(objKey, userFriendlyOnly, false);
        }

        /// <summary>
        /// Return all message logs base on a key
        /// </summary>
        /// <param name="objKey">ObjectKey</param>
        /// <param name="userFriendlyOnly">Indicating that only user friendly logs are used</param>
        /// <param name="acknowledge">Indicating to acknowledge log.</param>
        /// <returns></returns>
        public List<string> GetLogMessages(ObjectKey objKey, bool userFriendlyOnly, bool acknowledge)
        {
            List<string> retList = new List<string>();

            if (m_logs == null)
                return retList;

            foreach (ModelIntegrityLog log in m_logs)
            {
                // Logs added without an object key, such as AddLog(bool, null, ...), have a null
                // Key and never match any objKey.
                if (log.Key != null && log.Key.Equals(objKey))
                {
                    if (!userFriendlyOnly || log.UserFriendlyDisplay)
                    {
                        // When acknowledging, each matching log is returned once and then marked,
                        // so a second call with the same arguments returns an empty list for it.
                        // Without acknowledging, the flag is neither read nor changed.
                        if (acknowledge)
                        {
                            if (!log.Acknowledged)
                            {
                                retList.Add(log.Message);
                                log.Acknowledged = true;
                            }
                        }
                        else
                            retList.Add(log.Message);
                    }
                }
            }

            return retList;
        }

        /// <summary>
        /// The <code>ModelIntegrityLog</code> holds a message, an instance key and a specific direct relation.
        /// This message may express an inconsistency relevant to the object or to a specific direct relation.
        /// 
        /// This log can be an \pass Error or a \pass Warning
        /// </summary>
        class ModelIntegrityLog
        {
            private string m_message;
            private DirectedRelationship m_relation;
            private ObjectKeyInternal m_ecKey;
            private ObjectKeyInternal m_targetKey;
            ModelIntegrityStatus m_severity;

            private ModelIntegrityReport m_report;

            private bool m_userFriendlyDisplay;

            private bool m_acknowledged;

            /// <summary>
            /// Constructor
            /// </summary>
            /// <param name="report">ModelIntegrity</param>
            /// <param name="severity">ModelIntegrtyStatus</param>
            /// <param name="message">message</param>
            /// <param name="ecKey">instance key</param>
            internal ModelIntegrityLog(ModelIntegrityReport report, ModelIntegrityStatus severity, string message, ObjectKey ecKey)
            {
                m_message = message;
                // Keys that are not ObjectKeyInternal are stored as null, so such a log has no key
                // for Dump or GetLogMessages.
                m_ecKey = ecKey as ObjectKeyInternal;
                m_severity = severity;
                m_report = report;
            }

            /// <summary>
            /// Constructor
            /// </summary>
            /// <param name="report">ModelIntegrity</param>
            /// <param name="severity">ModelIntegrtyStatus</param>
            /// <param name="message">message</param>
            /// <param name="ecKey">instance key</param>
            /// <param name="relation">relationship</param>
            /// <param name="userFriendlyDisplay">flag indicating that message is user friendly.</param>
            internal ModelIntegrityLog(ModelIntegrityReport report, ModelIntegrityStatus severity, string message, ObjectKey ecKey, DirectedRelationship relation, bool userFriendlyDisplay)
                : this(report, severity, message, ecKey, relation)
            {
                // The other constructors leave this false, so only logs created through this
                // overload pass the userFriendlyOnly filter.
                m_userFriendlyDisplay = userFriendlyDisplay;
            }

            /// <summary>
            /// Constructor
            /// </summary>
            /// <param name="report">ModelIntegrity</param>
            /// <param name="severity">ModelIntegrtyStatus</param>
            /// <param name="message">message</param>
            /// <param name="ecKey">instance key</param>
            /// <param name="relation">relationship</param>
            internal ModelIntegrityLog(ModelIntegrityReport report, ModelIntegrityStatus severity,
                string message, ObjectKey ecKey, DirectedRelationship relation)
            {
                m_message = message;
                m_relation = relation;
                m_ecKey = ecKey as ObjectKeyInternal;
                m_severity = severity;
                m_report = report;
            }

            /// <summary>
            /// Constructor.
            /// </summary>
            /// <param name="report">ModelIntegrity</param>
            /// <param name="severity">ModelIntegrtyStatus</param>
            /// <param name="message">message</param>
            /// <param name="ecKey">instance key</param>
            /// <param name="relation">relationship</param>
            /// <param name="targetKey">target key</param>
            internal ModelIntegrityLog(ModelIntegrityReport report, ModelIntegrityStatus severity,
                string message, ObjectKey ecKey, DirectedRelationship relation, ObjectKey targetKey)
            {
                m_message = message;
                m_relation = relation;
                m_ecKey = ecKey as ObjectKeyInternal;
                m_severity = severity;
                m_report = report;
                // The target key is printed only when a relation is also set; a log with a target
                // but no relation prints no target.
                m_targetKey = targetKey as ObjectKeyInternal;
            }
            
            public void Dump (LogWriter sw)
            {
                sw.WriteLine ("");
                sw.WriteLine ("---------------------------------------------");
                if (m_ecKey != null)
                {
                    // A key without a class name still marks the log as belonging to an instance,
                    // but its value is not printed.
                    if (m_ecKey.ClassName == null)
                        sw.WriteLine ("Instance: UNDEFINED");
                    else
                        sw.WriteLine ("Instance: [{0}, <{1}>]", m_ecKey.ClassName,  m_ecKey );
                }

                if (m_relation != null)
                {
                    sw.WriteLine ("    Relation: " + m_relation.ToString());
                    if (m_targetKey != null)
                    {
                        if (m_targetKey.ClassName != null)
                            sw.WriteLine ("    Target: [{0}, <{1}>]", m_targetKey.ClassName,  m_targetKey );
                        else
                            sw.WriteLine ("    Target: <{0}>]", m_targetKey );
                    }
                }
                    

                sw.WriteLine ("Description: " + m_message );
                sw.WriteLine ("---------------------------------------------");

            }

            /// <summary>
            /// Gets direct relationship class.
            /// </summary>
            public DirectedRelationship Relation { get { return m_relation; } }

            /// <summary>
            /// Gets instance key.
            /// </summary>
            public ObjectKey Key { get { return m_ecKey; } }

            /// <summary>
            /// Gets message.
            /// </summary>
            public string Message { get { return m_message; } }
            
            /// <summary>
            /// Gets flag indicating user friendly display of log message.
            /// </summary>
            public bool UserFriendlyDisplay { get { return m_userFriendlyDisplay; } }

            /// <summary>
            /// Gets the flag indicating that the log message has been seen and acknowledged.
            /// </summary>
            public bool Acknowledged 
            {
                get
                {
                    return m_acknowledged;
                }
                set
                {
                    m_acknowledged = value;
                }
            }

            /// <summary>
            /// Gets status.
            /// </summary>
            public ModelIntegrityStatus Severity { get { return m_severity; } }
        }
    }
    #endregion

    #region ObjectHolder

    /// <summary>
    /// A default <code>IObjectHolder</code> implementation.
    /// 
    /// Use this object if you want to distinguish the object that is not set, or it not exist and defined from the object set to be null.
    /// </summary>
    [Serializable]
    public class ObjectHolder : IObjectHolder
    {
        #region IObjectHolder members

        /// <summary>
        /// Null means "not defined": IsReferenceDefined is true only for a non-null value, so
        /// setting null and never setting it look the same.
        /// </summary>
        private object m_object;

        /// <inheritdoc />
        /// <summary>
        /// Set and get reference to the Object.
        /// </summary>
        public object ObjectReference { get { return m_object; } set { m_object = value; } }

        /// <inheritdoc />
        /// <summary>
        /// Gets boolean value indicating whether reference is defined \passIsReferenceDefined.
        /// </summary>
        public bool IsReferenceDefined { get { return (m_object != null); } }

        /// <inheritdoc />
        /// <summary>
        /// Gets boolean value indicating whether reference is unresolved \passIsReferenceUnresolved.
        /// </summary>
        public bool IsReferenceUnresolved { get { return (false); } }

        /// <inheritdoc />
        /// <summary>
        /// Gets and sets the name of the object holder.
        /// </summary>
        public string Name { get { return string.Empty; } set { } }

        #endregion

    }
    #endregion

    /// <summary>
    /// AttributeUsage class for marking field of object to be exclude on copy method.
    /// </summary>
    [System.AttributeUsage(System.AttributeTargets.Field,Inherited=false,AllowMultiple=false)]
    public class DoNotCopyAttribute : System.Attribute
    {
        /// <summary>
        /// Constructor
        /// </summary>
        public DoNotCopyAttribute()
            : base()
        { }
    }
}
