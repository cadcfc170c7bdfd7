/*
 * Gates the level-update keyin on the _USTN_CAPABILITY configuration variable: levelUpdate asks
 * IsEditEnabled, and it switches to the tool through the add-in's shared instance only when that
 * check returns true.
 */
using Bentley.DgnPlatformNET;
using Bentley.MicroStation.Win.StandardsLevelsUI;
using System;
using System.Windows.Forms;

namespace StandardsLevelUI
{
	internal class KeyinCommands
	{
        public static void levelUpdate(string unparsed)
        {
            if (IsEditEnabled())
            {
                StandardsLevelUI.Instance().StartTool();
            }
        }

        //////////////////////////////////////////////////////////////////////
        public static bool IsEditEnabled()
{
	string  capVarValue  = ConfigurationManager.GetVariable("_USTN_CAPABILITY");
	// Each flag ends up true when its "-capability_levels_..." entry is absent from the variable,
	// meaning that capability is allowed; the match ignores case.
	bool    addCapabilityDetected = false;
	bool delCapabilityDetected = false;

	// Check for -CAPABILITY_LEVELS_CREATE
	if (!capVarValue.ToLower().Contains("-capability_levels_create"))
		addCapabilityDetected = true;
	if (!capVarValue.ToLower().Contains("-capability_levels_delete"))
		delCapabilityDetected = true;

		if (addCapabilityDetected && delCapabilityDetected)
		{
		    return true;
		}

		// For example, a value containing -CAPABILITY_LEVELS_DELETE lists only the deletion line,
		// shows the box and returns false.
		string  messageStr = "Variable _USTN_CAPABILITY is set to not allow:\r\n";

		if (!addCapabilityDetected)
		{
			messageStr += "the creation of levels\r\n";
		}

		if (!delCapabilityDetected)
		{
			messageStr += "the deletion of levels\r\n";
		}

		messageStr += "Comment out these lines in the PELTELIN.cfg file";
		MessageBox.Show(messageStr);

		return false;


	} // End IsEditEnabled
        //////////////////////////////////////////////////////////////////////
    }//end class
}//end namespace
