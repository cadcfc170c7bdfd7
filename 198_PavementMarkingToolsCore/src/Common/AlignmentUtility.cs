/*
 * Wraps the active Civil 3D drawing's alignments for the UI. It reads alignment names and objects
 * inside short read-only transactions and keeps an optional name cache in AlignmentNames. It also
 * parses and validates station strings of the form "whole+remainder", and runs an interactive pick
 * of an alignment. The name and object lookups go through the Document and Database properties, so
 * they reflect whichever drawing is active at call time. The cache is filled only by
 * UseCache(true) or LoadAlignmentNames and grown only by AddAlignmentName, while AlignmentExists
 * and the other lookups query the drawing directly.
 */
extern alias PlaceBlockGroupCore;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Runtime;
using Autodesk.Civil.DatabaseServices;
using PavementMarkingToolsCore;
using PavementMarkingToolsCore.Drawing;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Controls;
using MessageBox = System.Windows.MessageBox;

namespace Common
{
  public static class AlignmentUtility
  {
    /// <summary>
    /// Records the last value passed to UseCache; nothing else in the class reads it.
    /// </summary>
    private static bool _useCache = false;
    public static void UseCache(bool value)
    {
      _useCache = value;
      // Turning the cache on reloads it from the drawing, including a leading empty entry; turning
      // it off empties the current list in place.
      if (_useCache)
        LoadAlignmentNames();
      else AlignmentNames.Clear();
    }
    /// <summary>
    /// After LoadAlignmentNames this holds an empty string followed by the distinct names in
    /// drawing order; AddAlignmentName re-sorts the whole list.
    /// </summary>
    public static List<string> AlignmentNames { get; private set; } = new List<string>();

    public static Document Document
    {
      get
      {
        return Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
      }
    }
    public static Database Database
    {
      get
      {
        return Document.Database;
      }
    }

    /// <summary>
    /// Turns "12+50" into 12 * 100 + 50 = 1250. A string without exactly one '+' gives 0, and a
    /// half that fails to parse counts as 0, so "ab+50" gives 50.
    /// </summary>
    private static double ConvertStationToDistance(string station)
    {
      var res = station.Split('+');
      if (res.Length != 2)
        return 0;
      double.TryParse(res[0], out var numOfThousands);
      double.TryParse(res[1], out var numOfLessThanThousand);
      var totalFeet = numOfThousands * 100 + numOfLessThanThousand;
      return totalFeet;
    }
    public static double DistanceBetweenStations(string fromStation, string toStation)
    {
      return Math.Abs(ConvertStationToDistance(fromStation) - ConvertStationToDistance(toStation));
    }

    /// <summary>
    /// With the point-offset setting on, the start offset is added to the signed difference before
    /// the absolute value. From "10+00" to "12+50" with offset 5 gives |1000 - 1250 + 5| = 245,
    /// while the reverse direction gives 255.
    /// </summary>
    public static double DistanceBetweenStationsStart(string fromStation, string toStation)
    {
      
      if(PavementMarkingToolsCore.Properties.Settings.Default.userPointOffset)
        return Math.Abs(ConvertStationToDistance(fromStation) - ConvertStationToDistance(toStation)+ (PavementMarkingToolsCore.Properties.Settings.Default.userStripeStartOffset));
      return Math.Abs(ConvertStationToDistance(fromStation) - ConvertStationToDistance(toStation));
    }

    /// <summary>
    /// Same as the start version, but it adds the end offset setting.
    /// </summary>
    public static double DistanceBetweenStationsEnd(string fromStation, string toStation)
    {
      if(PavementMarkingToolsCore.Properties.Settings.Default.userPointOffset)
        return Math.Abs(ConvertStationToDistance(fromStation) - ConvertStationToDistance(toStation)+ (PavementMarkingToolsCore.Properties.Settings.Default.userStripeEndOffset));
      return Math.Abs(ConvertStationToDistance(fromStation) - ConvertStationToDistance(toStation));
    }

    public static void LoadAlignmentNames()
    {
      AlignmentNames.Clear();
      // The Clear only empties the old list; the property is then pointed at a freshly built list.
      AlignmentNames = GetAlignmentNames(true);
    }
    public static void AddAlignmentName(string name)
    {
      if (string.IsNullOrWhiteSpace(name)) return;
      // Blank or already present names leave the cache unchanged; otherwise the name is added and
      // the whole list re-sorted.
      if (AlignmentNames.Contains(name)) return;
      AlignmentNames.Add(name);
      // Sorted cache in ascending order
      AlignmentNames.Sort();
    }
    private static bool IsValidAlignment(Alignment alignment)
    {
      if (alignment == null) return false;
      if (string.IsNullOrWhiteSpace(alignment.Name)) return false;
      return true;
    }
    public static SortedDictionary<string, Alignment> GetAlignments(bool includeEmptyName = false)
    {
      SortedDictionary<string, Alignment> alignments = new SortedDictionary<string, Alignment>();
      // A null value under the "" key gives pickers a blank first choice, and the empty string
      // sorts ahead of every other key.
      if (includeEmptyName) alignments.Add("", null);
      using (new PlaceBlockGroupCore::Common.WaitCursor(false, false))
      using (Transaction tr = Database.TransactionManager.StartTransaction())
      {
        ObjectIdCollection alignmentIds = Database.GetCivilAlignmentIds();
        foreach (ObjectId alignmentId in alignmentIds)
        {
          Alignment alignment = tr.GetObject(alignmentId, OpenMode.ForRead) as Alignment;
          // Names are keys, so when two alignments share a name the first one met in the drawing
          // is kept.
          if (alignments.Keys.Contains(alignment.Name))
            continue; // skip, name already in collection
          alignments.Add(alignment.Name, alignment);
        }
      }
      return alignments;
    }

    public static void SetAlignmentComboboxSelection(ComboBox cb, string name)
    {
      if (cb.Items.Count == 0)
        return;
      var itemList = new List<string>();
      foreach (var item in cb.Items)
        itemList.Add(item.ToString());
      // FindIndex returns -1 when no item's text equals the name exactly, and a SelectedIndex of
      // -1 clears the selection.
      cb.SelectedIndex = itemList.FindIndex(x => x.Equals(name));      
    }

    public static void SetAlignmentNames(ComboBox cb)
    {
      // Unlike GetAlignments, the names land in drawing order, not sorted, after a blank first
      // item.
      cb.Items.Clear();
      cb.Items.Add("");
      using (Transaction tr = Database.TransactionManager.StartTransaction())
      {
        ObjectIdCollection alignmentIds = Database.GetCivilAlignmentIds();
        foreach (ObjectId alignmentId in alignmentIds)
        {
          Alignment alignment = tr.GetObject(alignmentId, OpenMode.ForRead) as Alignment;
          if (cb.Items.Contains(alignment.Name))
            continue; // skip, name already in collection
          cb.Items.Add(alignment.Name);
        }
      }
    }
    public static bool SetCurrentAlignmentFromName(string name, ref Alignment result)
    {
      result = null;
      // An empty name counts as success with a null result; false means a non-empty name matched
      // nothing.
      if (string.IsNullOrEmpty(name))
        return true;
      using (Transaction tr = Database.TransactionManager.StartTransaction())
      {
        ObjectIdCollection alignmentIds = Database.GetCivilAlignmentIds();
        foreach (ObjectId alignmentId in alignmentIds)
        {
          Alignment alignment = tr.GetObject(alignmentId, OpenMode.ForRead) as Alignment;
          // The match is exact and case-sensitive, and the first alignment with that name is
          // returned.
          if (alignment.Name == name)
          {
            result = alignment;
            return true;
          }
        }
      }
      return false;
    }

    public static List<string> GetAlignmentNames(bool includeEmptyName = false)
    {
      List<string> alignmentNames = new List<string>();
      if (includeEmptyName) alignmentNames.Add(string.Empty);
      using (Transaction tr = Database.TransactionManager.StartTransaction())
      {
        ObjectIdCollection alignmentIds = Database.GetCivilAlignmentIds();
        foreach (ObjectId alignmentId in alignmentIds)
        {
          Alignment alignment = tr.GetObject(alignmentId, OpenMode.ForRead) as Alignment;
          if (alignmentNames.Contains(alignment.Name))
            continue; // skip, name already in collection
          alignmentNames.Add(alignment.Name);
        }
      }
      return alignmentNames;
    }
    /// <summary>
    /// Determines if specified alignment name exists in the current drawing
    /// </summary>
    /// <param name="name"></param>
    /// <returns></returns>
    public static bool AlignmentExists(string name)
    {
      // Queries the drawing on each call rather than the cache, so it sees alignments added after
      // the cache was loaded.
      List<string> names = GetAlignmentNames();
      return names.Contains(name);
    }
    public static string GetStartStation(Alignment alignment)
    {
      // The string is built with the alignment's station equations applied, so it can differ from
      // formatting StartingStation directly.
      return alignment.GetStationStringWithEquations(alignment.StartingStation);
    }
    public static string GetEndStation(Alignment alignment)
    {
      return alignment.GetStationStringWithEquations(alignment.EndingStation);
    }

    public static bool ValidStation(string station)
    {
      if (string.IsNullOrEmpty(station))
        return false;
      // Requires exactly one '+' with numeric text on both sides: "12+50.5" passes, while "1250"
      // and "1+2+3" fail.
      var pieces = station.Split('+');
      if (pieces.Length != 2)
        return false;
      if (!double.TryParse(pieces[0], out double p1))
        return false;
      if (!double.TryParse(pieces[1], out double p2))
        return false;
      return true;
    }
    public static bool ValidStation(Alignment alignment, string station, out bool bIsValidFormat)
    {
      // The out value always equals the return value: false for a bad format, otherwise whether
      // the station lies within the alignment.
      if (!ValidStation(station))
      {
        bIsValidFormat = false;
        return bIsValidFormat;
      }

      double start = alignment.StartingStation;
      double end = alignment.EndingStation;
      var stationDist = ConvertStationToDistance(station);
      // Both sides are rounded to two decimals so tiny floating differences at the ends do not
      // reject a station typed at the exact start or end.
      stationDist = Math.Round(stationDist, 2);
      start = Math.Round(start, 2);
      end = Math.Round(end, 2);
      // Example: on an alignment from 0 to 2500, "12+50" gives 1250 and is accepted, while "30+00"
      // gives 3000 and is rejected.
      bIsValidFormat = stationDist >= start && stationDist <= end;
      return bIsValidFormat;
    }

    /// <summary>
    /// Lets the user pick an entity and returns it through selAlignment when its type name contains
    /// ".alignment". The curve and entMessage values are set as soon as a pick succeeds, even if
    /// the entity is not an alignment. Problems are reported through Active.InfoMessage rather than
    /// thrown.
    /// </summary>
    public static void PromptUserForAlignment(
        ref Autodesk.AutoCAD.DatabaseServices.Curve curve,
        ref Autodesk.Civil.DatabaseServices.Alignment selAlignment,
        ref string entMessage)
    {
      try
      {
        Autodesk.AutoCAD.ApplicationServices.Document doc = Active.Document;
        using (doc.LockDocument())
        {
          using (Autodesk.AutoCAD.DatabaseServices.Transaction tr =
                 Active.Document.TransactionManager.StartTransaction())
          {
            // string that gets set from the promptForEntity function
            string entityMessage = "Select an alignment";
            var selectedEntity = PlaceBlockGroupCore::Common.PromptForEntityEndingEventHandler.GetEntity(doc, tr, entityMessage);

            if (selectedEntity == null)
            {
              Active.InfoMessage("No entity selected, or selected entity could not be processed.");
              return;
            }

            entMessage = selectedEntity.Message;
            // A picked object that is not a Curve makes this cast throw, which lands in the catch
            // block below.
            curve = (Autodesk.AutoCAD.DatabaseServices.Curve)selectedEntity.SelectedObject;
            if (curve == null)
            {
              Active.InfoMessage("Selected entity could not be converted to curve.");
              return;
            }
            Active.InfoMessage("Curve Type = " + curve.GetType().ToString());
            // The test is on the runtime type's full name, lower-cased, so any class whose name
            // contains ".alignment" is accepted.
            if (curve.GetType().ToString().ToLower().Contains(".alignment"))
              selAlignment = curve as Autodesk.Civil.DatabaseServices.Alignment;
            else
            {
              Active.InfoMessage("Selected entity was not an alignment.");
              return;
            }

            Active.InfoMessage("Selected " + entMessage);

            curve.Highlight();
            // Only this path commits; each early return leaves the transaction uncommitted.
            tr.Commit();
          }
        }
      }
      catch (System.Exception e)
      {
        // Any exception, including a failed cast, is shown to the user and its full
        // inner-exception chain is written to the log.
        Active.InfoMessage("Could not select a reference entity.  - " + e.Message);
        LogUtility.LogEx(e);
      }
    }
  } // class
} // ns
