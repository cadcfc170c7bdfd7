/*
 * Key-in handler that ignores its argument and starts the tool through the add-in singleton.
 */
namespace ResetTextAngle
{
    class KeyinCommands
    {
        public static void Dialog(string unparsed)
        {
            ResetTextAngle.Instance().StartTool();
        }
       
    }
}
