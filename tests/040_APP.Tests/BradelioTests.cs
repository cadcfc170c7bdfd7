using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

public class BradelioTests : IDisposable
{
    private const BindingFlags Any = BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic;
    private readonly Ustation.ModalDriver driver = new Ustation.ModalDriver();
    private APP.ApplicationStartupForm startup;

    public void Dispose()
    {
        foreach (Form form in System.Windows.Forms.Application.OpenForms.Cast<Form>().ToList())
            if (form.GetType().Assembly == typeof(APP.Application).Assembly) form.Dispose();
        startup?.Dispose();
        driver.Dispose();
    }

    private static object Call(object target, string method, params object[] args)
        => target.GetType().GetMethod(method, Any).Invoke(target, args);

    [Fact]
    public void Start_without_arguments_writes_the_evaluation_licence_and_shows_the_editor()
    {
        startup = new APP.ApplicationStartupForm(new string[0]);
        Call(startup, "ApplicationStartupForm_Activated", null, EventArgs.Empty);
        Assert.Empty(driver.Messages);
        Assert.True(startup.App.Editor.Visible);
    }
}
