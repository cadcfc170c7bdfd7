using System;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using System.Text;
using GA;
using Microsoft.Win32;
using Xunit;

// Mono keeps HKEY_LOCAL_MACHINE in files under MONO_REGISTRY_PATH: point it at a temp folder
// before the first registry access, so the keys the tests make stay out of the machine's store.
public class GAMethodsTests
{
    const string AnalyticsKey = @"HKEY_LOCAL_MACHINE\Software\WOW6432Node\NorleLor\CADD\Analytics";

    static GAMethodsTests()
    {
        string reg = Path.Combine(Path.GetTempPath(), "158_GA.Tests.registry." + Guid.NewGuid().ToString("N"));
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", reg);
    }

    [Fact]
    public void HashUserID_IsSha256OfUserNameAndSalt()
    {
        string id = GAMethods.hashUserID();
        byte[] want = SHA256.Create().ComputeHash(Encoding.UTF8.GetBytes(Environment.UserName + "SALT_PLACEHOLDER"));
        Assert.Equal(string.Concat(want.Select(b => b.ToString("x2"))), id);
    }

    [Fact]
    public void GetHTTPvalue_BuildsTheFormEncodedHit()
    {
        var content = GAMethods.getHTTPvalue("1", "UA-0", "event", "CADD", "ZalraDex", "2.0", "Open File");
        string body = content.ReadAsStringAsync().Result;
        Assert.Equal("v=1&tid=UA-0&cid=" + GAMethods.hashUserID() + "&t=event&an=CADD.ZalraDex&av=2.0&cd=ZalraDex.Open+File", body);
        Assert.Equal("application/x-www-form-urlencoded", content.Headers.ContentType.MediaType);
    }

    [Fact]
    public void SendAnalyticsCheck_FalseOnlyWhenOptInReadsFalse()
    {
        lock (typeof(GAMethodsTests))
        {
            Registry.LocalMachine.DeleteSubKeyTree(@"Software\WOW6432Node\NorleLor\CADD\Analytics", false);
            Assert.True(GAMethods.sendAnalyticsCheck());          // no value: opted in
            Registry.SetValue(AnalyticsKey, "OptIn", "false");
            Assert.False(GAMethods.sendAnalyticsCheck());         // FALSE in any letter case
            Registry.SetValue(AnalyticsKey, "OptIn", "TRUE");
            Assert.True(GAMethods.sendAnalyticsCheck());
            Registry.SetValue(AnalyticsKey, "OptIn", "maybe");
            Assert.True(GAMethods.sendAnalyticsCheck());
            Registry.SetValue(AnalyticsKey, "OptIn", 0);          // not a string: the cast fails, opted in
            Assert.True(GAMethods.sendAnalyticsCheck());
        }
    }
}
