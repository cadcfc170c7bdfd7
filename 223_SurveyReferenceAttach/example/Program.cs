// Example: SurveyReferenceAttachExample <design file> [logical name already attached ...]: opens the design file
// through the host stand-in, then the survey reference dialog, and prints the file and logical names chosen with
// Attach (or that it was cancelled).
using System;
using System.Linq;
using System.Windows.Forms;
using SurveyReferenceAttach;

static class Program
{
    [STAThread]
    static void Main(string[] args)
    {
        Ustation.Ustation.Run("file open \"" + args[0] + "\"");
        FormAttachSurveyReferences form = new FormAttachSurveyReferences(args.Skip(1).ToList());
        Console.WriteLine(form.ShowDialog() == DialogResult.OK ? "Attach " + form.referenceFilename + " as " + string.Join(", ", form.attachmentNames) : "Cancelled");
    }
}
