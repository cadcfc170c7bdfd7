using System;
using System.ComponentModel;
using System.IO;
using Acad;
using Xunit;

namespace ReferenceManagerLauncher.Tests
{
    public class LaunchReferenceManagerTests
    {
        [Fact]
        public void LaunchReferenceManager_StartsTheHostsProgramFromItsFixedPath()
        {
            // The host's reference-manager program can't be had here, so the start fails where the command
            // looks for it, and the host reports the command's error.
            string plugin = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ReferenceManagerLauncher.dll");
            var output = new StringWriter();
            var session = new AcadSession(new StringReader("NETLOAD " + plugin + "\nNEW\nLaunchReferenceManager\n"), output);
            session.Run();
            Assert.IsType<Win32Exception>(session.LastError);
            Assert.Contains("; error: ", output.ToString());
        }
    }
}
