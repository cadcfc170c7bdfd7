// Test-side stand-ins for the WPF routed-event classes 216's Program constructor names (see PresentationCore.csproj).
namespace System.Windows
{
    /// <summary>
    /// Carries only a name; because the constructor is internal, only this assembly creates
    /// instances.
    /// </summary>
    public sealed class RoutedEvent
    {
        internal RoutedEvent(string name) { Name = name; }
        public string Name { get; }
    }

    public class RoutedEventArgs : EventArgs { }

    public delegate void RoutedEventHandler(object sender, RoutedEventArgs e);

    public class UIElement
    {
        /// <summary>
        /// The one routed event defined here, named PreviewGotKeyboardFocus.
        /// </summary>
        public static readonly RoutedEvent PreviewGotKeyboardFocusEvent = new RoutedEvent("PreviewGotKeyboardFocus");
    }

    public static class EventManager
    {
        /// <summary>
        /// Registration does nothing, so a handler passed here is never called.
        /// </summary>
        public static void RegisterClassHandler(Type classType, RoutedEvent routedEvent, Delegate handler) { }
    }
}
