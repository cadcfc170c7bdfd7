using System.Xml.Serialization;

namespace Common.AECObjects
{
    /// <summary>
    /// A single Name/Value pair, both read from XML attributes.
    /// </summary>
    public class Adhoc
    {
        //<Adhocs>
        //    <Adhoc Name="RS_AGENCY" Value="1"/>
        //    <Adhoc Name="RS_DISTR" Value="69"/>
        //    <Adhoc Name="RS_FINYR" Value="43"/>
        //    <Adhoc Name="RS_TxStamp_AccessDate" Value="20150313"/>
        //    <Adhoc Name="RS_TxStamp_ChangeDate" Value="20130309"/>
        //    <Adhoc Name="RS_TxStamp_ProductVer" Value="AccessDT03.13.2015;ADHOCs8.7.2011"/>
        //</Adhocs>
        [XmlAttribute]
        public string Name { get; set; }

        [XmlAttribute]
        public string Value { get; set; }
    }

    /// <summary>
    /// The Adhoc elements appear directly in the list with no extra wrapper element.
    /// </summary>
    public class Adhocs
    {
        [XmlElement("Adhoc")]
        public System.Collections.Generic.List<Adhoc> adhoc { get; set; }
    }
}
