// 099's window setup (namespace SignsCommon; 104's copy reads the other host's colour theme): title, a normal bordered
// window with the given resize mode, and the add-in's theme dictionary (UserControlUtility.SetTheme).
using System.Windows;

namespace SignsCommon
{
    public static class WindowUtility
    {
        public static void SetWindowProperties(Window window, string title = "", ResizeMode resizeMode = ResizeMode.NoResize)
        {
            if (!string.IsNullOrEmpty(title))
                window.Title = title;
            window.WindowStyle = WindowStyle.SingleBorderWindow;
            window.WindowState = WindowState.Normal;
            window.ResizeMode = resizeMode;
            UserControlUtility.SetTheme(window);
        }
    }
}
