using System;
using System.Windows;
using System.Windows.Controls;
using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace SignsCommon
{
	public static class UserControlUtility
	{
		/// <summary>
		/// COLORTHEME 0 picks the dark theme and any other number picks the light theme. A value
		/// that is not numeric throws, the error is logged, and the resources are left as they
		/// were.
		/// </summary>
		public static void SetTheme(Window window)
		{
			try
			{
				// GENERAL (GEN) VARIABLE(S)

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

		/// <summary>
		/// Same as the Window overload, but applied to a UserControl's resources.
		/// </summary>
		public static void SetTheme(UserControl userControl)
		{
			try
			{
				// GENERAL (GEN) VARIABLE(S)

				// String containing the name of the current assembly
				string ASSEMBLY_NAME = "Peltelin.Signs";

				// String containing the name of the theme file to load
				string THEME_NAME = int.Parse(Convert.ToString(Application.GetSystemVariable("COLORTHEME"))) == 0 ? "ThemeDark.xaml" : "ThemeLight.xaml";

				// Remove existing themes from resource
				userControl.Resources.MergedDictionaries.Clear();

				// Add theme resource to resource dictionary
				userControl.Resources.MergedDictionaries.Add(new ResourceDictionary()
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
