// Stand-in for the embedded browser's WPF control (CefSharp.Wpf.ChromiumWebBrowser). There is no browser engine here:
// the control never initializes (IsBrowserInitialized stays false, so IsBrowserInitializedChanged and
// LoadingStateChanged are never raised) and Load only records the address asked for.
using System;
using System.Windows;
using System.Windows.Controls;

namespace CefSharp.Wpf
{
    public class ChromiumWebBrowser : ContentControl
    {
        public event EventHandler<LoadingStateChangedEventArgs> LoadingStateChanged;

        public event DependencyPropertyChangedEventHandler IsBrowserInitializedChanged;

        public bool IsBrowserInitialized { get; private set; }

        public string Address { get; private set; }

        public void Load(string url)
        {
            Address = url;
        }
    }
}
