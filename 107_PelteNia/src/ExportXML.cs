/*
 * Turns the collected structure and pipe items into an XML document and saves it to the given
 * path. The document has a Drainage root that holds a Structures element and a Pipes element, with
 * one child element per item and its fields written as attributes. StructureItem and PipeItem are
 * plain holders that DrawingImport fills. Their constructors set strings to empty and numbers to
 * zero, so items that were only partly filled still produce every attribute.
 */
using Autodesk.Civil.DatabaseServices;
using System.Collections.Generic;


using System.Xml.Serialization;

using System.Xml.Linq;

namespace PelteNia
{
    internal static class ExportXML
    {
        /// <summary>
        /// Elements are attached to the tree before their attributes are added, which works because
        /// nothing is written until Save. Any exception, including a failed save, is caught, and
        /// nothing is reported to the caller.
        /// </summary>
        public static void ExportDrainage(List <StructureItem>structureItems, List<PipeItem> pipeItems, string dllPath)
        {
            // create an empty Document (no root element)
            try
            {
                XDocument doc = new XDocument();

                // create a root element
                XElement drainage = new XElement("Drainage");

                // add (append) the element into the document
                doc.Add(drainage);

                // create an element
                XElement portion = new XElement("Structures");

                // add (append) the "portion" element to the root element
                drainage.Add(portion);


                //  Add the structures


                foreach (StructureItem item in structureItems)
                {
                    XElement child = new XElement("Structure");
                    portion.Add(child);

                    // XAttribute rejects null values; the empty string defaults keep unset fields
                    // from reaching that case.
                    child.Add(new XAttribute("Name", item.name));

                    child.Add(new XAttribute("Alignment", item.alignment));

                    child.Add(new XAttribute("Station", item.station));

                    // Booleans and doubles are written in XML form, such as true or 2.5,
                    // regardless of the current culture.
                    child.Add(new XAttribute("Side", item.side));

                    child.Add(new XAttribute("PartDescription", item.partDescription));

                    child.Add(new XAttribute("PartSizeName", item.partSizeName));

                    child.Add(new XAttribute("LB", item.lb));

                    child.Add(new XAttribute("SY", item.sy));

                    child.Add(new XAttribute("CY", item.cy));


                }


                // Pipes follow Structures under the same root, so readers see the two lists in
                // that order.
                XElement portionPipes = new XElement("Pipes");

                // add (append) the "portionPipes" element to the root element
                drainage.Add(portionPipes);

                //  Add the pipes

                foreach (PipeItem item in pipeItems)
                {
                    XElement child = new XElement("Pipe");
                    portionPipes.Add(child);

                    child.Add(new XAttribute("Name", item.name));

                    child.Add(new XAttribute("PartSizeName", item.partSizeName));

                    child.Add(new XAttribute("Length", item.length));

                    // An empty string here means the pipe had no structure at that end.
                    child.Add(new XAttribute("StructureStartName", item.structureStartName));

                  

                    child.Add(new XAttribute("StructureEndName", item.structureEndName));

                    child.Add(new XAttribute("IsRound", item.isRound));

                    child.Add(new XAttribute("Diameter", item.diameter));

                }

                // Creates the file at this path or overwrites an existing one.
                doc.Save(dllPath);
            }
            catch
            {
            }

        }


    }

    /// <summary>
    /// Pipe data passed from AddPipe to the exporter; length and diameter arrive as already rounded
    /// integers.
    /// </summary>
    public class PipeItem
    {
        public string name { get; set; }
        public string partSizeName { get; set; }
        public int length { get; set; } = 0;
        public string structureStartName { get; set; } = "";
        public string structureEndName { get; set; } = "";

        public bool isRound { get; set; } = true;
        public int diameter { get; set; } = 0;

        /// <summary>
        /// Until AddPipe sets them, names stay empty, sizes stay zero and the shape counts as
        /// round.
        /// </summary>
        public PipeItem()
        {
            name = "";
            partSizeName = "";
            length = 0;
           
            structureStartName = "";
            structureEndName = "";
            isRound = true;
            diameter = 0;
        }

    }

    /// <summary>
    /// Structure data passed from AddStructure to the exporter; side is true for a zero or positive
    /// offset.
    /// </summary>
    public class StructureItem 
    {
        public string name { get; set; }
        public string alignment { get; set; }
        public string station { get; set; }

        public bool side { get; set; }
        
        public string partSizeName { get; set; }

        public string partDescription { get; set; }

        public double lb { get; set; }

        public double sy { get; set; }

        public double cy { get; set; }

        /// <summary>
        /// Alignment and station stay empty when the structure has no usable alignment, and the
        /// three numbers stay 0 when its extended data lacks them.
        /// </summary>
        public StructureItem()
        {
            name = "";
            alignment = "";
            station = "";
            side = false;
            partSizeName = "";
            partDescription = "";

            lb = 0;

            sy = 0;

            cy = 0;
        }

    }
}
