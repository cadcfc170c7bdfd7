/*
 * Describes one ribbon panel: CreateElviRio adds the Buttons items first, then a flow panel from
 * MainPanel, a RibbonPanelBreak, and a second flow panel from SlideOutPanel.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace ElviRio.Data_Classes
{
    [Serializable]
    public class RibbonPanelSourceData
    {
        [XmlAttribute("Title")]
        public string Title { get; set; }
        [XmlElement("Description")]
        public string Description { get; set; }
        [XmlElement("MainPanel")]
        public RibbonFlowPanelData RibbonFlowPanelData { get; set; }
        [XmlElement("SlideOutPanel")]
        public RibbonRowPanelData RibbonRowPanelData { get; set; }
        /// <summary>
        /// Serialized as a Buttons wrapper whose children are named ButtonData, the type name,
        /// since no XmlArrayItem name is given.
        /// </summary>
        [XmlArray("Buttons")]
        public List<ButtonData> RibbonButtonDataList = new List<ButtonData>();
        /// <summary>
        /// Creating both sub-panel objects means a panel with no MainPanel or SlideOutPanel element
        /// still yields two empty flow panels.
        /// </summary>
        public RibbonPanelSourceData()
        {
            Title = "New Panel";
            Description = "";
            RibbonFlowPanelData = new RibbonFlowPanelData();
            RibbonRowPanelData = new RibbonRowPanelData();
        }
        public RibbonPanelSourceData(string title, string description, List<ButtonData> ribbonButtonDataList, RibbonFlowPanelData ribbonFlowPanelData, RibbonRowPanelData ribbonRowPanelData)
        {    
            Title = title;
            Description = description;
            RibbonButtonDataList = ribbonButtonDataList;
            RibbonFlowPanelData = ribbonFlowPanelData;
            RibbonRowPanelData = ribbonRowPanelData;
        }
    }
}
