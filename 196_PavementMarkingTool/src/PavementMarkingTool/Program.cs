/*
 * Holds the tool's shared static state and its logging helpers. The state covers app settings, six
 * numbered stripe slots with matching curves, string constants for sides, justifications and
 * striping methods, and the current GUI mode. InitSettings must run before settings or
 * ExternalCollection are used, because both stay null until it assigns them. Log and LogEx route
 * messages and exceptions through a MessageGenerator built around a LogMessage.
 */
using System;
using PavementMarkingTool.Common.AECObjects;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.DatabaseServices;
using System.Collections.Generic;
using PavementMarkingTool.Drawing;
using Autodesk.AutoCAD.EditorInput;
using System.Windows.Forms;

namespace PavementMarkingTool
{ 
    /// <summary>
    /// Main Program Structure
    /// </summary>
    public class Program
    {
        /// <summary>
        /// AppSettings to hold data
        /// </summary>
        public static AppSettings settings;

        /// <summary>
        /// Shared separation state (element types and two curves). These three fields are not
        /// assigned in this class.
        /// </summary>
        public static FDOTPMT fdotpmt;
        public static PavementMarking iStripe;
        public static PavementMarking oStripe;
        /// <summary>
        /// Keys for six numbered stripe slots, 00 to 05, plus inside and outside. The count matches
        /// the Stripe and StripeCurve fields below.
        /// </summary>
        public const string SideStripe00 = "stripe00";
        public const string SideStripe01 = "stripe01";
        public const string SideStripe02 = "stripe02";
        public const string SideStripe03 = "stripe03";
        public const string SideStripe04 = "stripe04";
        public const string SideStripe05 = "stripe05";
        public const string SideStripeInside = "inside";
        public const string SideStripeOutside = "outside";
        public const string JustificationCenter = "Center";
        public const string JustificationInside = "Inside";
        public const string JustificationOutside = "Outside";
        /// <summary>
        /// Striping method names. As const strings they are compiled into any code that references
        /// them, so changing a value needs that code rebuilt.
        /// </summary>
        public const string StripingMethodElementPoints = "Element Points";
        public const string StripingMethodDynamicPlacement = "Dynamic Placement";
        public const string StripingMethodFreeform = "Freeform";
        public const string StripingMethodDrawPerpendicular = "Draw Perpendicular";
        public const string StripingMethodAlignment = "Alignment";
        public static PavementMarking Stripe00 = null;
        public static PavementMarking Stripe01 = null;
        public static PavementMarking Stripe02 = null;
        public static PavementMarking Stripe03 = null;
        public static PavementMarking Stripe04 = null;
        public static PavementMarking Stripe05 = null;
        public static Curve StripeCurve00 = null;
        public static Curve StripeCurve01 = null;
        public static Curve StripeCurve02 = null;
        public static Curve StripeCurve03 = null;
        public static Curve StripeCurve04 = null;
        public static Curve StripeCurve05 = null;
        /// <summary>
        /// Clears only the six PavementMarking slots. The StripeCurve fields, iStripe and oStripe
        /// keep their values.
        /// </summary>
        public static void InitializeStripes()
        {
            Stripe00 = null;
            Stripe01 = null;
            Stripe02 = null;
            Stripe03 = null;
            Stripe04 = null;
            Stripe05 = null;
        }

        /// <summary>
        /// Created empty by InitSettings; it is null before that runs.
        /// </summary>
        public static ObjectIdCollection ExternalCollection { get; set; }
        /// <summary>
        /// AEC database for converstion to and from AutoCAD custom objects 
        /// as well as custom grippable entity subclasses
        /// </summary>
        public static AECMergeDatabase aecdb { get; set; }

        /// <summary>
        /// Method to init settings
        /// </summary>
        public static void InitSettings()
        {
            // A failure anywhere in this block is only logged, not rethrown. If LoadSettings
            // throws, settings keeps the empty history lists set just above it.
            try
            {
                settings = new AppSettings();
                ExternalCollection = new ObjectIdCollection();
                // Each history starts as a new empty list before LoadSettings runs.
                settings.StripePayItemHistory00 = new List<PavementMarking>();
                settings.StripePayItemHistory01 = new List<PavementMarking>();
                settings.StripePayItemHistory02 = new List<PavementMarking>();
                settings.StripePayItemHistory03 = new List<PavementMarking>();
                settings.StripePayItemHistory04 = new List<PavementMarking>();
                settings.StripePayItemHistory05 = new List<PavementMarking>();
                settings.SeperatorPayItemHistory = new List<PavementMarking>();
                settings.ChevronPayItemHistory = new List<PavementMarking>();
                settings.LoadSettings();
            }
            catch (System.Exception ex)
            {
                LogEx(ex);
            }
        }

        /// <summary>
        /// Method to save settings
        /// </summary>
        public static void SaveSettings(object sender,
                System.ComponentModel.PropertyChangedEventArgs e)
        {
            // The signature matches PropertyChangedEventHandler so this can be subscribed
            // directly. It ignores sender and e and saves all Properties.Settings.Default values.
            Properties.Settings.Default.Save();
        }

        /// <summary>
        /// Method to Log message
        /// </summary>
        /// <param name="message">message that we need to log</param>
        public static void Log(string message)
        {
            // A new generator is built for each call, so no state is kept between messages.
            MessageGenerator g = new MessageGenerator(new LogMessage());
            g.SendMessageToUser(message);
        }

        /// <summary>
        /// Method to log exception
        /// </summary>
        /// <param name="ex">Exception</param>
        public static void LogEx(System.Exception ex)
        {
            MessageGenerator g = new MessageGenerator(new LogMessage());
            g.SendExceptionToUser(ex);
        }

        /// <summary>
        /// Current GUI mode. Until it is set it equals stripes, because an enum's default value is
        /// 0, its first member.
        /// </summary>
        public static GuiMode guimode { get; set; }
        public enum GuiMode
        {
            stripes,
            separation,
            diverge
        }
    }
}
