/*
 * Lists the buttons of a panel's MainPanel, which CreateElviRio places in a RibbonFlowPanel after
 * the panel's direct buttons.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace ElviRio.Data_Classes
{
    [Serializable]
    public class RibbonFlowPanelData
    {
        [XmlArray("Buttons")]
        public List<ButtonData> RibbonButtonDataList = new List<ButtonData>();
        public RibbonFlowPanelData() { }
    }
}
