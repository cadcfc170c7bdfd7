/*
 * Holds the user's settings as an XDocument. The embedded template is parsed first, then replaced
 * by UserSettings.xml from the temp folder when that file loads. SaveUserSettings writes it back.
 */
using System;
using System.Xml.Linq;
using System.IO;

namespace App.Settings
{
	internal class UserSettings
	{
		private const string XML_TEMPLATE = "App.Settings.UserSettings.xml";
		internal XDocument Doc = null;
		internal string DocPath = "";

		internal UserSettings()
		{
			DocPath = Application.GetTempFolderPath() + "UserSettings.xml";

			NewDocument();
			LoadUserSettings();
		}

		internal void NewDocument()
		{
			try
			{
                string templateFilePath = BELTALOR.Helpers.AssemblyHelper.GetEmbeddedResource(XML_TEMPLATE);
                Doc = XDocument.Parse(templateFilePath);

				SetDefaults();
			}
			catch (Exception ex) 
			{
				Application.ShowException(ex);
				Doc = null;
			}
		}

		private void SetDefaults() 
		{
		}

		internal void LoadUserSettings()
		{
			XDocument orgDoc = Doc;
			try
			{
				if (!File.Exists(DocPath))
				{
					return;
				}

				Doc = XDocument.Load(DocPath);
			}
			catch
			{
				// If the saved file cannot be read, the template document is kept.
				Doc = orgDoc;
			}
		}

		internal void SaveUserSettings()
		{
			FileInfo fi = new FileInfo(DocPath);
			fi.Directory.Create();
			Doc.Save(DocPath);
		}
	}
}
