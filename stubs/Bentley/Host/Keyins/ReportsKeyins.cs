// Stand-in host key-in "reports export "<report name>"": writes <report name>.csv listing the active model's elements
// (id, type, level) into the folder MS_REPORT_OUTPUT names at that moment.
using System.IO;
using System.Text;

namespace Bentley.Host.Keyins
{
    internal static class ReportsKeyins
    {
        [HostKeyin("reports export")]
        private static void Export(string unparsed)
        {
            string name = FileKeyins.Unquote(unparsed);
            string folder;
            HostRuntime.Variables.TryGetValue("MS_REPORT_OUTPUT", out folder);
            if (string.IsNullOrEmpty(folder) || !Directory.Exists(folder))
            {
                HostRuntime.Print("Report " + name + " not exported: output folder '" + folder + "' not found");
                return;
            }
            StringBuilder text = new StringBuilder("Id,Type,Level\n");
            if (HostRuntime.ActiveModel != null)
                foreach (ElementData element in HostRuntime.ActiveModel.Elements)
                    text.Append(element.Id).Append(',').Append(element.Type).Append(',').Append(element.Level).Append('\n');
            string path = Path.Combine(folder, name + ".csv");
            File.WriteAllText(path, text.ToString());
            HostRuntime.Print("Report " + name + " exported to " + path);
        }
    }
}
