using System;
using System.Windows;
using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace SignsCommon
{
	public static class WindowUtility
	{
		/// <summary>
		/// An empty title keeps the current title. The theme is chosen from COLORTHEME, with 0
		/// meaning dark.
		/// </summary>
		public static void SetWindowProperties(Window window, string title = "", ResizeMode resizeMode = ResizeMode.NoResize)
		{
			try
			{
				if (!string.IsNullOrEmpty(title))
					window.Title = title;

				window.WindowStyle = WindowStyle.SingleBorderWindow;
				window.WindowState = WindowState.Normal;
				window.ResizeMode = resizeMode;

				// String containing the name of the current assembly
				string ASSEMBLY_NAME = "Peltelin.Signs";

				// String containing the name of the theme file to load
				string THEME_NAME = int.Parse(Convert.ToString(Application.GetSystemVariable("COLORTHEME"))) == 0 ? "ThemeDark.xaml" : "ThemeLight.xaml";

				// Remove existing themes from resource
				window.Resources.MergedDictionaries.Clear();

				// Add theme resource to resource dictionary
				window.Resources.MergedDictionaries.Add(new ResourceDictionary()
				{
					Source = new Uri(string.Format("pack://application:,,,/{0};component/Forms/{1}",
					ASSEMBLY_NAME, THEME_NAME),
					UriKind.Absolute),
				});
			}
			catch (Exception ex)
			{
				Common.LogUtility.LogEx(ex);
			}
		}
	}
}
