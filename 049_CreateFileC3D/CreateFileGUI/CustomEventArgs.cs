using System;

namespace CreateFileGUI
{
    /// <summary>
    /// What FormCreateFile.CreateFileButtonPushed carries: the button pushed ("create", "createopen" or "close").
    /// </summary>
    public class CustomEventArgs : EventArgs
    {
        public CustomEventArgs(string buttonType)
        {
            ButtonType = buttonType;
        }

        public string ButtonType { get; private set; }
    }
}
