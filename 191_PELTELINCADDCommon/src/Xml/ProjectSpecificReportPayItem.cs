/*
 * A pay item number with a summarized flag, written as the summarized attribute; a null Number
 * leaves out the Number element.
 */
#region Using Directives

using System;
using System.Xml.Serialization;

#endregion

namespace PELTELIN.CADD.Common.Xml
{
    [Serializable]
    public class ProjectSpecificReportPayItem
    {
        #region Properties

        [XmlAttribute("summarized")]
        public bool Summarized { get; set; } = false;

        [XmlElement("Number")]
        public string Number { get; set; }

        #endregion
    }
}
