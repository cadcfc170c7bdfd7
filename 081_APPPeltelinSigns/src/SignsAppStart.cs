using System;
using Autodesk.AutoCAD.Runtime;

[assembly: ExtensionApplication(typeof(BelneVel.SignsAppStart))]

namespace BelneVel
{
    /// <summary>
    /// The plug-in's start: on netload the host calls Initialize,
    /// which creates SignsApp (logging, then the PeltelinSigns state the commands run through).
    /// </summary>
    public class SignsAppStart : IExtensionApplication
    {
        public void Initialize()
        {
            new SignsApp();
        }

        public void Terminate()
        {
        }
    }

    public partial class SignsApp
    {
        public static void LogEx(System.Exception ex) => Common.LogUtility.LogEx(ex);
    }
}
