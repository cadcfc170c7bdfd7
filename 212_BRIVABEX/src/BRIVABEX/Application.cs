/*
 * Runs a helper process that MicroStation drives through a message channel, and shows its Sheet
 * Navigator window as a MicroStation child window. Startup parses a handle, completes a handshake,
 * asks the host for paths and a startup command, builds the worker objects and settings, resolves
 * temp and log folders, writes the logs, and then either runs the command with no window or loads
 * the navigator form. Nearly every host interaction goes through SendMessage, which returns ""
 * until Messaging exists. Shared state ties the members together: TempFolderPath feeds logging,
 * debugging and seed files, LoggingNode is the moving insertion point for log entries, and
 * ChildZeroZero converts reported window positions into child-area coordinates. Config,
 * RunningInHiddenMode and SetTempFolderPaths must be set up before CreateStartupLog and
 * InitializeDebugging.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using System.Xml;
using Microsoft.Win32;
using BRIVABEX.Helpers;

namespace BRIVABEX
{
  internal partial class Application
  {
    #region Data Members

    /// <summary>
    /// Passed to the constructor; supplies the command-line arguments and is the form that
    /// ExitApplication closes.
    /// </summary>
    internal ApplicationStartupForm StartupForm;
    /// <summary>
    /// Element 0, when present, is parsed as the numeric handle of the host's messenger window.
    /// </summary>
    internal string[] StartupArgs;
    /// <summary>
    /// True only when a nonzero handle was parsed; CloseMicroStation and ExitApplication notify the
    /// host only when it is set.
    /// </summary>
    internal bool StartedFromMicroStation;
    /// <summary>
    /// Besides selecting the Debug output, any value above 0 makes LoadMainForm place the new form
    /// at 0,0 instead of off screen.
    /// </summary>
    internal int DebugMode;
    /// <summary>
    /// Set only after LoadMainForm finishes without an exception.
    /// </summary>
    internal bool UILoaded;
    /// <summary>
    /// Null until Startup creates it; the messaging wrappers return "" or do nothing while it is
    /// null.
    /// </summary>
    internal ApplicationMessages Messaging;
    internal ApplicationSettings Settings;
    internal ApplicationConfig Config;
    internal BRIVABEX.SheetInfo.Methods.SheetInfo SheetInfo;
    internal BRIVABEX.SheetInfo.Methods.Index Index;
    internal BRIVABEX.SheetInfo.Methods.Navigator Navigator;
    internal BRIVABEX.SheetInfo.Methods.Process Process;
    internal BRIVABEX.SheetInfo.Methods.LaunchProcess LaunchProcess;
    internal BRIVABEX.SheetInfo.Methods.Renumbering Renumbering;
    internal BRIVABEX.SheetInfo.Methods.Revisions Revisions;
    internal BRIVABEX.SheetInfo.Forms.SheetNavigator MainForm;
    /// <summary>
    /// The one tracked child form; ShowChildForm sets it and ChildFormClosed clears it.
    /// </summary>
    internal Form ChildForm;
    /// <summary>
    /// Non-null only while ShowMessageBox is building or showing a box, so ChildFormActivated can
    /// bring that box to the front.
    /// </summary>
    internal BRIVABEX.Dialogs.MessageBoxEx.MessageBoxEx MessageBoxEx;
    internal BRIVABEX.Dialogs.WorkingDialog.WorkingDialogThreadWrapper WorkingDialog;
    internal XmlDocument SettingsMetaData;
    internal string Logging_LoadingTime;
    /// <summary>
    /// Reported position of the origin of the MicroStation child area; SaveMainFormLocation
    /// subtracts it from reported positions.
    /// </summary>
    internal Point ChildZeroZero;
    internal bool ProjectIndexLoaded;
    internal bool ComponentIndexLoaded;
    internal System.Data.DataSet NavigatorDataSet;
    /// <summary>
    /// Whole application log, saved to LoggingDocFullPath after every change.
    /// </summary>
    internal XmlDocument LoggingDoc;
    /// <summary>
    /// Current insertion point in LoggingDoc; new procedure nodes and entries go under it, so it
    /// moves as they are appended.
    /// </summary>
    internal XmlNode LoggingNode;
    internal bool CMBATCH_INITIALIZED;
    /// <summary>
    /// True whenever the startup command is anything other than "?DIALOG", including an empty
    /// command.
    /// </summary>
    internal bool RunningInHiddenMode;
    /// <summary>
    /// Main form position relative to ChildZeroZero; ShowMainForm moves the form back to it.
    /// </summary>
    internal Point MainFormLocation;
    internal Point SavedMainFormLocation;
    /// <summary>
    /// Null until OpenLogFile succeeds; WriteToLog and CloseLogFile do nothing while it is null.
    /// </summary>
    private StreamWriter LogFileWriter;
    internal string AssemblyLocation = "";
    internal string AssemblyFolderPath = "";
    internal string MdlFullPath = "";
    internal string DllFullPath = "";
    internal string StartupCommand = "";
    internal string MicroStationVersion = "";
    /// <summary>
    /// File names are appended to it directly, so callers rely on a trailing separator; each
    /// fallback in SetTempFolderPaths supplies one.
    /// </summary>
    internal string TempFolderPath = "";
    internal string LogFolderPath = "";
    internal string CMBatchTempFolderPath = "";
    internal string ProjectFolderPath = "";
    internal string ProjectIndexPath = "";
    internal string ComponentFolderName = "";
    internal string ComponentIndexPath = "";
    internal string LoggingDocFullPath = "";
    internal string TempDgnFilePath = "";
    internal string SeedDgnFilePath = "";

    #endregion

    #region Constructor / Startup / Exit

    /// <summary>
    /// Publishes this object through Instance. Startup must be called afterwards to do any real
    /// work.
    /// </summary>
    internal Application(ApplicationStartupForm startup_form)
    {
      StartupForm = startup_form;
      StartupArgs = startup_form.Arguments;
      Instance = this;
    }

    /// <summary>
    /// Errors are swallowed so this can be called from failure paths without raising a second
    /// error.
    /// </summary>
    internal void CloseMicroStation()
    {
      try
      {
        if (StartedFromMicroStation) SendMessage("CloseMicroStation");
      }
      catch {}
    }

    /// <summary>
    /// Tells the host the helper is ending, if there is a host, and then closes the startup form.
    /// </summary>
    internal void ExitApplication()
    {
      try
      {
        if (StartedFromMicroStation) SendMessage("CloseApplication");
        StartupForm.Close();
      }
      catch {}
    }

    /// <summary>
    /// Decides between the stand-alone about box, hidden command mode and interface mode, and sets
    /// up everything the other members depend on.
    /// </summary>
    internal void Startup()
    {
      IntPtr messenger_handle = IntPtr.Zero;

      try
      {
        // A non-numeric argument makes long.Parse throw, which is caught. "0" parses but gives
        // IntPtr.Zero. Either case leads to the about box.
        if (StartupArgs.Length >= 1) messenger_handle = new IntPtr(long.Parse(StartupArgs[0]));
        if (messenger_handle != IntPtr.Zero) StartedFromMicroStation = true;
      }
      catch {}

      //without a messenger handle there is nothing to talk to, so just show the about box
      if (!StartedFromMicroStation)
      {
        try
        {
          BRIVABEX.SheetInfo.ChildForms.AboutDialog about_dialog = new BRIVABEX.SheetInfo.ChildForms.AboutDialog(this);
          about_dialog.StartPosition = FormStartPosition.CenterScreen;
          about_dialog.ShowInTaskbar = true;
          about_dialog.ShowDialog();
        }
        catch (Exception ex)
        {
          ShowExceptionBox(ex);
        }

        // ExitApplication sends nothing here, because StartedFromMicroStation is false.
        ExitApplication();
        return;
      }

      try
      {
        // The messages run in a fixed order: an empty probe, then the handle of our messenger for
        // the host's reply channel, then the second messenger. Later queries depend on this
        // handshake.
        this.Messaging = new ApplicationMessages(this, messenger_handle);
        SendMessage("");
        SendMessage("FinishHandshake:" + this.Messaging.Messenger.Handle.ToString());
        SendMessage("SetXMessenger:" + this.Messaging.XMessenger.Handle.ToString());

        MdlFullPath = SendMessage("GetMdlFullPath");
        DllFullPath = SendMessage("GetDllFullPath");
        MicroStationVersion = SendMessage("GetMicroStationVersion");
        StartupCommand = SendMessage("GetStartupCommand");
        // An empty command also counts as hidden mode. Further down, an empty command neither runs
        // anything nor loads the form.
        if (StartupCommand != "?DIALOG") RunningInHiddenMode = true;

        AssemblyHelper assembly_helper = new AssemblyHelper();
        AssemblyLocation = assembly_helper.GetAssembly().Location;
        FileInfo assembly_file = new FileInfo(AssemblyLocation);
        // Used later to build the batch processor path and the ExePath entry in the startup log.
        AssemblyFolderPath = assembly_file.DirectoryName;

        // The worker objects and Config are built before SetTempFolderPaths, which reads Config.
        Renumbering = new BRIVABEX.SheetInfo.Methods.Renumbering(this);
        Revisions = new BRIVABEX.SheetInfo.Methods.Revisions(this);
        this.SheetInfo = new BRIVABEX.SheetInfo.Methods.SheetInfo(this);
        Index = new BRIVABEX.SheetInfo.Methods.Index(this);
        LaunchProcess = new BRIVABEX.SheetInfo.Methods.LaunchProcess(this);
        Navigator = new BRIVABEX.SheetInfo.Methods.Navigator(this);
        Process = new BRIVABEX.SheetInfo.Methods.Process(this);
        Settings = new ApplicationSettings(this);
        Config = new ApplicationConfig(this);

        // Also picks the log file names, which depend on RunningInHiddenMode being decided above.
        SetTempFolderPaths();
        SendMessage("SetTempFolderPath:" + TempFolderPath);

        if (!RunningInHiddenMode)
        {
          try
          {
            // Interface mode wipes and recreates the temp folder silently. A failure is ignored so
            // that startup continues.
            InitializeTempFolder(false);
          }
          catch {}
        }

        // Project paths and log folders must exist before CreateStartupLog writes them. Debug
        // calls made before InitializeDebugging produce nothing, because DebugMode is still 0.
        this.SheetInfo.SetProjectPaths();
        CreateStartupLog();
        InitializeDebugging();

        string debug_message;
        if (DebugMode > 0)
        {
          debug_message = "EXE Loading...\n\n" + AssemblyLocation + "\n" + Settings.DocPath;
          debug_message += "\n\nTemp Folder=" + TempFolderPath;
          debug_message += "\nStartup Command=" + StartupCommand;
          Debug(debug_message);
        }

        if (StartupCommand.Length > 0)
        {
          if (StartupCommand != "?DIALOG")
          {
            // Records the command in the host's batch log and runs it. The return keeps a
            // hidden-mode process from ever creating the main form.
            SendMessage("SendKeyin:DRALELIN BATCH LOG Sheet Navigator loaded.  StartupCommand=[" + StartupCommand + "]");
            RunMessage(StartupCommand);
            return;
          }

          LoadMainForm();
        }
      }
      catch (Exception ex)
      {
        // On any startup failure, hidden mode asks the host to close MicroStation and interface
        // mode reports the error. Both then end the application.
        try
        {
          if (RunningInHiddenMode)
          {
            CloseMicroStation();
          }
          else
          {
            try
            {
              ShowExceptionBox(ex);
            }
            catch {}
          }
        }
        catch {}

        ExitApplication();
      }
    }

    /// <summary>
    /// Creates the navigator only when MainForm is null. Repeat calls just record its location
    /// again.
    /// </summary>
    internal void LoadMainForm()
    {
      // Passing true starts this entry at the log root instead of nesting it under the last
      // procedure.
      XmlNode log_node = AppendLogEntryNode("Application.LoadMainForm", true);

      try
      {
        // Measured before the form is attached, because the placement below is offset from it.
        SetChildZeroZero();
        AppendLogEntry(log_node, "ChildZeroZero=" + ChildZeroZero.ToString());

        if (MainForm == null)
        {
          MainForm = new BRIVABEX.SheetInfo.Forms.SheetNavigator(this);

          //keep the form off screen until it is attached to MicroStation
          if (DebugMode <= 0)
            MainForm.SetDesktopLocation(-1000, -1000);
          else
            MainForm.SetDesktopLocation(0, 0);

          AppendLogEntry(log_node, "MainForm.Location[pre]=" + MainForm.Location.ToString());
          // Opens the form on the second tab.
          MainForm.tabControl1.SelectedIndex = 1;

          Debug("Load Sheet Navigator...");
          MainForm.Show();
          Debug("Show Sheet Navigator...");

          // Attaching the form as a MicroStation child comes before setting its position, so the
          // offset is applied in the child area. For example, a ChildZeroZero of (8,30) gives
          // (168,130).
          SendMessage("SetMicroStationChild:" + MainForm.Handle.ToString());
          int left = ChildZeroZero.X + 160;
          int top = ChildZeroZero.Y + 100;
          MainForm.SetDesktopLocation(left, top);
          SendMessage("SetFocus:" + MainForm.Handle.ToString());
          AppendLogEntry(log_node, "MainForm.Location[post]=" + MainForm.Location.ToString());

          string debug_message;
          if (DebugMode > 0)
          {
            debug_message = "Sheet Navigator should now be visible.\n\nLocation=";
            debug_message += MainForm.Location.X.ToString() + "," + MainForm.Location.Y.ToString();
            Debug(debug_message);
          }
        }

        // Stores the position relative to ChildZeroZero, for HideMainForm, ShowMainForm and
        // ShowChildForm.
        SaveMainFormLocation();
        UILoaded = true;
      }
      catch (Exception ex)
      {
        ShowExceptionBox(ex);
      }
    }

    #endregion

    #region Logging / Debugging

    /// <summary>
    /// Three separate try blocks: a failure to create the folder or the startup log does not stop
    /// the application log from being created.
    /// </summary>
    internal void CreateStartupLog()
    {
      try
      {
        Directory.CreateDirectory(LogFolderPath);
      }
      catch {}

      try
      {
        string template_xml = AssemblyHelper.GetEmbeddedResource("BRIVABEX.SheetInfo.XmlTemplates.Logging.StartupLog.xml");
        string startup_log_path = LogFolderPath;
        // LogFolderPath ends with a separator. Separate names keep process-mode and interface-mode
        // runs from overwriting each other's log.
        if (RunningInHiddenMode)
          startup_log_path += "StartupLog_Process.xml";
        else
          startup_log_path += "StartupLog_Interface.xml";

        XmlDocument startup_log = new XmlDocument();
        startup_log.LoadXml(template_xml);
        // "G" is the general date and long time pattern of the current culture.
        XmlHelper.SetAttributeValue(startup_log, "/StartupLog", "create_time", DateTime.Now.ToString("G"));

        string description = "Sheet Navigator ";
        if (RunningInHiddenMode)
          description += "[Process Mode] - Hide main form";
        else
          description += "[Interface Mode] - Display main form";
        XmlHelper.SetInnerText(startup_log, "/StartupLog/Description", description);

        //operating system information
        RegistryKey regkey = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Microsoft\Windows NT\CurrentVersion");
        // If the key cannot be opened, the System elements keep whatever the template holds.
        if (regkey != null)
        {
          string[] system_values = new string[] { "ProductName", "CSDVersion", "SystemRoot", "CurrentVersion", "CurrentBuildNumber", "CurrentType" };
          foreach (string value_name in system_values)
          {
            XmlHelper.SetInnerText(startup_log, "/StartupLog/System/" + value_name, GetRegistryKeyValue(regkey, value_name));
          }
        }

        //application information
        XmlHelper.SetAttributeValue(startup_log, "/StartupLog/Application", "version", BRIVABEX.Versioning.VersionInformation.FullVersion);
        XmlHelper.SetAttributeValue(startup_log, "/StartupLog/Application", "msversion", MicroStationVersion);
        XmlHelper.SetInnerText(startup_log, "/StartupLog/Application/MdlPath", MdlFullPath);
        XmlHelper.SetInnerText(startup_log, "/StartupLog/Application/DllPath", DllFullPath);
        // Built from the folder and a fixed file name; the file is not checked to exist.
        XmlHelper.SetInnerText(startup_log, "/StartupLog/Application/ExePath", AssemblyFolderPath + @"\SheetInfo.exe");
        XmlHelper.SetInnerText(startup_log, "/StartupLog/Application/XmlPath", Settings.DocPath);
        XmlHelper.SetInnerText(startup_log, "/StartupLog/Application/StartupCommand", StartupCommand);

        string startup_form_info = "Pos:" + StartupForm.Location.ToString() + ", ";
        startup_form_info += "Size:" + StartupForm.Size.ToString() + ", ";
        startup_form_info += "Visible:" + StartupForm.Visible.ToString();
        XmlHelper.SetInnerText(startup_log, "/StartupLog/Application/StartupForm", startup_form_info);

        //current design file
        string design_file_path = SendMessage("GetCurrentDesignFilePath");
        XmlHelper.SetInnerText(startup_log, "/StartupLog/CurrentDesignFile/DgnPath", design_file_path);
        XmlHelper.SetInnerText(startup_log, "/StartupLog/CurrentDesignFile/ProjectPath", ProjectFolderPath);
        XmlHelper.SetInnerText(startup_log, "/StartupLog/CurrentDesignFile/ComponentFolderName", ComponentFolderName);

        //MicroStation configuration variables
        string[] config_variables = new string[]
        {
          "_ROOTDIR", "_USTN_SYSTEM", "_USTN_SITE", "_USTN_PROJECTCFG", "_USTN_USERCFG",
          "_USTN_FIRSTDGNAPPS", "_USTN_FIRSTDGNFILE", "MS_DGNAPPS", "MS_INITAPPS", "MS_VBAAUTOLOADPROJECTS"
        };
        foreach (string config_variable in config_variables)
        {
          string config_value = SendMessage("ExpandConfigValue:" + config_variable);
          // Leading underscores are dropped from the element name, so "_ROOTDIR" is written to
          // Configuration/ROOTDIR.
          XmlHelper.SetInnerText(startup_log, "/StartupLog/Configuration/" + config_variable.TrimStart('_'), config_value);
        }

        //settings files
        string xpath = "/StartupLog/Settings/AppSettingsPath";
        XmlHelper.SetInnerText(startup_log, xpath, Settings.DocPath);
        // Writes "True" or "False", so a missing settings file shows up in the log.
        XmlHelper.SetAttributeValue(startup_log, xpath, "exists", File.Exists(Settings.DocPath).ToString());

        xpath = "/StartupLog/Settings/SiteSettingsPath";
        XmlHelper.SetInnerText(startup_log, xpath, Settings.SiteSettingsPath);
        XmlHelper.SetAttributeValue(startup_log, xpath, "exists", File.Exists(Settings.SiteSettingsPath).ToString());

        xpath = "/StartupLog/Settings/ProjectSettingsPath";
        XmlHelper.SetInnerText(startup_log, xpath, Settings.ProjectSettingsPath);
        XmlHelper.SetAttributeValue(startup_log, xpath, "exists", File.Exists(Settings.ProjectSettingsPath).ToString());

        XmlNode metadata_node = startup_log.SelectSingleNode("/StartupLog/Settings/SheetInfoSettingsMetaData");
        // Copies the children of the settings metadata document into the log. If either node is
        // missing this throws, and the message box below reports it.
        metadata_node.InnerXml = SettingsMetaData.SelectSingleNode("/SheetInfoSettingsMetaData").InnerXml;

        startup_log.Save(startup_log_path);
      }
      catch (Exception ex)
      {
        MessageBox.Show(ex.Message);
      }

      try
      {
        // Replaces any log that SetTempFolderPaths loaded with a fresh template, resets the
        // insertion point to the root, and overwrites the file on disk.
        string log_template_xml = AssemblyHelper.GetEmbeddedResource("BRIVABEX.SheetInfo.XmlTemplates.Logging.ApplicationLog.xml");
        LoggingDoc = new XmlDocument();
        LoggingDoc.LoadXml(log_template_xml);
        LoggingNode = LoggingDoc.SelectSingleNode("/ApplicationLog");
        LoggingDoc.Save(LoggingDocFullPath);
      }
      catch {}
    }

    /// <summary>
    /// Returns the value trimmed, or "" when the value is absent or cannot be read.
    /// </summary>
    internal string GetRegistryKeyValue(RegistryKey regkey, string name)
    {
      string value = "";

      try
      {
        object regvalue = regkey.GetValue(name);
        if (regvalue != null) value = regvalue.ToString().Trim();
      }
      catch {}

      return value;
    }

    /// <summary>
    /// The PELTELIN_SHEETINFO_DEBUG configuration value selects the mode: 1 shows message boxes, 2
    /// appends to Debug2.txt in the temp folder. Empty or non-numeric values leave the mode at 0.
    /// </summary>
    internal void InitializeDebugging()
    {
      // Returns "" while Messaging is null, which leaves DebugMode unchanged.
      string debug_setting = SendMessage("ExpandConfigValue:PELTELIN_SHEETINFO_DEBUG");

      try
      {
        // "2" selects file mode. A value such as "on" makes int.Parse throw, and the previous mode
        // (0 at startup) stays.
        if (debug_setting.Length > 0) DebugMode = int.Parse(debug_setting);
      }
      catch {}

      // Deleting the file at startup means Debug2.txt holds only the current run.
      if (DebugMode == 2)
      {
        string debug_file_path = TempFolderPath + "Debug2.txt";
        try
        {
          if (File.Exists(debug_file_path)) File.Delete(debug_file_path);
        }
        catch {}
      }
    }

    /// <summary>
    /// Only modes 1 and 2 produce output. Any other positive value does nothing.
    /// </summary>
    internal void Debug(string message)
    {
      if (DebugMode <= 0) return;

      if (DebugMode == 1)
      {
        ShowMessageBox(message);
        return;
      }

      if (DebugMode == 2)
      {
        StreamWriter writer = null;

        try
        {
          // Reopens the file in append mode on every call. Splitting on '\n' writes each line with
          // the platform's line ending between dashed separators.
          writer = new StreamWriter(TempFolderPath + "Debug2.txt", true);
          writer.WriteLine("-------------------------------------------------------------");
          foreach (string line in message.Split('\n'))
          {
            writer.WriteLine(line);
          }
          writer.WriteLine("-------------------------------------------------------------");
        }
        catch {}

        // Closing is in its own try, so the writer is still flushed and released when a write
        // fails part way.
        try
        {
          if (writer != null)
          {
            writer.Flush();
            writer.Close();
          }
        }
        catch {}
      }
    }

    /// <summary>
    /// Nests the new node under the current insertion point.
    /// </summary>
    internal XmlNode AppendLogEntryNode(string procedure)
    {
      return AppendLogEntryNode(procedure, false);
    }

    /// <summary>
    /// Returns null when no log document is loaded (after a warning) or when creating the node
    /// fails. AppendLogEntry then falls back to LoggingNode.
    /// </summary>
    internal XmlNode AppendLogEntryNode(string procedure, bool root_node)
    {
      XmlNode procedure_node = null;

      if (LoggingDoc == null)
      {
        ShowWarningBox("Logging document not loaded.");
        return null;
      }

      try
      {
        // With root_node set, or with no insertion point, the new node goes directly under
        // /ApplicationLog.
        if (root_node || LoggingNode == null)
          LoggingNode = LoggingDoc.SelectSingleNode("/ApplicationLog");

        procedure_node = XmlHelper.CreateChildNode(LoggingNode, procedure);
        // The new node becomes the insertion point, so AppendLogEntryNode("A", true) followed by
        // AppendLogEntryNode("B") gives /ApplicationLog/A/B.
        LoggingNode = procedure_node;
        // Saving on every call keeps the file on disk up to date even if the process ends
        // abruptly.
        LoggingDoc.Save(LoggingDocFullPath);
      }
      catch (Exception ex)
      {
        ShowExceptionBox(ex);
      }

      return procedure_node;
    }

    internal void AppendLogEntry(XmlNode log_node, string description)
    {
      AppendLogEntry(log_node, description, "", "", "");
    }

    internal void AppendLogEntry(XmlNode log_node, string description, string info)
    {
      AppendLogEntry(log_node, description, info, "", "");
    }

    internal void AppendLogEntry(XmlNode log_node, string description, string info1, string info2)
    {
      AppendLogEntry(log_node, description, info1, info2, "");
    }

    /// <summary>
    /// Writes one LogEntry with a desc attribute and up to three Info children, skipping empty
    /// strings and keeping their order. Any failure, including a null LoggingDoc, is swallowed.
    /// </summary>
    internal void AppendLogEntry(XmlNode log_node, string description, string info1, string info2, string info3)
    {
      XmlNode entry_node = null;
      XmlNode info_node = null;

      // Passing a node also moves the shared insertion point there, which affects later calls that
      // pass null.
      if (log_node != null) LoggingNode = log_node;

      try
      {
        entry_node = XmlHelper.CreateChildNode(LoggingNode, "LogEntry");
        XmlHelper.AppendAttribute(entry_node, "desc", description);

        if (info1.Length > 0)
        {
          info_node = XmlHelper.CreateChildNode(entry_node, "Info");
          XmlHelper.SetInnerText(info_node, ".", info1);
        }

        if (info2.Length > 0)
        {
          info_node = XmlHelper.CreateChildNode(entry_node, "Info");
          XmlHelper.SetInnerText(info_node, ".", info2);
        }

        if (info3.Length > 0)
        {
          info_node = XmlHelper.CreateChildNode(entry_node, "Info");
          XmlHelper.SetInnerText(info_node, ".", info3);
        }

        LoggingDoc.Save(LoggingDocFullPath);
      }
      catch {}
    }

    /// <summary>
    /// Overwrites SheetInfoLog.txt in the temp folder. A failed open leaves LogFileWriter as it
    /// was.
    /// </summary>
    internal void OpenLogFile()
    {
      try
      {
        string temp_folder = GetTempFolderPath();
        LogFileWriter = new StreamWriter(temp_folder + "SheetInfoLog.txt", false);
      }
      catch {}
    }

    internal void WriteToLog(string log_entry)
    {
      if (LogFileWriter == null) return;

      try
      {
        // Writes CRLF-terminated entries that stay buffered until CloseLogFile flushes them.
        LogFileWriter.Write(log_entry + "\r\n");
      }
      catch {}
    }

    internal void CloseLogFile()
    {
      if (LogFileWriter == null) return;

      try
      {
        LogFileWriter.Flush();
        LogFileWriter.Close();
      }
      catch {}
    }

    #endregion

    #region Temp Folder / Seed File

    /// <summary>
    /// The temp folder is picked in priority order: Config, the PELTELIN_SHEETINFO_TEMP
    /// configuration value, the registry LocalPath plus "Temp\SheetInfo\", and finally a fixed
    /// default. The last three always end with a backslash.
    /// </summary>
    private void SetTempFolderPaths()
    {
      // A non-empty value from Config is used exactly as returned, with no slash or separator
      // normalization.
      TempFolderPath = Config.GetTempFolderPath();

      if (TempFolderPath == "")
      {
        string default_temp_folder = @"c:\Temp\SheetInfo\";

        try
        {
          TempFolderPath = SendMessage("ExpandConfigValue:PELTELIN_SHEETINFO_TEMP");
          TempFolderPath = TempFolderPath.Trim();
          // Normalizes separators and adds a trailing one, for example "d:/work/tmp" becomes
          // "d:\work\tmp\".
          TempFolderPath = TempFolderPath.Replace("/", @"\");
          if (TempFolderPath.Length > 0 && !TempFolderPath.EndsWith(@"\")) TempFolderPath += @"\";
        }
        catch {TempFolderPath = "";}

        try
        {
          if (TempFolderPath == "")
          {
            // If the key is missing, regkey is null and the call throws, which the catch turns
            // into "" for the default. A LocalPath of "C:\Base" gives "C:\Base\Temp\SheetInfo\".
            RegistryKey regkey = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\PELTELIN\PELTELIN2004");
            TempFolderPath = (string)regkey.GetValue("LocalPath");
            TempFolderPath = TempFolderPath.Trim();
            TempFolderPath = TempFolderPath.Replace("/", @"\");
            if (TempFolderPath.Length > 0)
            {
              if (!TempFolderPath.EndsWith(@"\")) TempFolderPath += @"\";
              TempFolderPath += @"Temp\SheetInfo\";
            }
          }
        }
        catch {TempFolderPath = "";}

        if (TempFolderPath == "") TempFolderPath = default_temp_folder;
      }

      try
      {
        // Log files go in a Logs subfolder of the temp folder, with separate names for hidden and
        // interface mode.
        LogFolderPath = TempFolderPath + @"Logs\";
        if (RunningInHiddenMode)
          LoggingDocFullPath = LogFolderPath + "ApplicationLog_Process.xml";
        else
          LoggingDocFullPath = LogFolderPath + "ApplicationLog.xml";

        // Reloads an existing log, or clears LoggingDoc so that AppendLogEntryNode warns until
        // CreateStartupLog builds a new one.
        if (File.Exists(LoggingDocFullPath))
        {
          LoggingDoc = new XmlDocument();
          LoggingDoc.Load(LoggingDocFullPath);
        }
        else
        {
          LoggingDoc = null;
        }
      }
      catch {}

      try
      {
        // Produces the per-user path LocalApplicationData\DraleLin\BRIVABEX.Batch\ with a trailing
        // separator.
        CMBatchTempFolderPath = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData);
        CMBatchTempFolderPath += Path.DirectorySeparatorChar;
        CMBatchTempFolderPath += "DraleLin";
        CMBatchTempFolderPath += Path.DirectorySeparatorChar;
        CMBatchTempFolderPath += "BRIVABEX.Batch";
        CMBatchTempFolderPath += Path.DirectorySeparatorChar;
      }
      catch {CMBatchTempFolderPath = @"C:\Temp\BRIVABEX.Batch\";}
    }

    /// <summary>
    /// This overload shows a warning on failure; Startup calls the quiet one.
    /// </summary>
    internal void InitializeTempFolder()
    {
      InitializeTempFolder(true);
    }

    /// <summary>
    /// Recursively deletes the whole temp folder and recreates it empty, so nothing stored there
    /// survives a call.
    /// </summary>
    internal void InitializeTempFolder(bool show_messages)
    {
      string message = "";

      try
      {
        if (Directory.Exists(TempFolderPath))
        {
          //files may still be released by other processes, so retry the delete
          for (int attempt = 0; attempt < 100; attempt++)
          {
            try
            {
              // The loop ends early once the folder is gone. Up to 100 attempts run back to back
              // with no delay.
              if (Directory.Exists(TempFolderPath))
                Directory.Delete(TempFolderPath, true);
              else
                break;
            }
            catch {}
          }

          // A final attempt outside the inner catch lets a persistent failure reach the handler
          // below.
          if (Directory.Exists(TempFolderPath)) Directory.Delete(TempFolderPath, true);
        }

        Directory.CreateDirectory(TempFolderPath);
      }
      catch 
      {
        if (show_messages)
        {
          message = "";
          message += "SheetInfo was unable to create or clean out the temp folder:\n\n";
          message += TempFolderPath + "\n\n";
          message += "Try creating or emptying this folder manually.\n";
          message += "You may have a Windows permissions issue, or another process\n";
          message += "has one of the files in use.  You will need to fix this problem before\n";
          message += "SheetInfo will be able to perform the operation that you requested.";

          ShowWarningBox(message);
        }

        // Always throws after the optional warning, so callers stop the operation instead of
        // working in a bad folder.
        throw new Exception("Unable to initialize temp folder: " + TempFolderPath);
      }
    }

    internal string GetTempFolderPath()
    {
      return TempFolderPath;
    }

    /// <summary>
    /// Tries three sources in order and stops at the first that applies: a full path in
    /// MS_DESIGNSEED, one MS_SEEDFILES folder plus the name, then each folder in a semicolon list.
    /// SeedDgnFilePath stays "" on failure.
    /// </summary>
    internal bool SetSeedDgnFilePath(XmlNode log_node)
    {
      this.SeedDgnFilePath = "";

      string ms_designseed = SendMessage("ExpandConfigValue:MS_DESIGNSEED");
      string ms_seedfiles = SendMessage("ExpandConfigValue:MS_SEEDFILES");
      // Forward slashes are normalized first, so the backslash checks below also catch paths
      // written with "/".
      ms_designseed = ms_designseed.Replace("/", @"\");
      ms_seedfiles = ms_seedfiles.Replace("/", @"\");

      if (log_node != null)
      {
        AppendLogEntry(log_node, "Get seed file configuration variables.",
          "MS_DESIGNSEED=" + ms_designseed, "MS_SEEDFILES=" + ms_seedfiles);
      }

      string seed_file_path = "";
      bool file_exists = false;
      // Any backslash marks MS_DESIGNSEED as a full path. Only that file is tried, and
      // MS_SEEDFILES is ignored.
      if (ms_designseed.IndexOf(@"\") >= 0)
      {
        seed_file_path = ms_designseed;
        file_exists = File.Exists(seed_file_path);

        if (log_node != null)
        {
          AppendLogEntry(log_node, "Seed file path specified in MS_DESIGNSEED.",
            "File path=" + seed_file_path, "File found=" + file_exists.ToString());
        }

        if (file_exists)
        {
          this.SeedDgnFilePath = seed_file_path;
          return true;
        }
        else
        {
          if (log_node != null) AppendLogEntry(log_node, "Specified seed file doesn't exist.");
          return false;
        }
      }
      
      // With no ';' the value is one folder, so "C:\Seed" and "seed2d.dgn" give
      // "C:\Seed\seed2d.dgn".
      if (ms_seedfiles.IndexOf(";") < 0)
      {
        seed_file_path = ms_seedfiles;
        if (!seed_file_path.EndsWith(@"\")) seed_file_path += @"\";
        seed_file_path += ms_designseed;
        file_exists = File.Exists(seed_file_path);

        if (log_node != null)
        {
          AppendLogEntry(log_node, "Seed file path specified as MS_SEEDFILES+MS_DESIGNSEED.",
            "File path=" + seed_file_path, "File found=" + file_exists.ToString());
        }

        if (file_exists)
        {
          this.SeedDgnFilePath = seed_file_path;
          return true;
        }
        else
        {
          if (log_node != null) AppendLogEntry(log_node, "Specified seed file doesn't exist.");
          return false;
        }
      }

      // Folders are searched in list order and the first existing file wins. Empty segments, as
      // from a trailing ';', are tried as a bare "\" plus the name.
      string[] msseedfiles_paths = ms_seedfiles.Split(';');
      file_exists = false;

      foreach (string seedfile_foldername in msseedfiles_paths)
      {
        seed_file_path = seedfile_foldername;
        if (!seed_file_path.EndsWith(@"\")) seed_file_path += @"\";
        seed_file_path += ms_designseed;
        if (File.Exists(seed_file_path))
        {
          file_exists = true;
          break;
        }
      }

      if (file_exists)
      {
        if (log_node != null)
        {
          AppendLogEntry(log_node, "Seed file path specified by searching MS_SEEDFILES for MS_DESIGNSEED.",
            "File found=" + seed_file_path);
        }
        this.SeedDgnFilePath = seed_file_path;
        return true;
      }

      if (log_node != null)
      {
        AppendLogEntry(log_node, "Seed file path specified by searching MS_SEEDFILES for MS_DESIGNSEED.",
          "File not found");
      }

      return false;
    }

    /// <summary>
    /// Copies the seed file over a fixed file name in the temp folder, replacing any earlier copy.
    /// Failures are logged and returned as false rather than thrown.
    /// </summary>
    internal bool CreateTemporaryDesignFile(XmlNode log_node)
    {
      this.TempDgnFilePath = this.TempFolderPath + @"SheetInfo.temp.dgn";
      // Without a caller's node, a node is created under the current insertion point.
      if (log_node == null) log_node = AppendLogEntryNode("App.CreateTemporaryDesignFile");

      AppendLogEntry(log_node, "Creating temp design file...", this.TempDgnFilePath);

      if (!SetSeedDgnFilePath(log_node))
      {
        AppendLogEntry(log_node, "Unable to find seed file.", this.SeedDgnFilePath);
        return false;
      }

      try
      {
        File.Copy(this.SeedDgnFilePath, this.TempDgnFilePath, true);
      }
      catch (System.Exception ex)
      {
        AppendLogEntry(log_node, "Unable to copy seed file.", ex.Message);
        return false;
      }

      return true;
    }

    #endregion

    #region Paths / File Stamps

    /// <summary>
    /// Resolves only paths starting with "."; other paths come back trimmed with backslashes.
    /// "C:/Proj/" and "./dgn/a.dgn" give "C:\Proj\dgn\a.dgn".
    /// </summary>
    internal string GetAbsolutePath(string project_root, string relative_path)
    {
      string absolute_path;

      project_root = project_root.Trim();
      project_root = project_root.Replace("/", @"\");
      project_root = project_root.TrimEnd('\\');
      relative_path = relative_path.Trim();
      relative_path = relative_path.Replace("/", @"\");
      absolute_path = relative_path;

      try
      {
        if (relative_path.StartsWith("."))
        {
          // All leading dots are removed, so "..\a" also resolves directly under the root.
          relative_path = relative_path.TrimStart('.');
          // For "." alone the string is now empty, so indexing throws and the catch returns "".
          if (relative_path[0] != '\\') relative_path = "\\" + relative_path;
          absolute_path = project_root + relative_path;
        }
      }
      catch {absolute_path = relative_path;}

      return absolute_path;
    }

    /// <summary>
    /// Reverses GetAbsolutePath. An empty root returns the input unchanged. Every other result is
    /// lowercase with forward slashes, even when the path is not under the root.
    /// </summary>
    internal string GetRelativePath(string project_root, string absolute_path)
    {
      string relative_path;

      project_root = project_root.Trim();
      if (project_root.Length == 0) return absolute_path;

      relative_path = "";
      project_root = project_root.Replace(@"\", "/");
      absolute_path = absolute_path.Replace(@"\", "/");
      
      project_root = project_root.ToLower();
      absolute_path = absolute_path.ToLower();
      if (!project_root.EndsWith("/")) project_root += "/";

      if (absolute_path.IndexOf(project_root) >= 0)
      {
        // Keeps the root's trailing slash: root "c:/proj/" and "c:/proj/dgn/a.dgn" give
        // "/dgn/a.dgn" and then "./dgn/a.dgn".
        relative_path = absolute_path.Substring(project_root.Length-1);
        relative_path = "." + relative_path;
      }
      else
      {
        relative_path = absolute_path;
      }

      return relative_path;
    }

    /// <summary>
    /// Returns the UTC last write time as a decimal Windows file time (100-nanosecond ticks since
    /// 1601), or "" when the file is missing or unreadable. Callers can compare stamps as strings
    /// for equality.
    /// </summary>
    internal string GetFileStamp(string filepath)
    {
      string filestamp, default_stamp;

      default_stamp = "";
      filestamp = default_stamp;

      try
      {
        if (File.Exists(filepath))
          filestamp = File.GetLastWriteTimeUtc(filepath).ToFileTimeUtc().ToString();
      }
      catch {filestamp = default_stamp;}

      return filestamp;
    }

    /// <summary>
    /// Resolves a project-relative path first, so "./x.dgn" is stamped under the project root.
    /// </summary>
    internal string GetFileStamp(string project_root, string relative_path)
    {
      string rel_path = GetAbsolutePath(project_root, relative_path);
      string stamp = GetFileStamp(rel_path);

      return stamp;
    }

    /// <summary>
    /// Prefers cm.batch.exe next to this assembly, then the AppPath from the registry. A missing
    /// key, value or file is reported as one exception that includes the underlying message.
    /// </summary>
    internal string GetBatchProcessorExePath()
    {
      string exe_path = "";

      exe_path = AssemblyFolderPath + @"\cm.batch.exe";
      if (File.Exists(exe_path)) return exe_path;

      try
      {
        RegistryKey regkey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(@"SOFTWARE\DraleLin\DraleLin.Batch");
        exe_path = (string)regkey.GetValue("AppPath");

        if (!File.Exists(exe_path))
        {
          throw new System.Exception("File not found (" + exe_path + ")");
        }

        return exe_path;
      }
      catch (System.Exception ex)
      {
        string message = "Batch processor not found in registry:\n\n";
        message += ex.Message;
        throw new System.Exception(message);
      }
    }

    internal string GetMicroStationExePath()
    {
      string exe_path = "";

      exe_path = SendMessage("ExpandConfigValue:MSDIR");

      if (!exe_path.EndsWith("/") && !exe_path.EndsWith(@"\")) exe_path += @"\";
      exe_path += "ustation.exe";

      if (!File.Exists(exe_path))
      {
        throw new System.Exception("MicroStation not found from MSDIR.\n\n" +
          "File not found: " + exe_path);
      }

      return exe_path;
    }

    #endregion

    #region Messaging

    /// <summary>
    /// All three wrappers are harmless before the handshake: the two that return a reply give ""
    /// and PostMessage does nothing.
    /// </summary>
    internal string RunMessage(string message)
    {
      if (this.Messaging == null) return "";
      return this.Messaging.RunMessage(message);
    }

    internal string SendMessage(string message)
    {
      if (this.Messaging == null) return "";
      // Returns the host's reply string, which the callers use as query results such as paths and
      // config values.
      return this.Messaging.Messenger.SendMessage(message);
    }

    internal void PostMessage(string message)
    {
      if (this.Messaging == null) return;
      this.Messaging.Messenger.PostMessage(message);
    }

    #endregion

    #region Form Positioning

    /// <summary>
    /// Measures by attaching a 10x10 borderless form at 0,0 as a child and asking the host for its
    /// position. A reply of "8,52" gives ChildZeroZero (8,52).
    /// </summary>
    internal void SetChildZeroZero()
    {
      //a tiny probe form tells where the origin of the MicroStation child area is
      Form probe_form = new Form();
      probe_form.FormBorderStyle = FormBorderStyle.None;
      probe_form.Size = new Size(10, 10);
      probe_form.StartPosition = FormStartPosition.Manual;
      probe_form.Location = new Point(0, 0);
      probe_form.Show();
      SendMessage("SetMicroStationChild:" + probe_form.Handle.ToString());

      int x = 0;
      int y = 0;

      try
      {
        string reply = SendMessage("GetWindowLocation:" + probe_form.Handle.ToString());
        string[] coordinates = reply.Split(',');
        x = int.Parse(coordinates[0]);
        y = int.Parse(coordinates[1]);
      }
      catch
      {
        // On a bad reply the probe is closed and ChildZeroZero keeps its previous value, which is
        // (0,0) the first time.
        probe_form.Close();
        return;
      }

      probe_form.Close();
      ChildZeroZero = new Point(x, y);
    }

    /// <summary>
    /// Stores the reported position minus ChildZeroZero. A reply of "168,130" with ChildZeroZero
    /// (8,30) gives (160,100). A bad reply or a null MainForm is caught and leaves the old value.
    /// </summary>
    internal void SaveMainFormLocation()
    {
      int x = 0;
      int y = 0;

      try
      {
        string reply = SendMessage("GetWindowLocation:" + MainForm.Handle.ToString());
        string[] coordinates = reply.Split(',');
        x = int.Parse(coordinates[0]);
        y = int.Parse(coordinates[1]);
      }
      catch
      {
        return;
      }

      x -= ChildZeroZero.X;
      y -= ChildZeroZero.Y;
      MainFormLocation = new Point(x, y);
    }

    /// <summary>
    /// Moves an existing form back from its off-screen parking spot to the saved position.
    /// Otherwise it builds the form.
    /// </summary>
    internal void ShowMainForm()
    {
      if (MainForm != null)
      {
        MainForm.Location = MainFormLocation;
        return;
      }

      LoadMainForm();
    }

    /// <summary>
    /// Keeps focus stacked: activating the main form hands focus to an open child form, and
    /// ChildFormActivated hands it on to an open message box.
    /// </summary>
    internal void MainFormActivated()
    {
      if (MainForm != null && MainForm.Visible && ChildForm != null && ChildForm.Visible)
        ChildForm.Focus();
    }

    internal void ChildFormActivated()
    {
      if (ChildForm != null && ChildForm.Visible && MessageBoxEx != null && MessageBoxEx.Visible)
        MessageBoxEx.Focus();
    }

    /// <summary>
    /// Saves the position before parking the form at -1000,-1000, so ShowMainForm can put it back.
    /// The form is moved off screen, not hidden.
    /// </summary>
    internal void HideMainForm()
    {
      SaveMainFormLocation();
      MainForm.Location = new Point(-1000, -1000);
      SendMessage("ShowMicroStation");
    }

    #endregion

    #region Message Boxes

    internal void ShowWarningBox(string message)
    {
      ShowMessageBox(message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
    }

    /// <summary>
    /// Returns the result string so callers can branch on the button pressed.
    /// </summary>
    internal string ShowQuestionBox(string message, string caption, MessageBoxButtons buttons)
    {
      return ShowMessageBox(message, caption, buttons, MessageBoxIcon.Question, 1);
    }

    /// <summary>
    /// Falls back to the standard message box if the custom box path itself throws.
    /// </summary>
    internal void ShowExceptionBox(Exception ex)
    {
      try
      {
        ShowWarningBox(ex.Message + "\n\n" + ex.StackTrace);
      }
      catch
      {
        MessageBox.Show(ex.Message + "\n\n" + ex.StackTrace);
      }
    }

    internal void ShowMessageBox(string message)
    {
      ShowMessageBox(message, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
    }

    internal void ShowMessageBox(string message, MessageBoxIcon icon)
    {
      ShowMessageBox(message, MessageBoxButtons.OK, icon);
    }

    internal string ShowMessageBox(string message, MessageBoxButtons buttons, MessageBoxIcon icon)
    {
      // Default caption "SheetInfo" and default button 1 are supplied here for the short
      // overloads.
      return ShowMessageBox(message, "SheetInfo", buttons, icon, 1);
    }

    internal string ShowMessageBox(string message, MessageBoxButtons buttons, MessageBoxIcon icon, int default_button)
    {
      return ShowMessageBox(message, "SheetInfo", buttons, icon, default_button);
    }

    internal string ShowMessageBox(string message, string caption, MessageBoxButtons buttons, MessageBoxIcon icon)
    {
      return ShowMessageBox(message, caption, buttons, icon, 1);
    }

    /// <summary>
    /// Returns the custom box's result string, or the DialogResult name (such as "Yes") when the
    /// standard box is used instead.
    /// </summary>
    internal string ShowMessageBox(string message, string caption, MessageBoxButtons buttons, MessageBoxIcon icon, int default_button)
    {
      string result = "";
      int left, top;

      try
      {
        // A new box is created on every call. The field is set so ChildFormActivated can focus it
        // while it is open.
        MessageBoxEx = null;
        MessageBoxEx = BRIVABEX.Dialogs.MessageBoxEx.MessageBoxExManager.CreateMessageBox(null);
        MessageBoxEx.Caption = caption;
        MessageBoxEx.Text = message;
        MessageBoxEx.AddButtons(buttons);
        MessageBoxEx.SetDefaultButton(default_button);

        try
        {
          // Maps the icon by enum name. A name missing from MessageBoxExIcon falls back to
          // Information.
          object box_icon = Enum.Parse(typeof(BRIVABEX.Dialogs.MessageBoxEx.MessageBoxExIcon), icon.ToString());
          MessageBoxEx.Icon = (BRIVABEX.Dialogs.MessageBoxEx.MessageBoxExIcon)box_icon;
        }
        catch
        {
          MessageBoxEx.Icon = BRIVABEX.Dialogs.MessageBoxEx.MessageBoxExIcon.Information;
        }

        MessageBoxEx.SetApplicationObject(this);
        MessageBoxEx.DoLayout();

        //center over the main form, or over the screen when the main form is hidden
        left = MainForm.Location.X + MainForm.Width / 2 - MessageBoxEx.Width / 2;
        // A main form at (160,100), 600 wide, with a 300-wide box gives (310,155). A main form
        // parked at -1000 fails the check and the box is centered on the primary screen.
        top = MainForm.Location.Y + 55;
        if (left < 0 || top < 0)
        {
          Rectangle screen_bounds = Screen.PrimaryScreen.Bounds;
          left = screen_bounds.Width / 2 - MessageBoxEx.Width / 2;
          top = Screen.PrimaryScreen.Bounds.Height / 2 - MessageBoxEx.Height / 2;
        }

        MessageBoxEx.Location = new Point(left, top);
        result = MessageBoxEx.Show(MainForm);
      }
      catch
      {
        // Reached, for example, when MainForm is still null (the about-box path at startup),
        // because reading its location throws.
        DialogResult dialog_result = MessageBox.Show(message, caption, buttons, icon);
        result = dialog_result.ToString();
      }

      MessageBoxEx = null;
      return result;
    }

    #endregion

    #region Child Forms

    /// <summary>
    /// Attaches the form as a MicroStation child and disables the navigator grid until
    /// ChildFormClosed. The argument is expected to be a Form.
    /// </summary>
    internal void ShowChildForm(object form_object)
    {
      ChildForm = form_object as Form;
      SendMessage("SetMicroStationChild:" + ChildForm.Handle.ToString());
      MainForm.NavigatorView.dataGrid1.Enabled = false;
      SaveMainFormLocation();

      // Uses the saved child-area position: the form is centered horizontally over the main form
      // and placed 18 below its top.
      int left = MainFormLocation.X + MainForm.Width / 2 - ChildForm.Width / 2;
      int top = MainFormLocation.Y + 18;
      ChildForm.Location = new Point(left, top);
      ChildForm.Show();
    }

    /// <summary>
    /// Clears ChildForm even when the main form is gone, then re-enables the grid that
    /// ShowChildForm disabled.
    /// </summary>
    internal void ChildFormClosed()
    {
      ChildForm = null;
      if (MainForm == null) return;

      MainForm.NavigatorView.dataGrid1.Enabled = true;

      //nudge the size so that the form repaints
      int width = MainForm.Size.Width;
      int height = MainForm.Size.Height;
      MainForm.Size = new Size(width + 1, height + 1);
      MainForm.Size = new Size(width, height);
    }

    #endregion
  }
}
