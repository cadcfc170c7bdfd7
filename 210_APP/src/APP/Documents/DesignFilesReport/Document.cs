/*
 * Holds a design-files report that XML serialization reads and writes as a DesignFilesReport root,
 * with a DesignFiles list of DesignFile elements. The static Create methods hand parsing to
 * BaseXmlObject with this type and cast the result. AddFile appends entries to the list.
 */
#region Using Directives

using System.Xml.Serialization;
using System.Xml;
using System.IO;
using System.Xml.XPath;
using System.Collections;
using System.Windows.Forms;


using APP.Documents.DesignFilesReport.DesignFiles;




#endregion // Using Directives

namespace APP.Documents.DesignFilesReport
{
    #region CLASS :: Document


	[XmlRoot("DesignFilesReport")]
	public class Document : BaseXmlObject
	{
		#region variables

		/// <summary>
		/// The list is untyped, so the XmlArrayItem type is what lets the serializer read and write
		/// its entries as DesignFile.
		/// </summary>
		[XmlArray("DesignFiles"), XmlArrayItem("DesignFile", typeof(APP.Documents.DesignFilesReport.DesignFiles.DesignFile))]
		public ArrayList DesignFiles;


		#endregion

		#region method :: CONSTRUCTOR

		public Document()
		{
			// Starts empty so AddFile works on a new report before any XML is loaded.
			this.DesignFiles = new ArrayList();
		}

		#endregion
		
		#region method :: ObjectMethods
		
		public static Document Create(XmlDocument xmldoc)
		{
			return (Document)BaseXmlObject.Create(xmldoc, typeof(Document));
		}

		public static Document CreateFromFile(string fullpath)
		{
			return (Document)BaseXmlObject.CreateFromFile(fullpath, typeof(Document));
		}

		public static Document Create(string xml)
		{
			return (Document)BaseXmlObject.Create(xml, typeof(Document));
		}

		#endregion


		#region method :: AddFile

		public int AddFile(APP.Documents.DesignFilesReport.DesignFiles.DesignFile file)
		{
			// Returns the index the entry was given, as ArrayList.Add does.
			return this.DesignFiles.Add(file);
		}

		public int AddFile(string fullpath)
		{
			return this.DesignFiles.Add(new APP.Documents.DesignFilesReport.DesignFiles.DesignFile(fullpath));
		}
		#endregion

		
	}

    #endregion
}
