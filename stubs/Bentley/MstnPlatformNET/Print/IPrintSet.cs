// Stand-in for the host's print set interface (Bentley.MstnPlatformNET.Print.IPrintSet).
using System.Collections.Generic;

namespace Bentley.MstnPlatformNET.Print
{
    public interface IPrintSet
    {
        string Name { get; set; }
        OutputFileNameExpression OutputFileNameExpression { get; set; }
        PrintDefNameExpression PrintDefNameExpression { get; set; }
        IPrinter Printer { get; }
        List<IPrintDefinition> Items { get; }
        void InitializeFromPrinter(IPrinter printer);
        void ApplyPrintStyle(IPrintStyle printStyle);
        IPrintDefinition[] CreatePrintDefinitions(FileSpec sourceFile, IPrintStyle printStyle);
        IList<IPrintDefinition> GetPrintDefinitionList(object folder, bool recurse);
        void Publish(PublishingParams publishingParams);
        void WritePrintSetFile(FileSpec printSetFile, bool overwriteOnlyIfNewer);
        void Close();
    }
}
