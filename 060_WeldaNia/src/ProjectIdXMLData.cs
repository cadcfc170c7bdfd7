/*
 * Nests One Class Per Group Of Elements Under ProjectIdXMLData, So XmlSerializer Maps Each Public
 * Field To A Child Element Of The Same Name And Each Nested Class To That Element's Children.
 * Every Object-Valued Field Starts As A New Instance, So A Fresh ProjectIdXMLData Already Holds
 * The Whole Tree And Code Can Set Leaf Strings Without Null Checks. Leaf Values Are Strings
 * Throughout, Numbers And Dates Included, So They Pass Through As Text Without Parsing.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace WeldaNia
{
	//Data Class For The "ProjectId.XML" File: Filled By ProjectIdXMLUtilities.LoadProjectIdXMLFile And
	//Written By ProjectIdXMLUtilities.SerializeProjectIdXMLData (Root "PELTELINProjectID"). Members Keep
	//The Order In Which The Reader Expects The Elements.
	[Serializable]
	public class ProjectIdXMLData
	{
		public IdentificationXmlData Identification = new IdentificationXmlData();
		public LocationXmlData Location = new LocationXmlData();
		public DisciplinesXmlData Disciplines = new DisciplinesXmlData();
		/// <summary>
		/// Writes A BridgeIdentification Wrapper Element Holding One Bridge Element Per Entry,
		/// Unlike Segment And ProfessionalOfRecord, Which Repeat Without A Wrapper Of Their Own.
		/// </summary>
		[XmlArrayItem("Bridge")]
		public List<BridgeXmlData> BridgeIdentification = new List<BridgeXmlData>();
		public DescriptionXmlData Description = new DescriptionXmlData();
		public ManagementXmlData Management = new ManagementXmlData();

		[Serializable]
		public class IdentificationXmlData
		{
			public FinancialXmlData Financial = new FinancialXmlData();
			public FederalAidNumberXmlData FederalAidNumber = new FederalAidNumberXmlData();
			public ContractXmlData Contract = new ContractXmlData();
			public String Usage;
			public String PeddsKey;
		}

		[Serializable]
		public class FinancialXmlData
		{
			public String Item;
			public String Segment;
			public String PhaseGroup;
			public String PhaseType;
			public String Sequence;
		}

		[Serializable]
		public class FederalAidNumberXmlData
		{
			public String FANType;
			public String FANImprovement;
			public String FANRoute;
		}

		[Serializable]
		public class ContractXmlData
		{
			/// <summary>
			/// The Contract Date Is Three Separate Text Elements Rather Than One Date Value.
			/// </summary>
			public DateXmlData Date = new DateXmlData();
			public String Number;
			public String Consultant;
		}

		[Serializable]
		public class DateXmlData
		{
			/// <summary>
			/// Kept As Text, So A Blank Or Partly Filled Date Loads Without A Parse Error.
			/// </summary>
			public String Year;
			public String Month;
			public String Day;
		}

		[Serializable]
		public class LocationXmlData
		{
			public SegmentsXmlData Segments = new SegmentsXmlData();
			public StateRoadsXmlData StateRoads = new StateRoadsXmlData();
			public String Designation;
		}

		[Serializable]
		public class SegmentsXmlData
		{
			/// <summary>
			/// Each Entry Becomes A Segment Element Placed Directly Inside Segments, So
			/// SegmentsXmlData Itself Serves As The Wrapper.
			/// </summary>
			[XmlElement("Segment")]
			public List<SegmentXmlData> Segment = new List<SegmentXmlData>();
		}

		[Serializable]
		public class SegmentXmlData
		{
			/// <summary>
			/// Mileposts Stay Text, So Whatever Number Format The File Uses Is Kept As Written.
			/// </summary>
			public String EndMilePost;
			public String BegMilePost;
			public String SectionSubSection;
			public String Section;
			public String SubSection;
			public String County;
			public String CountyName;
		}

		[Serializable]
		public class StateRoadsXmlData
		{
			/// <summary>
			/// Each Road Number Is Its Own SRNumber Element Inside StateRoads.
			/// </summary>
			[XmlElement("SRNumber")]
			public List<String> SRNumber = new List<String>();
		}

		/// <summary>
		/// One Text Element Per Discipline; A Null Field Is Left Out When Written, Since
		/// XmlSerializer Skips Null Strings.
		/// </summary>
		[Serializable]
		public class DisciplinesXmlData
		{
			public String Administration;
			public String Architectural;
			public String Construction;
			public String Drainage;
			public String Environmental;
			public String Estimates;
			public String Geotechnical;
			public String Landscaping;
			public String Lighting;
			public String Maintenance;
			public String Permits;
			public String Planning;
			public String ProjectManagement;
			public String QualityAssurance;
			public String RightOfWay;
			public String Roadway;
			public String Signalization;
			public String SigningMarking;
			public String Specifications;
			public String Structures;
			public String Survey;
			public String TrafficOperations;
			public String Utilities;
		}

		[Serializable]
		public class BridgeXmlData
		{
			public String Over;
			public String On;
			public String Number;
		}

		[Serializable]
		public class DescriptionXmlData
		{
			public String Comments;
			public String General;
			public String KeyWords;
		}

		[Serializable]
		public class ManagementXmlData
		{
			public ProjectByXmlData ProjectBy = new ProjectByXmlData();
			/// <summary>
			/// Repeated ProfessionalOfRecord Elements Sit Directly Inside Management With No
			/// Wrapper.
			/// </summary>
			[XmlElement("ProfessionalOfRecord")]
			public List<ProfessionalOfRecordXmlData> ProfessionalOfRecord = new List<ProfessionalOfRecordXmlData>();
			public String PELTELINManager;
		}

		[Serializable]
		public class ProjectByXmlData
		{
			public String Vendor;
			public String Firm;
		}

		[Serializable]
		public class ProfessionalOfRecordXmlData
		{
			public String Name;
			public String AreaOfResponsibility;
		}
	}
}
