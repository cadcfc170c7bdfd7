using System;

namespace BRIVABEX
{
  /// <summary>
  /// The members of the program that the navigator classes it shares with 213's add-in call (declared nowhere in this
  /// part; written from those calls and the add-in's own, which works on the host in-process): here each goes to the
  /// host through the program's messages (the design file opened with OpenMicroStationDesignFile, configuration values
  /// with ExpandConfigValue, key-ins with SendKeyin, the host closed with CloseMicroStation).
  /// </summary>
  internal partial class Application
  {
    internal static Application Instance = null;
    internal HelpDialog HelpForm = null;
    internal bool MainFormInitialized = false;
    internal string HostTempFolderPath = "";

    internal bool OpenDesignFile(string filepath, bool read_only)
    {
      string answer = SendMessage("OpenMicroStationDesignFile:" + filepath);
      return answer != "" && answer.ToLower() != "false";
    }

    internal void UnloadMdlApp()
    {
      SendMessage("SendKeyin:MDL UNLOAD SHEETINFO");
    }

    internal void ExitMicroStation()
    {
      SendMessage("CloseMicroStation");
    }

    /// <summary>The host's configuration variable (the host answers with the expanded value).</summary>
    internal string ConfigurationVariableValue(string name, bool expand)
    {
      return SendMessage("ExpandConfigValue:" + name);
    }

    /// <summary>The single design file index is the add-in's: here it takes the program's temp folder.</summary>
    internal void InitializeTempFolderForSingleDesignFileIndex()
    {
      InitializeTempFolder(false);
    }
  }
}
