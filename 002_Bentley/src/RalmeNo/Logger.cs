/*
 * Wraps a named logger from the logger manager, filters messages by severity flags read once at
 * construction, and prefixes each forwarded message with a tree-style indent. Callers bracket
 * nested work with Indent and Unindent; the shared depth and first-line flag decide the prefix
 * that IndentStr builds for the next message. After Indent or Unindent the next prefix ends in "+
 * ", and later ones end in "| " once Log or LogObject has cleared the flag. Every forwarding
 * method returns the wrapped logger's result, or 0 when the message is filtered out.
 */
using System.Security;
using Bentley.Logging;

namespace Bentley.RalmeNo
{
    public class Logger : ILogger
    {
        /// <summary>
        /// Created in the constructor and never replaced; all output and every severity query that
        /// is not cached go to it.
        /// </summary>
        private ILogger m_logger;
        /// <summary>
        /// Nesting depth changed by Indent and Unindent; each level adds four spaces. A negative
        /// depth, reached by more Unindent than Indent calls, makes the loop in IndentStr add no
        /// spaces.
        /// </summary>
        private int m_level;
        /// <summary>
        /// The depth that m_currentIndent was built for; when it differs from m_level, IndentStr
        /// rebuilds the cached string.
        /// </summary>
        private int m_currentIndentLevel;
        private bool m_traceEnabled;
        private bool m_debugEnabled;
        private bool m_warningEnabled;
        private bool m_errorEnabled;
        private bool m_infoEnabled;
        /// <summary>
        /// Cached spaces for m_currentIndentLevel, without the "+ " or "| " marker; null until the
        /// first message is formatted.
        /// </summary>
        private string m_currentIndent = null;
        /// <summary>
        /// True after construction, Indent or Unindent. Only Log and LogObject set it false, so
        /// messages sent through debug, info, message and the other lower-case methods keep the "+
        /// " marker until one of those runs.
        /// </summary>
        private bool m_firstLogForIndent = true;

        public Logger(string name)
        {
            // The five flags below are sampled once here, so later changes to the wrapped logger's
            // severity settings are not seen by the checks that use them.
            m_logger = Bentley.ECSystem.Logging.LoggerManager.CreateLogger(name);
            m_traceEnabled = m_logger.isSeverityEnabled(SEVERITY.LOG_TRACE);
            m_debugEnabled = m_logger.isSeverityEnabled(SEVERITY.LOG_DEBUG);
            m_warningEnabled = m_logger.isSeverityEnabled(SEVERITY.LOG_WARNING);
            m_errorEnabled = m_logger.isSeverityEnabled(SEVERITY.LOG_ERROR);
            m_infoEnabled = m_logger.isSeverityEnabled(SEVERITY.LOG_INFO);
        }

        private string IndentStr
        {
            get
            {
                string indent = m_currentIndent;
                // Example: at depth 2 the cache is rebuilt as eight spaces; the first message
                // after Indent then gets "        + " and later ones "        | ".
                if (indent == null || m_currentIndentLevel != m_level)
                {
                    indent = "";
                    for (int i = 0; i < m_level; i++)
                    {
                        indent = indent + "    ";
                    }
                    m_currentIndent = indent;
                    m_currentIndentLevel = m_level;
                }

                if (m_firstLogForIndent)
                {
                    indent = indent + "+ ";
                }
                else
                {
                    indent = indent + "| ";
                }
                return indent;
            }
        }

        /// <summary>
        /// Maps the five common severities to the flags cached in the constructor.
        /// </summary>
        private bool CheckSeverity(SEVERITY sev)
        {
            switch (sev)
            {
                case SEVERITY.LOG_TRACE:
                    return m_traceEnabled;
                case SEVERITY.LOG_DEBUG:
                    return m_debugEnabled;
                case SEVERITY.LOG_INFO:
                    return m_infoEnabled;
                case SEVERITY.LOG_WARNING:
                    return m_warningEnabled;
                case SEVERITY.LOG_ERROR:
                    return m_errorEnabled;
                // Any other severity is asked of the wrapped logger on every call instead of using
                // a cached flag.
                default:
                    return isSeverityEnabled(sev);
            }
        }

        public void Indent()
        {
            m_firstLogForIndent = true;
            m_level = m_level + 1;
        }

        public void Unindent()
        {
            m_firstLogForIndent = true;
            m_level = m_level - 1;
        }

        /// <summary>
        /// Reads the prefix before clearing the flag, so the first message after Indent or Unindent
        /// gets the "+ " marker.
        /// </summary>
        public int Log(SEVERITY sev, string str, params object[] args)
        {
            if (!CheckSeverity(sev))
            {
                return 0;
            }
            str = IndentStr + str;
            m_firstLogForIndent = false;
            return m_logger.message(sev, str, args);
        }

        public int LogObject(SEVERITY sev, string str, object obj)
        {
            if (!CheckSeverity(sev))
            {
                return 0;
            }
            // Clears the flag before the prefix is built, so unlike Log this line always ends in
            // "| ", even right after Indent.
            m_firstLogForIndent = false;
            str = IndentStr + str;
            // A non-null object is written as its value in brackets followed by its runtime type;
            // null is written as UNDEFINED.
            if (obj != null)
            {
                return m_logger.message(sev, str + ": [{0}] {1} ", new object[] { obj, obj.GetType() });
            }
            return m_logger.message(sev, str + ": UNDEFINED");
        }

        /// <summary>
        /// Same as the severity overload of Log, but always at debug level and gated by the cached
        /// debug flag.
        /// </summary>
        public int Log(string str, params object[] args)
        {
            if (!m_debugEnabled)
            {
                return 0;
            }
            str = IndentStr + str;
            m_firstLogForIndent = false;
            return m_logger.message(SEVERITY.LOG_DEBUG, str, args);
        }

        public int LogObject(string str, object obj)
        {
            if (!m_debugEnabled)
            {
                return 0;
            }
            m_firstLogForIndent = false;
            str = IndentStr + str;
            if (obj != null)
            {
                return m_logger.message(SEVERITY.LOG_DEBUG, str + ": [{0}] {1} ", new object[] { obj, obj.GetType() });
            }
            return m_logger.message(SEVERITY.LOG_DEBUG, str + ": UNDEFINED");
        }

        public bool IsTraceEnabled
        {
            get { return m_traceEnabled; }
        }

        public bool IsErrorEnabled
        {
            get { return m_errorEnabled; }
        }

        public bool IsWarningEnabled
        {
            get { return m_warningEnabled; }
        }

        public bool IsDebugEnabled
        {
            get { return m_debugEnabled; }
        }

        public bool IsInfoEnabled
        {
            get { return m_infoEnabled; }
        }

        [SecurityCritical]
        public int debug(string msg, params object[] args)
        {
            if (!m_debugEnabled)
            {
                return 0;
            }
            msg = IndentStr + msg;
            return m_logger.debug(msg, args);
        }

        [SecurityCritical]
        public int debug(string msg)
        {
            if (!m_debugEnabled)
            {
                return 0;
            }
            msg = IndentStr + msg;
            return m_logger.debug(msg);
        }

        [SecurityCritical]
        public int error(string msg, params object[] args)
        {
            if (!m_errorEnabled)
            {
                return 0;
            }
            msg = IndentStr + msg;
            return m_logger.error(msg, args);
        }

        [SecurityCritical]
        public int error(string msg)
        {
            if (!m_errorEnabled)
            {
                return 0;
            }
            msg = IndentStr + msg;
            return m_logger.error(msg);
        }

        /// <summary>
        /// Fatal messages get the prefix but no severity check, so they are always forwarded.
        /// </summary>
        [SecurityCritical]
        public int fatal(string msg, params object[] args)
        {
            msg = IndentStr + msg;
            return m_logger.fatal(msg, args);
        }

        [SecurityCritical]
        public int fatal(string msg)
        {
            msg = IndentStr + msg;
            return m_logger.fatal(msg);
        }

        [SecurityCritical]
        public int info(string msg, params object[] args)
        {
            if (!m_infoEnabled)
            {
                return 0;
            }
            msg = IndentStr + msg;
            return m_logger.info(msg, args);
        }

        [SecurityCritical]
        public int info(string msg)
        {
            if (!m_infoEnabled)
            {
                return 0;
            }
            msg = IndentStr + msg;
            return m_logger.info(msg);
        }

        /// <summary>
        /// Queries the wrapped logger directly rather than the cached flags, so it reflects the
        /// wrapped logger's current settings.
        /// </summary>
        [SecurityCritical]
        public bool isSeverityEnabled(SEVERITY sev)
        {
            return m_logger.isSeverityEnabled(sev);
        }

        [SecurityCritical]
        public int message(string nameSpace, SEVERITY sev, string msg, params object[] args)
        {
            if (!CheckSeverity(sev))
            {
                return 0;
            }
            msg = IndentStr + msg;
            return m_logger.message(nameSpace, sev, msg, args);
        }

        [SecurityCritical]
        public int message(string nameSpace, SEVERITY sev, string msg)
        {
            if (!CheckSeverity(sev))
            {
                return 0;
            }
            msg = IndentStr + msg;
            return m_logger.message(nameSpace, sev, msg);
        }

        [SecurityCritical]
        public int message(SEVERITY sev, string msg, params object[] args)
        {
            if (!CheckSeverity(sev))
            {
                return 0;
            }
            msg = IndentStr + msg;
            return m_logger.message(sev, msg, args);
        }

        /// <summary>
        /// Unlike the other message overloads, this one forwards without checking severity.
        /// </summary>
        [SecurityCritical]
        public int message(SEVERITY sev, string msg)
        {
            msg = IndentStr + msg;
            return m_logger.message(sev, msg);
        }

        [SecurityCritical]
        public int trace(string msg, params object[] args)
        {
            if (!m_traceEnabled)
            {
                return 0;
            }
            msg = IndentStr + msg;
            return m_logger.trace(msg, args);
        }

        [SecurityCritical]
        public int trace(string msg)
        {
            if (!m_traceEnabled)
            {
                return 0;
            }
            msg = IndentStr + msg;
            return m_logger.trace(msg);
        }

        [SecurityCritical]
        public int warning(string msg, params object[] args)
        {
            if (!m_warningEnabled)
            {
                return 0;
            }
            msg = IndentStr + msg;
            return m_logger.warning(msg, args);
        }

        [SecurityCritical]
        public int warning(string msg)
        {
            if (!m_warningEnabled)
            {
                return 0;
            }
            msg = IndentStr + msg;
            return m_logger.warning(msg);
        }
    }
}
