/*
 * Key-in entry points for adding and editing levels, each of which catches exceptions and shows
 * their message in a message box.
 */
using System;
using System.Windows.Forms;
using Bentley.DgnPlatformNET;
using Bentley.MstnPlatformNET;

namespace LevelAddEdit
{
    public sealed class Keyins
    {
        public static void LevelAdd(string unparsed)
        {
            ModTxtFile m = new ModTxtFile();

            try
            {
               
              

            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
            }
        }

        public static void LevelEdit(string unparsed)
        {
            try
            {

             
            }
            catch (AccessViolationException ex)
            {
                // An AccessViolationException is caught before the general handler, so it shows no
                // message box.
                string s = ex.Message;
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
            }
        }


    }
}
