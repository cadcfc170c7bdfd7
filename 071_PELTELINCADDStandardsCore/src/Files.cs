using PELTELIN.CADD.Standards.Core.Domain;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml;
using System.Xml.Linq;
namespace PELTELIN.CADD.Standards.Core;
public class Files
{
	/// <summary>
	/// Every File element must carry all listed child elements and the FileMask attribute,
	/// otherwise Value throws; CriticalFile and Inactive must be valid xsd:boolean text such as
	/// "true", "false", "1" or "0".
	/// </summary>
	public static List<FileData> GetFiles()
	{
		var xmlFilePath = Utilities.GetStandardsLookupXmlFilePath();

		// Load the XML file into an XElement object
		var xDoc = XElement.Load(xmlFilePath);

		// Build the list of file definitions from the File elements
		var fileDataList = xDoc.Elements("Files")
								.Elements("File")

								.Select(xElement1 => new FileData()
								{
									FileMask = xElement1.Attribute("FileMask").Value,
									FileType = xElement1.Element("FileType").Value,
									Description = xElement1.Element("Description").Value,
									Discipline = xElement1.Element("Discipline").Value,
									ModelName = xElement1.Element("ModelName").Value,
									CriticalFile = XmlConvert.ToBoolean(xElement1.Element("CriticalFile").Value),
									ControlFile = xElement1.Element("ControlFile").Value,
									FileGroup = xElement1.Element("FileGroup").Value,
									TemplateFile = xElement1.Element("TemplateFile").Value,
									SeedFile = xElement1.Element("SeedFile").Value,
									Action = xElement1.Element("Action").Value,
									SheetOrder = xElement1.Element("SheetOrder").Value,
									SheetPrefix = xElement1.Element("SheetPrefix").Value,
									DrawingPrefix = xElement1.Element("DrawingPrefix").Value,
									Inactive = XmlConvert.ToBoolean(xElement1.Element("Inactive").Value),
								})
								.ToList();

		return fileDataList;
	}

	/// <summary>
	/// Reloads the lookup XML from disk on every call, and GetFileMask loads it again first.
	/// </summary>
	public static bool IsCriticalFile(string fileName)
	{
		// An unmatched name yields "", which no FileMask attribute equals unless one is empty, so
		// the result is then false.
		var fileMask = GetFileMask(fileName);

		var xmlFilePath = Utilities.GetStandardsLookupXmlFilePath();

		// Load the XML file into an XElement object
		var xDoc = XElement.Load(xmlFilePath);

		// Get the first critical File element that matches the file mask
		var lookupElement = xDoc.Elements("Files")
								.Elements("File")
								.Select(xElement1 => new { xElement1, xAttribute = xElement1.Attribute("FileMask") })
								.Select(s => new { s, xElement2 = s.xElement1.Element("CriticalFile") })
								.Where(s => s.s.xAttribute != null && s.xElement2 != null && s.s.xAttribute.Value == fileMask && XmlConvert.ToBoolean(s.xElement2.Value))
								.Select(s => s.s.xElement1)
								.FirstOrDefault();

		return lookupElement != null;
	}

	public static bool IsCriticalFile(string fileName, Xml.Data.CADDStandardsLookupXmlData standardsLookupXmlData)
	{
		var fileMask = GetFileMask(fileName, standardsLookupXmlData);

		// Get the first critical file that matches the file mask
		var lookupElement = (from files in standardsLookupXmlData.Files.FilesList
							 select new { files, mask = files.FileMask }
								into s
							 select new { s, criticalFile = s.files.CriticalFile }
								into s
							 where s.s.mask != null && s.s.mask == fileMask && s.criticalFile
							 select s.s.files).FirstOrDefault();

		return lookupElement != null;
	}

	public static void ValidateFiles(Dictionary<string, FileStatus> filesDictionary)
	{
		var xmlFilePath = Utilities.GetStandardsLookupXmlFilePath();

		// Load the XML file into an XElement object
		var xDoc = XElement.Load(xmlFilePath);

		// Each entry's FileStatus is mutated in place; flags are only ever set, so any true value
		// already on an entry survives a file that fails the mask.
		foreach (var file in filesDictionary)
		{
			// Get the file name from the key
			var filePath = file.Key;
			var fileName = Path.GetFileName(filePath);

			// Get the first FileMask attribute that matches the file name
			var fileMask = xDoc.Elements("Files")
							.Elements("File")
							.Select(element => new { element, attribute = element.Attribute("FileMask") })
							.Where(s => s.attribute != null && Utilities.NamesMatch(s.attribute.Value, fileName))
							.Select(s => s.attribute.Value)
							.FirstOrDefault();

			// Unlisted files keep whatever ValidFileName, CorrectFolder and CriticalFile values
			// they already held.
			if (string.IsNullOrEmpty(fileMask))
			{
				// Skip this file, it fails the file mask because its not listed in the XML.
			}
			else
			{
				file.Value.ValidFileName = true;

				// Get the discipline of the file that matches the file mask
				var discipline = xDoc.Elements("Files")
									.Elements("File")
									.Select(element => new { element, attribute = element.Attribute("FileMask") })
									.Select(s => new { s, discipline = s.element.Element("Discipline") })
									.Where(s => s.s.attribute != null && (s.discipline != null && s.s.attribute.Value == fileMask))
									.Select(s => s.discipline.Value)
									.FirstOrDefault();

				// Check to see if the file is in the correct folder
				var folderName = Path.GetDirectoryName(filePath);
				// As in IsFileInCorrectDirectory, the folder test ignores case and also accepts the
				// alternate discipline folder name.
				if (discipline != null && folderName != null && (folderName.ToLower().Contains(discipline.ToLower()) || folderName.ToLower().Contains(GetAlternateDisciplineFolder(discipline.ToLower()))))
				{
					file.Value.CorrectFolder = true;
				}

				// Get the first critical File element that matches the file mask
				var isCriticalFile = xDoc.Elements("Files")
										 .Elements("File")
										 .Select(xElement1 => new { xElement1, xAttribute = xElement1.Attribute("FileMask") })
										 .Select(s => new { s, xElement2 = s.xElement1.Element("CriticalFile") })
										 .Where(s => s.s.xAttribute != null && s.xElement2 != null && s.s.xAttribute.Value == fileMask && XmlConvert.ToBoolean(s.xElement2.Value))
										 .Select(s => s.s.xElement1)
										 .FirstOrDefault();

				// Check to see if this file is a critical file
				file.Value.CriticalFile = isCriticalFile != null;
			}
		}
	}

	/// <summary>
	/// True only when some FileMask matches the name through Utilities.NamesMatch.
	/// </summary>
	public static bool IsValidFileName(string fileName)
	{
		var fileMask = GetFileMask(fileName);

		if (string.IsNullOrEmpty(fileMask))
			return false;

		return true;
	}

	public static bool IsFileInCorrectDirectory(string filePath)
	{
		var fileName = Path.GetFileName(filePath);
		var fileMask = GetFileMask(fileName);

		if (string.IsNullOrEmpty(fileMask))
			return false;

		var xmlFilePath = Utilities.GetStandardsLookupXmlFilePath();

		// Load the XML file into an XElement object
		var xDoc = XElement.Load(xmlFilePath);

		// Get the discipline of the file that matches the file mask
		var discipline = xDoc.Elements("Files")
							.Elements("File")
							.Select(element => new { element, attribute = element.Attribute("FileMask") })
							.Select(s => new { s, discipline = s.element.Element("Discipline") })
							.Where(s => s.s.attribute != null && (s.discipline != null && s.s.attribute.Value == fileMask))
							.Select(s => s.discipline.Value)
							.FirstOrDefault();

		if (string.IsNullOrEmpty(discipline))
			return false;

		// Check to see if the file is in the correct folder
		var folderName = Path.GetDirectoryName(filePath).ToLower();
		// The match is a substring test on the whole lowercased directory path, so discipline
		// "Structures" also accepts "C:\struct_old\x", and the alternate form lets abbreviated
		// folder names pass, e.g. "structures" accepts "...\struct\...".
		if (folderName != null && (folderName.Contains(discipline.ToLower()) || folderName.Contains(GetAlternateDisciplineFolder(discipline.ToLower()))))
		{
			return true;
		}

		return false;
	}

	public static bool IsFileInCorrectDirectory(string filePath, Xml.Data.CADDStandardsLookupXmlData standardsLookupXmlData)
	{
		var fileName = Path.GetFileName(filePath);
		var fileMask = GetFileMask(fileName, standardsLookupXmlData);

		if (string.IsNullOrEmpty(fileMask))
			return false;

		// Get the discipline of the file that matches the file mask
		var discipline = (from files in standardsLookupXmlData.Files.FilesList
						  select new { files, mask = files.FileMask }
						into s
						  select new { s, discipline = s.files.Discipline }
						into s
						  where s.s.mask != null && s.s.mask == fileMask && s.discipline != null
						  select s.discipline).FirstOrDefault();

		if (string.IsNullOrEmpty(discipline))
			return false;

		// Check to see if the file is in the correct folder
		var folderName = Path.GetDirectoryName(filePath).ToLower();
		if (folderName != null && (folderName.Contains(discipline.ToLower()) || folderName.Contains(GetAlternateDisciplineFolder(discipline.ToLower()))))
		{
			return true;
		}

		return false;
	}

	/// <summary>
	/// Maps a lowercased discipline to its short folder name; any discipline not listed comes back
	/// unchanged, so the caller's second Contains check then just repeats the first.
	/// </summary>
	public static string GetAlternateDisciplineFolder(string discipline)
	{
		switch (discipline.ToLower())
		{
			case "administrative":
				return "admin";
			case "architectural":
				return "arch";
			case "bridgeinspection":
				return "brininspect";
			case "construction":
				return "const";
			case "environmentalmanagement":
				return "emo";
			case "geotechnical":
				return "geotech";
			case "landscape":
				return "landscp";
			case "maintenance":
				return "maint";
			case "materials":
				return "material";
			case "pre-estimates":
				return "preestim";
			case "rowmap":
				return "rwmap";
			case "signalization":
				return "signals";
			case "signingandmarking":
				return "signing";
			case "specifications":
				return "specs";
			case "structures":
				return "struct";
			case "symbology":
				return "symb";
			case "trafficoperations":
				return "trafops";
			case "utilities":
				return "utils";
			default:
				return discipline;
		}
	}

	/// <summary>
	/// Returns null when no rule lists the mask; the data overload returns "" instead.
	/// </summary>
	public static string GetRuleName(string fileName)
	{
		var fileMask = GetFileMask(fileName);

		// Rules come from the standards XML, not the lookup XML, but the mask is still resolved
		// against the lookup XML.
		var xmlFilePath = Utilities.GetStandardsXmlFilePath();

		// Load the XML file into an XElement object
		var xDoc = XElement.Load(xmlFilePath);

		// Get a list of the Rule names that match the FileMask attribute
		var ruleElement = xDoc.Elements("Rules")
								.Elements("Rule")
								.Where(xElement =>
									xElement.Elements("Files")
									.Elements("File")
									.Where(xElement2 => (string)xElement2.Attribute("FileMask") == fileMask)
									.Any())
							.FirstOrDefault();

		var ruleName = ruleElement?.Attribute("Name");

		return ruleName?.Value;
	}

	/// <summary>
	/// The first rule in list order whose Files contain the exact mask wins when several rules
	/// share it.
	/// </summary>
	public static string GetRuleName(string fileName, Xml.Data.CADDStandardsLookupXmlData standardsLookupXmlData, Xml.Data.CADDStandardsXmlData standardsXmlData)
	{
		var fileMask = GetFileMask(fileName, standardsLookupXmlData);

		// Get a list of the Rule names that match the FileMask attribute
		var ruleElement = standardsXmlData.Rules.RulesList
							.Where(rules => rules.Files.FilesList
							.Where(files => files.FileMask == fileMask)
							.Any())
						.FirstOrDefault();

		// An empty string, not null, signals that no rule references the mask.
		return ruleElement != null ? ruleElement.RuleName : "";
	}

	public static string GetFileMask(string fileName)
	{
		var xmlFilePath = Utilities.GetStandardsLookupXmlFilePath();

		// Load the XML file into an XElement object
		var xDoc = XElement.Load(xmlFilePath);

		// Get a list of the File masks that match the FileMask attribute
		var fileMask = xDoc.Elements("Files")
							.Elements("File")
							.Select(element => new { element, attribute = element.Attribute("FileMask") })
							.Where(s => s.attribute != null && Utilities.NamesMatch(s.attribute.Value, fileName))
							.OrderByDescending(s => s.attribute.Value)
							.Select(s => s.attribute.Value)
							.FirstOrDefault();

		return fileMask ?? "";
	}

	public static string GetFileMask(string fileName, Xml.Data.CADDStandardsLookupXmlData standardsLookupXmlData)
	{
		// Get a list of the File masks that match the FileMask attribute
		var fileMask = (from files in standardsLookupXmlData.Files.FilesList
						select new { files, mask = files.FileMask }
							into s
						where s.mask != null && Utilities.NamesMatch(s.mask, fileName)
						orderby s.mask descending
						select s.mask)
					.FirstOrDefault();

		return fileMask ?? "";
	}

	/// <summary>
	/// Returns "" for an unmatched name, but null when the mask matched and no File element with
	/// that mask has a Description.
	/// </summary>
	public static string GetFileDescription(string filePath)
	{
		var description = string.Empty;

		var fileName = Path.GetFileName(filePath);
		var fileMask = GetFileMask(fileName);

		if (string.IsNullOrEmpty(fileMask))
			return description;

		var xmlFilePath = Utilities.GetStandardsLookupXmlFilePath();

		// Load the XML file into an XElement object
		var xDoc = XElement.Load(xmlFilePath);

		// Get the Description element of the file that matches the file mask
		description = xDoc.Elements("Files")
							.Elements("File")
							.Select(element => new { element, attribute = element.Attribute("FileMask") })
							.Select(s => new { s, xElement1 = s.element.Element("Description") })
							.Where(s => s.s.attribute != null && (s.xElement1 != null && s.s.attribute.Value == fileMask))
							.Select(s => s.xElement1.Value)
							.FirstOrDefault();

		return description;
	}

	/// <summary>
	/// Same contract as the loading overload: "" when no mask matches, null when the matched mask
	/// has no description.
	/// </summary>
	public static string GetFileDescription(string filePath, Xml.Data.CADDStandardsLookupXmlData standardsLookupXmlData)
	{
		var description = string.Empty;

		var fileName = Path.GetFileName(filePath);
		var fileMask = GetFileMask(fileName, standardsLookupXmlData);

		if (string.IsNullOrEmpty(fileMask))
			return description;

		// Get the description of the file that matches the file mask
		description = (from files in standardsLookupXmlData.Files.FilesList
					   select new { files, mask = files.FileMask }
						into s
					   select new { s, description = s.files.Description }
						into s
					   where s.s.mask != null && s.description != null && s.s.mask == fileMask
					   select s.description)
					.FirstOrDefault();

		return description;
	}
}
