/*
 * Tests the WinForms adapter against a recording dialog host. A test dialog manager, registered
 * with the service manager, hands each new adapter a host that owns a fresh form. The test checks
 * that the adapter exposes that form and passes its calls and settings on to the host. A last test
 * checks the text and comparisons of a transparency filter.
 */
using System.Collections.Generic;
using System.Windows.Forms;
using Bentley.RalmeNo;
using Bentley.RalmeNo.CadSystem.WinForms;
using Bentley.ResourceManagement;
using Xunit;

namespace Bentley.RalmeNo.CadSystem.Tests
{
    /// <summary>The host layer's dialog host: a form holding the adapter; it records what the adapter asks of it.</summary>
    public sealed class TestDialogHost : IDialogHost
    {
        /// <summary>
        /// The write-only properties and the methods log here as text, in call order, so the test
        /// can compare the exact sequence the adapter forwarded; the readable properties only store
        /// their values.
        /// </summary>
        public readonly List<string> Calls = new List<string>();

        public TestDialogHost(Adapter adapter)
        {
            HostForm = new Form();
            HostForm.Controls.Add(adapter);
        }

        public bool Modal { get; set; }
        public string AutoOpenKeyin { set { Calls.Add("AutoOpenKeyin " + value); } }
        public bool AutoOpen { get; set; }
        public bool NETDockable { set { Calls.Add("NETDockable " + value); } }
        public bool AllowTransparency { get; set; }
        public Form HostForm { get; }
        public void OnSizeChanged() { Calls.Add("OnSizeChanged"); }
        public void AttachAsTopLevelForm(IMatchLifetime form, bool useSystemPosition, string name = null) { Calls.Add("Attach " + useSystemPosition + " " + (name ?? "<null>")); }
        public void RemoveBorder() { Calls.Add("RemoveBorder"); }
        public void DetachTopLevelForm() { Calls.Add("Detach"); }
    }

    /// <summary>The host layer's dialog manager, as the CAD host registers it with the service manager.</summary>
    public sealed class TestDialogManager : IDialogManager, IServiceLoader<IDialogManager>
    {
        /// <summary>
        /// The host made for the most recent adapter; building an adapter is expected to call
        /// CreateFormHost, so the test reads the adapter's host from here.
        /// </summary>
        public TestDialogHost LastHost;

        public IDialogHost CreateFormHost(Adapter adapter)
        {
            return LastHost = new TestDialogHost(adapter);
        }

        public string OpenFile(string currentValue, string dialogTitle, string filterInfoString) { return currentValue; }

        public IDialogManager LoadService() { return this; }
    }

    public sealed class TestAdapter : Adapter
    {
    }

    public class AdapterTests
    {
        private static readonly TestDialogManager Manager = new TestDialogManager();

        /// <summary>
        /// Registers the manager before any test builds an adapter, because the adapter reaches its
        /// host through this registration.
        /// </summary>
        static AdapterTests()
        {
            ServiceManager.Instance.RegisterService<IDialogManager>(Manager);
        }

        [Fact]
        public void AdapterWrapsTheFormTheHostLayerGives()
        {
            using (var adapter = new TestAdapter())
            {
                TestDialogHost host = Manager.LastHost;
                Assert.Same(host.HostForm, adapter.HostForm);
                adapter.AttachAsTopLevelForm(null, true);
                adapter.AttachAsTopLevelForm(null, false, "Tool");
                adapter.Modal = true;
                adapter.NETDockable = true;
                adapter.Opacity = 0.5;
                adapter.DetachTopLevelForm();
                // OnSizeChanged and RemoveBorder are absent, so none of the calls above is
                // expected to trigger them. Modal and Opacity are checked separately as stored
                // values.
                Assert.Equal(new[] { "Attach True <null>", "Attach False Tool", "NETDockable True", "Detach" }, host.Calls);
                Assert.True(host.Modal);
                Assert.Equal(0.5, host.HostForm.Opacity, 2);
                bool closed = false;
                host.HostForm.FormClosed += (s, e) => closed = true;
                // Shown first, because a WinForms form closed before its handle exists does not
                // raise FormClosed.
                host.HostForm.Show();
                adapter.Close();
                Assert.True(closed);
                host.HostForm.Dispose();
            }
        }

        [Fact]
        public void ATransparencyFilterKeepsItsPercentAndTestsWholePercents()
        {
            var filter = new TransparencyFilterItem("<29");

            Assert.Equal("<29", filter.ToString());
            // 10 is below 29 and passes; 50 is not and fails.
            Assert.True(filter.TestValue(10));
            Assert.False(filter.TestValue(50));
        }
    }
}
