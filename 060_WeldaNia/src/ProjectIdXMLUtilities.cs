/*
 * Turns a ProjectId XML file into a ProjectIdXMLData object, and writes such an object back out as
 * XML. LoadProjectIdXMLFile reads the file as a stream. It reduces each element that holds text to
 * a dash-joined parent path, its own name and its value, and hands these to
 * ProcessProjectIdXMLData, which routes them into the object's fields and lists. The object being
 * filled and the segment, bridge and professional entries under construction are kept in static
 * fields, so each record's elements must arrive in the order the router expects.
 * SerializeProjectIdXMLData works on its own with XmlSerializer.
 */
using System;
using System.Xml;
using System.Xml.Serialization;
using System.IO;
using System.Reflection;

namespace WeldaNia
{
	public static class ProjectIdXMLUtilities
	{
		/// <summary>
		/// A fresh instance is created at the start of every load and returned at its end, and
		/// ProcessProjectIdXMLData writes into it in between.
		/// </summary>
		private static ProjectIdXMLData projectIdXMLData = null;
		/// <summary>
		/// Holds the record currently being assembled across separate ProcessProjectIdXMLData
		/// calls; the record's first expected element creates it and its last adds it to a list.
		/// </summary>
		private static ProjectIdXMLData.SegmentXmlData segmentXmlData;
		private static ProjectIdXMLData.BridgeXmlData bridgeXmlData;
		private static ProjectIdXMLData.ProfessionalOfRecordXmlData professionalOfRecordXmlData;
				
		//Loads The ProjectId.XML File From The File System And Returns The Resulting Data
		//Class ("ProjectIDXMLData")
		public static ProjectIdXMLData LoadProjectIdXMLFile(String projectIdXMLFilePath)
		{
			XmlTextReader xmlTextReader = null;
			
			try
			{
				projectIdXMLData = new ProjectIdXMLData();
				String previousPath = "";

				xmlTextReader = new XmlTextReader(projectIdXMLFilePath);
				// With no resolver, external resources such as a referenced DTD are not fetched
				// while reading.
				xmlTextReader.XmlResolver = null;

				//Process "ProjectId.XML" Data Utilizing An "XmlTextReader" Object
				while(xmlTextReader.Read())
				{
					// Only a non-empty start element begins a path; on any other node the outer
					// Read simply moves on.
					if(xmlTextReader.IsStartElement() && !xmlTextReader.IsEmptyElement)
					{
						// The inner loop walks down through directly nested start elements,
						// joining their names with dashes, until it reaches text, an end tag or an
						// empty element; IsStartElement skips the whitespace between tags. For
						// <Contract><Date><Year>2 it stops on the text with path
						// Contract-Date-Year and name Year.
						Boolean isFirst = true;
						String path = "";
						String name = "", value = "", lastElementName = "";
						
						//Get XML Element "Path" If We Are Not In An Element Whose Value Is An Empty String
						while(xmlTextReader.IsStartElement() && !xmlTextReader.IsEmptyElement)
						{
							name = xmlTextReader.Name;
							
							if(isFirst)
							{
								path = name;
								isFirst = false;
							}
							else
							{
								path = path + "-" + name;
							}
							
							xmlTextReader.Read();
						}

						//Process Elements With Values
						if(!xmlTextReader.IsEmptyElement)
						{
                            //If The Path Consists Only Of The Element Name Then Use The Previous Path
							if (path == name)
							{
								// Only one element was entered, so this is a sibling of the
								// previous text element and takes that element's parent path. A
								// closing tag does not reset previousPath, so a <Number> following
								// </Date> is still reported under Contract-Date, which is why the
								// router looks for Number and Consultant there.
								path = previousPath;
							}
							else
							{
                                //Get The "Final Value" In The Path For Comparison Purposes & Strip The "Final Value" From The Path
								int index = path.LastIndexOf("-");
								// The parent path is relative to where the reader resumed, not to
								// the root: a second <Segment><EndMilePost> yields just Segment,
								// so the router accepts both a long and a short path for several
								// groups.
								lastElementName = path.Substring(index);
								path = path.Substring(0, index);
							}
							
							// ReadString collects the element's text and leaves the reader on its
							// end tag, which the next outer Read steps past.
							value = xmlTextReader.ReadString();
							
							ProcessProjectIdXMLData(path.Trim(), name.Trim(), value.Trim());
							previousPath = path;
						}//End Of IF Condition
						else
						{
							// The inner loop stopped on an empty element, so no value is
							// processed, but the ancestors gathered so far become the parent path
							// for following siblings.
							previousPath = path;
						}
					}//End Of IF Condition
				}//End Of While Loop

				xmlTextReader.Close();
			}
			catch (Exception e)
			{
				xmlTextReader.Close();
				throw e;
			}

			return projectIdXMLData;
		}

		//Serializes The Passed In ProjectIdXMLData Class To The Physical File System Creating The XML File
		public static void SerializeProjectIdXMLData(ProjectIdXMLData xmlDataClass, String outputFileDirectory)
		{
			XmlSerializer xmlSerializer = null;
			TextWriter textWriter = null;
			// The file is always named ProjectId.xml, appended to the directory with a backslash;
			// StreamWriter overwrites an existing file.
			String outputFilePath = outputFileDirectory + @"\ProjectId.xml";

			// The root attribute names the top element PELTELINProjectID instead of the class
			// name, the same root the loader's Financial path begins with.
			try
			{
				//Create XML Attributes For ProjectIDXMLData Root
				XmlRootAttribute rootAttriubute = new XmlRootAttribute("PELTELINProjectID");

				//Create XmlSerializer Using "typeof" ProjectIDXMLData As Type
				xmlSerializer = new XmlSerializer(typeof(ProjectIdXMLData), rootAttriubute);

				//Create TextWriter For Serialization
				textWriter = new StreamWriter(outputFilePath);

				//Serialize Object To XML File
				xmlSerializer.Serialize(textWriter, xmlDataClass);

				textWriter.Close();
			}
			catch (Exception e)
			{
				// textWriter is still null if the StreamWriter could not be created, so it is
				// closed only when it exists.
				if (textWriter != null)
					textWriter.Close();
				throw e;
			}
		}

		/// <summary>
		/// Routes one text element by its name and its relative path. Usage, PeddsKey and
		/// Designation match by name alone, and because branches are tested top to bottom they win
		/// over any path. Every other name is accepted only under a listed path, and unmatched
		/// pairs are ignored.
		/// </summary>
		private static void ProcessProjectIdXMLData(String path, String name, String value)
		{
			if(name == "Usage")
			{
				projectIdXMLData.Identification.Usage = value;
			}
			else if(name == "PeddsKey")
			{
				projectIdXMLData.Identification.PeddsKey = value;
			}
			else if(name == "Designation")
			{
				projectIdXMLData.Location.Designation = value;
			}
			else if(path == "PELTELINProjectID-Identification-Financial")
			{
				if(name == "Sequence")
				{
					projectIdXMLData.Identification.Financial.Sequence = value;
				}
				else if(name == "PhaseType")
				{
					projectIdXMLData.Identification.Financial.PhaseType = value;
				}
				else if(name == "PhaseGroup")
				{
					projectIdXMLData.Identification.Financial.PhaseGroup = value;
				}
				else if(name == "Segment")
				{
					projectIdXMLData.Identification.Financial.Segment = value;
				}
				else if(name == "Item")
				{
					projectIdXMLData.Identification.Financial.Item = value;
				}
			}
			else if(path == "FederalAidNumber")
			{
				if(name == "FANType")
				{
					projectIdXMLData.Identification.FederalAidNumber.FANType = value;
				}
				else if(name == "FANImprovement")
				{
					projectIdXMLData.Identification.FederalAidNumber.FANImprovement = value;
				}
				else if(name == "FANRoute")
				{
					projectIdXMLData.Identification.FederalAidNumber.FANRoute = value;
				}
			}
			else if(path == "Contract-Date")
			{
				if(name == "Year")
				{
					projectIdXMLData.Identification.Contract.Date.Year = value;
				}
				else if(name == "Month")
				{
					projectIdXMLData.Identification.Contract.Date.Month = value;
				}
				else if(name == "Day")
				{
					projectIdXMLData.Identification.Contract.Date.Day = value;
				}
				else if(name == "Number")
				{
					projectIdXMLData.Identification.Contract.Number = value;
				}
				else if(name == "Consultant")
				{
					projectIdXMLData.Identification.Contract.Consultant = value;
				}
			}
			else if(path == "Location-Segments-Segment" || path == "Segment")
			{
				// EndMilePost creates a new segment and County adds it to the list, so each
				// segment's other fields must come between those two elements.
				if(name == "EndMilePost")
				{
					segmentXmlData = new ProjectIdXMLData.SegmentXmlData();
					segmentXmlData.EndMilePost = value;
				}
				else if(name == "BegMilePost")
				{
					segmentXmlData.BegMilePost = value;
				}
				else if(name == "SectionSubSection")
				{
					// Normalised to exactly six characters and split in half: 12345 becomes
					// 123450, giving Section 123 and SubSection 450, while 1234567 is cut to
					// 123456.
					if (value.Length > 6)
					{
						value = value.Substring(0, 6);
					}
					if (value.Length < 6)
					{
						value = value.PadRight(6, '0');
					}

					segmentXmlData.SectionSubSection = value;
					segmentXmlData.Section = value.Substring(0, 3);
					segmentXmlData.SubSection = value.Substring(3, 3);
				}
				else if(name == "County")
				{
					// CountyName keeps the placeholder set next if no county in the lookup
					// matches.
					segmentXmlData.County = value;

                    //Process County XML File To Get County Name
					segmentXmlData.CountyName = "County Name";

                    // A single-character county number gets a leading zero, so 5 is looked up as
                    // 05; an empty value becomes 0.
                    if (value.Length <= 1)
                        segmentXmlData.County = "0" + segmentXmlData.County;

					XmlReader xmlReader = null;

					try
					{
						// Counties.xml is embedded in this assembly; the first County element
						// whose Number attribute equals the padded county supplies the trimmed
						// name.
						Stream stream = Assembly.GetExecutingAssembly().GetManifestResourceStream("WeldaNia.XML_Files.Counties.xml");
						xmlReader = XmlReader.Create(stream);

						xmlReader.ReadToFollowing("Counties");

						while (xmlReader.ReadToFollowing("County"))
						{
							String number = xmlReader.GetAttribute("Number");

							//Match County Number With Value In ProjectID.xml File
							if (number == segmentXmlData.County)
							{
								//Get County Name & Break Out Of Loop If There Is A Match
								segmentXmlData.CountyName = xmlReader.ReadString().Trim();
								break;

							} //End If

						}//End While

						xmlReader.Close();
					}
					catch (Exception e)
					{
						xmlReader.Close();
						throw e;
					}

					// County is the segment's last expected element, so the finished segment is
					// added here, after the name lookup.
					projectIdXMLData.Location.Segments.Segment.Add(segmentXmlData);
				}
			}
			else if(path == "Location-StateRoads" || path == "StateRoads")
			{
				if(name == "SRNumber")
				{
					// Each SRNumber is appended, so repeated elements build the list in file
					// order.
					projectIdXMLData.Location.StateRoads.SRNumber.Add(value);
				}
			}
			else if(path == "Disciplines")
			{
				if(name == "Administration")
				{
					projectIdXMLData.Disciplines.Administration = value;
				}
				else if(name == "Architectural")
				{
					projectIdXMLData.Disciplines.Architectural = value;
				}
				else if(name == "Construction")
				{
					projectIdXMLData.Disciplines.Construction = value;
				}
				else if(name == "Drainage")
				{
					projectIdXMLData.Disciplines.Drainage = value;
				}
				else if(name == "Environmental")
				{
					projectIdXMLData.Disciplines.Environmental = value;
				}
				else if(name == "Estimates")
				{
					projectIdXMLData.Disciplines.Estimates = value;
				}
				else if(name == "Geotechnical")
				{
					projectIdXMLData.Disciplines.Geotechnical = value;
				}
				else if(name == "Landscaping")
				{
					projectIdXMLData.Disciplines.Landscaping = value;
				}
				else if(name == "Lighting")
				{
					projectIdXMLData.Disciplines.Lighting = value;
				}
				else if(name == "Maintenance")
				{
					projectIdXMLData.Disciplines.Maintenance = value;
				}
				else if(name == "Permits")
				{
					projectIdXMLData.Disciplines.Permits = value;
				}
				else if(name == "Planning")
				{
					projectIdXMLData.Disciplines.Planning = value;
				}
				else if(name == "ProjectManagement")
				{
					projectIdXMLData.Disciplines.ProjectManagement = value;
				}
				else if(name == "QualityAssurance")
				{
					projectIdXMLData.Disciplines.QualityAssurance = value;
				}
				else if(name == "RightOfWay")
				{
					projectIdXMLData.Disciplines.RightOfWay = value;
				}
				else if(name == "Roadway")
				{
					projectIdXMLData.Disciplines.Roadway = value;
				}
				else if(name == "Signalization")
				{
					projectIdXMLData.Disciplines.Signalization = value;
				}
				else if(name == "SigningMarking")
				{
					projectIdXMLData.Disciplines.SigningMarking = value;
				}
				else if(name == "Specifications")
				{
					projectIdXMLData.Disciplines.Specifications = value;
				}
				else if(name == "Structures")
				{
					projectIdXMLData.Disciplines.Structures = value;
				}
				else if(name == "Survey")
				{
					projectIdXMLData.Disciplines.Survey = value;
				}
				else if(name == "TrafficOperations")
				{
					projectIdXMLData.Disciplines.TrafficOperations = value;
				}
				else if(name == "Utilities")
				{
					projectIdXMLData.Disciplines.Utilities = value;
				}
			}
			else if(path == "BridgeIdentification-Bridge" || path == "Bridge")
			{
				if(name == "Over")
				{
					// Over starts a new bridge and Number adds it to BridgeIdentification, so On
					// is stored only if it comes between them.
					bridgeXmlData = new ProjectIdXMLData.BridgeXmlData();
					bridgeXmlData.Over = value;
				}
				else if(name == "On")
				{
					bridgeXmlData.On = value;
				}
				else if(name == "Number")
				{
					bridgeXmlData.Number = value;
					projectIdXMLData.BridgeIdentification.Add(bridgeXmlData);
				}
			}
			else if(path == "Description")
			{
				if(name == "Comments")
				{
					projectIdXMLData.Description.Comments = value;
				}
				else if(name == "General")
				{
					projectIdXMLData.Description.General = value;
				}
				else if(name == "KeyWords")
				{
					projectIdXMLData.Description.KeyWords = value;
				}
			}
			else if(path == "Management-ProjectBy")
			{				
				if(name == "Vendor")
				{
					projectIdXMLData.Management.ProjectBy.Vendor = value;
				}
				else if(name == "Firm")
				{
					projectIdXMLData.Management.ProjectBy.Firm = value;
				}
			}
			else if(path == "ProfessionalOfRecord")
			{
				if(name == "Name")
				{
					// Name starts an entry and AreaOfResponsibility adds it. PELTELINManager is
					// looked for under this path because a sibling that follows the entries
					// inherits their path.
					professionalOfRecordXmlData = new ProjectIdXMLData.ProfessionalOfRecordXmlData();
					professionalOfRecordXmlData.Name = value;
				}
				else if(name == "AreaOfResponsibility")
				{
					professionalOfRecordXmlData.AreaOfResponsibility = value;
					projectIdXMLData.Management.ProfessionalOfRecord.Add(professionalOfRecordXmlData);
				}
				else if(name == "PELTELINManager")
				{
					projectIdXMLData.Management.PELTELINManager = value;
				}
			}
		}//End Of ProcessProjectIdXMLData Method
	}
}//End Of Namespace
