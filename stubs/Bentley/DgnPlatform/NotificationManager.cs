// Stand-in for the host's native notification manager (Bentley.DgnPlatform.NotificationManager, reached by engine
// libraries with native UTF-16 strings): messages are printed to the host's output; a message box is printed and shown
// as a Windows Forms message box with the matching buttons, and the button pressed is handed back.
using System.Windows.Forms;
using Bentley.Host;

namespace Bentley.DgnPlatform
{
    /// <summary>
    /// Turns the native UTF-16 pointers into strings, a null pointer giving empty text, and maps
    /// each box type and icon onto the nearest Windows Forms buttons and icon: types other than
    /// OkCancel, YesNoCancel and YesNo get a single OK button, Critical shows the Error icon, and
    /// any answer other than Yes, No or Cancel comes back as Ok.
    /// </summary>
    public static unsafe class NotificationManager
    {
        public enum MessageBoxType
        {
            OkCancel = -13,
            Ok = -97,
            LargeOk = -119,
            MediumAlert = -112,
            YesNoCancel = -113,
            YesNo = -121,
        }

        public enum MessageBoxIconType
        {
            NoSymbol = 0,
            Information = 1,
            Question = 2,
            Warning = 3,
            Critical = 4,
        }

        public enum MessageBoxValue
        {
            Apply = 1,
            Reset = 2,
            Ok = 3,
            Cancel = 4,
            Default = 5,
            Yes = 6,
            No = 7,
            Retry = 8,
            Stop = 9,
            Help = 10,
            YesToAll = 11,
            NoToAll = 12,
        }

        public enum OutputMessagePriority
        {
            None = 0,
            Error = 10,
            Warning = 11,
            Info = 12,
            Debug = 13,
            OldStyle = 14,
            TempRight = 15,
            TempLeft = 16,
            Fatal = 17,
        }

        public enum OutputMessageAlert
        {
            None = 0,
            Dialog = 1,
            Balloon = 2,
        }

        public static MessageBoxValue OpenMessageBox(MessageBoxType mbType, char* message, MessageBoxIconType icon)
        {
            string text = message == null ? string.Empty : new string(message);
            HostRuntime.Print("[MessageBox] " + text);
            MessageBoxButtons buttons;
            switch (mbType)
            {
                case MessageBoxType.OkCancel: buttons = MessageBoxButtons.OKCancel; break;
                case MessageBoxType.YesNoCancel: buttons = MessageBoxButtons.YesNoCancel; break;
                case MessageBoxType.YesNo: buttons = MessageBoxButtons.YesNo; break;
                default: buttons = MessageBoxButtons.OK; break;
            }
            MessageBoxIcon boxIcon;
            switch (icon)
            {
                case MessageBoxIconType.Information: boxIcon = MessageBoxIcon.Information; break;
                case MessageBoxIconType.Question: boxIcon = MessageBoxIcon.Question; break;
                case MessageBoxIconType.Warning: boxIcon = MessageBoxIcon.Warning; break;
                case MessageBoxIconType.Critical: boxIcon = MessageBoxIcon.Error; break;
                default: boxIcon = MessageBoxIcon.None; break;
            }
            switch (MessageBox.Show(text, string.Empty, buttons, boxIcon))
            {
                case DialogResult.Yes: return MessageBoxValue.Yes;
                case DialogResult.No: return MessageBoxValue.No;
                case DialogResult.Cancel: return MessageBoxValue.Cancel;
                default: return MessageBoxValue.Ok;
            }
        }

        /// <summary>Prints "[priority] brief | detailed"; a Dialog alert is printed as such, not shown.</summary>
        public static void OutputMessage(OutputMessagePriority priority, char* brief, char* detailed, OutputMessageAlert alert)
        {
            string briefText = brief == null ? string.Empty : new string(brief);
            string detailedText = detailed == null ? string.Empty : new string(detailed);
            HostRuntime.Print("[" + priority + (alert == OutputMessageAlert.None ? string.Empty : " " + alert) + "] " + briefText
                + (detailedText.Length == 0 ? string.Empty : " | " + detailedText));
        }
    }
}
