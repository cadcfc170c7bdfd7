using System;
using System.Collections.Generic;
using System.Xml.Serialization;

// Sample Input xml file
//    <PayItemReference>
//      <PayItem>
//        <PayItemID>
//          <ID>12345006</ID>
//          <Type>PELTELIN_PSCADD_PAYITEM</Type>
//        </PayItemID>
//        <GroupId>PELTELIN-CADD</GroupId>
//        <SpecBookVersion>2009</SpecBookVersion>
//        <PayItemDescription>MAIL BOX EACH</PayItemDescription>
//        <UnitOfMeasure units="EACH" />
//        <ComputeMethod>COUNT</ComputeMethod>
//        <ComputeMethod3D>COUNT3D</ComputeMethod3D>
//        <ComputeMethodDescription>Assistance</ComputeMethodDescription>
//        <Adhocs>
//          <Adhoc Name="TT6_ESTIMATE_METHOD" Value="0-4"/>
//          <Adhoc Name="RS_TYPEWORK" Value="PAY"/>
//          <Adhoc Name="RS_FINYR" Value="41"/>
//          <Adhoc Name="RS_AGENCY" Value="1"/>
//          <Adhoc Name="RS_DISTR" Value="69"/>
//          <Adhoc Name="RS_Concept" Value="Y"/>
//        </Adhocs>
//      </PayItem>
//    </PayItemReference>

namespace Common.AECObjects
{
     /// <summary>
     /// Root of the pay-item XML: each PayItem element becomes one list entry. An input with no
     /// PayItem elements may leave the list null.
     /// </summary>
     [System.Serializable]
    [XmlRoot("PayItemReference")]
    public class AECMergeDatabase
    {
        [XmlElement("PayItem")]
        public List<PayItem> payItems { get; set; }
    }

}
