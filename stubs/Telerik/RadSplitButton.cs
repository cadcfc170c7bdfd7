// Stand-in for Telerik's split button (Telerik.Windows.Controls.RadSplitButton): a button whose other part opens its
// drop-down content; here WPF's Button with a DropDownContent shown as the button's context menu.
using System.Windows;
using System.Windows.Controls;

namespace Telerik.Windows.Controls
{
    public class RadSplitButton : Button
    {
        public static readonly DependencyProperty DropDownContentProperty = DependencyProperty.Register(
            "DropDownContent", typeof(object), typeof(RadSplitButton), new PropertyMetadata(null, OnDropDownContentChanged));

        public object DropDownContent
        {
            get { return GetValue(DropDownContentProperty); }
            set { SetValue(DropDownContentProperty, value); }
        }

        private static void OnDropDownContentChanged(DependencyObject sender, DependencyPropertyChangedEventArgs args)
        {
            ((RadSplitButton)sender).ContextMenu = args.NewValue as ContextMenu;
        }
    }
}
