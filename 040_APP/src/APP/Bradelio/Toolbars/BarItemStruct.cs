/*
 * Bundles an item number with a loaded XML document, its root node and two paths.
 */
using System.Xml;


namespace APP.Bradelio.Toolbars
{
    internal struct BarItemStruct
    {
            internal int ItemNumber;
            internal XmlDocument Doc;
            internal XmlNode DocRootNode;
            internal string DocFilePath;
            internal string UIFolderPath;

    }
}
