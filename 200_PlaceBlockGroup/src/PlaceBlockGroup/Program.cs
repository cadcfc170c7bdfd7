/*
 * Holds plugin-wide state in static members and sends log messages and exceptions through a
 * MessageGenerator that wraps a LogMessage. A new generator is created on every call, so logging
 * keeps no state between calls. SaveSettings is the PropertyChanged handler that the loader
 * methods attach to the user settings.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using System.ComponentModel;
using AcApp = Autodesk.AutoCAD.ApplicationServices.Core.Application;
using Common;
using Common.AECObjects;

namespace PlaceBlockGroup
{
    public class Program
    {
        public static AppSettings settings;
        public static ObjectIdCollection ExternalCollection { get; set; }
        public static AECMergeDatabase aecdb { get; set; }

        public static void SaveSettings(object sender, PropertyChangedEventArgs e)
        {
        }

        public static void Log(string message)
        {
            MessageGenerator mg = new MessageGenerator(new LogMessage());
            mg.SendMessageToUser(message);
        }

        public static void LogEx(System.Exception ex)
        {
            MessageGenerator mg = new MessageGenerator(new LogMessage());
            mg.SendExceptionToUser(ex);
        }
    }
}
