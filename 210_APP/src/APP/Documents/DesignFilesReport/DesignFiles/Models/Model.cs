/*
 * An XML-serializable model record: a name, a description and a list of Reference objects, which
 * the constructor starts out empty.
 */
using System.Xml;
using System.Xml.Serialization;
using System.Collections;

namespace APP.Documents.DesignFilesReport.DesignFiles.Models
{
	public class Model
	{
		[XmlAttribute("name")]
		public string Name = "";
		[XmlAttribute("description")]
		public string Description = "";

		[XmlArray("References")]
		[XmlArrayItem("Reference", typeof (APP.Documents.DesignFilesReport.DesignFiles.Models.References.Reference))]
		public ArrayList References;

		public Model()
		{
			this.Name = "";
			this.Description = "";
			this.References = new ArrayList();
		}
	}
}
