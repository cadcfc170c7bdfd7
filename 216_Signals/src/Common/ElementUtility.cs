/*
 * Helpers that connect two views of the same drawing: the native DgnPlatform Element and the COM
 * MicroStationDGN.Element. Lookups by 64-bit id search the active model first and then each
 * reference attachment. When converting between the two views, file-name comparisons decide which
 * model an element belongs to. Property changes go either through ElementPropertiesSetter or
 * through a COM element's Rewrite. Because of that split, CopyElement must add its copy to the
 * model before SetGraphicGroupNumber can find it again by id. Other helpers highlight elements,
 * draw a temporary dynamics line and build a string key for an element.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Bentley.GeometryNET;
using Bentley.MstnPlatformNET;
using Bentley.DgnPlatformNET.DgnEC;
using Bentley.MstnPlatformNET.InteropServices;
using Bentley.DgnPlatformNET.Elements;
using Bentley.DgnPlatformNET;


namespace Common
{
    using MicroStationDGN = Bentley.Interop.MicroStationDGN;

    // ReSharper disable once InconsistentNaming
    internal static partial class ElementUtility
    {
        #region SetLevel member - sets the level of the element

        /// <summary>
        /// Sets the level of an element
        /// </summary>
        /// <param name="element"></param>
        /// <param name="levelName"></param>
        public static void SetLevel(Element element, string levelName)
        {
            // Any exception, including one from the level-zero fallback or the level lookup, is
            // logged and swallowed here, so the caller gets no signal of failure.
            try
            {
                if (element == null)
                {
                    LogUtility.Log("Function SetLevel: Level Name could not be set element is null. levelName = " + levelName);
                    return;
                }
                // A blank or whitespace-only name does not abort; it falls back to the name of the
                // level numbered 0 in the active design file, read through COM.
                if (string.IsNullOrWhiteSpace(levelName))
                {
                    LogUtility.Log("Function SetLevel:Level Name could not be set.");
                    levelName = Utilities.ComApp.ActiveModelReference.DesignFile.Levels.FindByNumber(0).Name;
                }
                // LevelId.Invalid comes back when neither the active file nor any searched level
                // library defines the name; see GetLevelByName.
                var levelId = LevelUtility.GetLevelByName(levelName);
                var props = new ElementPropertiesSetter();

                //  check if the level is defined in the current dgn file, if not ignore setting the level.
                if (levelId != LevelId.Invalid)
                {
                    props.SetLevel(levelId);
                    // Only the level was set on this setter, so the element's colour, weight and
                    // line style are left as they were.
                    props.Apply(element);
                }
                else
                {
                    LogUtility.Log("Function SetLevel: Level Name " + levelName + " could not be set. levelId == -1");
                }
            }
            catch (System.Exception ex)
            {
                LogUtility.LogEx(ex);
            }
        }
        #endregion
        /// <summary>
        /// Weight, colour and line style are always switched to follow the level, but the element
        /// moves to levelName only when that name resolves. An unknown name therefore leaves
        /// by-level symbology on the element's current level. Unlike SetLevel, nothing here
        /// catches, so an exception from Apply reaches the caller.
        /// </summary>
        public static void SetSymbologyByLevel(Element element, string levelName)
        {
            var levelId = LevelUtility.GetLevelByName(levelName);

            var props = new ElementPropertiesSetter();
            // only modify if valid
            if (levelId != LevelId.Invalid) props.SetLevel(levelId);
            props.SetWeight(SymbologyValue.WeightByLevel);
            props.SetColor(SymbologyValue.ColorByLevel);
            // The null argument passes no extra line style parameters along with the by-level
            // style.
            props.SetLinestyle((int)SymbologyValue.StyleByLevel, null);
            props.Apply(element);
        }

        /// <summary>
        /// co is applied as the colour and wt as the weight; the level and line style are left
        /// untouched.
        /// </summary>
        public static void SetSymbologyByAttribute(Element element, uint co, uint wt)
        {
            var props = new ElementPropertiesSetter();
            props.SetWeight(wt);
            props.SetColor(co);
            props.Apply(element);
        }

        internal static void HighlightElement(Element element)
        {
            // The agenda is a short-lived container used only to apply the highlight, and it is
            // disposed as soon as Hilite has run.
            using (var agenda = new ElementAgendaDisplayable())
            {
                agenda.Insert(element, true);
                agenda.Hilite();
            }
        }
        public static void RemoveAllHighlightsFromDrawing()
        {
            try
            {
                // Only graphic elements of the active model are gathered, so elements shown from
                // reference attachments are not part of this clear; failures are logged and
                // swallowed.
                var elementList = Session.Instance.GetActiveDgnModel().GetGraphicElements();
                using (var agenda = new ElementAgendaDisplayable())
                {
                    foreach (var element in elementList)
                        agenda.Insert(element, true);
                    agenda.ClearHilite();
                }
            }
            catch (Exception ex)
            {
                LogUtility.LogEx(ex);
            }
        }
        public static void UnselectAllElements()
        {
            // Clears the selection through the COM active model reference rather than the native
            // API.
            Utilities.ComApp.ActiveModelReference.UnselectAllElements();
        }
        #region Copy Element Member - Copy the given element and then transforms then print onto the active dgn file

        /// <summary>
        /// This member copies an element, transforms it and prints it to the activev dgn file
        /// </summary>
        /// <param name="element"></param>
        /// <param name="transform"></param>
        /// <returns></returns>
        public static Element CopyElement(Element element, TransformInfo transform, uint graphicGroupNumber)
        {
            Element newElement= null;
            try
            {
                // The active model is passed as the copy destination, so the copy belongs to it
                // even when the source element came from an attachment.
                using (var copyContext = new ElementCopyContext(Session.Instance.GetActiveDgnModel()))
                {
                    // Don't actully write the new element to DgnFile.
                    // Send back to the caller to handle this. 
                    copyContext.WriteElements = false;

                    // Don't need to get new element id. Preserve the element id. 
                    copyContext.PreserveElementIds = true;
                    // DoCopy returns an in-memory copy; with WriteElements off, nothing reaches
                    // the file until AddToModel below.
                    newElement = copyContext.DoCopy(element);
                    // The transform is applied before the copy is added, so the element is stored
                    // already moved.
                    newElement.ApplyTransform(transform);
                    // Create the element in the file.
                    newElement.AddToModel();  //Add the element to the model.
                    // SetGraphicGroupNumber looks the element up by its ElementId through COM and
                    // rewrites that element, which is why it runs only after AddToModel has put
                    // the copy into the model.
                    SetGraphicGroupNumber(newElement, graphicGroupNumber);
                }
            }
            catch (Exception ex)
            {
                // On failure the result is null, so callers must check it.
                LogUtility.LogEx(ex);
                newElement = null;
            }
            return newElement;
        }
        #endregion
        #region GetCentroid member - calculates the center point of the  element range

        /// <summary>
        /// GetCentroid calculates the center point of the element range
        /// </summary>
        /// <param name="id"></param>
        /// <returns></returns>
        public static MicroStationDGN.Point3d GetCentroid(long id)
        {
            var centroid = default(MicroStationDGN.Point3d);
            // GetElementByID64 returns null for id 0 or for an id found nowhere, and reading Range
            // then throws to the caller, since nothing here catches.
            var ele = GetElementByID64(id);
            // Each bound is halved before adding, e.g. Low.X = 10 and High.X = 30 give 5 + 15 =
            // 20. Z is never set and stays 0 from the default value.
            centroid.X = ((ele.Range.High.X / 2)) + ((ele.Range.Low.X / 2));
            centroid.Y = ((ele.Range.High.Y / 2)) + ((ele.Range.Low.Y / 2));
            return centroid;
        }
        #endregion


        #region GetElementsGraphicGroup member - gets the graphic group number value of the element

        /// <summary>
        /// GetElementsGraphicGroup gets the graphic group number value of the element
        /// </summary>
        /// <param name="id"></param>
        /// <returns>graphicgroup number</returns>
        public static uint GetGraphicGroupNumber(long id)
        {
            var element = FindElementById(id);
            // A missing element yields 0, the same value returned for an element whose graphic
            // group is 0, so the two cases cannot be told apart.
            if(element == null) return 0;
            return GetGraphicGroupNumber(element);
        }
        public static uint GetGraphicGroupNumber(Element element)
        {
            var epg = new ElementPropertiesGetter(element);
            return epg.GraphicGroup;
        }
        #endregion
        #region SetGraphicGroupNumber member - sets the graphics group number value of the element

        /// <summary>
        /// SetGraphicsGroupNumber sets the graphic group number of the element
        /// </summary>
        /// <param name="element"></param>
        /// <param name="graphicGroupNumber"></param>
        public static void SetGraphicGroupNumber(Element element, uint graphicGroupNumber)
        {
            // The change is made on the COM element with the same id, found in the active model
            // first and then in attachments. The native Element passed in keeps its old in-memory
            // value, and Rewrite stores the new group in the file.
            var elementRef = GetElementByID64((long)element.ElementId);

            elementRef.GraphicGroup = (int)graphicGroupNumber;
            elementRef.Rewrite();
        }
        #endregion
        #region ChangeCell member - changes the nale of the cell to the given name

        /// <summary>
        /// ChangeCell changes the name of the cell to the given name
        /// </summary>
        /// <param name="element"></param>
        /// <param name="name"></param>
        public static void ChangeCellName(Element element, string name)
        {
            //if element is a cell element, change the name
            var dgnModelElement = Utilities.ComApp.ActiveModelReference.GetElementByID64((long)element.ElementId);
            // The lookup is by id in the active model only. Elements that are not cells are left
            // untouched, and Rewrite writes the renamed cell back.
            if (dgnModelElement.IsCellElement())
            {
                var cellElement = dgnModelElement.AsCellElement();
                    cellElement.Name = name;
                    cellElement.Rewrite();

            }
        }
        #endregion

        #region GetElement - based on element passed in
        /// <summary>
        /// Maps a COM element to the native Element by matching full file paths. If the element's
        /// file is the active one, the active model is searched; otherwise the first attachment
        /// with an equal path is used. The result is null when no file matches.
        /// </summary>
        public static Element GetElement(MicroStationDGN.Element dgnElement)
        {
            var srcFileName = dgnElement.ModelReference.DesignFile.FullName;
            var activeFileName = Utilities.ComApp.ActiveDesignFile.FullName;
            var elementId64 = dgnElement.ID64;
            ElementId elementId = new ElementId(ref elementId64);

            // string.Equals compares ordinally and is case-sensitive, so the same path spelled
            // with different letter case counts as a different file.
            if (string.Equals(srcFileName, activeFileName)) 
                return Session.Instance.GetActiveDgnModel().FindElementById(elementId);
            foreach (var daRef in Session.Instance.GetActiveDgnModel().GetDgnAttachments())
            {

               if (!string.Equals(srcFileName, daRef.GetDgnFile().GetFileName())) continue;
                // The first attachment whose file matches decides the result, even if the id is
                // not found in it; later attachments of the same file are not tried, and a null
                // model gives null.
                return daRef.GetDgnModel()?.FindElementById(elementId);
            }
            return null;
        }

        /// <summary>
        /// Searches by id alone, without checking which file the element came from. The active
        /// model wins, then attachments in order, and the first hit is returned.
        /// </summary>
        internal static Element FindElement(MicroStationDGN.Element element)
        {
            var iDValue = element.ID64;
            var elementId = new ElementId(ref iDValue);
            var dgnElement = Session.Instance.GetActiveDgnModel().FindElementById(elementId);
            if (dgnElement != null) return dgnElement;
            if (dgnElement == null)
            {
                foreach (var daRef in Session.Instance.GetActiveDgnModel().GetDgnAttachments())
                {

                    dgnElement = daRef.GetDgnModel()?.FindElementById(elementId);
                    if (dgnElement != null) return dgnElement;
                }
            }
            return null;
        }
        internal static string GetFileNameForElement(MicroStationDGN.Element element)
        {
            // Uses the design file's Name, unlike the FullName that the GetElement overloads
            // compare.
            var fileName = element.ModelReference.DesignFile.Name;
            return fileName;
        }
        #endregion

        #region GetElement - based on the externaldgnelement passed in 
        /// <summary>
        /// The reverse of the lookup above: it compares the native element's file path with the
        /// active COM design file's FullName. If they differ, it walks the COM attachments and lets
        /// the first one whose DesignFile.FullName is equal look up the id.
        /// </summary>
        public static MicroStationDGN.Element GetElement(Element element)
        {
            var srcFileName = element.DgnModel.GetDgnFile().GetFileName();
            var activeFileName = Utilities.ComApp.ActiveDesignFile.FullName;
            if (string.Equals(activeFileName, srcFileName)) 
                return Utilities.ComApp.ActiveModelReference.GetElementByID64((long)element.ElementId);
            var atts = Utilities.ComApp.ActiveModelReference.Attachments;
            foreach (MicroStationDGN.Attachment att in atts)
            {

                activeFileName = att.DesignFile.FullName;
                if (!string.Equals(activeFileName, srcFileName)) continue;
                return att.GetElementByID64((long)element.ElementId);
            }
            return null;
        }

        #endregion

        #region GetElementByID64 - member finds element based on the element id (int64)

        /// <summary>
        /// GetElementByID64 finds element based on the id (int64)
        /// </summary>
        /// <param name="id"></param>
        /// <returns></returns>
        public static MicroStationDGN.Element GetElementByID64(Int64 id)
        {
            // Id 0 is treated as no element and returns null without any lookup.
            if(id == 0) return null;

            var elementId = new ElementId(ref id);
            MicroStationDGN.Element stationElement = null;

            //  look for the element in the base reference. If not found, look thru the attachments.
            try
            {
                // Attachments are searched only when this lookup throws; a lookup that returns
                // without an exception ends the search here, whatever it returned.
                stationElement = Utilities.ComApp.ActiveModelReference.GetElementByID64((long)elementId);
                

            }
            catch {
                var atts = Utilities.ComApp.ActiveModelReference.Attachments;
                
                foreach (MicroStationDGN.Attachment att in atts)
                {
                    // Each attachment gets its own try, so one failing attachment does not stop
                    // the search. The first non-null element wins, and null remains when none
                    // match.
                    try
                    {
                        stationElement = att.GetElementByID64((long)elementId);
                        if (stationElement != null)
                        {
                            break;
                        }
                    }
                    catch
                    {

                    }
                }

            }


            return stationElement;
        }
        #endregion

        #region GetElementByID64
        public static Element FindElementById(long id)
        {
            Element e = null;
            var elementId = new ElementId(ref id);
            // The native counterpart of GetElementByID64, with the same order: active model first,
            // then attachments, first non-null wins. Unlike that method, id 0 is not
            // special-cased.
            e = Session.Instance.GetActiveDgnModel().FindElementById(elementId);
            if (e == null)
            {
                var refs = Session.Instance.GetActiveDgnModel().GetDgnAttachments();
                foreach(var r in refs)
                {
                    // An attachment whose GetDgnModel returns null is passed over by the
                    // null-conditional call.
                    e = r.GetDgnModel()?.FindElementById(elementId);
                    if (e != null) break;
                }
            }
            return e;
        }

        #endregion

        #region GetElements
        public static List<Element> GetElementsFromModel(DgnModel model)
        {
            List<Element> elements = new List<Element>();
            // The model's elements are copied into a new list, so the caller gets an indexable
            // list separate from the model's own collection.
            var cols = model.GetElements();
            foreach (var element in cols)
            {
                elements.Add(element);
            }
            return elements;
        }

        public static void DrawDynamicLine(DPoint3d startPoint, DPoint3d endPoint)
        {
            RedrawElems redrawElement = new RedrawElems();
            // The line is drawn in temporary dynamics mode in the views of the active viewport's
            // view set. The LineElement below is built only in memory and never added to the
            // model, so nothing is saved.
            redrawElement.SetDynamicsViewsFromActiveViewSet(Session.GetActiveViewport());
            redrawElement.DrawMode = DgnDrawMode.TempDraw;
            redrawElement.DrawPurpose = DrawPurpose.Dynamics;

            DSegment3d segment = new DSegment3d(startPoint, endPoint);
            LineElement element = new LineElement(Session.Instance.GetActiveDgnModel(), null, segment);
            redrawElement.DoRedraw(element);
        }


        #endregion
        ///<summary>
        ///20230419:
        ///Create an instanceId from attachment file name : attachment name : attachment logical name : element id
        ///or
        ///element id with no attachment
        ///</summary>
        public static string GetElementInstanceId(MicroStationDGN.Element element)
        {
            //20230907 //Note: .Id means the values changes depending on how the attachment is attached
            var id64 = element.ID64.ToString();

                // An element of the active model is keyed by its ID64 alone, e.g. "1234"; only
                // elements seen through an attachment get the longer colon-joined key.
                if (!element.ModelReference.IsAttachment) return id64;


            // File name, model name and the attachment's logical name together tell apart the same
            // file attached more than once under different logical names.
            var fileName = element.ModelReference.DesignFile.Name;
            var modelName = element.ModelReference.Name;
            var logicalName = element.ModelReference.AsAttachment.LogicalName;
            //e.g. "design.dgn:default:attachment:elementid"
            return $"{fileName}:{modelName}:{logicalName}:{id64}";
            
        }
    }
}
