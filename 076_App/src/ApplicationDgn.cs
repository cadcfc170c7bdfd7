/*
 * Connects linked-data records to elements of the active MicroStation model. Each link is stored
 * as a list of string XData entries on a primary text node or cell, and any extra graphics are
 * named in a comma-separated list of secondary element IDs. LoadLinksFromActiveModel scans the
 * model, rebuilds LinkedFile objects through GetLinkedFileFromElement, hands them to
 * Application.Data and can refresh them through the type-specific element factories;
 * SetPrimaryElementXData writes a record back. Other methods delete, lock, zoom to or highlight a
 * link's elements, and highlights are kept in a shared list until ClearAllTransients.
 * BeforeActivate must run before AfterActivate so the main form's visibility survives a model
 * switch.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Diagnostics;
using App.LinkedFiles;




namespace App
{
  internal class ApplicationDgn
  {

    /// <summary>
    /// Native entry point used by AddTransient(long) to read a cell's origin, shape points,
    /// rotation and scale; the last argument is the pointer obtained from
    /// ElmdscrAccessor_getMSElement, and both int arguments are passed as 0.
    /// </summary>
    [DllImport("stdmdlbltin.dll")]
    public static extern long mdlCell_extract(ref Bentley.Interop.MicroStationDGN.Point3d origin, ref Bentley.Interop.MicroStationDGN.Point3d shape, ref Bentley.Interop.MicroStationDGN.Matrix3d rMatrix, ref Bentley.Interop.MicroStationDGN.Point3d scale, int cellName, int bufferSize, long cell);

    /// <summary>
    /// Used in AddTransient(long) to turn the value from Element.MdlElementDescrP into the pointer
    /// passed as the last argument of mdlCell_extract.
    /// </summary>
    [DllImport("stdmdlaccessor.dll")]
    public static extern long ElmdscrAccessor_getMSElement(long ElementDescr);


    /// <summary>
    /// Scale for the active model, set by LoadPlotScaleFromActiveModel; it stays 1.0 until that
    /// method first assigns it.
    /// </summary>
    internal double PlotScale = 1.0;
    /// <summary>
    /// Carries the main form's visibility from BeforeActivate to AfterActivate across a model
    /// switch.
    /// </summary>
    private bool showMainformOnActivate = false;


    internal ApplicationDgn() { }



    internal void BeforeActivate(Bentley.Interop.MicroStationDGN.ModelReference modelRef)
    {
      try
      {
        // A missing form counts as hidden, so AfterActivate will not reopen it.
        if (Application.MainForm == null) { showMainformOnActivate = false; }
        else { showMainformOnActivate = Application.MainForm.Visible; }
        Application.HideMainForm();
      }
      catch (Exception ex)
      {
        Application.ShowException(ex);
      }
    }


    /// <summary>
    /// Runs once the new model is active: it resets the project root, loads links unless autoload
    /// is switched off, and reshows the form only if BeforeActivate found it visible.
    /// </summary>
    internal void AfterActivate(Bentley.Interop.MicroStationDGN.ModelReference modelRef)
    {
      try
      {
        // set the current project root directory whenever the dgn model changes
        Application.SetProjectRoot();

        // if new dgn model has LDM links, then load them and present the LDM manager form
        string autoLoad_YN = Application.ConfigurationVariableValue("PELTELIN_LDM_AUTOLOAD", true);
        // Only the value "0" turns autoload off; an empty or any other value still loads links.
        if (autoLoad_YN != "0")
        {
          // Passing true lets links flagged for update be refreshed while they are loaded.
          LoadLinksFromActiveModel(true);
        }

        // display LDM manager form on new dgn model activated
        if (showMainformOnActivate) { Application.ShowMainForm(false); }
      }
      catch (Exception ex)
      {
        Application.ShowException(ex);
      }
    }


    /// <summary>
    /// Looks a font up by name in the active design file, trying TrueType fonts first and
    /// MicroStation fonts second; returns null for an empty name or when neither lookup finds it.
    /// </summary>
    internal Bentley.Interop.MicroStationDGN.Font GetFont(string fontName)
    {
      Bentley.Interop.MicroStationDGN.Font font = null;

      switch (fontName)
      {
        case "": break;

        default:
          font = AddInMain.ComApp.ActiveDesignFile.Fonts.Find(Bentley.Interop.MicroStationDGN.MsdFontType.msdFontTypeWindowsTrueType, fontName, null);
          if (font == null)
          {
            font = AddInMain.ComApp.ActiveDesignFile.Fonts.Find(Bentley.Interop.MicroStationDGN.MsdFontType.msdFontTypeMicroStation, fontName, null);
          }
          break;
      }
      return font;
    }



    /// <summary>
    /// Removes only the link record, both from the primary element and from Application.Data, and
    /// leaves the element and its secondary graphics in the model; does nothing when the ID no
    /// longer resolves to an element.
    /// </summary>
    internal void DeleteLink(Int64 elementID)
    {
      Bentley.Interop.MicroStationDGN.Element element = (Bentley.Interop.MicroStationDGN.Element)AddInMain.ComApp.ActiveModelReference.GetElementByID(ref elementID);
      if (element == null) { return; }

      // The cleared lock is written by Rewrite together with the XData removal, so the element
      // ends up unlocked.
      element.IsLocked = false;
      element.DeleteXData("PELTELIN.LDM");
      element.Rewrite();

      Application.Data.DeleteRow(elementID);
    }


    /// <summary>
    /// Deletes the primary element, its data row and every secondary element listed in
    /// secondaryIDs. Example: "12,abc,0,15" removes elements 12 and 15, because "abc" fails to
    /// parse and is skipped by the catch, and 0 is skipped by the guard.
    /// </summary>
    internal void DeleteLinkAndGraphics(Int64 elementID, string secondaryIDs)
    {
      Bentley.Interop.MicroStationDGN.Element element = (Bentley.Interop.MicroStationDGN.Element)AddInMain.ComApp.ActiveModelReference.GetElementByID(ref elementID);
      // If the primary element is gone, the row and the secondary elements are left as they are.
      if (element == null) { return; }

      DeleteElement(element);
      Application.Data.DeleteRow(elementID);

      string[] eleids = secondaryIDs.Split(',');
      for (int i = 0; i < eleids.Length; i++)
      {
        try
        {
          Int64 temp = Int64.Parse(eleids[i]);
          if (temp <= 0) { continue; }
          element = (Bentley.Interop.MicroStationDGN.Element)AddInMain.ComApp.ActiveModelReference.GetElementByID(ref temp);
          if (element == null) { continue; }
          DeleteElement(element);
        }
        catch
        {
        }
      }
      
    }


    /// <summary>
    /// Unlocks the element, then removes it from the active model; null is ignored.
    /// </summary>
    internal void DeleteElement(Bentley.Interop.MicroStationDGN.Element element)
    {
      if (element == null) { return; }

      element.IsLocked = false;
      AddInMain.ComApp.ActiveModelReference.RemoveElement(element);
    }


    /// <summary>
    /// Deletes the primary and secondary elements but, unlike DeleteLinkAndGraphics, keeps the link
    /// row in Application.Data.
    /// </summary>
    internal void DeleteGraphics(Int64 elementID, string secondaryIDs)
    {
      Bentley.Interop.MicroStationDGN.Element element = (Bentley.Interop.MicroStationDGN.Element)AddInMain.ComApp.ActiveModelReference.GetElementByID(ref elementID);
      DeleteElement(element);

      // An empty list stops here; any other entry that fails to parse or resolve is skipped by the
      // catch below.
      if (secondaryIDs == "") { return; }

      string[] eleids = secondaryIDs.Split(',');
      for (int i = 0; i < eleids.Length; i++)
      {
        try
        {
          Int64 temp = Int64.Parse(eleids[i]);
          element = (Bentley.Interop.MicroStationDGN.Element)AddInMain.ComApp.ActiveModelReference.GetElementByID(ref temp);
          DeleteElement(element);
        }
        catch
        {
        }
      }

    }






    /// <summary>
    /// Fits the open views to the range of the link's element and its secondary elements (the IDs that
    /// are not numbers or not in the model are skipped), with a tenth of the size as margin each side.
    /// </summary>
    internal void FitView(Int64 elementID, string secondaryIDs)
    {
      List<Bentley.Interop.MicroStationDGN.Range3d> ranges = new List<Bentley.Interop.MicroStationDGN.Range3d>();
      // The primary ID goes first; secondary IDs are added only if they parse and are positive.
      List<long> ids = new List<long> { elementID };
      foreach (string id in secondaryIDs.Split(','))
      {
        if (long.TryParse(id, out long secondaryID) && secondaryID > 0) { ids.Add(secondaryID); }
      }
      foreach (long id in ids)
      {
        try
        {
          long elemID = id;
          // An ID that does not resolve throws here and is dropped by the catch, so only elements
          // that are found add to the range.
          ranges.Add(AddInMain.ComApp.ActiveModelReference.GetElementByID(ref elemID).Range);
        }
        catch
        {
        }
      }
      // If nothing resolved, the views are left untouched.
      if (ranges.Count == 0) { return; }

      // Builds the union of the X/Y ranges only; Z is not considered.
      double xmin = double.MaxValue, ymin = double.MaxValue, xmax = double.MinValue, ymax = double.MinValue;
      foreach (Bentley.Interop.MicroStationDGN.Range3d range in ranges)
      {
        xmin = Math.Min(xmin, range.Low.X); ymin = Math.Min(ymin, range.Low.Y);
        xmax = Math.Max(xmax, range.High.X); ymax = Math.Max(ymax, range.High.Y);
      }
      // Example: a union from (0,0) to (100,50) gives margins of 10 and 5, an origin of (-10,-5)
      // and extents of (120,60).
      double marginX = (xmax - xmin) * 0.1, marginY = (ymax - ymin) * 0.1;

      foreach (Bentley.Interop.MicroStationDGN.View view in AddInMain.ComApp.ActiveDesignFile.Views)
      {
        // Closed views are not changed.
        if (!view.IsOpen) { continue; }
        view.Origin = new Bentley.Interop.MicroStationDGN.Point3d { X = xmin - marginX, Y = ymin - marginY };
        view.Extents = new Bentley.Interop.MicroStationDGN.Point3d { X = xmax - xmin + 2 * marginX, Y = ymax - ymin + 2 * marginY };
        view.Redraw();
      }
    }


    /// <summary>
    /// Highlights the primary element and each secondary ID that parses as a number; non-positive
    /// or missing IDs are rejected inside AddTransient(long). Highlights build up until
    /// ClearAllTransients is called.
    /// </summary>
    internal void ShowTransientBoundingRectangle(Int64 elementID, string secondaryIDs)
    {
      AddTransient(elementID);
      string[] ids = secondaryIDs.Split(',');
      foreach (string id in ids)
      {
        if (long.TryParse(id, out long elemID))
        {
          AddTransient(elemID);
        }
      }
    }



    /// <summary>
    /// Draws an unfilled outline taken from mdlCell_extract for the element as a transient
    /// highlight. Any failure is swallowed, and then nothing is drawn.
    /// </summary>
    internal void AddTransient(Int64 elementID)
    {
      try
      {
        if (elementID <= 0) { return; }
        Bentley.Interop.MicroStationDGN.Element element = (Bentley.Interop.MicroStationDGN.Element)AddInMain.ComApp.ActiveModelReference.GetElementByID(ref elementID);
        if (element == null) { return; }

        Int64 p = ElmdscrAccessor_getMSElement(element.MdlElementDescrP(false));


        Bentley.Interop.MicroStationDGN.Point3d origin = new Bentley.Interop.MicroStationDGN.Point3d();
        // Buffer for the shape points; the native call receives it through ref shape[0].
        Bentley.Interop.MicroStationDGN.Point3d[] shape = { new Bentley.Interop.MicroStationDGN.Point3d(), new Bentley.Interop.MicroStationDGN.Point3d(), new Bentley.Interop.MicroStationDGN.Point3d(), new Bentley.Interop.MicroStationDGN.Point3d(), new Bentley.Interop.MicroStationDGN.Point3d(), new Bentley.Interop.MicroStationDGN.Point3d(), new Bentley.Interop.MicroStationDGN.Point3d(), new Bentley.Interop.MicroStationDGN.Point3d() };
        Bentley.Interop.MicroStationDGN.Matrix3d rMatrix = new Bentley.Interop.MicroStationDGN.Matrix3d();
        Bentley.Interop.MicroStationDGN.Point3d scale = new Bentley.Interop.MicroStationDGN.Point3d();
        mdlCell_extract(ref origin, ref shape[0], ref rMatrix, ref scale, 0, 0, p);

        // Only the first four of the eight points form the outline that is drawn.
        Bentley.Interop.MicroStationDGN.Point3d[] arrayPt = new Bentley.Interop.MicroStationDGN.Point3d[4];
        arrayPt[0] = shape[0];
        arrayPt[1] = shape[1];
        arrayPt[2] = shape[2];
        arrayPt[3] = shape[3];

        // The shape is not added to the model here; it is shown only through a transient
        // container.
        Bentley.Interop.MicroStationDGN.ShapeElement shapeElem = AddInMain.ComApp.CreateShapeElement1(null, ref arrayPt, Bentley.Interop.MicroStationDGN.MsdFillMode.msdFillModeNotFilled) as Bentley.Interop.MicroStationDGN.ShapeElement;
        AddTransient(shapeElem);
      }
      catch
      {
      }
    }


    /// <summary>
    /// Containers created by AddTransient(Element). The list is created on first use, and holding
    /// the containers lets ClearAllTransients reset them later.
    /// </summary>
    private List<Bentley.Interop.MicroStationDGN.TransientElementContainer> transientContainers;

    internal void AddTransient(Bentley.Interop.MicroStationDGN.Element elem)
    {
      Bentley.Interop.MicroStationDGN.MsdTransientFlags flags = Bentley.Interop.MicroStationDGN.MsdTransientFlags.msdTransientFlagsFullRangeDisplay;
      // The unchecked cast of -1 sets every view-mask bit, so the highlight is requested in all
      // views, drawn in hilite mode with full-range display.
      Bentley.Interop.MicroStationDGN.TransientElementContainer cont = AddInMain.ComApp.CreateTransientElementContainer1(elem, flags, unchecked((Bentley.Interop.MicroStationDGN.MsdViewMask)(-1)), Bentley.Interop.MicroStationDGN.MsdDrawingMode.msdDrawingModeHilite);

      if (transientContainers == null) { transientContainers = new List<Bentley.Interop.MicroStationDGN.TransientElementContainer>(); }
      transientContainers.Add(cont);
    }


    /// <summary>
    /// Resets each stored container, then empties the list; does nothing before the first
    /// highlight.
    /// </summary>
    internal void ClearAllTransients()
    {
      if (transientContainers == null) { return; }

      for (int i = 0; i < transientContainers.Count; i++)
      {
        transientContainers[i].Reset();
        transientContainers[i] = null;
      }
      transientContainers.Clear();
    }


    /// <summary>
    /// True only when at least one container has been stored since the last ClearAllTransients.
    /// </summary>
    internal bool HasTransients()
    {
      if (transientContainers != null && transientContainers.Count > 0) { return true; }
      return false;
    }



    /// <summary>
    /// Flips the primary element's lock and copies the new state to the LinkedFile, its data row
    /// and each secondary element. Secondaries are set to the primary's new state rather than
    /// flipped, so mixed lock states become uniform.
    /// </summary>
    internal void ToggleLinkDataLocked(Int64 elementID, string secondaryIDs)
    {
      Bentley.Interop.MicroStationDGN.Element element = (Bentley.Interop.MicroStationDGN.Element)AddInMain.ComApp.ActiveModelReference.GetElementByID(ref elementID);
      if (element == null) { return; }

      // Without a row for this element in Application.Data, nothing is changed.
      LinkedFile linkedFile = Application.Data.GetLinkedFile(elementID);
      if (linkedFile != null)
      {
        element.IsLocked = !element.IsLocked;
        element.Rewrite();
        linkedFile.Locked = element.IsLocked;
        Application.Data.UpdateRow(elementID, linkedFile);

        string[] eleids = secondaryIDs.Split(',');
        for (int i = 0; i < eleids.Length; i++)
        {
          try
          {
            Int64 temp = Int64.Parse(eleids[i]);
            if (temp <= 0) { continue; }
            element = (Bentley.Interop.MicroStationDGN.Element)AddInMain.ComApp.ActiveModelReference.GetElementByID(ref temp);
            if (element == null) { continue; }
            element.IsLocked = linkedFile.Locked;
            element.Rewrite();
          }
          catch
          {
          }
        }

      }
    }




    /// <summary>
    /// Chooses an element factory by the link's Type: "TXT" uses the text-file factory, "XLS" or
    /// "CSV" the spreadsheet factory and "DOC" the word-file factory. Each is followed by clearing
    /// highlights and calling ShowMainFormTransient(50). Null or any other type does nothing, and
    /// highlights are not cleared.
    /// </summary>
    internal void UpdateLinkedFileDgnData(LinkedFile linkedFile, bool forceUpdate, bool forceSave)
    {
      if (linkedFile == null) { return; }

      if (linkedFile.Type == "TXT")
      {
        LinkedFiles.TextFile.ElementFactory elementFactory = new LinkedFiles.TextFile.ElementFactory();
        elementFactory.UpdateTextCellElement(linkedFile, forceUpdate, forceSave);
        ClearAllTransients();
        Application.ShowMainFormTransient(50);
      }
      else if (linkedFile.Type == "XLS" || linkedFile.Type == "CSV")
      {
        LinkedFiles.ExcelFile.ElementFactory elementFactory = new LinkedFiles.ExcelFile.ElementFactory();
        elementFactory.UpdateCellElements(linkedFile, forceUpdate, forceSave);
        ClearAllTransients();
        Application.ShowMainFormTransient(50);
      }
      else if (linkedFile.Type == "DOC")
      {
        LinkedFiles.WordFile.ElementFactory elementFactory = new LinkedFiles.WordFile.ElementFactory();
        elementFactory.UpdateCellElements(linkedFile, forceUpdate, forceSave);
        ClearAllTransients();
        Application.ShowMainFormTransient(50);
      }


    }






    /// <summary>
    /// Sets PlotScale for the active model from one of two sources, chosen by the
    /// UseAnnotationScale setting.
    /// </summary>
    internal void LoadPlotScaleFromActiveModel()
    {
      // Fallback used when no scale element is found or the search fails.
      double outValue = 0.0833;

      try
      {
        if (Application.Settings.Peltelin.UseAnnotationScale)
        {
          outValue = AddInMain.ComApp.ActiveModelReference.GetSheetDefinition().AnnotationScaleFactor;
          // Factors below 1.0 are ignored, and the return skips the final assignment, so PlotScale
          // keeps its previous value: 0.5 leaves it unchanged, while 48 sets it to 48. If reading
          // the sheet definition throws, the outer catch falls through and PlotScale becomes
          // 0.0833.
          if (outValue >= 1.0) { PlotScale = outValue;  }
          return;
        }

        // Otherwise the model is scanned for application elements, and the first one with
        // application ID 12 supplies the scale.
        Bentley.Interop.MicroStationDGN.ElementScanCriteria oScanCriteria = new Bentley.Interop.MicroStationDGN.ElementScanCriteriaClass();
        oScanCriteria.ExcludeAllTypes();
        oScanCriteria.IncludeType(Bentley.Interop.MicroStationDGN.MsdElementType.msdElementTypeMicroStation);

        Bentley.Interop.MicroStationDGN.ElementEnumerator elemEnum = AddInMain.ComApp.ActiveModelReference.Scan(oScanCriteria);

        while (elemEnum.MoveNext())
        {
          try
          {
            // Elements that are not application elements are skipped, and an exception on one
            // element moves on to the next.
            Bentley.Interop.MicroStationDGN.ApplicationElement appElem = ((Bentley.Interop.MicroStationDGN.Element)elemEnum.Current).AsApplicationElement();
            if (appElem == null) { continue; }
            if (appElem.ApplicationID != 12) { continue; }
            
            Bentley.Interop.MicroStationDGN.DataBlock dataBlock = appElem.GetApplicationData();
            // The scale is read as a double starting at offset 4 of the application data.
            dataBlock.Offset = 4;
            dataBlock.CopyDouble(ref outValue, false);
            // A zero or negative stored value becomes 1.0.
            if (outValue <= 0) outValue = 1.0;
            
            // Only the first matching element is used.
            break;
          }
          catch
          {
          }
        }
      }
      catch
      {
      }

      // Reached after the scan whether or not a match was found, so a scan without a match sets
      // 0.0833.
      PlotScale = outValue;
    }







    /// <summary>
    /// Rebuilds the link list from the active model and reports progress, then the count and
    /// elapsed time, in the message center.
    /// </summary>
    internal void LoadLinksFromActiveModel(bool allowUpdate)
    {
      try
      {
        // Settings and the plot scale are reloaded before any link is read or updated.
        Application.FreezeMainForm();
        Application.Settings.Reload();
        Application.Dgn.LoadPlotScaleFromActiveModel();

        AddInMain.ComApp.ShowMessage("Linked Data Manager: Scanning...", "", Bentley.Interop.MicroStationDGN.MsdMessageCenterPriority.msdMessageCenterPriorityInfo, false);

        int linksFoundCount = 0;
        Stopwatch sw = new Stopwatch();
        sw.Start();

        Bentley.Interop.MicroStationDGN.ElementScanCriteria scanCriteria = new Bentley.Interop.MicroStationDGN.ElementScanCriteriaClass();
        scanCriteria.ExcludeAllTypes();
        // Only text nodes and cell headers are checked for link XData.
        scanCriteria.IncludeType(Bentley.Interop.MicroStationDGN.MsdElementType.msdElementTypeTextNode);
        scanCriteria.IncludeType(Bentley.Interop.MicroStationDGN.MsdElementType.msdElementTypeCellHeader);

        Bentley.Interop.MicroStationDGN.ElementEnumerator elemEnum = AddInMain.ComApp.ActiveModelReference.Scan(scanCriteria);
        while (elemEnum.MoveNext())
        {
          try
          {
            LinkedFile linkedFile = GetLinkedFileFromElement((Bentley.Interop.MicroStationDGN.Element)elemEnum.Current);
            // Elements without link XData give null and are skipped.
            if (linkedFile == null) { continue; }

            Application.Data.AddLinkedFile(linkedFile);
            linksFoundCount++;

            if (allowUpdate)
            {
              if (linkedFile.Update)
              {
                // Read-only models still load their links; they are just not updated.
                if (AddInMain.ComApp.ActiveModelReference.IsReadOnly == false)
                {
                  // update the linked file
                  Application.Dgn.UpdateLinkedFileDgnData(linkedFile, forceUpdate: false, forceSave: false);
                }
              }
            }

          }
          catch (Exception ex)
          {
            Application.ShowException(ex);
            // The first error is reported and ends the scan; links already added stay loaded and
            // are counted in the message.
            break;
          }
        }

        sw.Stop();
        string msg = "Linked Data Manager: (" + linksFoundCount.ToString().Trim() + ") links found in ";
        // Formats as minutes:seconds:milliseconds, so 1 min 5.042 s gives "01:05:042"; whole hours
        // are not shown.
        msg += string.Format("{0:00}:{1:00}:{2:000}", sw.Elapsed.Minutes, sw.Elapsed.Seconds, sw.Elapsed.Milliseconds);
        AddInMain.ComApp.ShowMessage(msg, "", Bentley.Interop.MicroStationDGN.MsdMessageCenterPriority.msdMessageCenterPriorityInfo, false);

      }
      catch (Exception ex)
      {
        Application.ShowException(ex);
      }


      // Runs on every path, including after an exception in the outer try.
      Application.UpdateMainForm(false);
    }


    /// <summary>
    /// Writes a link as 21 string XData entries, in the order read back by the Length == 21 branch
    /// of GetLinkedFileFromElement. Booleans are stored through ToString ("True"/"False") so that
    /// bool.Parse can read them back. No Rewrite is called here.
    /// </summary>
    internal void SetPrimaryElementXData(Bentley.Interop.MicroStationDGN.Element element, LinkedFile linkedFile)
    {
      if (element == null) { return; }

      // Every entry is typed as a string, including flags and time stamps.
      Bentley.Interop.MicroStationDGN.XDatum[] xdatums = new Bentley.Interop.MicroStationDGN.XDatum[21];

      for (int i = 0; i < xdatums.Length; i++)
      {
        xdatums[i].Type = Bentley.Interop.MicroStationDGN.MsdXDatumType.msdXDatumTypeString;
      }
      xdatums[0].Value = linkedFile.TimeStamp.ToString();
      xdatums[1].Value = linkedFile.LayoutFileTimeStamp.ToString();
      xdatums[2].Value = linkedFile.SourcePath;
      xdatums[3].Value = linkedFile.WorksheetName;
      xdatums[4].Value = linkedFile.Description;
      xdatums[5].Value = linkedFile.Type;
      xdatums[6].Value = linkedFile.PlotScale.ToString();
      xdatums[7].Value = linkedFile.Update.ToString();
      xdatums[8].Value = linkedFile.SecondaryElementIDs;
      xdatums[9].Value = linkedFile.SettingsLevel;
      xdatums[10].Value = linkedFile.SettingsGroupName;
      xdatums[11].Value = linkedFile.TableTitleCell.ToString();
      xdatums[12].Value = linkedFile.TableHeaderRows;
      xdatums[13].Value = linkedFile.TableWidth;
      xdatums[14].Value = linkedFile.TableHeight;
      xdatums[15].Value = linkedFile.TableArrayX;
      xdatums[16].Value = linkedFile.TableArrayY;
      xdatums[17].Value = linkedFile.TextMaxLines;
      xdatums[18].Value = linkedFile.TablePrintArea.ToString();
      xdatums[19].Value = linkedFile.WordPageSpacing;
      xdatums[20].Value = linkedFile.WordPageBoundary.ToString();

      element.DeleteXData("PELTELIN.LDM");
      element.SetXData("PELTELIN.LDM", ref xdatums);
    }



    /// <summary>
    /// Creates a LinkedFile with defaults from Application.Settings for the text, word-page and
    /// quantity-report fields. GetLinkedFileFromElement starts from it, so fields that are absent
    /// from a shorter XData layout keep these defaults.
    /// </summary>
    internal LinkedFile CreateNewLinkedFile()
    {
      LinkedFile linkedFile = new LinkedFile();

       // Non-standard defaults
      linkedFile.TextMaxLines = Application.Settings.GetDefaultValue("Text/MaxLines");
      linkedFile.WordPageSpacing = Application.Settings.GetDefaultValue("Word/PageSpacing");
      linkedFile.WordPageBoundary = Application.Settings.GetDefaultValueAsBool("Word/PageBoundary");
      linkedFile.QtyReportHeaderRows = Application.Settings.GetDefaultValue("QuantityReport/Table", "headerRows");
      linkedFile.QtyReportArrayX = Application.Settings.GetDefaultValue("QuantityReport/Table", "arrayX");
      linkedFile.QtyReportCellLibrary = Application.Settings.GetDefaultValue("QuantityReport/TitleBlock", "library");
      linkedFile.QtyReportCellName = Application.Settings.GetDefaultValue("QuantityReport/TitleBlock", "cell");
      linkedFile.QtyReportCellOffsetX = Application.Settings.GetDefaultValue("QuantityReport/TitleBlock", "offsetX");
      linkedFile.QtyReportCellOffsetY = Application.Settings.GetDefaultValue("QuantityReport/TitleBlock", "offsetY");
      return linkedFile;
    }




    /// <summary>
    /// Rebuilds a LinkedFile from an element's link XData, choosing field positions by the number
    /// of entries: 15, 16, 17, 18, 19, 21 or 22. Returns null for a null element or one without
    /// link XData. Any other count yields an object holding only the defaults, ElementID and
    /// AbsolutePath.
    /// </summary>
    internal LinkedFile GetLinkedFileFromElement(Bentley.Interop.MicroStationDGN.Element element)
    {
      LinkedFile linkedFile = null;

      try
      {
        if (element == null) { return null; }

        Bentley.Interop.MicroStationDGN.XDatum[] xdatums = element.GetXData("PELTELIN.LDM");
        if (xdatums == null) { return null; }

        linkedFile = CreateNewLinkedFile();
        linkedFile.ElementID = element.ID;

        // The 15-entry layout has no layout time stamp, so each later field sits one index lower
        // than in the 16-entry layout.
        if (xdatums.Length == 15)
        {
          linkedFile.TimeStamp = this.XDatumToDateTime(xdatums[0]);
          linkedFile.SourcePath = this.XDatumToString(xdatums[1]);
          linkedFile.WorksheetName = this.XDatumToString(xdatums[2]);
          linkedFile.Description = this.XDatumToString(xdatums[3]);
          linkedFile.Type = this.XDatumToString(xdatums[4]);
          linkedFile.PlotScale = this.XDatumToBool(xdatums[5]);
          linkedFile.Update = this.XDatumToBool(xdatums[6]);
          linkedFile.SecondaryElementIDs = this.XDatumToString(xdatums[7]);
          // Locked is not stored in the XData; in every branch it comes from the element's own
          // lock.
          linkedFile.Locked = element.IsLocked;
          linkedFile.SettingsLevel = this.XDatumToString(xdatums[8]);
          linkedFile.SettingsGroupName = this.XDatumToString(xdatums[9]);
          linkedFile.TableHeaderRows = this.XDatumToString(xdatums[10]);
          linkedFile.TableWidth = this.XDatumToString(xdatums[11]);
          linkedFile.TableHeight = this.XDatumToString(xdatums[12]);
          linkedFile.TableArrayX = this.XDatumToString(xdatums[13]);
          linkedFile.TableArrayY = this.XDatumToString(xdatums[14]);
        }
        else if (xdatums.Length == 16)
        {
          linkedFile.TimeStamp = this.XDatumToDateTime(xdatums[0]);
          linkedFile.LayoutFileTimeStamp = this.XDatumToDateTime(xdatums[1]);
          linkedFile.SourcePath = this.XDatumToString(xdatums[2]);
          linkedFile.WorksheetName = this.XDatumToString(xdatums[3]);
          linkedFile.Description = this.XDatumToString(xdatums[4]);
          linkedFile.Type = this.XDatumToString(xdatums[5]);
          linkedFile.PlotScale = this.XDatumToBool(xdatums[6]);
          linkedFile.Update = this.XDatumToBool(xdatums[7]);
          linkedFile.SecondaryElementIDs = this.XDatumToString(xdatums[8]);
          linkedFile.Locked = element.IsLocked;
          linkedFile.SettingsLevel = this.XDatumToString(xdatums[9]);
          linkedFile.SettingsGroupName = this.XDatumToString(xdatums[10]);
          linkedFile.TableHeaderRows = this.XDatumToString(xdatums[11]);
          linkedFile.TableWidth = this.XDatumToString(xdatums[12]);
          linkedFile.TableHeight = this.XDatumToString(xdatums[13]);
          linkedFile.TableArrayX = this.XDatumToString(xdatums[14]);
          linkedFile.TableArrayY = this.XDatumToString(xdatums[15]);
        }
        else if (xdatums.Length == 17)
        {
          linkedFile.TimeStamp = this.XDatumToDateTime(xdatums[0]);
          linkedFile.LayoutFileTimeStamp = this.XDatumToDateTime(xdatums[1]);
          linkedFile.SourcePath = this.XDatumToString(xdatums[2]);
          linkedFile.WorksheetName = this.XDatumToString(xdatums[3]);
          linkedFile.Description = this.XDatumToString(xdatums[4]);
          linkedFile.Type = this.XDatumToString(xdatums[5]);
          linkedFile.PlotScale = this.XDatumToBool(xdatums[6]);
          linkedFile.Update = this.XDatumToBool(xdatums[7]);
          linkedFile.SecondaryElementIDs = this.XDatumToString(xdatums[8]);
          linkedFile.Locked = element.IsLocked;
          linkedFile.SettingsLevel = this.XDatumToString(xdatums[9]);
          linkedFile.SettingsGroupName = this.XDatumToString(xdatums[10]);
          linkedFile.TableHeaderRows = this.XDatumToString(xdatums[11]);
          linkedFile.TableWidth = this.XDatumToString(xdatums[12]);
          linkedFile.TableHeight = this.XDatumToString(xdatums[13]);
          linkedFile.TableArrayX = this.XDatumToString(xdatums[14]);
          linkedFile.TableArrayY = this.XDatumToString(xdatums[15]);
          linkedFile.TextMaxLines = this.XDatumToString(xdatums[16]);
        }
        else if (xdatums.Length == 18)
        {
          linkedFile.TimeStamp = this.XDatumToDateTime(xdatums[0]);
          linkedFile.LayoutFileTimeStamp = this.XDatumToDateTime(xdatums[1]);
          linkedFile.SourcePath = this.XDatumToString(xdatums[2]);
          linkedFile.WorksheetName = this.XDatumToString(xdatums[3]);
          linkedFile.Description = this.XDatumToString(xdatums[4]);
          linkedFile.Type = this.XDatumToString(xdatums[5]);
          linkedFile.PlotScale = this.XDatumToBool(xdatums[6]);
          linkedFile.Update = this.XDatumToBool(xdatums[7]);
          linkedFile.SecondaryElementIDs = this.XDatumToString(xdatums[8]);
          linkedFile.Locked = element.IsLocked;
          linkedFile.SettingsLevel = this.XDatumToString(xdatums[9]);
          linkedFile.SettingsGroupName = this.XDatumToString(xdatums[10]);
          linkedFile.TableTitleCell = this.XDatumToBool(xdatums[11]);
          linkedFile.TableHeaderRows = this.XDatumToString(xdatums[12]);
          linkedFile.TableWidth = this.XDatumToString(xdatums[13]);
          linkedFile.TableHeight = this.XDatumToString(xdatums[14]);
          linkedFile.TableArrayX = this.XDatumToString(xdatums[15]);
          linkedFile.TableArrayY = this.XDatumToString(xdatums[16]);
          linkedFile.TextMaxLines = this.XDatumToString(xdatums[17]);
        }
        else if (xdatums.Length == 19)
        {
          linkedFile.TimeStamp = this.XDatumToDateTime(xdatums[0]);
          linkedFile.LayoutFileTimeStamp = this.XDatumToDateTime(xdatums[1]);
          linkedFile.SourcePath = this.XDatumToString(xdatums[2]);
          linkedFile.WorksheetName = this.XDatumToString(xdatums[3]);
          linkedFile.Description = this.XDatumToString(xdatums[4]);
          linkedFile.Type = this.XDatumToString(xdatums[5]);
          linkedFile.PlotScale = this.XDatumToBool(xdatums[6]);
          linkedFile.Update = this.XDatumToBool(xdatums[7]);
          linkedFile.SecondaryElementIDs = this.XDatumToString(xdatums[8]);
          linkedFile.Locked = element.IsLocked;
          linkedFile.SettingsLevel = this.XDatumToString(xdatums[9]);
          linkedFile.SettingsGroupName = this.XDatumToString(xdatums[10]);
          linkedFile.TableTitleCell = this.XDatumToBool(xdatums[11]);
          linkedFile.TableHeaderRows = this.XDatumToString(xdatums[12]);
          linkedFile.TableWidth = this.XDatumToString(xdatums[13]);
          linkedFile.TableHeight = this.XDatumToString(xdatums[14]);
          linkedFile.TableArrayX = this.XDatumToString(xdatums[15]);
          linkedFile.TableArrayY = this.XDatumToString(xdatums[16]);
          linkedFile.TextMaxLines = this.XDatumToString(xdatums[17]);
          linkedFile.TablePrintArea = this.XDatumToBool(xdatums[18]);
        }
        else if (xdatums.Length == 22)
        {
          linkedFile.TimeStamp = this.XDatumToDateTime(xdatums[0]);
          linkedFile.LayoutFileTimeStamp = this.XDatumToDateTime(xdatums[1]);
          linkedFile.SourcePath = this.XDatumToString(xdatums[2]);
          linkedFile.WorksheetName = this.XDatumToString(xdatums[3]);
          linkedFile.Description = this.XDatumToString(xdatums[4]);
          linkedFile.Type = this.XDatumToString(xdatums[5]);
          linkedFile.PlotScale = this.XDatumToBool(xdatums[6]);
          linkedFile.Update = this.XDatumToBool(xdatums[7]);
          linkedFile.SecondaryElementIDs = this.XDatumToString(xdatums[8]);
          linkedFile.Locked = element.IsLocked;
          linkedFile.SettingsLevel = this.XDatumToString(xdatums[9]);
          linkedFile.SettingsGroupName = this.XDatumToString(xdatums[10]);
          linkedFile.TableTitleCell = this.XDatumToBool(xdatums[11]);
          linkedFile.TableHeaderRows = this.XDatumToString(xdatums[12]);
          linkedFile.TableWidth = this.XDatumToString(xdatums[13]);
          linkedFile.TableHeight = this.XDatumToString(xdatums[14]);
          linkedFile.TableArrayX = this.XDatumToString(xdatums[15]);
          linkedFile.TableArrayY = this.XDatumToString(xdatums[16]);
          linkedFile.TextMaxLines = this.XDatumToString(xdatums[17]);
          linkedFile.TablePrintArea = this.XDatumToBool(xdatums[18]);
          linkedFile.QtyReport = this.XDatumToBool(xdatums[19]);
          linkedFile.WordPageSpacing = this.XDatumToString(xdatums[20]);
          linkedFile.WordPageBoundary = this.XDatumToBool(xdatums[21]);
        }
        else if (xdatums.Length == 21)
        {
          linkedFile.TimeStamp = this.XDatumToDateTime(xdatums[0]);
          linkedFile.LayoutFileTimeStamp = this.XDatumToDateTime(xdatums[1]);
          linkedFile.SourcePath = this.XDatumToString(xdatums[2]);
          linkedFile.WorksheetName = this.XDatumToString(xdatums[3]);
          linkedFile.Description = this.XDatumToString(xdatums[4]);
          linkedFile.Type = this.XDatumToString(xdatums[5]);
          linkedFile.PlotScale = this.XDatumToBool(xdatums[6]);
          linkedFile.Update = this.XDatumToBool(xdatums[7]);
          linkedFile.SecondaryElementIDs = this.XDatumToString(xdatums[8]);
          linkedFile.Locked = element.IsLocked;
          linkedFile.SettingsLevel = this.XDatumToString(xdatums[9]);
          linkedFile.SettingsGroupName = this.XDatumToString(xdatums[10]);
          linkedFile.TableTitleCell = this.XDatumToBool(xdatums[11]);
          linkedFile.TableHeaderRows = this.XDatumToString(xdatums[12]);
          linkedFile.TableWidth = this.XDatumToString(xdatums[13]);
          linkedFile.TableHeight = this.XDatumToString(xdatums[14]);
          linkedFile.TableArrayX = this.XDatumToString(xdatums[15]);
          linkedFile.TableArrayY = this.XDatumToString(xdatums[16]);
          linkedFile.TextMaxLines = this.XDatumToString(xdatums[17]);
          linkedFile.TablePrintArea = this.XDatumToBool(xdatums[18]);
          linkedFile.WordPageSpacing = this.XDatumToString(xdatums[19]);
          linkedFile.WordPageBoundary = this.XDatumToBool(xdatums[20]);
        }

        // Runs for any entry count, after the branch has filled SourcePath.
        linkedFile.AbsolutePath = Application.GetAbsolutePath(linkedFile.SourcePath);

      }
      catch
      {
      }

      // An exception after creation still returns the object built up to that point.
      return linkedFile;
    }


    /// <summary>
    /// Returns "" when the value cannot be turned into a string, for example a null value.
    /// </summary>
    private string XDatumToString(Bentley.Interop.MicroStationDGN.XDatum xdatum)
    {
      string outValue = "";
      try
      {
        outValue = xdatum.Value.ToString();
      }
      catch
      {
      }
      return outValue;
    }

    /// <summary>
    /// Returns the default DateTime (January 1 of year 1) when the value is missing or does not
    /// parse.
    /// </summary>
    private DateTime XDatumToDateTime(Bentley.Interop.MicroStationDGN.XDatum xdatum)
    {
      DateTime outValue = new DateTime();
      try
      {
        outValue = DateTime.Parse(xdatum.Value.ToString());
      }
      catch
      {
      }
      return outValue;
    }

    /// <summary>
    /// Any value that bool.Parse rejects gives false; "True" and "false" are both accepted.
    /// </summary>
    private bool XDatumToBool(Bentley.Interop.MicroStationDGN.XDatum xdatum)
    {
      bool outValue = false;
      try
      {
        outValue = bool.Parse(xdatum.Value.ToString());
      }
      catch
      {
      }
      return outValue;
    }

  }
}
