/*
 * Loads two XML pay item databases into static state and answers lookups against them.
 * InitializePayItemDatabase or SetActivePID deserializes the pay item database into pid.
 * InitializeControls then loads the merge database into Program.aecdb and flattens pid's nested
 * categories into masterListOfCategories, which the private finders search by block name and
 * description. GetUnitOfMeasureFromAECMerge reads units from the merge database, and the registry
 * and dialog helpers supply database paths.
 */
using Common;
using Common.AECObjects;
using Microsoft.Win32;
using PavementMarkingToolsCore;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Xml;
using System.Xml.Serialization;
using FolderBrowserDialog = System.Windows.Forms.FolderBrowserDialog;

namespace Common
{
  public class PayItemDBUtility
  {
    /// <summary>
    /// Every category and sub-category of the loaded database in depth-first order, with parents
    /// before their children.
    /// </summary>
    public static List<Category> masterListOfCategories = new List<Category>();
    /// <summary>
    /// The currently loaded pay item database, null until InitializePayItemDatabase or SetActivePID
    /// succeeds.
    /// </summary>
    static PayitemDatabase pid { get; set; } = null;
    public static void InitializeControls()
    {
		// pid must already be loaded, because InitializeCategories reads pid.Categories.
		InitializeAECMergeDatabase();
        InitializeCategories();
    }
    public static PayitemDatabase InitializePayItemDatabase()
    {
      // Get database location from registry
      using RegistryKey key = Registry.CurrentUser.OpenSubKey(@"SOFTWARE\VB and VBA Program Settings\ZalroRa\Database", false);
      // A missing key, an empty value or a path to a nonexistent file each return null and leave
      // any previously loaded pid in place.
      if (key == null)
      {
        return null;
      }

      string dbPath = key.GetValue("Custom") as string;
      if (string.IsNullOrEmpty(dbPath))
      {
        return null;
      }
      if (!File.Exists(dbPath))
      {
        return null;
      }

      SetActivePID(dbPath);
      return pid;
    }
    /// <summary>
    /// Replaces pid with the deserialized file; a missing file or invalid XML throws before pid is
    /// assigned.
    /// </summary>
    public static PayitemDatabase SetActivePID(string fullPath)
    {
      using (TextReader tr = new StreamReader(fullPath))
      {
        XmlSerializer serializer = new XmlSerializer(typeof(PayitemDatabase));
        pid = (PayitemDatabase)serializer.Deserialize(tr);
        return pid;
      }
    }

    public static string BrowseForDbPath(string title)
    {
      using var dialog = new System.Windows.Forms.OpenFileDialog();
      dialog.Filter = "Xml file (*.xml)|*.xml|All files (*.*)|*.*";
      dialog.Multiselect = false;
      dialog.Title = title;
      var result = dialog.ShowDialog();
      // Cancelling or closing the dialog yields an empty string.
      if (result == System.Windows.Forms.DialogResult.OK)
        return dialog.FileName;
        
        return string.Empty;

    }

    private static void InitializeCategories()
    {
      // The list is filled only once, so loading a different database later does not refresh it
      // while the list still has entries.
      if (masterListOfCategories.Count == 0)
      {
        GetCategories(pid.Categories);
      }
    }

    private static Category FindCategoryFromBlockMemberDisplay(string memberDisplay, string cellName)
    {
      string piNumberString = PiNumberFromMemberDisplay(memberDisplay);
      // Returns the first category, in flattened order, holding a pay item whose block and
      // description both match exactly.
      foreach (Category c in masterListOfCategories)
      {
        foreach (PayItem pi in c.PayItems)
        {
          if (string.Equals(pi.attributes.Block, cellName) && string.Equals(pi.attributes.Description, memberDisplay))
            return c;
        }
      }
      return null;
    }

    private static PayItem FindPayItemFromCellNameAndCategory(Category cat, string cellName, string memberDisplay)
    {
      if (cat == null)
        return null;

      foreach (PayItem pi in cat.PayItems)
      {
        if (string.Equals(pi.attributes.Block, cellName) && string.Equals(pi.attributes.Description, memberDisplay))
          return pi;
      }
      return null;
    }

    /// <summary>
    /// Take a pay item member display, "10005 - description (400-01-30)" and
    /// return the "400-01-30" part
    /// </summary>
    private static string PiNumberFromMemberDisplay(string description)
    {
      // RightToLeft makes this match the last parenthesized group, so "10005 - desc (A)
      // (400-01-30)" gives "400-01-30"; text with no parentheses gives an empty string.
      Regex regex = new Regex(@"\((.*?)\)", RegexOptions.RightToLeft); // READ RightToLeft is VERY Important!
      return regex.Match(description).Groups[1].Value;
    }
    /// <summary>
    /// used to find distinct categories, find pay items that are relevant
    /// </summary>
    /// <param name="pi"></param>
    /// <returns></returns>
    private static bool PIEqualsCellName(PayItem pi, string cellname)
    {
      // tower mounts
      if (string.IsNullOrWhiteSpace(pi.attributes.Block)) // empty 
        return false;

      // True: A, A
      if (pi.attributes.Block.Equals(cellname))
        return true;

      // False: A, B
      return false;
    }

    /// <summary>
    /// Compares the pay item id exactly and case-sensitively, and a blank id never matches.
    /// </summary>
    private static bool PIMatchSelectedCombo(PayItem pi, string pinumber)
    {
      if (string.IsNullOrWhiteSpace(pi.attributes.Id))
        return false;
      if (pi.attributes.Id.Equals(pinumber))
        return true;
      return false;
    }

    private static void GetCategories(List<Category> cats)
    {
      // Pre-order recursion adds each category before its children, and the list only grows, so a
      // second call duplicates every entry.
      foreach (Category category in cats)
      {
        masterListOfCategories.Add(category);
        GetCategories(category.Categories);
      }
    }

    public static string GetUnitOfMeasureFromAECMerge(string payitemnumber)
    {
        try { 
        // Takes the first pay item whose id matches; no match, or any exception such as an
        // unloaded merge database, falls back to "EA".
        var pi = PavementMarkingToolsCore.Program.aecdb.payItems.FirstOrDefault(pitem => pitem.payItemID.ID == payitemnumber);
            return pi == null ? "EA" : pi.unitOfMeasure.units;
        }
        catch (Exception)
        {
            return "EA";

        }
    }
    public static bool InitializeAECMergeDatabase()
    { 
        string FullPidName = string.Empty;
        string EntityWorkspacePath = string.Empty;
        EntityWorkspacePath = OrganizationUtility.PELTELINWorkspacePath();
        // The merge database is read from a fixed relative path under the workspace folder that
        // OrganizationUtility returns.
        FullPidName = Path.Combine(EntityWorkspacePath, @"Data\Pay Item Data\AECMERGE.XML");
        SetActiveAECMergeDb(FullPidName);

		// Returns true whenever it returns, because a missing or unreadable file surfaces as an
		// exception from SetActiveAECMergeDb instead.
		return true;
    }
    private static void SetActiveAECMergeDb(string fullPath)
    {
        using (TextReader tr = new StreamReader(fullPath))
        {
            XmlSerializer serializer = new XmlSerializer(typeof(AECMergeDatabase));
            PavementMarkingToolsCore.Program.aecdb = (AECMergeDatabase)serializer.Deserialize(tr);
        }
    }
    /// <summary>
    /// Reads the same registry value as InitializePayItemDatabase but does not check that the file
    /// exists; a missing key or value gives an empty string.
    /// </summary>
    public static string GetDatabaseLocation(string dbFile = "")
    {
      using RegistryKey key = Registry.CurrentUser.OpenSubKey(@"SOFTWARE\VB and VBA Program Settings\ZalroRa\Database", false);
      if (key == null)
        return string.Empty;
      string dbPath = key.GetValue("Custom") as string;
      if (string.IsNullOrEmpty(dbPath))
      {
        return string.Empty;
      }
      return dbPath;
    }
  } // class PIDB
} // ns
