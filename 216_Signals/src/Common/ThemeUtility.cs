/*
 * Detects whether Windows apps are set to a dark theme and paints a WPF window or a WinForms form
 * in fixed dark colors. IsWindowsInDarkMode only reads the current user's registry setting. The
 * SetDarkTheme overloads do not consult it, so callers decide from its result whether to apply
 * them.
 */
using System.Drawing;
using System.Windows;
using System.Windows.Forms;
using System.Windows.Media;

namespace Common
{
    public static class ThemeUtility
    {
        /// <summary>
        /// Returns true only when AppsUseLightTheme exists under the current user's Personalize key
        /// and equals 0. A missing key, a missing value or a nonzero value such as 1 all give
        /// false, which means light mode.
        /// </summary>
        public static bool IsWindowsInDarkMode()
        {
            const string registryKey = @"Software\Microsoft\Windows\CurrentVersion\Themes\Personalize";
            using (var key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(registryKey))
            {
                if (key != null)
                {
                    var value = key.GetValue("AppsUseLightTheme");
                    if (value != null && (int)value == 0)
                    {
                        return true; // Dark Mode is enabled
                    }
                }
            }
            return false; // Dark Mode is not enabled
        }

        /// <summary>
        /// Sets only the window's own Background (gray 63,63,63) and Foreground (white). Child
        /// elements are not visited.
        /// </summary>
        public static void SetDarkTheme(Window window)
        {
            window.Background = new SolidColorBrush(System.Windows.Media.Color.FromRgb(63, 63, 63));
            window.Foreground = new SolidColorBrush(System.Windows.Media.Color.FromRgb(255, 255, 255));
        }

        /// <summary>
        /// Gives the form near-black 28,28,28 with white text, then walks its direct controls.
        /// Buttons become flat gray 63,63,63 with a one-pixel black border. Labels get white text.
        /// Panels are searched one level deep, and only for buttons. A label inside a panel, or a
        /// button in a panel inside a panel, keeps its colors.
        /// </summary>
        public static void SetDarkTheme(Form form)
        {
            form.BackColor = System.Drawing.Color.FromArgb(28, 28, 28);
            form.ForeColor = System.Drawing.Color.White;
            
            foreach (Control control in form.Controls)
            {
                if (control is Button)
                {
                    Button button = (Button)control;
                    button.BackColor = System.Drawing.Color.FromArgb(63, 63, 63);
                    button.ForeColor = System.Drawing.Color.White;
                    button.FlatStyle = FlatStyle.Flat;
                    button.FlatAppearance.BorderColor = System.Drawing.Color.Black;
                    button.FlatAppearance.BorderSize = 1;
                    // Pressed and hover colors equal BackColor, so the flat button shows no color
                    // change on mouse over or click.
                    button.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(63, 63, 63);
                    button.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(63, 63, 63);
                }
                else if (control is Label)
                {
                    Label label = (Label)control;
                    label.ForeColor = System.Drawing.Color.White;
                }
                else if (control is Panel)
                {
                    Panel panel = (Panel)control;
                    foreach (Control subControl in panel.Controls)
                    {
                        if (subControl is Button)
                        {
                            Button button = (Button)subControl;
                            button.BackColor = System.Drawing.Color.FromArgb(63, 63, 63);
                            button.ForeColor = System.Drawing.Color.White;
                            button.FlatStyle = FlatStyle.Flat;
                            button.FlatAppearance.BorderColor = System.Drawing.Color.Black;
                            button.FlatAppearance.BorderSize = 1;
                            button.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(63, 63, 63);
                            button.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(63, 63, 63);
                        }
                    }
                }
            }
        }
    }
}
