/*
 * Reads settings for a PDF clipping tool from XML files and maps numeric indexes to fixed
 * MicroStation name strings. InitApplicationSettings reloads a shared static document from a fixed
 * path next to the application, and discards any exception. Each per-county getter instead loads
 * the county file it is given on every call and reads one attribute. The remaining methods are
 * pure switch lookups that return a default name for any index outside their cases.
 */
using System;
using BELTALOR.Helpers;
using System.Xml;
using System.Diagnostics;

namespace ClipPDF
{
    public static class ApplicationSettings
    {
        /// <summary>
        /// Shared settings document: null before InitApplicationSettings runs, and reset to null
        /// when the file cannot be loaded or lacks the ApplicationSettings root.
        /// </summary>
        static XmlDocument Doc = null;

        static public void InitApplicationSettings()
        {
            // Doc is cleared first, so a failed reload never leaves an earlier document in place.
            try
            {
                Doc = null;
                LoadSettingsDocument();
            }
            catch (System.ArgumentNullException e)
            {
            }
            catch (Exception e)
            {
            }
        }
        static internal string DocPath
        {
            get
            {
                // Built by joining ApplicationFolders.AppExecutable and a backslash-prefixed file
                // name as plain strings.
                return ApplicationFolders.AppExecutable + @"\ClipPDF.App.Settings.xml";
            }
        }
        static internal void LoadSettingsDocument()
        {
            Doc = new XmlDocument();
            // With no resolver, loading does not fetch external DTDs or entities that the file
            // refers to.
            Doc.XmlResolver = null;
            try
            {
                // Any load failure, such as a missing file or malformed XML, ends the method with
                // Doc left null.
                Doc.Load(DocPath);
            }
            catch (Exception e)
            {
                string msg = "EXCEPTION - Unable to load application settings:\n";
                msg += DocPath + "\n\n";
                msg += e.Message;
                Doc = null;
                return;
            }
            XmlNode node;

            try
            {
                // Only the presence of the root element is checked here; no settings values are
                // read into fields.
                node = Doc.SelectSingleNode("/ApplicationSettings");
                if (node == null)
                {
                    string msg = "Unable to load the application settings:\n";
                    msg += DocPath + "\n\n";
                    msg += "Root node [ApplicationSettings] is missing.    \n";
                    Doc = null;
                    return;
                }
            }
            catch (Exception e)
            {
                Debug.Print("WTF!!!! " + e.Message);
            }


        }
        /// <summary>
        /// Reads the gcs attribute of the first County element under the ApplicationSettings root.
        /// The file is parsed again on every call, and an exception from Load is not caught here,
        /// so it reaches the caller.
        /// </summary>
        static public string GCSName(string countyXmlFile)
        {
            // load the doc
            XmlDocument doc = new XmlDocument();
            doc.XmlResolver = null;
            doc.Load(countyXmlFile);
            XmlNode node = doc.SelectSingleNode("ApplicationSettings/County");
            return XmlHelper.GetAttributeValue(node, "gcs");

        }
        /// <summary>
        /// Same steps as GCSName, but returns the pdf attribute of the County element.
        /// </summary>
        static public string PDFFileName(string countyXmlFile)
        {
            // load the doc
            XmlDocument doc = new XmlDocument();
            doc.XmlResolver = null;
            doc.Load(countyXmlFile);
            XmlNode node = doc.SelectSingleNode("ApplicationSettings/County");
            return XmlHelper.GetAttributeValue(node, "pdf");

        }
        /// <summary>
        /// Same steps as GCSName, returning the scale attribute as text; callers parse it.
        /// </summary>
        static public string PDFScale(string countyXmlFile)
        {
            // load the doc
            XmlDocument doc = new XmlDocument();
            doc.XmlResolver = null;
            doc.Load(countyXmlFile);
            XmlNode node = doc.SelectSingleNode("ApplicationSettings/County");
            return XmlHelper.GetAttributeValue(node, "scale");

        }
        static public string BorderScale(string countyXmlFile)
        {
            // load the doc
            XmlDocument doc = new XmlDocument();
            doc.XmlResolver = null;
            doc.Load(countyXmlFile);
            XmlNode node = doc.SelectSingleNode("ApplicationSettings/County");
            return XmlHelper.GetAttributeValue(node, "bdrscale");

        }
        static public string ArrowScale(string countyXmlFile)
        {
            // load the doc
            XmlDocument doc = new XmlDocument();
            doc.XmlResolver = null;
            doc.Load(countyXmlFile);
            XmlNode node = doc.SelectSingleNode("ApplicationSettings/County");
            return XmlHelper.GetAttributeValue(node, "arwscale");

        }
        /// <summary>
        /// Unlike the County getters, this reads the value attribute of the DownloadUrl element.
        /// </summary>
        static public string PDFWebLocation(string countyXmlFile)
        {
            // load the doc
            XmlDocument doc = new XmlDocument();
            doc.XmlResolver = null;
            doc.Load(countyXmlFile);
            XmlNode node = doc.SelectSingleNode("ApplicationSettings/DownloadUrl");
            return XmlHelper.GetAttributeValue(node, "value");
          
        }
        static public string NorthArrowName(int skaleIndex /* 1in = 600ft , or 1in = 300 fft*/)
        {
            // Example: index 1 gives KMNorthArr4M, while -1 or 5 falls to the default and gives
            // the same name as index 0.
            switch (skaleIndex)
            {
                case 0:    // 600
                    return @"KMNorthArr2M";
                case 1:    // 300
                    return @"KMNorthArr4M";
                case 2:    // 150
                    return @"KMNorthArr8M";
                default:    // 600
                    return @"KMNorthArr2M";
            }


        }
        static public string DGNNamePrefix(int fType)
        {
            // Indexes 0 to 9 each have their own prefix; any other value gets the index 0 prefix.
            switch (fType)
            {
                case 0:
                    return @"keysrd";
                case 1:
                    return @"cscovr";
                case 2:
                    return @"rwcovr";
                case 3:
                    return @"mmcovr";
                case 4:
                    return @"rwfacs";
                case 5:
                    return @"keysar";
                case 6:
                    return @"keysld";
                case 7:
                    return @"keyslt";
                case 8:
                    return @"keyssg";
                case 9:
                    return @"keyssp";
                default:
                    return @"keysrd";
            }
        }
        static public string FileTypeCell(int fType, bool isFF)
        {
            // With isFF set, types 0 and 5 to 8 return the FF-suffixed cell names, while types 1
            // to 4 return the same names in both branches.
            if (isFF )
            {
                switch (fType)
                {
                    case 0:
                        return @"KSRoadwayFF";
                    case 1:
                        return @"CSCOVR";
                    case 2:
                        return @"RWCOVR";
                    case 3:
                        return @"MMCOVR";
                    case 4:
                        return @"RWFACS";
                    case 5:
                        return @"KSLandscapeFF";
                    case 6:
                        return @"KSLightingFF";
                    case 7:
                        return @"KSSignalsFF";
                    case 8:
                        return @"KSSigningFF";
                    default:
                        return @"KSRoadwayFF";
                }
            }
            //  non federalaid const plans
            switch (fType)
            {
                case 0:
                    return @"KSRoadway";
                case 1:
                    return @"CSCOVR";
                case 2:
                    return @"RWCOVR";
                case 3:
                    return @"MMCOVR";
                case 4:
                    return @"RWFACS";
                case 5:
                    return @"KSLandscape";
                case 6:
                    return @"KSLighting";
                case 7:
                    return @"KSSignals";
                case 8:
                    return @"KSSigning";
                default:
                    return @"KSRoadway";
            }

        }
    }
}
