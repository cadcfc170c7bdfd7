/*
 * Holds the points to annotate and wires the two buttons. Apply runs CreateLabel and closes only
 * when it returns true, while any exception is shown in an error box and leaves the window open.
 * Cancel closes without creating anything.
 */
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;

namespace ZalraDex
{
    public partial class PointAnnotationWindow : Window
    {
        /// <summary>
        /// Set once by the constructor; CreateLabel makes one cell per entry.
        /// </summary>
        private List<PointInfo> Points;

        public PointAnnotationWindow(List<PointInfo> points)
        {
            this.Points = points;
            InitializeComponent();
        }

        private void ButtonApply_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                if (CreateLabel())
                {
                    this.Close();
                }
            }
            catch (System.Exception ex)
            {
                System.Windows.MessageBox.Show("An error occured labeling points:\n" + ex.Message, "Error Labeling", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error);
            }

        }

        private void ButtonCancel_Click(object sender, RoutedEventArgs e)
        {
            this.Close();
        }
    }
}
