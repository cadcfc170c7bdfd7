// Stand-in host key-in "level set display on|off [file:<file name>] <level>": turns a level's own display on or off, of
// the active file, or (with file:) of the reference attachments of the active model whose file has that name. The level
// name may be wrapped in quotes.
using System;
using System.Collections.Generic;
using System.Linq;

namespace Bentley.Host.Keyins
{
    internal static class LevelDisplayKeyins
    {
        [HostKeyin("level set display")]
        private static void SetDisplay(string unparsed)
        {
            string[] words = unparsed.Trim().Split(new[] { ' ' }, 2, StringSplitOptions.RemoveEmptyEntries);
            if (words.Length < 2 || (!words[0].Equals("on", StringComparison.OrdinalIgnoreCase) && !words[0].Equals("off", StringComparison.OrdinalIgnoreCase)))
            {
                HostRuntime.Print("Level display: on|off [file:<name>] <level>");
                return;
            }
            bool on = words[0].Equals("on", StringComparison.OrdinalIgnoreCase);
            string rest = words[1].Trim();
            List<DesignData> files = new List<DesignData>();
            if (rest.StartsWith("file:", StringComparison.OrdinalIgnoreCase))
            {
                string[] fileAndLevel = rest.Substring(5).Split(new[] { ' ' }, 2, StringSplitOptions.RemoveEmptyEntries);
                string fileName = fileAndLevel[0];
                rest = fileAndLevel.Length > 1 ? fileAndLevel[1] : string.Empty;
                if (HostRuntime.ActiveModel != null)
                    files.AddRange(AttachmentData.Of(HostRuntime.ActiveModel).Where(a => a.Design != null
                        && string.Equals(System.IO.Path.GetFileName(a.Path), fileName, StringComparison.OrdinalIgnoreCase)).Select(a => a.Design));
            }
            else if (HostRuntime.ActiveDesign != null)
                files.Add(HostRuntime.ActiveDesign);
            string levelName = rest.Trim().Trim('"');
            List<LevelData> levels = files.Select(f => f.FindLevel(levelName)).Where(l => l != null).ToList();
            if (levels.Count == 0) { HostRuntime.Print("Level not found: " + rest); return; }
            foreach (LevelData level in levels)
                LevelDefinition.Of(level).Displayed = on;
            HostRuntime.Print("Level " + levelName + " display " + (on ? "on" : "off"));
        }
    }
}
