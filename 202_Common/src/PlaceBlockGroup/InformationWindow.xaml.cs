using System;
using System.Linq;
using System.Reflection;
using System.Windows;


namespace PlaceBlockGroup
{
    /// <summary>
    /// Interaction logic for InformationWindow.xaml
    /// </summary>
    public partial class InformationWindow : Window
    {
        public InformationWindow()
        {
            InitializeComponent();
            LabelDescription.Content = "";
            // GetExecutingAssembly returns the assembly that contains this class, so the labels
            // describe this add-in and not the host application.
            Assembly assemblyInfo = Assembly.GetExecutingAssembly();
            var attribute = assemblyInfo.GetCustomAttributes(typeof(AssemblyDescriptionAttribute), false).OfType<AssemblyDescriptionAttribute>().FirstOrDefault();
            if (attribute != null)
            {
                LabelDescription.Content = attribute.Description;
            }

            LabelProduct.Content = "";
            var productattribute = assemblyInfo.GetCustomAttributes(typeof(AssemblyProductAttribute), false).OfType<AssemblyProductAttribute>().FirstOrDefault();
            if (productattribute != null)
            {
                LabelProduct.Content = productattribute.Product;
            }

            LabelVersion.Content ="";
            // AssemblyFileVersionAttribute gives the file version string, which can differ from
            // the assembly's own version number.
            var versionattribute = assemblyInfo.GetCustomAttributes(typeof(AssemblyFileVersionAttribute), false).OfType<AssemblyFileVersionAttribute>().FirstOrDefault();
            if (versionattribute != null)
            {
                LabelVersion.Content = versionattribute.Version;
            }

            LabelCopyright.Content = "";
            var copyrightattribute = assemblyInfo.GetCustomAttributes(typeof(AssemblyCopyrightAttribute), false).OfType<AssemblyCopyrightAttribute>().FirstOrDefault();
            if (copyrightattribute != null)
            {
                LabelCopyright.Content = copyrightattribute.Copyright;
            }

            var companyattribute = assemblyInfo.GetCustomAttributes(typeof(AssemblyCompanyAttribute), false).OfType<AssemblyCompanyAttribute>().FirstOrDefault();
            LabelCompany.Content = "";
            if (companyattribute != null)
            {
                LabelCompany.Content = companyattribute.Company;

            }
            Loaded += Form_Loaded;

           
        }

       
        private void Form_Loaded(object sender, RoutedEventArgs e)
        {

        }

        /// <summary>
        /// Closes the window.
        /// </summary>
        private void ButtonClose_Click(object sender, RoutedEventArgs e)
        {
            Close();
        }

    }
}
