/*
 * Holds one design file's block of a QC report. As ReadQCReportFile fills them, the strings are
 * whole trimmed lines with their labels, and _ExceptionList maps exception names to entries in
 * insertion order. The parameterless constructor sets every string to empty, so hashing can call
 * TrimEnd on a fresh item.
 */
using System;
using System.Collections.Generic;

namespace QCReport
{
    [Serializable]
    public class QCReportItem
    {
        public string _DesignFilename;
        public string _QCStatus;
        public string _ComplianceString;
        public string _Rule;
        public string _LastModifiedUser;
        public string _LastModifiedDate;
        public string _HashCodeString;
        public Dictionary<string, _ExceptionEntry> _ExceptionList = new Dictionary<string, _ExceptionEntry>();

        #region Constructors
        public QCReportItem()
        {
            _DesignFilename = string.Empty;
            _QCStatus = string.Empty;
            _ComplianceString = string.Empty;
            _Rule = string.Empty;
            _LastModifiedUser = string.Empty;
            _LastModifiedDate = string.Empty;
            _HashCodeString = string.Empty;
            _ExceptionList = new Dictionary<string, _ExceptionEntry>();
        }
        /// <summary>
        /// Parameters put lastModifiedUser before lastModifiedDate, the reverse of the file layout.
        /// _ExceptionList keeps its empty initializer.
        /// </summary>
        public QCReportItem(string designFilename, string qcstatus, string compliance, string rule, string lastModifiedUser, string lastModifiedDate, string hashCode)
        {
            _DesignFilename = designFilename;
            _QCStatus = qcstatus;
            _ComplianceString = compliance;
            _Rule = rule;
            _LastModifiedUser = lastModifiedUser;
            _LastModifiedDate = lastModifiedDate;
            _HashCodeString = hashCode;
        }
        #endregion
    }
}
