/*
 * Exposes the host platform's message box and message center to managed callers. Each call copies
 * its strings into native UTF-16 memory through ScopedString, converts the local enums to the
 * platform's enums by numeric value, calls the platform, and frees the copies in a finally block
 * once the call returns. The short OutputMessage, OutputErrorMessage and OutputStatusMessage forms
 * all route through the four-argument OutputMessage with an empty detailed text and no alert.
 */
using System.Diagnostics.CodeAnalysis;

namespace Bentley.RalmeNo
{
    public static class NotificationManager
    {
        /// <summary>
        /// Converted to the platform's priority type by number, so the values, not the names,
        /// decide what the platform receives.
        /// </summary>
        public enum OutputMessagePriority
        {
            /// <summary>
            /// None
            /// </summary>
            None = 0,
            /// <summary>
            /// Error
            /// </summary>
            Error = 10,
            /// <summary>
            /// Warning
            /// </summary>
            Warning = 11,
            /// <summary>
            /// Info
            /// </summary>
            Info = 12,
            /// <summary>
            /// Debug
            /// </summary>
            Debug = 13,
            /// <summary>
            /// OldStyle
            /// </summary>
            OldStyle = 14,
            /// <summary>
            /// TempRight
            /// </summary>
            TempRight = 15,
            /// <summary>
            /// TempLeft
            /// </summary>
            TempLeft = 16,
            /// <summary>
            /// Fatal
            /// </summary>
            Fatal = 17
        };

        public enum OutputMessageAlert
        {
            /// <summary>
            /// None
            /// </summary>
            None = 0, 
            /// <summary>
            /// Dialog
            /// </summary>
            Dialog = 1,
            /// <summary>
            /// Balloon
            /// </summary>
            Balloon = 2
        };

        /// <summary>
        /// Likewise converted by number in OpenMessageBox; the negative values are passed through
        /// unchanged.
        /// </summary>
        public enum MessageBoxType
        {
            OkCancel = -13,
            Ok = -97,
            LargeOk = -119,
            MediumAlert = -112,
            YesNoCancel = -113,
            YesNo = -121
        };

        public enum MessageBoxIconType
        {
            NoSymbol = 0,
            Information = 1,
            Question = 2,
            Warning = 3,
            Critical = 4
        };

        /// <summary>
        /// OpenMessageBox casts the platform's return value to this type, so a result with no
        /// member here still comes back as an unnamed value.
        /// </summary>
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
            NoToAll = 12
        };

        public static unsafe MessageBoxValue OpenMessageBox(MessageBoxType mbType, string message, MessageBoxIconType icon)
        {
            Bentley.Interop.ScopedString scopedMessage = null;

            MessageBoxValue retVal;
            // The constructor only records the string; native memory is allocated later by Uni,
            // inside the try, so the finally block covers it. A null message becomes a null
            // pointer.
            scopedMessage = new Bentley.Interop.ScopedString(message);
            try
            {
                retVal = (MessageBoxValue)DgnPlatform.NotificationManager.OpenMessageBox(
                    (Bentley.DgnPlatform.NotificationManager.MessageBoxType)mbType,
                    scopedMessage.Uni(),
                    (Bentley.DgnPlatform.NotificationManager.MessageBoxIconType)icon);
            }
            finally
            {
                // Frees the UTF-16 copy after the platform call has returned; the pointer passed
                // to it is not valid afterwards.
                scopedMessage.Dispose();
            }
            return retVal;
        }

        /// <summary>
        /// Sends a message to the host's message center; the detailed text may be empty.
        /// </summary>
        public static unsafe void OutputMessage(OutputMessagePriority priority, string briefMessage, string detailedMessage, OutputMessageAlert alert)
        {
            // Both wrappers are made before the try without allocating native memory; if the
            // second Uni call throws, the finally block still frees the first copy.
            Bentley.Interop.ScopedString scopedBrief = new Bentley.Interop.ScopedString(briefMessage);
            Bentley.Interop.ScopedString scopedDetailed = new Bentley.Interop.ScopedString(detailedMessage);
            try
            {
                DgnPlatform.NotificationManager.OutputMessage(
                    (Bentley.DgnPlatform.NotificationManager.OutputMessagePriority)priority,
                    scopedBrief.Uni(),
                    scopedDetailed.Uni(),
                    (Bentley.DgnPlatform.NotificationManager.OutputMessageAlert)alert);
            }
            finally
            {
                scopedBrief.Dispose();
                scopedDetailed.Dispose();
            }
        }

        /// <summary>
        /// An information message.
        /// </summary>
        public static void OutputMessage(string message)
        {
            // The detailed text is an empty string rather than null, so the platform receives a
            // pointer to an empty UTF-16 string.
            OutputMessage(OutputMessagePriority.Info, message, string.Empty, OutputMessageAlert.None);
        }

        /// <summary>
        /// An error message.
        /// </summary>
        public static void OutputErrorMessage(string message)
        {
            OutputMessage(OutputMessagePriority.Error, message, string.Empty, OutputMessageAlert.None);
        }

        /// <summary>
        /// A message for the status bar.
        /// </summary>
        public static void OutputStatusMessage(string message)
        {
            // Uses the TempLeft priority with no alert and no detailed text.
            OutputMessage(OutputMessagePriority.TempLeft, message, string.Empty, OutputMessageAlert.None);
        }
    }
}
