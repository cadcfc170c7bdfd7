/*
 * Helpers that move MicroStation elements between the managed DgnPlatformNET Element API and the
 * COM Interop element API, joined by the 64-bit element id. Lookups by id search the active model
 * first and then fall back to its reference attachments, so an element in an attached file can
 * still be found. Symbology, level, graphic group and cell name edits go through these lookups.
 * CopyElement depends on SetGraphicGroupNumber finding the copy by id after the copy has been
 * added to the model. Highlighting and temporary drawing use display agendas and redraw objects
 * that write nothing to the file.
 */
using System;
using System.Collections.Generic;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.MstnPlatformNET;
using Bentley.MstnPlatformNET.InteropServices;
using static Bentley.MstnPlatformNET.InteropServices.Utilities;
using Bentley.GeometryNET;
using Interop = Bentley.Interop.MicroStationDGN;
using Bentley.DgnPlatformNET.DgnEC;
using Bentley.ECObjects.Instance;
using Common;

namespace Signals
{
    internal static class ElementUtility
    {
        public static void SetSymbologyByLevel(Element element, String levelName)
        {
            LevelId levelId = LevelUtility.GetLevelByName(levelName);
            ElementPropertiesSetter propSetter = new ElementPropertiesSetter();
            // A level id of -1 counts as no level: the element keeps its current level, but
            // weight, color and line style are still set to ByLevel.
            if (levelId != (LevelId)(-1))
                propSetter.SetLevel(levelId);
            propSetter.SetWeight(SymbologyValue.WeightByLevel);
            propSetter.SetColor(SymbologyValue.ColorByLevel);
            propSetter.SetLinestyle((Int32)SymbologyValue.StyleByLevel, null);
            // The setter only collects the choices, and Apply puts all of them on the element in
            // one step.
            propSetter.Apply(element);
        }
        public static void SetLevel(Element element, String levelName)
        {
            LevelId levelId = LevelUtility.GetLevelByName(levelName);
            SetLevel(element, levelId);
        }
        public static void SetLevel(Element element, LevelId levelId)
        {
            ElementPropertiesSetter propSetter = new ElementPropertiesSetter();

            // With -1 nothing is applied at all, unlike SetSymbologyByLevel, which still resets
            // the other symbology.
            if (levelId != (LevelId)(-1))
            {
                propSetter.SetLevel(levelId);
                propSetter.Apply(element);
            }
        }
        internal static void HighlightElement(Element element)
        {
            using (ElementAgendaDisplayable agenda = new ElementAgendaDisplayable())
            {
                agenda.Insert(element, true);
                // Only the one element inserted above is highlighted.
                agenda.Hilite();
            }
        }
        public static void RemoveAllHighlightsFromDrawing()
        {
            try
            {
                // Only graphic elements of the active model are gathered, so highlights on
                // elements in attachments are not cleared.
                ModelElementsCollection elements = Bentley.MstnPlatformNET.Session.Instance.GetActiveDgnModel().GetGraphicElements();
                using (ElementAgendaDisplayable agenda = new ElementAgendaDisplayable())
                {
                    foreach (Element element in elements)
                        agenda.Insert(element, true);
                    agenda.ClearHilite();
                }
            }
            catch (Exception ex)
            {
                // Any failure is logged and swallowed, so callers cannot tell whether the
                // highlights were cleared.
                LogUtility.LogEx(ex);
            }
        }
        public static void UnselectAllElements()
        {
            ComApp.ActiveModelReference.UnselectAllElements();
        }
        public static Element CopyElement(Element element, TransformInfo transform, UInt32 graphicGroupNumber)
        {
            Element copyElement = null;
            try
            {
                using (ElementCopyContext copyContext = new ElementCopyContext(Bentley.MstnPlatformNET.Session.Instance.GetActiveDgnModel()))
                {
                    // With WriteElements off, DoCopy does not write the copy, so the transform is
                    // applied in memory before AddToModel writes it once.
                    copyContext.WriteElements = false;
                    // The copy is asked to keep the source element's id.
                    copyContext.PreserveElementIds = true;
                    copyElement = copyContext.DoCopy(element);
                    copyElement.ApplyTransform(transform);
                    copyElement.AddToModel();
                    // This must follow AddToModel, because SetGraphicGroupNumber finds the element
                    // again through the Interop API by id and rewrites it.
                    SetGraphicGroupNumber(copyElement, graphicGroupNumber);
                }
            }
            catch (Exception ex)
            {
                // On any failure the error is logged and null is returned, even if the copy had
                // already been added to the model.
                LogUtility.LogEx(ex);
                copyElement = null;
            }
            return copyElement;
        }
        public static Bentley.Interop.MicroStationDGN.Point3d GetCentroid(Int64 id)
        {
            Bentley.Interop.MicroStationDGN.Point3d centroid;
            centroid = new Bentley.Interop.MicroStationDGN.Point3d();

            // Uses the same id lookup as GetElementByID64, so attachments are searched when the
            // active model lacks the id.
            Bentley.Interop.MicroStationDGN.Element element = GetElementByID64(id);
            // Takes the midpoint of the range box, halving each bound before adding: Low.X 10 and
            // High.X 30 give 5 + 15 = 20. Z is never set and keeps its default.
            centroid.X = (element.Range.High.X / 2) + (element.Range.Low.X / 2);
            centroid.Y = (element.Range.High.Y / 2) + (element.Range.Low.Y / 2);
            return centroid;
        }
        public static UInt32 GetGraphicGroupNumber(Int64 id)
        {
            Element element = FindElementById(id);
            // A missing element returns 0, the same value as an element with no graphic group.
            if (element == null)
                return 0;
            return GetGraphicGroupNumber(element);
        }
        public static UInt32 GetGraphicGroupNumber(Element element)
        {
            ElementPropertiesGetter propGetter = new ElementPropertiesGetter(element);
            UInt32 graphicGroup = propGetter.GraphicGroup;
            return graphicGroup;
        }
        public static void SetGraphicGroupNumber(Element element, UInt32 graphicGroupNumber)
        {
            // The managed element is not edited directly: its Interop counterpart is fetched by
            // id, changed and rewritten.
            Interop.Element interopElement = GetElementByID64((Int64)element.ElementId);
            // The unsigned group number is narrowed to Int32, so in the default unchecked context
            // 4294967295 becomes -1.
            interopElement.GraphicGroup = (Int32)graphicGroupNumber;
            interopElement.Rewrite();
        }
        public static void ChangeCellName(Element element, String name)
        {
            // Only the active model reference is searched here, not attachments, and elements that
            // are not cells are left untouched.
            Interop.Element interopElement = ComApp.ActiveModelReference.GetElementByID64((Int64)element.ElementId);
            if (interopElement.IsCellElement())
            {
                Interop.CellElement cellElement = interopElement.AsCellElement();
                cellElement.Name = name;
                cellElement.Rewrite();
            }
        }
        /// <summary>
        /// Find an element given an Interop element 
        /// </summary>
        /// <param name="element"></param>
        /// <returns></returns>
        internal static Element FindElement(Interop.Element element)
        {
            // The Interop id is turned into a managed ElementId, then the active model is tried
            // before each attachment in turn.
            Int64 id = element.ID64;
            ElementId elementId = new ElementId(ref id);
            Element theElement = Bentley.MstnPlatformNET.Session.Instance.GetActiveDgnModel().FindElementById(elementId);
            if (theElement != null)
                return theElement;

            if (theElement == null)
            {
                foreach (DgnModelRef model in Bentley.MstnPlatformNET.Session.Instance.GetActiveDgnModel().GetDgnAttachments())
                {
                    // The null-conditional skips attachments whose model is not available instead
                    // of throwing.
                    theElement = model.GetDgnModel()?.FindElementById(elementId);
                    if (theElement != null)
                        return theElement;
                }
            }
            return null;
        }
        internal static String GetFileNameForElement(Interop.Element element)
        {
            Int64 id = element.ID64;
            ElementId elementId = new ElementId(ref id);
            // Follows the same search order as FindElement but reports the file that holds the
            // element; an empty string means it was found nowhere.
            if (Bentley.MstnPlatformNET.Session.Instance.GetActiveDgnModel().FindElementById(elementId) != null)
                return Bentley.MstnPlatformNET.Session.Instance.GetActiveDgnModel().GetDgnFile().GetFileName();
            else
            {
                foreach (DgnModelRef model in Bentley.MstnPlatformNET.Session.Instance.GetActiveDgnModel().GetDgnAttachments())
                {
                    if (model.GetDgnModel()?.FindElementById(elementId) != null)
                        return model.GetDgnFile().GetFileName();
                }
            }
            return string.Empty;
        }
        public static Interop.Element GetElementByID64(Int64 id)
        {
            // An id of 0 returns null without touching the model.
            if (id == 0)
                return null;
            ElementId elementId = new ElementId(ref id);
            Bentley.Interop.MicroStationDGN.Element interopElement = null;
            try
            {

                // The Interop lookup throws when the id is not in the active model, and the catch
                // then tries each attachment.
                interopElement = ComApp.ActiveModelReference.GetElementByID64((Int64)elementId);
            }
            catch
            {
                Bentley.Interop.MicroStationDGN.Attachments attachments = ComApp.ActiveModelReference.Attachments;
                foreach (Bentley.Interop.MicroStationDGN.Attachment attachment in attachments)
                {
                    try
                    {
                        // Failures on single attachments are swallowed so the search continues;
                        // the first non-null hit wins, and null is returned if none match.
                        interopElement = attachment.GetElementByID64((Int64)elementId);
                        if (interopElement != null)
                            break;
                    }
                    catch
                    {
                    }
                }
            }
            return interopElement;
        }
        public static Element FindElementById(Int64 id)
        {
            Element element = null;
            ElementId elementId = new ElementId(ref id);
            // This is the managed counterpart of GetElementByID64: a null result, not an
            // exception, moves the search on to the attachments.
            element = Bentley.MstnPlatformNET.Session.Instance.GetActiveDgnModel().FindElementById(elementId);
            if (element == null)
            {
                foreach (DgnModelRef model in ((DgnModelRef)(Bentley.MstnPlatformNET.Session.Instance.GetActiveDgnModel())).GetDgnAttachments())
                {
                    element = model.GetDgnModel()?.FindElementById(elementId);
                    if (element != null)
                        break;
                }
            }
            return element;
        }
        /// <summary>
        /// Get a list of all the elements in the model 
        /// </summary>
        /// <param name="model"></param>
        /// <returns></returns>
        public static List<Element> GetElementsFromModel(DgnModel model)
        {
            // Copies the model's element enumeration into a list, so the caller holds a fixed
            // snapshot it can count and index.
            List<Element> elements = new List<Element>();
            foreach (Element element in model.GetElements())
            {
                elements.Add(element);
            }
            return elements;
        }
        /// <summary>
        /// Draw a line between 2 points on the screen 
        /// </summary>
        /// <param name="startPoint"></param>
        /// <param name="endPoint"></param>
        public static void DrawDynamicLine(DPoint3d startPoint, DPoint3d endPoint)
        {
            // Draws temporary overlay graphics in the active view set; the line element is built
            // in memory and never added to the model.
            RedrawElems redrawElems = new RedrawElems();
            redrawElems.SetDynamicsViewsFromActiveViewSet(Session.GetActiveViewport());
            redrawElems.DrawMode = DgnDrawMode.TempDraw;
            redrawElems.DrawPurpose = DrawPurpose.OverlayViewSet;

            DSegment3d segment = new DSegment3d(startPoint, endPoint);
            LineElement lineElement = new LineElement(Bentley.MstnPlatformNET.Session.Instance.GetActiveDgnModel(), null, segment);
            redrawElems.DoRedraw(lineElement);
        }
        public static string GetElementInstanceId(Interop.Element element)
        {
            string id = element.ID64.ToString();
            // Elements in the active model are keyed by their id alone, e.g. "1234".
            if (!element.ModelReference.IsAttachment)
                return id;
            String designFilename = element.ModelReference.DesignFile.Name;
            string modelName = element.ModelReference.Name;
            string attachmentName = element.ModelReference.AsAttachment.LogicalName;
            // Attached elements join the file, model, attachment logical name and id with colons,
            // e.g. "site.dgn:Default:Ref1:1234", since the same id can occur in different files.
            return string.Format("{0}:{1}:{2}:{3}", designFilename, modelName, attachmentName, id);
        }
    }
}
