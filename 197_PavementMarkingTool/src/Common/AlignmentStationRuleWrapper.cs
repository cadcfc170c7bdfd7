using System.Windows;

namespace Common
{
  /// <summary>
  /// A DependencyObject lets the alignment name be bound in XAML, because a ValidationRule cannot
  /// take bindings itself.
  /// </summary>
  public class AlignmentStationRuleWrapper : DependencyObject
  {
    public string AlignmentName
    {
      get { return (string)GetValue(AlignmentNameProperty); }
      set { SetValue(AlignmentNameProperty, value); }
    }

    // Using a DependencyProperty as the backing store for AlignmentName.
    // This enables animation, styling, binding, etc...
    public static readonly DependencyProperty AlignmentNameProperty =
      DependencyProperty.Register("AlignmentName", typeof(string), typeof(AlignmentStationRuleWrapper), new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));

    public AlignmentStationRuleWrapper()
    {
    }
  }
}
