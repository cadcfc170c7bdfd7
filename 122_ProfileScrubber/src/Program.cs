/*
 * Removes one named user profile for one of two products. The first command-line argument picks
 * the product, and the second can turn off the confirmation step. The product's profile folder
 * under the roaming application data folder is deleted recursively, and its registry subkey under
 * the current user's hive is removed. Main takes the folder and key paths from static fields,
 * optionally waits for the confirmation form, and calls DeleteUserProfile, which deletes the
 * folder before the registry tree. Any exception is reported in a message box, even when the form
 * was turned off.
 */
using System;
using Microsoft.Win32;
using System.IO;
using System.Windows.Forms;

namespace ProfileScrubber
{
    class Program
    {
        /// <summary>
        /// Name of the registry subkey removed from under the selected Profiles key; the same value
        /// is also passed on as keyValue.
        /// </summary>
        private static string subKey = "PELTELIN2026C3D";
        private static string keyValue = "PELTELIN2026C3D";

        // Folder containing all User settings and support files.
        private static string autocadUserDataFolder = @"Autodesk\C3D 2026\enu\Support\Profiles\PELTELIN2026Acad";
        // Registry key for AutoCAD User Profile Settings
        private static string autocadKeyName = @"Software\Autodesk\AutoCAD\R25.1\ACAD-9101:409\Profiles";

        // Folder containing all User settings and support files.
        private static string civil3DUserDataFolder = @"Autodesk\C3D 2026\enu\Support\Profiles\PELTELIN2026C3D";
        // Registry key for Civil 3d User Profile Settings
        private static string civil3DKeyName = @"Software\Autodesk\AutoCAD\R25.1\ACAD-9100:409\Profiles";

        static void Main(string[] args)
        {
            string profileType = "";
            var userInterface = true;

            var appDataFolder = Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData);

            string userProfileFolderName = "";
            string registryKeyName = "";

            // Three or more arguments fall through with profileType still empty, so the product
            // check below returns without deleting anything.
            if(args.Length == 0)//Do nothing gracefully
            {
                return;
            }
            else if (args.Length == 1)
            {
                profileType = args[0];
            }
            else if (args.Length == 2)
            {
                profileType = args[0];

                // Only the text false, in any letter case, skips the confirmation form; any other
                // second argument keeps it.
                if(args[1].ToLower() == "false")
                {
                    userInterface = false;
                }
            }

            if (profileType.ToLower() == "autocad")//AutoCAD Product
            {
                userProfileFolderName = Path.Combine(appDataFolder, autocadUserDataFolder);

                registryKeyName = autocadKeyName;
            }
            else if (profileType.ToLower() == "civil3d")//Civil 3D Product
            {
                userProfileFolderName = Path.Combine(appDataFolder, civil3DUserDataFolder);

                registryKeyName = civil3DKeyName;
            }
            else
            {
                return;//Do Nothing
            }

            try
            {
                if(userInterface)
                {
                    MainForm form = new MainForm();
                    DialogResult formResult = form.ShowDialog();

                    // Closing or cancelling the form deletes nothing and shows no message.
                    if (formResult == DialogResult.OK)
                    {
                        DeleteUserProfile(userProfileFolderName, registryKeyName, subKey, keyValue);

                        MessageBox.Show(@"User Profile Successfully Deleted!", "Profile Scrubber",
                           MessageBoxButtons.OK, MessageBoxIcon.Information);
                    }
                }
                else
                {
                    DeleteUserProfile(userProfileFolderName, registryKeyName, subKey, keyValue);
                }
                
            }
            catch (Exception ex)
            {
                MessageBox.Show(@"Unable to Delete User Profile!" + "\n\n" +
                    @"Error Message: " + ex.Message, "Profile Scrubber",
                    MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private static void DeleteUserProfile(string userDataFolder, string keyName, string subKey, string keyValue)
        {
            // A missing folder is skipped and the registry step still runs; if the recursive
            // delete throws, the registry subkey is left in place.
            if (Directory.Exists(userDataFolder))
            {
                Directory.Delete(userDataFolder, true);
            }

            DeleteUserRegistryFolder(keyName, subKey);
        }

        private static void DeleteUserRegistryFolder(string keyName, string subKey)
        {
            using (RegistryKey homeKey = Registry.CurrentUser.OpenSubKey(keyName, true))
            {
                // A missing Profiles key is skipped; passing false also keeps DeleteSubKeyTree
                // from throwing when the named subkey is absent.
                if (homeKey != null)                
                    homeKey.DeleteSubKeyTree(subKey, false);
            }
        }
    }
}
