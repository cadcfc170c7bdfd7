/*
 * With XmlElement on the list, each SubPanel element sits directly under RibbonPanel with no
 * wrapper, and each becomes one ribbon panel.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace ElviRio.Data_Classes
{
    [Serializable]
    public class RibbonPanelData
    {
        [XmlElement("SubPanel")]
        public List<RibbonPanelSourceData> RibbonPanelSourceDataList = new List<RibbonPanelSourceData>();
        public RibbonPanelData() { }
    }
}
