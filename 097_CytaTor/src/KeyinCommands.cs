namespace CytaTor
{
    internal class KeyinCommands
    {
        public static void CommandKeyin(string unparsed)
        {
        }

        /// <summary>
        /// Called when: command is executed
        /// </summary>
        /// <param name="unparsed">Supplied Key-in in current language</param>
        public static void SelectionTool1Keyin(string unparsed)
        {
            // The constructor arguments are ignored, so zeros are passed; this instance only
            // installs a new one.
            SelectionTool1 tool = new SelectionTool1(0,0);
            tool.InstallNewInstance();
        }
    }
}
