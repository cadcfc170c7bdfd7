/*
 * Holds the shared static state of the pavement-marking tools: app settings, the current stripe,
 * curve and control list for each of six numbered slots, the GUI mode and a merge database. It
 * also holds string constants for slot sides, justifications and striping methods. InitSettings
 * must run before settings is used. Logging goes through a new MessageGenerator built around a
 * LogMessage.
 */
using Autodesk.AutoCAD.DatabaseServices;
using Common;
using Common.AECObjects;
using Common.ListItems;
using Common.Utilities;
using Autodesk.AutoCAD.Runtime;
using Application = Autodesk.AutoCAD.ApplicationServices.Application;
using PavementMarkingToolsCore.Drawing;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using Autodesk.AutoCAD.Internal;

namespace PavementMarkingToolsCore
{
  public class Program
  {
    /// <summary>
    /// Stays null until InitSettings has run.
    /// </summary>
    public static AppSettings settings;
    public static FDOTPMT fdotpmt;
    public static PavementMarking iStripe;
    public static PavementMarking oStripe;
    /// <summary>
    /// List of all inside Stripes.
    /// </summary>
    public static List<PavementMarking> iStripes;
    public static List<PavementMarking> StripingControlList0;
    public static List<PavementMarking> StripingControlList1;
    public static List<PavementMarking> StripingControlList2;
    public static List<PavementMarking> StripingControlList3;
    public static List<PavementMarking> StripingControlList4;
    public static List<PavementMarking> StripingControlList5;
    public static PavementMarking Stripe00;
    public static PavementMarking Stripe01;
    public static PavementMarking Stripe02;
    public static PavementMarking Stripe03;
    public static PavementMarking Stripe04;
    public static PavementMarking Stripe05;

    public static Curve StripeCurve00;
    public static Curve StripeCurve01;
    public static Curve StripeCurve02;
    public static Curve StripeCurve03;
    public static Curve StripeCurve04;
    public static Curve StripeCurve05;

    public static ObjectIdCollection ExternalCollection { get; set; }

    /// <summary>
    /// These are plain strings, so any saved or compared copy must match them exactly, including
    /// case and spaces.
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

    public const string StripingMethodElementPoints = "Entity Points";
    public const string StripingMethodDynamicPlacement = "Dynamic Placement";
    public const string StripingMethodFreeform = "Freeform";
    public const string StripingMethodDrawPerpendicular = "Draw Perpendicular";
    public const string StripingMethodAlignment = "Alignment";


    public static AECMergeDatabase aecdb { get; set; }
    public static Program.GuiMode guimode { get; set; }
    /// <summary>
    /// Clears only Stripe00 to Stripe05; the curves, control lists, iStripe and oStripe keep their
    /// values.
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
        /// Method to Log message
        /// </summary>
        /// <param name="message">message that we need to log</param>
        public static void Log(string message)
        {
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
    /// Each call replaces the settings object and ExternalCollection, dropping earlier ids. The
    /// history lists are assigned before LoadSettings, so they are non-null when it runs. A thrown
    /// exception is logged through LogUtility, so settings may exist but be only partly loaded.
    /// </summary>
    public static void InitSettings()
    {
        try
        {
            settings = new AppSettings();
            ExternalCollection = new ObjectIdCollection();
            settings.StripePayItemHistory00 = new List<PavementMarking>();
            settings.StripePayItemHistory01 = new List<PavementMarking>();
            settings.StripePayItemHistory02 = new List<PavementMarking>();
            settings.StripePayItemHistory03 = new List<PavementMarking>();
            settings.StripePayItemHistory04 = new List<PavementMarking>();
            settings.StripePayItemHistory05 = new List<PavementMarking>();
            settings.SeperatorPayItemHistory = new List<PavementMarking>();
            settings.ChevronPayItemHistory = new List<PavementMarking>();
            settings.EndCapPayItemHistory = new List<PavementMarking>();
            settings.LoadSettings();
        }
        catch (System.Exception er)
        {
            LogUtility.LogEx(er);
        }
    }

    /// <summary>
    /// Its signature matches PropertyChangedEventHandler, so it can be subscribed to change events.
    /// It ignores sender and e and saves all of Properties.Settings.Default, not the AppSettings
    /// object.
    /// </summary>
    public static void SaveSettings(object sender, PropertyChangedEventArgs e)
    {
      Properties.Settings.Default.Save();
    }

    

    /// <summary>
    /// Members take the values 0, 1 and 2 in declaration order, so reordering them changes any
    /// stored integer value.
    /// </summary>
    public enum GuiMode
    {
      stripes,
      separation,
      diverge
    }
  }
}
