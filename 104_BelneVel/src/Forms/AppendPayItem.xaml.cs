using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Shapes;

using System.Windows.Interop;

namespace BelneVel.Forms
{
    /// <summary>
    /// Interaction logic for AppendPayItem.xaml
    /// </summary>
    public partial class AppendPayItem : Window, System.ComponentModel.INotifyPropertyChanged
    {
        #region Propertychanged Event Handler and Methods

        /// CallerMemberName adds the corresponding property or action name as the argument of the method or event handler.
        protected void OnPropertyChanged([CallerMemberName] string propertyName = null)
        {
            // Copying the event to a local means a handler removed after the null check cannot
            // cause a null invocation.
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null)
            {
                var e = new PropertyChangedEventArgs(propertyName);
                handler(this, e);
            }
        }

        /// <summary>
        /// Event handler 
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;

        #endregion

        #region Property Definitions
        /// <summary>
        /// Description of the selected pay item for the Append Pay Item Form
        /// </summary>
        private string payItemDescription;
        public string PayItemDescription
        {
            get { return payItemDescription; }
            set
            {
                payItemDescription = value;
                OnPropertyChanged("PayItemDescription");
            }

        }
        /// <summary>
        /// Name of the selected pay item for the Append Pay Item Form
        /// </summary>
        private string payItemName;
        public string PayItemName
        {
            get { return payItemName; }
            set
            {
                payItemName = value;
                OnPropertyChanged("PayItemName");
            }

        }

        #endregion

        /// <summary>
        /// The bindings are built in code after InitializeComponent, because the text boxes exist
        /// only once it has run.
        /// </summary>
        public AppendPayItem()
        {
            this.InitializeComponent();

            // The source is this window itself, not a DataContext. Both boxes are read-only, so in
            // practice values only flow from the properties into the boxes.
            System.Windows.Data.Binding bindingPayItemName = new Binding();
            bindingPayItemName.Source = this;
            bindingPayItemName.Path = new PropertyPath("PayItemName");
            bindingPayItemName.Mode = BindingMode.TwoWay;
            bindingPayItemName.UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged;
            this.tbPayItemName.SetBinding(TextBox.TextProperty, bindingPayItemName);

            System.Windows.Data.Binding bindingPayItemDescription = new Binding();
            bindingPayItemDescription.Source = this;
            bindingPayItemDescription.Path = new PropertyPath("PayItemDescription");
            bindingPayItemDescription.Mode = BindingMode.TwoWay;
            bindingPayItemDescription.UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged;
            this.tbPayItem.SetBinding(TextBox.TextProperty, bindingPayItemDescription);

        }

        #region Events
        /// <summary>
        /// Opens the PELTELIN Pay Item Database allow the user the ability to select a pay item for the sign. Not required.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void ButtonPayItem_Click(object sender, RoutedEventArgs e)
        {
            PayItemDatabaseWindow f = new PayItemDatabaseWindow("Signing");
            f.ShowDialog();

            // DialogResult is a nullable bool, and only an explicit true counts. If the picker is
            // cancelled or closed, the current name and description stay as they were.
            if (f.DialogResult == true)
            {
                PayItemDescription = f.SelectedPayItem2.attributes.Description;
                PayItemName = f.SelectedPayItem2.attributes.Id;
            }
        }

        /// <summary>
        /// Updates the signs associated pay item.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void ButtonOk_Click(object sender, RoutedEventArgs e)
        {
            // DialogResult true is the signal to use the chosen pay item. Setting it only works
            // when the window was opened with ShowDialog; otherwise WPF throws.
            this.DialogResult = true;
            this.Close();
        }

        private void ButtonCancel_Click(object sender, RoutedEventArgs e)
        {
            this.DialogResult = false;
            this.Close();
        }

        #endregion
    }
}
