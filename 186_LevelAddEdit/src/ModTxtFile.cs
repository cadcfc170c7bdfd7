/*
 * Instance versions of the text edits in AddEditLevel, which switch the ## prefix on two
 * _USTN_CAPABILITY lines of a file by exact string replacement.
 */
using System;
using System.IO;

namespace LevelAddEdit
{
    class ModTxtFile
    {
        /// <summary>
        /// Example: a line "_USTN_CAPABILITY \t\t= -CAPABILITY_LEVELS_CREATE" passes the first
        /// Replace untouched and gets ## from the second. A line that already starts with ## loses
        /// the prefix and then regains it, so both end prefixed exactly once.
        /// </summary>
        public void unlockLevels(string path)
        {
            var lines = System.IO.File.ReadAllText(path);
            if (lines.Contains("_USTN_CAPABILITY"))
            {
                lines = lines.Replace("##_USTN_CAPABILITY \t\t= -CAPABILITY_LEVELS_CREATE", "_USTN_CAPABILITY \t\t= -CAPABILITY_LEVELS_CREATE").Replace("_USTN_CAPABILITY \t\t= -CAPABILITY_LEVELS_CREATE", "##_USTN_CAPABILITY \t\t= -CAPABILITY_LEVELS_CREATE");
                System.IO.File.WriteAllText(path, lines);
                lines = lines.Replace("##_USTN_CAPABILITY \t\t> +CAPABILITY_ALLOW_LEVELS_DELETE", "_USTN_CAPABILITY \t\t> +CAPABILITY_ALLOW_LEVELS_DELETE").Replace("_USTN_CAPABILITY \t\t> +CAPABILITY_ALLOW_LEVELS_DELETE", "##_USTN_CAPABILITY \t\t> +CAPABILITY_ALLOW_LEVELS_DELETE");
                System.IO.File.WriteAllText(path, lines);
            }
        }
        /// <summary>
        /// Reverse of unlockLevels: strips ## from the two exact lines and writes the file after
        /// each one. If no ##_USTN_CAPABILITY text is present, the file is not rewritten.
        /// </summary>
        public void lockLevels(string path)
        {
            var lines = System.IO.File.ReadAllText(path);
            if (lines.Contains("##_USTN_CAPABILITY"))
            {
                lines = lines.Replace("##_USTN_CAPABILITY \t\t= -CAPABILITY_LEVELS_CREATE", "_USTN_CAPABILITY \t\t= -CAPABILITY_LEVELS_CREATE");
                System.IO.File.WriteAllText(path, lines);
                lines = lines.Replace("##_USTN_CAPABILITY \t\t> +CAPABILITY_ALLOW_LEVELS_DELETE", "_USTN_CAPABILITY \t\t> +CAPABILITY_ALLOW_LEVELS_DELETE");
                System.IO.File.WriteAllText(path, lines);
            }
        }

    }
}
