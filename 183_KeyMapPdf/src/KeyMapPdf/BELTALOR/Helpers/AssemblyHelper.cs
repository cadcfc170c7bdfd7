/*
 * Copies or reads resources embedded in the assembly that holds this class, starts external
 * programs, and finds the folder of a loaded assembly by its name. Both resource methods list the
 * manifest resource names, compare them case-insensitively, and use the first match. When a lookup
 * fails, no file is written or an empty string comes back. The static methods create a throwaway
 * instance only to reach GetAssembly.
 */
using System;
using System.IO;
using System.Reflection;
using System.Diagnostics;

namespace KeyMapPdf.BELTALOR.Helpers
{
  internal class AssemblyHelper
  {
    internal AssemblyHelper()
    {
    }

    /// <summary>
    /// This method saves the specified embedded resource to disk
    /// </summary>
    internal static void SaveEmbeddedResource(string embeddedResourceName, string filepath)
    {
      // Any exception is caught and ignored, and if no name matches nothing is written, so callers
      // cannot tell whether the file exists afterwards.
      try
      {
        // The instance exists only so GetAssembly can read this.GetType().Assembly.
        AssemblyHelper h = new AssemblyHelper();
        Assembly thisExe = h.GetAssembly();
        string[] resources = thisExe.GetManifestResourceNames();
        foreach (string res in resources)
        {
          // Both sides are upper-cased, so a request for "keymap.pdf" matches a resource named
          // "KeyMap.pdf".
          if (res.ToUpper() == embeddedResourceName.ToUpper())
          {
            Stream s = thisExe.GetManifestResourceStream(res);
            BinaryReader br = new BinaryReader(s);

            FileStream fs = new FileStream(filepath, FileMode.Create);
            BinaryWriter bw = new BinaryWriter(fs);
            // The whole stream is read in one call sized by its Length cast to int;
            // FileMode.Create overwrites any existing file at filepath.
            bw.Write(br.ReadBytes((int)s.Length));
            bw.Flush();
            bw.Close();
            fs.Close();
            br.Close();
            s.Close();

            return;
          }
        }
      }
      catch { }
    }

    /// <summary>
    /// This method returns the specified embedded resource file
    /// </summary>
    internal static string GetEmbeddedResource(string embeddedResourceName)
    {
      try
      {
        AssemblyHelper h = new AssemblyHelper();
        Assembly thisExe = h.GetAssembly();
        string[] resources = thisExe.GetManifestResourceNames();
        foreach (string res in resources)
        {
          if (res.ToUpper() == embeddedResourceName.ToUpper())
          {
            Stream s = thisExe.GetManifestResourceStream(res);
            StreamReader sr = new StreamReader(s);
            string str = sr.ReadToEnd();
            sr.Close();
            s.Close();
            return str;
          }
        }
      }
      catch { }
      // Reached when no resource name matches or reading throws.
      return "";
    }

    /// <summary>
    /// This method will run the specified program with the specified arguments
    /// </summary>
    internal static void RunProgram(string program, string arguments, bool wait_for_exit)
    {
      Process p = new Process();
      p.EnableRaisingEvents = false;
      p.StartInfo.FileName = program;
      p.StartInfo.Arguments = arguments;

      p.Start();
      // Without waiting, the method returns as soon as the process starts and keeps no reference
      // to it.
      if (wait_for_exit)
      {
        p.WaitForExit();
      }
    }

    /// <summary>
    /// Gets an Assembly's Folder path.
    /// </summary>
    internal static string GetAssemblyFolderPath(string assembly_name)
    {
      string folder_name = "";
      foreach (Assembly a in AppDomain.CurrentDomain.GetAssemblies())
      {
        AssemblyName an = a.GetName();
        // The match ignores case, and only the first loaded assembly with that name is checked
        // because of the break below.
        if (an.Name.ToUpper() == assembly_name.ToUpper())
        {
          try
          {
            // The CodeBase URI is resolved to a local path.
            string code_base = new Uri(an.CodeBase).LocalPath;
            FileInfo fi = new FileInfo(code_base);
            folder_name = fi.DirectoryName;
          }
          catch { }
          // The loop stops even if resolving the path threw, which leaves the folder empty.
          break;
        }
      }
      return folder_name;
    }

    internal Assembly GetAssembly()
    {
      return this.GetType().Assembly;
    }
  }
}
