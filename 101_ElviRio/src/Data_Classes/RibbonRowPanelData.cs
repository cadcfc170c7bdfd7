using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace ElviRio.Data_Classes
{
    /// <summary>
    ///  Data class to contain data for a Ribbon Row Panel different from Ribbon Flow Panel.
    /// </summary>
    [Serializable]
    public class RibbonRowPanelData
    {
        /// <summary>
        /// Read from &lt;SlideOutPanel&gt;&lt;Buttons&gt;. These buttons end up in the slide-out,
        /// after the panel break.
        /// </summary>
        [XmlArray("Buttons")]
        public List<ButtonData> RibbonButtonDataList = new List<ButtonData>();
        public RibbonRowPanelData() { }
    }
}
