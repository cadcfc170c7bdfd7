/*
 * WPF panel for updating labels whose code-behind only applies a theme. The constructor merges a
 * light or dark dictionary according to MicroStation's dark theme flag. The Loaded handler adds
 * the dark dictionary again when Windows itself is in dark mode.
 */
using Bentley.MicroStation.WPF;
using Common;
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace Signals.Forms
{
	/// <summary>
	/// Interaction logic for UpdateLabels.xaml
	/// </summary>
	public partial class UpdateLabels : UserControl
	{
		#region constructor
		public UpdateLabels()
		{
			this.InitializeComponent();
			setFormTheme();
		}

		public void setFormTheme()
		{
			try
			{
				this.Resources.MergedDictionaries.Clear();                                                                     
				object userPrefsP = Program.Microstation.GetCExpressionValue("userPrefsP->flags.useDarkTheme");                
				string themePackURI = (int)userPrefsP == 0
					? "pack://application:,,,/Signals;component/Forms/ThemeLightMS.xaml"
					: "pack://application:,,,/Signals;component/Forms/ThemeDark.xaml";    
				ResourceDictionary rd = new ResourceDictionary();                                                             
				rd.Source = new Uri(themePackURI, UriKind.Absolute);                                                           
				this.Resources.MergedDictionaries.Add(rd);                                                                    
				// Only the dark theme sets the fixed dark grey background; with the light theme
				// the control keeps its existing background.
				if ((int)userPrefsP != 0)                                                                                     
				{
					updateLabels.Background = new SolidColorBrush(Color.FromRgb(68, 68, 68));                               
				}                                                                                                             
			}
			catch (Exception exception)
			{
				// Errors are only logged, so a failed theme load leaves the panel usable with
				// default styling.
				LogUtility.LogEx(exception);
			}
		}

		private void UpdateLabels_Loaded(object sender, RoutedEventArgs e)
		{
			if (ThemeUtility.IsWindowsInDarkMode())
			{
				this.Resources.MergedDictionaries.Add(new ResourceDictionary { Source = new Uri("pack://application:,,,/Signals;component/Forms/ThemeDark.xaml", UriKind.Absolute) });
			}
		}
		#endregion
	}
}
