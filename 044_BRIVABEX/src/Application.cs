/*
 * Drives a batch run inside a host CAD session. Startup builds the messaging link, a dated temp
 * folder, the settings and process documents and the helper objects, then reads the batch command
 * line from a configuration value and starts processing. Host queries go through SendMessage, a
 * string request and reply carried by Messaging, so Messaging must exist before any other step.
 * The temp folder path feeds CreateTemporaryDesignFile, which copies a seed design file, found
 * through two configuration values, into that folder. Other members open design files, build file
 * stamps from write times and quit the host.
 */
using System;
using System.Windows.Forms;
using System.IO;

using Bentley.Interop.MicroStationDGN;
using BRIVABEX.Dialogs;
using BRIVABEX.App.Methods;
using BRIVABEX.App.Xml;
using BRIVABEX.Helpers;
using BRIVABEX.Messaging;

namespace BRIVABEX
{
   /// <summary>
   /// Holds the batch run's state as fields shared with the helper objects, each of which receives
   /// this instance in its constructor.
   /// </summary>
   internal class Application
   {
      internal String AssemblyLocation = "";
      internal String AssemblyFolderPath = "";
      /// <summary>
      /// Set by CreateTempFolderPath and ends with a directory separator there, so file names are
      /// appended to it directly.
      /// </summary>
      internal String TempFolderPath = "";
      internal String TempDgnFilePath = "";
      /// <summary>
      /// Stays empty until SetSeedDgnFilePath finds an existing seed file.
      /// </summary>
      internal String SeedDgnFilePath = "";
      internal String LicenseText = "";
      internal String LicenseFilePath = "";
      internal String ParameterString = "";
      internal String ListFileStamp = "";
      /// <summary>
      /// Must be assigned before Startup, which reads its messaging handle.
      /// </summary>
      internal AddInMain AddIn;
      internal ApplicationMessages Messaging;
      internal BatchSettingsDocumentWrapper SettingsDocument;
      internal BatchProcessDocumentWrapper ProcessDocument;
      internal BatchProcessingDialogThreadWrapper ProcessingDialog;
      internal CommandLine CommandLine;
      internal FilesToProcess FilesToProcess;
      internal Processing Processing;

      internal Application()
      {
      }

      internal void UnloadMicroStation()
      {
         // Quits the host application through the shared COM object.
         AddInMain.ComApp.Quit();
      }

      internal void Startup()
      {
         // Created first because InitializeTempFolder and every later SendMessage call go through
         // Messaging.
         Messaging = new ApplicationMessages(this, AddIn.MessagingHandle);
         InitializeTempFolder();
         SettingsDocument = new BatchSettingsDocumentWrapper(this);
         ProcessDocument = new BatchProcessDocumentWrapper(this);

         CommandLine = new CommandLine(this);
         FilesToProcess = new FilesToProcess(this);
         Processing = new Processing(this);

         // An empty expansion of CMBATCH_CMD stops startup with an exception before any settings
         // are loaded or any batch starts.
         String command_line = SendMessage("ExpandConfigValue:CMBATCH_CMD");

         if (command_line == "") throw new Exception();

         CommandLine.LoadSettingsDocument(command_line);
         Processing.StartBatch();
      }       

      internal bool OpenDesignFile(String filepath, bool read_only)
      {
         DesignFile dgn_file = null;
         // Only a reply of exactly "True" leads to an open, with V7 files upgraded to V8; the
         // result is true only when the open returns a design file object.
         String response = SendMessage("IsDesignFile:" + filepath);

         if (response == "True")
         {
            dgn_file = AddInMain.ComApp.OpenDesignFile(filepath, read_only, MsdV7Action.msdV7ActionUpgradeToV8);
         }
         if (dgn_file != null) return true;
         return false;
      }

      internal void InitializeTempFolder()
      {
         // The temp root sits under the user's local application data, and today's date as
         // yyyy.MM.dd prefixes each run folder's name.
         String temp_root = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData);
         temp_root += "\\DraleLin\\BRIVABEX.Batch\\Temp\\";
         String yyyymmdd = DateTime.Now.ToString("yyyy.MM.dd");

         // Folders from earlier days are removed before today's run folder is made, so folders
         // from other runs on the same day survive.
         DeleteTempSubFolders(temp_root, yyyymmdd, true);
         CreateTempFolderPath(temp_root, yyyymmdd, true);
         SendMessage("SetTempFolderPath:" + TempFolderPath);
      }

      private void CreateTempFolderPath(String temp_root, String yyyymmdd, bool show_messages)
      {
         try
         {
            TempFolderPath = GetUniqueFolderPath(temp_root, yyyymmdd);
            Directory.CreateDirectory(TempFolderPath);
         }
         catch
         {
            // The message shows whatever TempFolderPath holds when the failure happens.
            if (show_messages)
            {
               String message = "BRIVABEX.Batch was unable to create the temp folder.  You may have a Windows permissions issue.    ";
               message += "\n";
               message += "Temp Folder:\n";
               message += TempFolderPath + "     \n\n";
               MessageBox.Show(message, "BRIVABEX.Batch - Unable to initialize temp folder");
            }
            
            throw new Exception("Unable to initialize temp folder: \n" + TempFolderPath);
         }
      }

      private void DeleteTempSubFolders(String temp_root, String yyyymmdd, bool show_messages)
      {
         // A missing root is only created and nothing is deleted; an existing root has each
         // subfolder whose name does not start with today's date deleted recursively.
         DirectoryInfo di = new DirectoryInfo(temp_root);
         if (!di.Exists)
         {
            try
            {
               di.Create();
            }
            catch (Exception exc)
            {
               if (show_messages)
               {
                  String message = "";
                  message += "BRIVABEX.Batch was unable to create the temp folder.  ";
                  message += "You may have a Windows permissions issue.  ";
                  message += "Temp Folder:\n";
                  message += temp_root + "     \n\n";
                  message += "Exception: " + exc.Message;
                  MessageBox.Show(message, "BRIVABEX.Batch - Unable to initialize temp folder");
               }

               throw new Exception("Unable to initialize temp folder: \n" + temp_root);
            }
         }
         else
         {
            DirectoryInfo[] folders = di.GetDirectories();
            foreach (DirectoryInfo folder in folders)
            {
               // Each deletion is tried separately and its failure ignored, so a locked folder
               // stops neither cleanup nor startup.
               try
               {
                  if (!folder.Name.StartsWith(yyyymmdd))
                  {
                     Directory.Delete(folder.FullName, true);
                  }
               }
               catch { }
            }
         }
      }

      private String GetUniqueFolderPath(String parent_folder_path, String root_file_name)
      {
         int i = 0;
         String folder_path;

         do
         {
            // Each try rebuilds the name from the current time to the millisecond, e.g. root +
            // date + ".143005.127\"; after 1001 taken names the last candidate is returned even
            // though it exists.
            folder_path = parent_folder_path + root_file_name;
            folder_path += DateTime.Now.ToString(".HHmmss.fff") + Path.DirectorySeparatorChar;

            if (!Directory.Exists(folder_path)) return folder_path;
            i++;
         } while (i <= 1000);

         return folder_path;
      }

      internal bool SetSeedDgnFilePath()
      {
         SeedDgnFilePath = "";
         // MS_DESIGNSEED names the seed file and MS_SEEDFILES gives one folder or several
         // separated by ';'; forward slashes become backslashes before use.
         String design_seed = SendMessage("ExpandConfigValue:MS_DESIGNSEED");
         String seed_files = SendMessage("ExpandConfigValue:MS_SEEDFILES");

         design_seed = design_seed.Replace("/", "\\");
         seed_files = seed_files.Replace("/", "\\");

         String seed_dgn_file_path = "";
         bool exists = false;

         // A design seed containing a backslash is taken as a full path and checked alone, without
         // searching MS_SEEDFILES.
         if (design_seed.IndexOf("\\") >= 0)
         {
            seed_dgn_file_path = design_seed;
            exists = File.Exists(seed_dgn_file_path);

            if (exists)
            {
               SeedDgnFilePath = seed_dgn_file_path;
               return true;
            }
            else
            {
               return false;
            }
         }

         // Without ';' the value is one folder: "C:\Seeds" and "seed.dgn" give
         // "C:\Seeds\seed.dgn".
         if (seed_files.IndexOf(";") < 0)
         {
            seed_dgn_file_path = seed_files;
            
            if (!seed_dgn_file_path.EndsWith("\\")) seed_dgn_file_path += "\\";

            seed_dgn_file_path += design_seed;
            exists = File.Exists(seed_dgn_file_path);

            if (exists)
            {
               SeedDgnFilePath = seed_dgn_file_path;
               return true;
            }
            else
            {
               return false;
            }
         }
         
         // Folders are tried in listed order and the first existing file wins; if none exists,
         // SeedDgnFilePath stays empty.
         String[] seed_folders = seed_files.Split(new char[] { ';' });
         
         exists = false;

         foreach (String folder in seed_folders)
         {
            seed_dgn_file_path = folder;
            if (!seed_dgn_file_path.EndsWith("\\")) seed_dgn_file_path += "\\";
            seed_dgn_file_path += design_seed;

            if (File.Exists(seed_dgn_file_path))
            {
               exists = true;
               break;
            }
         }

         if (exists)
         {
            SeedDgnFilePath = seed_dgn_file_path;
            return true;
         }
         else
         {
            return false;
         }
      }

      internal bool CreateTemporaryDesignFile()
      {
         // Needs InitializeTempFolder to have set TempFolderPath, since the file name is appended
         // to it directly.
         TempDgnFilePath = TempFolderPath + "BRIVABEX.Batch.temp.dgn";

         if (!SetSeedDgnFilePath())
         {
            // Fetched again so the message shows the values as the host expands them, before slash
            // conversion.
            String design_seed = SendMessage("ExpandConfigValue:MS_DESIGNSEED");
            String seed_files = SendMessage("ExpandConfigValue:MS_SEEDFILES");

            String message = "Unable to create temporary design file.  Seed DGN not found:\n\n";
            message += "MS_DESIGNSEED = " + design_seed + "\n";
            message += "MS_SEEDFILES = " + seed_files;

            MessageBox.Show(message, "BRIVABEX.Batch - DGN Seed File Not Found");
            return false;
         }

         try
         {
            // A temp design file left by an earlier call is overwritten.
            File.Copy(SeedDgnFilePath, TempDgnFilePath, true);
         }
         catch (Exception exc)
         {
            MessageBox.Show(exc.Message, "BRIVABEX.Batch - Unable to Create Temporary DGN File");
            return false;
         }

         return true;
      }

      /// <summary>
      /// Returns the UTC last write time as FILETIME ticks in decimal text, or an empty string when
      /// the file is missing or cannot be read.
      /// </summary>
      internal String GetFileStamp(String filepath)
      {
         String blank_stamp = "";
         String result = blank_stamp;

         try
         {
            if (File.Exists(filepath))
            {
               result = File.GetLastWriteTimeUtc(filepath).ToFileTimeUtc().ToString();
            }
         }
         catch
         {
            result = blank_stamp;
         }

         return result;
      }

      internal void LoadBatchSettings()
      {
      }

      internal String SendMessage(String message)
      {
         // Both message helpers need Startup to have created Messaging first.
         return Messaging.Messenger.SendMessage(message);
      }

      internal void PostMessage(String message)
      {
         Messaging.Messenger.PostMessage(message);
      }
   }
}
