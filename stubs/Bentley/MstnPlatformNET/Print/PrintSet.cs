// Stand-in for the host's print set: its printer, style, name expressions and print definitions. CreatePrintDefinitions
// makes one definition a sheet model of the source design file (read from the stand-in's design file); WritePrintSetFile
// writes the set as a plain XML file of its own (name, printer configuration, one Definition a definition: name, source
// file, model, form, size); Publish needs a printer that prints as a set, which none does here.
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace Bentley.MstnPlatformNET.Print
{
    public class PrintSet : IPrintSet
    {
        private IPrintStyle style;

        public string Name { get; set; } = string.Empty;
        public OutputFileNameExpression OutputFileNameExpression { get; set; }
        public PrintDefNameExpression PrintDefNameExpression { get; set; }
        public IPrinter Printer { get; private set; }
        public List<IPrintDefinition> Items { get; } = new List<IPrintDefinition>();

        public void InitializeFromPrinter(IPrinter printer)
        {
            Printer = printer;
        }

        public void ApplyPrintStyle(IPrintStyle printStyle)
        {
            style = printStyle;
        }

        public IPrintDefinition[] CreatePrintDefinitions(FileSpec sourceFile, IPrintStyle printStyle)
        {
            Bentley.Host.DesignData design = Bentley.Host.DesignFileFormat.Load(sourceFile.DisplayFullName);
            bool byModel = PrintDefNameExpression == null || PrintDefNameExpression.Standard != StandardPrintDefNameExpression.FileName;
            return design.Models.Where(m => m.Type == "Sheet").Select(m => (IPrintDefinition)new CadPrintDefinition(
                byModel ? m.Name : System.IO.Path.GetFileNameWithoutExtension(sourceFile.DisplayFullName), sourceFile, m.Name)
            { PrintStyle = printStyle ?? style }).ToArray();
        }

        public IList<IPrintDefinition> GetPrintDefinitionList(object folder, bool recurse)
        {
            return Items.ToList();
        }

        public void Publish(PublishingParams publishingParams)
        {
            if (Printer == null || !Printer.SupportsPrintAsSet)
                throw new System.InvalidOperationException("The printer cannot print a set.");
        }

        public void WritePrintSetFile(FileSpec printSetFile, bool overwriteOnlyIfNewer)
        {
            Printer printer = Printer as Printer;
            new XElement("PrintSet",
                new XAttribute("Name", Name),
                new XAttribute("Printer", printer != null && printer.PltcfgFile != null ? printer.PltcfgFile.DisplayFullName : string.Empty),
                Items.Select(d =>
                {
                    CadPrintDefinition cad = d as CadPrintDefinition;
                    return new XElement("Definition",
                        new XAttribute("Name", d.Name),
                        new XAttribute("Source", d.SourceFspec.DisplayFullName),
                        new XAttribute("Model", cad != null ? cad.MasterModelName : string.Empty),
                        new XAttribute("Form", cad != null && cad.PrinterForm != null ? cad.PrinterForm.Name : string.Empty),
                        new XAttribute("SizeX", cad != null ? cad.SizeX : 0),
                        new XAttribute("SizeY", cad != null ? cad.SizeY : 0));
                })).Save(printSetFile.DisplayFullName);
        }

        public void Close()
        {
        }
    }
}
