/*
 * WPF panel holding label placement settings: border style, level, justification and text style.
 * The constructor applies the MicroStation theme, then fills each choice from the saved settings.
 * A saved level or text style that is empty or no longer available is replaced with the first
 * entry in its list. The border style radio handlers write the chosen style to the settings and
 * save at once, and that saved value is what the placement tool reads when it is created.
 */
using Bentley.MicroStation.WPF;
using Bentley.Windowing.WindowsFormsIntegration;
using Common;
using Common.Drawing;
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace Signals.Forms
{
	/// <summary>
	/// Interaction logic for PlaceLabel.xaml
	/// </summary>
	public partial class PlaceLabel : UserControl
	{
		public PlaceLabel()
		{
			this.InitializeComponent();
			setFormTheme();

			// A stored value matching none of the three cases leaves every button unchecked.
			switch (Properties.Settings.Default.LabelBorderStyle)
			{
				case (uint)BorderStyle.ROUNDED_RECTANGLE:
					this.ButtonRectangle.IsChecked = true;
					break;
				case (uint)BorderStyle.CIRCLE:
					this.ButtonOval.IsChecked = true;
					break;
				case (uint)BorderStyle.NONE:
					this.ButtonNone.IsChecked = true;
					break;
			}

			#region setup layer
			this.cbLayer.Items.Clear();
			List<string> levelList = new List<string>();
			LevelUtility.BuilldLayerList(ref levelList);
			// Sorted before use, so the fallback level is the first name in sort order.
			levelList.Sort();
			foreach (string level in levelList)
				this.cbLayer.Items.Add(level);
			// The replacement is held in the settings object but not saved here.
			if (string.IsNullOrEmpty(Properties.Settings.Default.LabelLayer) || !levelList.Contains(Properties.Settings.Default.LabelLayer))
				Properties.Settings.Default.LabelLayer = levelList[0];
			this.cbLayer.Text = Properties.Settings.Default.LabelLayer;
			#endregion

			#region setup justificaiton
			this.cbJustification.Items.Clear();
			this.cbJustification.Items.Add("Left");
			this.cbJustification.Items.Add("Center");
			this.cbJustification.Items.Add("Right");
			this.cbJustification.SelectedValue = Properties.Settings.Default.LabelJustification;
			#endregion

			#region setup text style name
			this.cbTextStyleName.Items.Clear();
			List<string> textStyleNames = LabelUtility.GetTextStyleNames();
			foreach (string tsn in textStyleNames)
				this.cbTextStyleName.Items.Add(tsn);
			// Text style names keep the order LabelUtility returns, so the fallback is the first
			// name it lists.
			if (string.IsNullOrEmpty(Properties.Settings.Default.LabelTextStyleName) || !textStyleNames.Contains(Properties.Settings.Default.LabelTextStyleName))
				Properties.Settings.Default.LabelTextStyleName = textStyleNames[0];
			this.cbTextStyleName.Text = Properties.Settings.Default.LabelTextStyleName;
			#endregion
		}

		public void setFormTheme()
		{
			try
			{
				// Clearing first keeps only one theme dictionary merged if this runs again.
				this.Resources.MergedDictionaries.Clear();                                                                     
				// A flag of 0 selects the light dictionary; any other value selects the dark one
				// plus a dark grey grid background.
				object userPrefsP = Program.Microstation.GetCExpressionValue("userPrefsP->flags.useDarkTheme");                
				string themePackURI = (int)userPrefsP == 0
					? "pack://application:,,,/Signals;component/Forms/ThemeLightMS.xaml"
					: "pack://application:,,,/Signals;component/Forms/ThemeDark.xaml";    
				ResourceDictionary rd = new ResourceDictionary();                                                             
				rd.Source = new Uri(themePackURI, UriKind.Absolute);                                                           
				this.Resources.MergedDictionaries.Add(rd);                                                                    
				if ((int)userPrefsP != 0)                                                                                     
				{
					placeLabelGrid.Background = new SolidColorBrush(Color.FromRgb(68, 68, 68));                                
				}                                                                                                             
			}
			catch (Exception exception)
			{
				LogUtility.LogEx(exception);
			}
		}

		private void RectangleChecked(object sender, RoutedEventArgs e)
		{
			Properties.Settings.Default.LabelBorderStyle = (uint)BorderStyle.ROUNDED_RECTANGLE;
			Properties.Settings.Default.Save();
		}

		private void OvalChecked(object sender, RoutedEventArgs e)
		{
			Properties.Settings.Default.LabelBorderStyle = (uint)BorderStyle.CIRCLE;
			Properties.Settings.Default.Save();
		}

		private void NoneChecked(object sender, RoutedEventArgs e)
		{
			Properties.Settings.Default.LabelBorderStyle = (uint)BorderStyle.NONE;
			Properties.Settings.Default.Save();
		}

		private void PlaceLabel_Loaded(object sender, RoutedEventArgs e)
		{
			if (ThemeUtility.IsWindowsInDarkMode())
			{
				// Added after whatever setFormTheme merged, so as the last merged dictionary it
				// takes precedence and Windows dark mode overrides a light MicroStation theme.
				this.Resources.MergedDictionaries.Add(new ResourceDictionary { Source = new Uri("pack://application:,,,/Signals;component/Forms/ThemeDark.xaml", UriKind.Absolute) });
			}
		}
	}
}
