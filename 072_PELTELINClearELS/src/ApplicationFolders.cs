using System;
using System.Reflection;
using System.IO;

namespace PELTELIN.ClearELS
{
    class ApplicationFolders
    {
     
        public static string AppExecutable
        {
            get
            {
                string path = Assembly.GetExecutingAssembly().GetName().CodeBase;
                int i = path.ToLower().IndexOf(@"file:///");
                if (i >= 0)
                    path = path.Substring(i + 8, path.Length - (i + 8));
                return Path.GetDirectoryName(path);
            }
        }

    }
}
