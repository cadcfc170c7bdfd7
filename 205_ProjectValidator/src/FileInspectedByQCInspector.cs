/*
 * Declares a plain data holder that pairs a status report object with one file's details and
 * compliance figures; it has no behavior of its own.
 */
using System;
using System.Windows.Forms;
using System.Data;

using PELTELIN.CADD.Common;
using static PELTELIN.CADD.Common.PWWorkSpace;
using static PELTELIN.CADD.Common.FileIsOpen;
using static PELTELIN.CADD.Common.Applications;
using QCReportData;

namespace ProjectValidator
{
    public class FileInspectedByQCInspector
    {
        public QCInspectorStatusReport QCReportFile { get; set; }
        public string FullFileName;
        public DateTime LastModifiedDate;
        public string LastModifiedBy;
        public string Rule;
        /// <summary>
        /// These three compliance figures are stored as strings, so callers must parse them before
        /// doing arithmetic or numeric comparison.
        /// </summary>
        public string CompliancePercentage;
        public string ComplianceTotalEntities;
        public string ComplianceErrors;
        public int ProjectIndex;
        public Boolean DGNorDWG;
    }
}
