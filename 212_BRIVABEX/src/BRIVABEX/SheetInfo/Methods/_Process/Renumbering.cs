using System;
using System.IO;
using System.Xml;
using BRIVABEX.Helpers;

namespace BRIVABEX.SheetInfo.Methods._Process
{
    //------------------------------------------------------------------------------------------
    //		This class is designed to manage logic and structures pertaining to automated
    //	renumbering. 
    //
    //		Since the process of renumbering is rather complicated, this class will maintain
    //	all the unique data staging that is required to work with the XML document that instructs
    //	SheetInfo.Process where and how to apply renumbering changes. 
    //------------------------------------------------------------------------------------------
    internal class Renumbering
    {
        internal Application App;
        internal XmlDocument Doc;

        /// <summary>
        /// Set only when Initialize loads the file. It keeps its previous value when the file is
        /// absent.
        /// </summary>
        internal string DocPath = "";
        internal string UpdateSheetReferencesXml = "";
        
        //------------------------------------------------------------------------------------------
        //		Basic constructor...
        //------------------------------------------------------------------------------------------
        internal Renumbering(Application app)
        {
            App = app;
        }//	----------------------------------------------------------------------------------

        //------------------------------------------------------------------------------------------
        //		This method allows us to reinitialize the XML data model after launching 
        //	"child processes" that generate/process elements/sheets.
        //------------------------------------------------------------------------------------------
        internal void Initialize()
        {
            //	**********************************************************************
            string FilePath = App.TempFolderPath + "SheetInfo_Renumbering.xml";
            // With no file, Doc, DocPath and UpdateSheetReferencesXml all keep the values from any
            // earlier load.
            if(!File.Exists(FilePath)) {return;}

            Doc = new XmlDocument();
            Doc.Load(FilePath);
            DocPath = FilePath;
            string xpath = "/RenumberingMetadata/UpdateSheetNumberReferences/";
            xpath += "FindAndReplaceText";
            // Cleared before the lookup, so a document without this element leaves no text from an
            // earlier load.
            UpdateSheetReferencesXml = "";
            try
            {
                XmlNode searchStrNode = Doc.SelectSingleNode(xpath);
                if(searchStrNode != null)
                {
                    // OuterXml sends the whole FindAndReplaceText element, tags included, not only
                    // its content.
                    UpdateSheetReferencesXml = searchStrNode.OuterXml;
                }
            }
            catch
            {
                UpdateSheetReferencesXml = "";
            }

            //initialize list of files to process from the renumbering document...
            xpath = "/RenumberingMetadata/Files/File";
            // This goes through App.Process.Renumbering, so it reads the document just loaded only
            // when this instance is the one App.Process holds.
            XmlNodeList fileRefs = App.Process.Renumbering.Doc.SelectNodes(xpath);
            foreach(XmlNode fileRef in fileRefs)
            {
                string designFilePath;
                designFilePath = XmlHelper.GetAttributeValue(fileRef, "fullpath");
                App.Process.CMBATCH_STARTUP.AddToFilesToProcess(designFilePath);
            }
            //	**********************************************************************
        }//	---------------------------------------------------- END of Initialize -----			

        //------------------------------------------------------------------------------------------
        //		This method is called on CMBATCH_PROCESS to apply renumbering changes for the
        //	specified DGN component/file...
        //------------------------------------------------------------------------------------------
        internal string ApplyRenumberingChanges(XmlNode index_dgn_node, string dgn_path)
        {
            //	exit condition...
            if(App.Process.Renumbering.Doc == null) {return "";}

            //	update sheet number references, if any were specified...
            if(UpdateSheetReferencesXml.Length > 0)
            {
                // This is sent before the read-only and file-entry checks below. References are
                // therefore updated even for files that are then skipped.
                App.SendMessage("UpdateSheetNumberReferences:" + UpdateSheetReferencesXml);
            }

            //	Get handle to renumbering index node for this DGN...
            XmlNode aNode = null;
            string xpath;
            try
            {
                string readOnly = App.SendMessage("GetDesignFileReadOnly");
                // A read-only file is handled like a file with no entry: "" is returned and no
                // metadata is loaded.
                if(readOnly.ToUpper() == "TRUE") {throw new Exception();}

                xpath = "/RenumberingMetadata/Files/File";
                // XPath 1.0 has no lower-case function. translate folds only A–Z in the attribute,
                // while ToLower folds the path, so any other letters must already match in case.
                xpath += "[translate(@fullpath, "
                    + "'ABCDEFGHIJKLMNOPQRSTUVWXYZ', "
                    + "'abcdefghijklmnopqrstuvwxyz') = ";
                // XPathLiteral keeps an apostrophe in the path from ending the string literal
                // early.
                xpath = xpath + XPathLiteral(dgn_path.ToLower()) + "]";
                aNode = App.Process.Renumbering.Doc.SelectSingleNode(xpath);

                //	exit condition...
                if(aNode == null) {throw new Exception();}
            }
            catch
            {
                // "" tells the caller nothing was loaded. Every later return gives back the
                // metadata XML.
                return "";
            }
            //	LOAD dgn metadata...
            string xmlString = App.SendMessage("LoadDgnMetadataAllModels");
            XmlDocument dgnMetadataDoc = App.SheetInfo.LoadDgnMetadataDocument(xmlString);
            // This throw is outside any try, so it reaches the caller.
            if(dgnMetadataDoc == null) {throw new Exception();}

            XmlNodeList sheetNodes = aNode.SelectNodes("./SheetMetadata");
            //	exit condition..
            if(sheetNodes == null) {return xmlString;}
            bool metadataChanged = false;
            // Each sheet is handled on its own, and an exception skips only that sheet. A sheet
            // that throws part-way can leave partial edits in dgnMetadataDoc, and those are saved
            // if any other sheet succeeds.
            foreach(XmlNode sheetNode in sheetNodes)
            {
                try
                {
                    //	acquire matching node in dgn metadata doc...
                    XmlNode dgnMetadataSheetNode = GetMatchingSheetNode(
                        dgnMetadataDoc, sheetNode);

                    //	exit iteration condition...
                    if(dgnMetadataSheetNode == null) {continue;}

                    UpdateSheetNode(dgnMetadataSheetNode, sheetNode);
                    metadataChanged = true;
                }
                catch
                {

                }
            }//	end foreach(XmlNode sheetNode in sheetNodes)		
            if(metadataChanged)
            {
                // The file is saved only when at least one sheet was updated. The return is then
                // the save reply instead of the loaded XML.
                xmlString = App.SendMessage("SaveDgnMetadataAllModels:" + dgnMetadataDoc.OuterXml);
            }
            return xmlString;
        }//	------------------------ END of ApplyRenumberingChanges -----			

        //------------------------------------------------------------------------------------------
        //		This method finds the node in the specified dgn metadata document (which is the XML
        //	element/root note/stream containing sheet metadata and definition) that matches the node
        //	from the renumbering/source XML doc that will be the definition of changes to apply...
        //------------------------------------------------------------------------------------------
        internal XmlNode GetMatchingSheetNode(XmlDocument dgn_metadata,
            XmlNode renumbering_sheet_node)
        {
            // Sheets are matched by their four plot corner points, and the first match wins. If no
            // candidate matches, the result is null and the caller skips the sheet.
            XmlNode returnNode = null;

            //		This assumes these plot coordinates matches up to the original elements in order...
            XmlNode plotCoordsNode = renumbering_sheet_node.SelectSingleNode(
                "./SheetLocation/Plot/Shape");

            //	narrow scope of search by specifying model name attribute, if found in search node...
            string model = XmlHelper.GetAttributeValue(renumbering_sheet_node, ".", "model");

            string xpath = "/DgnMetadata/SheetMetadata";
            // An empty model searches sheets in every model.
            if(model.Length > 0) 
            {
                xpath = xpath + "[@model=" + XPathLiteral(model) + "]";
            }
            XmlNodeList searchNodes = dgn_metadata.SelectNodes(xpath);
            foreach(XmlNode searchNode in searchNodes)
            {
                XmlNode metadataPlotCoordsNode = searchNode.SelectSingleNode(
                    "./PlotCoordinates");
                //	compare search/metadata plot coordinates nodes to 
                //  plot coords from renumbering xml node...
                if(PointNodesMatch(plotCoordsNode, metadataPlotCoordsNode))
                {
                    returnNode = searchNode;
                    break;
                }
            }
            return returnNode;
        }//	-------------------------------- END of GetMatchingSheetNode -----			

        //------------------------------------------------------------------------------------------
        //		Builds an XPath string literal for the specified value, quoting it so that
        //	apostrophes and quotes in the value cannot break the expression...
        //------------------------------------------------------------------------------------------
        private static string XPathLiteral(string value)
        {
            // Examples: O'Brien gives "O'Brien". For a'b"c, which has both quote kinds, the result
            // is concat('a',"'",'b"c').
            if(value.IndexOf('\'') < 0) {return "'" + value + "'";}
            if(value.IndexOf('"') < 0) {return "\"" + value + "\"";}
            return "concat('" + value.Replace("'", "',\"'\",'") + "')";
        }//	---------------------------------- END of XPathLiteral -----			

        //------------------------------------------------------------------------------------------
        //		This method returns a result that indicatesd whether or not the specified XML point
        //	nodes are in sequential order and match (e.g. the point values are the same) in X,Y,Z;
        //	it's able to compare order attribute values of 1-4.  If all values are not the same - 
        //	it returns false...
        //------------------------------------------------------------------------------------------
        private bool PointNodesMatch(XmlNode test_node_1, XmlNode test_node_2)
        {
            //	Validate that all corner points identified by an 
            //	order attribute are the same; break if mismatch...
            for(int orderVal = 1; orderVal <= 4; orderVal++)
            {
                // Corners are compared by their order attribute, 1 to 4, not by their position in
                // the XML.
                XmlNode point1 = test_node_1.SelectSingleNode(
                    "./Point[@order='" + orderVal.ToString() + "']");
                XmlNode point2 = test_node_2.SelectSingleNode(
                    "./Point[@order='" + orderVal.ToString() + "']");
                if(!AttributesXYZMatch(point1, point2)) {return false;}
            }//	end for(int orderVal = 1; orderVal <= 4; orderVal++)												
            return true;
        }//	---------------------------------- END of PointNodesMatch -----			

        //------------------------------------------------------------------------------------------
        //		This method ensures that the attribute values of x,y and z are the same between
        //	the specified point nodes...
        //------------------------------------------------------------------------------------------
        private bool AttributesXYZMatch(XmlNode point_node_1, XmlNode point_node_2) 
        {
            try
            {
                // A missing point or attribute, or text that doesn't parse, throws and ends in
                // false.
                double coordinate1 = 
                    Double.Parse(point_node_1.Attributes["x"].Value);
                double coordinate2 = 
                    Double.Parse(point_node_2.Attributes["x"].Value);
                // Comparison is exact. "1" and "1.0" are equal, but any rounding difference in the
                // stored text fails.
                if(coordinate1 != coordinate2) {return false;}

                coordinate1 = Double.Parse(point_node_1.Attributes["y"].Value);
                coordinate2 = Double.Parse(point_node_2.Attributes["y"].Value);
                if(coordinate1 != coordinate2) {return false;}

                coordinate1 = Double.Parse(point_node_1.Attributes["z"].Value);
                coordinate2 = Double.Parse(point_node_2.Attributes["z"].Value);
                if(coordinate1 != coordinate2) {return false;}
                return true;
            }
            catch
            {

            }
            return false;
        }//	---------------------------------- END of AttributesXYZMatch -----			

        //------------------------------------------------------------------------------------------
        //		This method is used to update the dgn metdata node with metadata found in the
        //	specified renumbering sheet node...
        //------------------------------------------------------------------------------------------
        internal void UpdateSheetNode(XmlNode dgn_metadata_sheet_node, 
            XmlNode renumbering_sheet_node)
        {
            //	get dgn metadata reference...
            BRIVABEX.SheetInfo.XmlWrappers.DgnMetadata.SheetNodeWrapper dgnMetadataSheet = 
                new BRIVABEX.SheetInfo.XmlWrappers.DgnMetadata.SheetNodeWrapper(App, dgn_metadata_sheet_node);

            //	get renumbering metadata reference...
            BRIVABEX.SheetInfo.XmlWrappers.NavigatorIndex.SheetNode.Version03 renumberingSheet =
                new BRIVABEX.SheetInfo.XmlWrappers.NavigatorIndex.SheetNode.Version03(renumbering_sheet_node);

            BRIVABEX.SheetInfo.XmlWrappers.DgnMetadata.SheetDataField sheetNumberField = 
                dgnMetadataSheet.GetSheetNumber();
            BRIVABEX.SheetInfo.XmlWrappers.DgnMetadata.SheetDataField sheetDescField = 
                dgnMetadataSheet.GetSheetDescription();
            BRIVABEX.SheetInfo.XmlWrappers.DgnMetadata.SheetDataField projDescField = 
                dgnMetadataSheet.GetProjectDescription();
            BRIVABEX.SheetInfo.XmlWrappers.DgnMetadata.SheetDataField roadNumberField = 
                dgnMetadataSheet.GetRoadNumber();
            BRIVABEX.SheetInfo.XmlWrappers.DgnMetadata.SheetDataField fpiField = dgnMetadataSheet.GetFPI();
            BRIVABEX.SheetInfo.XmlWrappers.DgnMetadata.SheetDataField countyField = 
                dgnMetadataSheet.GetCounty();

            // The description, project, county and FPI fields need at least two text lines. Fewer
            // throws after the sheet number is already set, and the caller skips the rest.
            sheetNumberField.TextLines[0].Text = renumberingSheet.GetSheetNumber();
            sheetDescField.TextLines[0].Text = renumberingSheet.GetSheetDescriptionLine1();
            sheetDescField.TextLines[1].Text = renumberingSheet.GetSheetDescriptionLine2();
            projDescField.TextLines[0].Text = renumberingSheet.GetProjectDescriptionLine1();
            projDescField.TextLines[1].Text = renumberingSheet.GetProjectDescriptionLine2();
            roadNumberField.TextLines[0].Text = renumberingSheet.GetStateRoadNumber();
            countyField.TextLines[0].Text = renumberingSheet.GetCounty1();
            countyField.TextLines[1].Text = renumberingSheet.GetCounty2();
            fpiField.TextLines[0].Text = renumberingSheet.GetFPI1();
            fpiField.TextLines[1].Text = renumberingSheet.GetFPI2();

            dgnMetadataSheet.SetSheetDataField(sheetNumberField);
            dgnMetadataSheet.SetSheetDataField(sheetDescField);
            dgnMetadataSheet.SetSheetDataField(projDescField);
            dgnMetadataSheet.SetSheetDataField(roadNumberField);
            dgnMetadataSheet.SetSheetDataField(countyField);
            dgnMetadataSheet.SetSheetDataField(fpiField);
            dgnMetadataSheet.SetSheetRevision(renumberingSheet.GetSheetRevision());
            dgnMetadataSheet.SetPlot(renumberingSheet.GetPlot());
            dgnMetadataSheet.SetObsolete(renumberingSheet.GetObsolete());
            dgnMetadataSheet.SetDigitalSignature(renumberingSheet.GetDigitalSignature());
            dgnMetadataSheet.SetEngineeringRecord( renumberingSheet.GetEngineeringRecord()); 
            dgnMetadataSheet.SetMarked(true);

            string dgnPath = App.SendMessage("GetCurrentDesignFilePath");
            string compFolder = App.SheetInfo.GetComponentFolderName(dgnPath);
            // The component folder is always stored trimmed and in upper case.
            compFolder = compFolder.Trim().ToUpper();
            dgnMetadataSheet.SetComponentFolder(compFolder);

            //	SET REVISION DATA...
            XmlNode aNode = renumbering_sheet_node.SelectSingleNode("./RevBlockText");
            // Everything above is written even when no revision block follows. The block needs
            // RevBlockText, a sheet that is not obsolete, and at least one non-empty rev
            // attribute.
            if(aNode == null) {return;}
            if(renumberingSheet.GetObsolete()) {return;}
            string orgSheetNumber = renumberingSheet.GetSheetNumber();
            int sheetNumber = App.SheetInfo.GetSheetNumber(orgSheetNumber);
            string rev = renumberingSheet.GetSheetRevision();
            string date	= XmlHelper.GetAttributeValue(aNode, "rev_date");
            string by	= XmlHelper.GetAttributeValue(aNode, "rev_by");
            string desc	= XmlHelper.GetAttributeValue(aNode, "rev_description");
            if(date.Length > 0 || by.Length > 0 || desc.Length > 0)
            {
                dgnMetadataSheet.SetRevisionBlockText(sheetNumber, rev, date, by, desc);
            }
        }//	--------------------------------- END of UpdateSheetNode -----			

    }//	------------------------------------------------- END of Renumbering class -----	
}//	------------------------------------------ END of CM.SheetInfo.Methods._Process namespace -----	
