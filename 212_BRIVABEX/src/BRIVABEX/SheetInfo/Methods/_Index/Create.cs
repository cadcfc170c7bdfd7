/*
 * Builds the index XML for the open design file: resets the index from the "Single" template, asks
 * the host for all models' metadata, appends a DgnMetadata node with the current file path plus
 * its sheet metadata nodes, and returns the index XML, or "" on any error.
 */
namespace BRIVABEX.SheetInfo.Methods._Index
{
	using System;
	using System.Resources;
	using System.Xml;
	using System.Windows.Forms;


	internal class Create
	{
		internal Application App;

		internal Create(Application app)
		{
			App = app;
		}

		internal String LoadDgnMetadataAllModels()
		{
			try
			{
				App.Index.Build.LoadFromTemplate("Single");

				App.SendMessage("");
				string msg = App.SendMessage("LoadDgnMetadataAllModels");

				XmlDocument doc = App.SheetInfo.LoadDgnMetadataDocument(msg);
				string meta_data = "";
				if (doc != null)
				{
					meta_data = doc.SelectSingleNode("/DgnMetadata").InnerXml;
				}


				string dgn_path = App.SendMessage("GetCurrentDesignFilePath");
				XmlNode node = App.Index.Build.AppendDgnMetadataNode(meta_data, dgn_path);
				App.Index.Build.AppendSheetMetadataNodes(node, meta_data);

				return App.Index.IndexXmlDoc.OuterXml;
			}
			catch
			{
				return "";
			}
		}
	}
}
