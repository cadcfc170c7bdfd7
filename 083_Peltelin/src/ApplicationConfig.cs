using System;
using System.IO;
using System.Xml;
using Microsoft.Win32;
using Peltelin.Helpers;

namespace Peltelin
{
  /// <summary>
  /// Handler for the Peltelin application specific config XML document.
  /// An instance is constructed in the Application constructor and then
  ///   it is used to test for the presence of the Config doc in the
  ///   assembly folder.
  /// </summary>
  internal class ApplicationConfig
  {
    internal XmlDocument Doc;
    internal bool DocLoaded;
    internal string DocPath = "";

    private Application App;

    /// <summary>
    /// Constructor - test for existence of Peltelin.XS_Config.xml in the
    ///   assembly folder and load it if present.
    /// </summary>
    internal ApplicationConfig(Application app)
    {
      App = app;

      // See if Peltelin.XS_Config.xml exists in the assembly folder
      try
      {
        // Any I/O failure while looking for the file leaves the object in the not-loaded state
        // below.
        DirectoryInfo di = new DirectoryInfo(App.AssemblyFolderPath);
        FileInfo[] fia = di.GetFiles("Peltelin.XS_Config.xml");
        if (fia.Length > 0 && fia[0].Exists)
        {
          DocPath = fia[0].FullName;
          LoadDocument();
        }
      }
      catch
      {
        Doc = null;
        DocPath = "";
        DocLoaded = false;
      }
    }

    /// <summary>
    /// Loads the XML document - sets Doc and DocLoaded for access from outside
    /// </summary>
    internal void LoadDocument()
    {
      Doc = null;
      DocLoaded = false;
      // DocLoaded is set only after a successful load, so a missing file leaves it false.
      if (!File.Exists(DocPath)) return;

      Doc = new XmlDocument();
      Doc.XmlResolver = null;
      try
      {
        Doc.Load(DocPath);
        XmlNode root = Doc.SelectSingleNode("/XS_Config");
        // A wrong root element nulls Doc and leaves DocLoaded false.
        if (root == null)
        {
          Doc = null;
          return;
        }
      }
      catch
      {
        Doc = null;
        return;
      }
      DocLoaded = true;
    }

    /// <summary>
    /// Gets the user's digitizer exchange folder location as configured
    ///   in the config file.  If not present, this method
    ///   returns "".
    /// </summary>
    /// <returns></returns>
    internal string GetTempFolderPath()
    {
      // Children of TempFolderPath are tried in document order; the first that yields a non-empty
      // path wins.
      if (!DocLoaded) return "";

      XmlNode xn;
      string fPath = "";

      // Get TempFolderPath node
      xn = Doc.SelectSingleNode("/XS_Config/TempFolderPath");
      if (xn == null) return "";

      foreach (XmlNode xxn in xn.ChildNodes)
      {
        if (xxn.Name == "Registry")
        {
          string key = XmlHelper.GetAttributeValue(xxn, "key").Trim().ToUpper();
          string subkey = XmlHelper.GetAttributeValue(xxn, "subkey").Trim();
          string subfolder = XmlHelper.GetAttributeValue(xxn, "subfolder").Trim();
          // Key is upper-cased to match the hive prefix; subkey names the registry value, not a
          // key.
          if (key == "" || subkey == "") continue;

          if (key.StartsWith(@"HKEY_LOCAL_MACHINE\"))
          {
            try
            {
              // 19 is the length of "HKEY_LOCAL_MACHINE\", so key becomes the path below the hive.
              key = key.Substring(19);
              RegistryKey rk = Registry.LocalMachine.OpenSubKey(key);
              // A missing key or value throws or yields null, which the catch swallows, clearing fPath.
              fPath = (string)rk.GetValue(subkey);
              fPath = fPath.Replace("/", @"\");
              subfolder = subfolder.Replace("/", @"\");
              if (!fPath.EndsWith(@"\")) fPath += @"\";
              // Example: value "C:/Data" with subfolder "\xs" gives "C:\Data\xs".
              fPath += subfolder.TrimStart('\\');
            }
            catch { fPath = ""; }
            if (fPath.Length > 0) break;
          }
          else if (key.StartsWith(@"HKEY_CURRENT_USER\"))
          {
            try
            {
              // 18 is the length of "HKEY_CURRENT_USER\"; unlike the machine branch, subfolder is
              // not appended here.
              key = key.Substring(18);
              RegistryKey rk = Registry.CurrentUser.OpenSubKey(key);
              fPath = (string)rk.GetValue(subkey) ?? "";
            }
            catch { }
            if (fPath.Length > 0) break;
          }
        }
        else if (xxn.Name == "ConfigVar")
        {
          string cVar = xxn.InnerText.Trim();
          if (cVar.Length <= 0) continue;

          // The host expands the variable; an empty reply moves on to the next child.
          string cVal = App.SendMessage("ExpandConfigValue:" + cVar);
          cVal = cVal.Trim();
          if (cVal.Length <= 0) continue;

          fPath = cVal;
          break;
        }
        else if (xxn.Name == "FullPath")
        {
          string fp = xxn.InnerText.Trim();
          if (fp.Length > 0)
          {
            fPath = fp;
            break;
          }
        }
      }

      if (fPath.Length > 0)
      {
        // Forward slashes become backslashes and one trailing backslash is added, e.g. "D:/tmp"
        // becomes "D:\tmp\".
        fPath = fPath.Replace(@"/", @"\");
        if (!fPath.EndsWith(@"\")) fPath += @"\";
      }
      return fPath;
    }

  }
}
