/*
 * Shows the progress of a task with optional task, design file and model name rows and two
 * progress bars, and shortens the file name to fit its column. Each constructor stores four
 * visibility flags as dependency properties, then calls Init, which loads the XAML and caches the
 * Typeface of FileNameTextBlock. Setting DgnFileName stores the full path and also passes it
 * through ShortFileName. That setter calls GetShortFileName, which measures the name with the
 * cached Typeface against the current width of FileNameColumn. BooleanToVisibilityHiddenConverter
 * turns a bool into Visible or Collapsed.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Media;

namespace Bentley.DgnPlatform.ProgressUI
{
	/// <summary>
	/// Interaction logic for ProgressUserControl.xaml
	/// </summary>
	public partial class ProgressUserControl : System.Windows.Controls.UserControl
	{
		/// <summary>
		/// Registered as bool with no metadata, so each flag reads false until a constructor
		/// assigns it; any binding must use these name strings exactly as spelled.
		/// </summary>
		static System.Windows.DependencyProperty TaskNameVisProperty = DependencyProperty.Register("TaskNameVisiblity", typeof(bool), typeof(ProgressUserControl));
		static System.Windows.DependencyProperty DgnFileNameVisProperty = DependencyProperty.Register("DgnFileNameVisiblity", typeof(bool), typeof(ProgressUserControl));
		static System.Windows.DependencyProperty ModelNameVisProperty = DependencyProperty.Register("ModelNameVisiblity", typeof(bool), typeof(ProgressUserControl));
		static System.Windows.DependencyProperty InDeterminateProgressBarVisProperty = DependencyProperty.Register("InDeterminateProgressBarVisiblity", typeof(bool), typeof(ProgressUserControl));

		/// <summary>
		/// Captured once in Init and reused for every width measurement, so later font changes on
		/// FileNameTextBlock do not affect shortening.
		/// </summary>
		Typeface textBlockTypeFace;

		private bool TaskNameVisiblity
		{
			get { return (bool)GetValue(TaskNameVisProperty); }
			set { SetValue(TaskNameVisProperty, value); }
		}

		private bool DgnFileNameVisiblity
		{
			get { return (bool)GetValue(DgnFileNameVisProperty); }
			set { SetValue(DgnFileNameVisProperty, value); }
		}

		private bool ModelNameVisiblity
		{
			get { return (bool)GetValue(ModelNameVisProperty); }
			set { SetValue(ModelNameVisProperty, value); }
		}

		private bool InDeterminateProgressBarVisiblity
		{
			get { return (bool)GetValue(InDeterminateProgressBarVisProperty); }
			set { SetValue(InDeterminateProgressBarVisProperty, value); }
		}

		// Using a DependencyProperty as the backing store for TaskName.  This enables animation, styling, binding, etc...
		public static readonly DependencyProperty TaskNameProperty = DependencyProperty.Register("TaskName", typeof(string), typeof(ProgressUserControl));

		// Using a DependencyProperty as the backing store for FileName.  This enables animation, styling, binding, etc...
		public static readonly DependencyProperty DgnFileNameProperty = DependencyProperty.Register("DgnFileName", typeof(string), typeof(ProgressUserControl));

		// Using a DependencyProperty as the backing store for ModelName.  This enables animation, styling, binding, etc...
		public static readonly DependencyProperty ModelNameProperty = DependencyProperty.Register("ModelName", typeof(string), typeof(ProgressUserControl));

		// Using a DependencyProperty as the backing store for ProgressBarValue.  This enables animation, styling, binding, etc...
		public static readonly DependencyProperty ProgressBarValueProperty = DependencyProperty.Register("ProgressBarValue", typeof(double), typeof(ProgressUserControl));

		// Using a DependencyProperty as the backing store for DeterminateProgressBarValue.  This enables animation, styling, binding, etc...
		public static readonly DependencyProperty DeterminateProgressBarValueProperty = DependencyProperty.Register("DeterminateProgressBarValue", typeof(double), typeof(ProgressUserControl));

		// Using a DependencyProperty as the backing store for shortFileName.  This enables animation, styling, binding, etc...
		public static readonly DependencyProperty ShortFileNameProperty = DependencyProperty.Register("ShortFileName", typeof(string), typeof(ProgressUserControl));

		/// <summary>
		/// The flags are assigned before Init so they already hold their values when
		/// InitializeComponent builds the tree.
		/// </summary>
		public ProgressUserControl(bool isTaskNameVisible, bool isFileNameVisible, bool isModelNameVisible, bool isInDeterminateProgressBarVisible)
		{
			TaskNameVisiblity = isTaskNameVisible;
			DgnFileNameVisiblity = isFileNameVisible;
			ModelNameVisiblity = isModelNameVisible;
			InDeterminateProgressBarVisiblity = isInDeterminateProgressBarVisible;
			Init();
		}

		public ProgressUserControl()
		{
			TaskNameVisiblity = true;
			DgnFileNameVisiblity = true;
			ModelNameVisiblity = true;
			InDeterminateProgressBarVisiblity = true;
			Init();
		}

		void Init()
		{
			// Must come first because FileNameTextBlock is assigned only by InitializeComponent,
			// and reading it earlier would throw.
			InitializeComponent();
			textBlockTypeFace = new Typeface(FileNameTextBlock.FontFamily, FileNameTextBlock.FontStyle, FileNameTextBlock.FontWeight, FileNameTextBlock.FontStretch);
		}

		public string TaskName
		{
			get { return (string)GetValue(TaskNameProperty); }
			set { SetValue(TaskNameProperty, value); }
		}

		public string DgnFileName
		{
			get { return (string)GetValue(DgnFileNameProperty); }
			set
			{
				SetValue(DgnFileNameProperty, value);
				// The short form reflects the column width at the moment DgnFileName is set
				// through this setter.
				ShortFileName = value;
			}
		}

		public string ModelName
		{
			get { return (string)GetValue(ModelNameProperty); }
			set { SetValue(ModelNameProperty, value); }
		}

		/// <summary>
		/// Unlike the other values, this reads and writes IndeterminateProgressBar.Value directly
		/// rather than ProgressBarValueProperty.
		/// </summary>
		public double ProgressBarValue
		{
			get { return IndeterminateProgressBar.Value; }
			set { IndeterminateProgressBar.Value = value; }
		}

		public double DeterminateProgressBarValue
		{
			get { return (double)GetValue(DeterminateProgressBarValueProperty); }
			set { SetValue(DeterminateProgressBarValueProperty, value); }
		}

		public string ShortFileName
		{
			get { return (string)GetValue(ShortFileNameProperty); }
			set
			{
				string shortName = GetShortFileName(value);
				SetValue(ShortFileNameProperty, shortName);
			}
		}

		/// <summary>
		/// Returns an empty string while the column has no width yet, such as before layout. It
		/// returns the full name when it fits, and otherwise an ellipsis followed by the tail of
		/// the name.
		/// </summary>
		public string GetShortFileName(string fullName)
		{
			if (FileNameColumn.ActualWidth <= 0)
				return ("");

			int i = 0;
			string text;
			DpiScale dpi = VisualTreeHelper.GetDpi(this);
			double pixelsPerDip = dpi.PixelsPerDip;

			// Drops one leading character per pass until the remaining tail is no wider than the
			// column; an empty tail has zero width, so the loop ends by i == length.
			while (true)
			{
				text = fullName.Substring(i);

				FormattedText formattedText = new FormattedText(text,
				System.Globalization.CultureInfo.CurrentCulture,
				FileNameTextBlock.FlowDirection,
				textBlockTypeFace,
				FileNameTextBlock.FontSize,
				FileNameTextBlock.Foreground,
				pixelsPerDip);

				if (formattedText.Width <= this.FileNameColumn.ActualWidth)
					break;
				++i;
			}
			if (i > 0)
			{
				// The ellipsis replaces the first three characters of the tail that fit, keeping
				// its length. Example: "C:\dir\file.dgn" fitting from i = 4 leaves "ir\file.dgn"
				// and gives "...file.dgn"; a tail under three characters gives just "...".
				return ("..." + (text.Length >= 3 ? text.Substring(3) : ""));
			}
			else
				return fullName;
		}
	}

	public class BooleanToVisibilityHiddenConverter : System.Windows.Data.IValueConverter
	{
		public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
		{
			// Anything that is not a bool, including null, counts as false and yields Collapsed,
			// not Hidden.
			bool isVisible = false;
			if (value is bool)
			{
				isVisible = (bool)value;
			}
			return (isVisible) ? System.Windows.Visibility.Visible : System.Windows.Visibility.Collapsed;
		}

		public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
		{
			throw new NotImplementedException();
		}
	}
}
