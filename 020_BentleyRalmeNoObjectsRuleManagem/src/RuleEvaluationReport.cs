/*
 * Pairs a rule processing status with an optional list of log entries, each holding a severity and
 * a short and a detailed message. The list is created on the first AddLog or the first
 * enumeration, and entries are enumerated in the order they were added. Because both types are
 * structs, a copy made before the list exists gets its own list on its next AddLog. Enumerating
 * through an interface boxes the struct, so a list created there is not seen by the original.
 */
using System.Collections.Generic;

namespace Bentley.RalmeNo.Objects.RuleManagement
{
/// <summary>
/// Read-only after construction; default(RuleEvaluationLog) has null messages.
/// </summary>
public struct RuleEvaluationLog
    {
    private string m_shortMessage;
    private string m_detailedMessage;
    private LogSeverity m_severity;

    public RuleEvaluationLog (LogSeverity severity, string shortMessage, string detailedMessage)
        {
        m_severity = severity;
        m_shortMessage = shortMessage;
        m_detailedMessage = detailedMessage;
        }

    public string ShortMessage
        {
        get {return m_shortMessage; }
        }

    public string DetailedMessage
        {
        get {return m_detailedMessage; }
        }

    public LogSeverity Severity
        {
        get {return m_severity; }
        }
    }

public struct RuleEvaluationReport : IEnumerable<RuleEvaluationLog>
    {
    private RuleProcessingStatus m_changeAllowStatus;
    /// <summary>
    /// Null until needed, so a report without messages allocates no list;
    /// default(RuleEvaluationReport) starts this way.
    /// </summary>
    private List<RuleEvaluationLog> m_logs;

    public RuleEvaluationReport (RuleProcessingStatus changeAllowStatus)
        {
        m_changeAllowStatus = changeAllowStatus;
        m_logs = null;
        }


    /// <summary>
    /// Chains to the status-only constructor so the list is initialized before AddLog runs.
    /// </summary>
    public RuleEvaluationReport (RuleProcessingStatus changeAllowStatus, LogSeverity severity, string shortMessage, string longMessage) :
        this (changeAllowStatus)
        {
        RuleEvaluationLog log = new RuleEvaluationLog (severity, shortMessage, longMessage);
        this.AddLog (log);
        }


    public RuleEvaluationReport (RuleProcessingStatus changeAllowStatus, RuleEvaluationLog logMessage) :
        this (changeAllowStatus)
        {
        this.AddLog (logMessage);
        }

    /// <summary>
    /// Creates the list on first use. Copies made after that share the same list, so adding through
    /// one copy is visible in the others.
    /// </summary>
    public void AddLog (RuleEvaluationLog log)
        {
        if (m_logs == null)
            {
            m_logs = new List<RuleEvaluationLog> ();
            }
        m_logs.Add (log);
        }

    public RuleProcessingStatus RuleProcessingStatus
        {
        get { return m_changeAllowStatus; }
        set { m_changeAllowStatus = value; }
        }

    #region IEnumerable members
    /// <summary>
    /// Enumerating an empty report creates an empty list rather than failing on null.
    /// </summary>
    private IEnumerator<RuleEvaluationLog> GetEnumeratorInternal ()
        {
        if (m_logs == null)
            {
            m_logs = new List<RuleEvaluationLog> ();
            }
        return m_logs.GetEnumerator ();
        }

    System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator ()
        {
        return this.GetEnumeratorInternal ();
        }

    IEnumerator<RuleEvaluationLog> IEnumerable<RuleEvaluationLog>.GetEnumerator ()
        {
        return this.GetEnumeratorInternal ();
        }
    #endregion
    }
}
