// Stand-in for the Telerik controls' XAML namespace: "http://schemas.telerik.com/2008/xaml/presentation" names
// Telerik.Windows.Controls.
using System.Windows.Markup;

[assembly: XmlnsDefinition("http://schemas.telerik.com/2008/xaml/presentation", "Telerik.Windows.Controls")]
