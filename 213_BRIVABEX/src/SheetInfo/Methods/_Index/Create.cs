using System;
using BRIVABEX.Helpers;
using System.Xml;

namespace BRIVABEX.SheetInfo.Methods._Index
{
    internal class Create
    {

        internal BRIVABEX.Application App;

        internal Create(BRIVABEX.Application app)
        {
            this.App = app;
        }   //  SheetInfo application object

        /// <summary>
        /// Builds a single-file index from the current design file's metadata for all models and
        /// returns it as XML, or returns an empty string on any failure.
        /// </summary>
        internal string LoadDgnMetadataAllModels()
        {

            try
            {

                //   load single template
                App.Index.Build.LoadFromTemplate("Single");

                //  send LoadDgnMetadataAllModels with no parm so it returns doc
                string xml = this.App.SendMessage("LoadDgnMetadataAllModels");
                XmlDocument xml_doc = new XmlDocument();

                //  load dgn metadata doc
                xml_doc = App.SheetInfo.LoadDgnMetadataDocument(xml);

                //  get the file data fields
                String file_fields = "";
                if (xml_doc != null)
                {
                    // When the metadata fails to load, the dgn node is still appended, but with
                    // empty file fields.
                    file_fields = xml_doc.SelectSingleNode("/DgnMetadata").InnerXml;
                }

                //  append the dgn metadata node
                string design_file_path = App.SendMessage("GetCurrentDesignFilePath");
                XmlNode ndl_dgn = App.Index.Build.AppendDgnMetadataNode(file_fields, design_file_path);

                // add sheets
                App.Index.Build.AppendSheetMetadataNodes(ndl_dgn, file_fields);

                return App.Index.IndexXmlDoc.OuterXml;

            }
            catch
            {
                return "";
            }

        }

    }   //  class

}   //  namespace
