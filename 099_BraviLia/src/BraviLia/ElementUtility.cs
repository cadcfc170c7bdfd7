/*
 * Bridges the DgnPlatform element API and the MicroStation COM interop API for sign elements:
 * assembly cells, the panels inside them, posts, connectors, labels and shapes, each recognised by
 * wrapping an element in its item type and checking IsValid. Elements are found by 64-bit id,
 * first in the active model and then in its attachments. An instance id string is either the bare
 * id, for an element of the active model, or "file:model:logical:id" for one in an attachment.
 * Links between sign parts are stored ids: a connector's SourceItemId points to an assembly and
 * its TargetItemId to a post instance, a label's Id to the assembly, panel or post it annotates,
 * and a shape's LabelId to its label. FindAssemblyElementsForElement climbs from any part to its
 * assembly and then either collects the whole group or copies it under a transform and relinks the
 * copies. Many edits are saved through COM elements fetched by id and Rewrite, so those elements
 * must already be in a model.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.GeometryNET;
using Bentley.Interop.MicroStationDGN;
using Bentley.MstnPlatformNET;
using Bentley.MstnPlatformNET.InteropServices;
using Common;
using static Bentley.MstnPlatformNET.InteropServices.Utilities;
using Element = Bentley.DgnPlatformNET.Elements.Element;
using TextNodeElement = Bentley.DgnPlatformNET.Elements.TextNodeElement;
using TextElement = Bentley.DgnPlatformNET.Elements.TextElement;
using LineElement = Bentley.DgnPlatformNET.Elements.LineElement;
using CellElement = Bentley.Interop.MicroStationDGN.CellElement;


namespace BraviLia
{
    /// <summary>
    /// Holds no state of its own; most members read the active model through SignsApp, Session or
    /// ComApp at call time, so their results depend on which model is active when they run.
    /// </summary>
    internal static class ElementUtility
    {
        /// <summary>
        /// Puts the element on the named level and sets weight, color and line style to follow the
        /// level, all applied in one ElementPropertiesSetter.Apply. If the level name is unknown,
        /// the element keeps its current level but is still switched to by-level symbology, so it
        /// then takes weight, color and style from whatever level it is on.
        /// </summary>
        public static void SetSymbologyByLevel(Element element, string levelName)
        {
            var levelId = LevelUtility.GetLevelByNameCOM(levelName);
            var eps = new ElementPropertiesSetter();
            // A level id of -1 is the not-found value here; skipping SetLevel leaves the element
            // on its existing level.
            if (levelId != (LevelId) (-1))
            {
                eps.SetLevel(levelId);
            }
            eps.SetWeight(SymbologyValue.WeightByLevel);
            eps.SetColor(SymbologyValue.ColorByLevel);
            eps.SetLinestyle((int) SymbologyValue.StyleByLevel, null);
            eps.Apply(element);
        }

        /// <summary>
        /// True for both single text and multi-line text node elements; any other kind, including a
        /// cell that contains text, gives false.
        /// </summary>
        public static bool IsText(Element element)
        {
            return element.ElementType == MSElementType.TextNode || element.ElementType == MSElementType.Text;
        }

        /// <summary>
        /// Copies the element into the active model, moves the copy by the transform and stamps the
        /// given graphic group on it. Any exception is logged and null is returned; a copy already
        /// added to the model before the exception stays there.
        /// </summary>
        public static Element CopyElement(Element element, TransformInfo transform, uint graphicGroupNumber)
        {
            Element newElement = null;
            try
            {
                using (var ecc = new ElementCopyContext(SignsApp.GetActiveDgnModel()))
                {
                    // With WriteElements off, DoCopy only builds the copy in memory, so the
                    // transform is applied before the explicit AddToModel stores it.
                    ecc.WriteElements = false;
                    ecc.PreserveElementIds = true;
                    newElement = ecc.DoCopy(element);
                    newElement.ApplyTransform(transform);
                    newElement.AddToModel();
                    // The group number is set through COM by element id, which only resolves once
                    // AddToModel has put the copy in the model; this call must therefore come
                    // after AddToModel.
                    SetGraphicGroupNumber(newElement, graphicGroupNumber);
                }
            }
            catch (Exception exception)
            {
                LogUtility.LogEx(exception);
                newElement = null;
            }

            return newElement;
        }

        /// <summary>
        /// The centre of the range box in X and Y only; Z stays 0. Each bound is halved before
        /// adding so the sum of two large values cannot overflow.
        /// </summary>
        /// <summary>
        /// The centre of the range the elements cover together (an empty list gives the origin).
        /// </summary>
        public static DPoint3d FindCenterOfElements(List<Element> elements)
        {
            // NullRange starts empty, so the first Extend sets both corners; elements that are not
            // displayable or whose range cannot be computed add nothing.
            DRange3d total = DRange3d.NullRange;
            foreach (var element in elements)
            {
                DRange3d range;
                if (element is DisplayableElement displayable && displayable.CalcElementRange(out range) == StatusInt.Success)
                {
                    total.Extend(range.Low);
                    total.Extend(range.High);
                }
            }
            // Empty when no element contributed a range, including an empty list.
            if (total.IsEmpty())
                return DPoint3d.Zero;
            // Plain per-axis midpoint, Z included. Example: ranges (0,0,0)-(10,4,0) and
            // (20,-2,0)-(30,6,2) merge to (0,-2,0)-(30,6,2), giving the centre (15,2,1).
            return new DPoint3d((total.Low.X + total.High.X) / 2, (total.Low.Y + total.High.Y) / 2, (total.Low.Z + total.High.Z) / 2);
        }

        /// <summary>
        /// Midpoint of the COM element's range box in X and Y; Z keeps the default 0 of the new
        /// Point3d. Each bound is halved before adding, e.g. High.X 10 and Low.X 4 give 5 + 2 = 7.
        /// An id that resolves to nothing makes GetElementByID64 return null, and the Range access
        /// then throws.
        /// </summary>
        public static Point3d GetCentroid(long id)
        {
            Point3d centroid;
            centroid = new Point3d();
            var element = GetElementByID64(id);
            centroid.X = element.Range.High.X / 2d + element.Range.Low.X / 2d;
            centroid.Y = element.Range.High.Y / 2d + element.Range.Low.Y / 2d;
            return centroid;
        }

        /// <summary>
        /// Returns 0 when the id is found neither in the active model nor in any attachment with a
        /// present file; 0 is also the value an element outside any graphic group reports, so
        /// callers cannot tell the two apart.
        /// </summary>
        public static uint GetGraphicGroupNumber(long id)
        {
            var element = FindElementById(id);
            if (element == null)
            {
                return 0;
            }

            return GetGraphicGroupNumber(element);
        }

        /// <summary>
        /// Reads the group straight from the given element through ElementPropertiesGetter, without
        /// a lookup by id.
        /// </summary>
        public static uint GetGraphicGroupNumber(Element element)
        {
            var getter = new ElementPropertiesGetter(element);
            return getter.GraphicGroup;
        }

        /// <summary>
        /// The change is made and saved on the COM element fetched by id, so the element must
        /// already be in the active model or an attachment for its id to resolve. The uint is cast
        /// to int, so a value above int.MaxValue wraps to a negative number.
        /// </summary>
        public static void SetGraphicGroupNumber(Element element, uint graphicGroupNumber)
        {
            var comElement = GetElementByID64((long) element.ElementId);
            comElement.GraphicGroup = (int) graphicGroupNumber;
            comElement.Rewrite();
        }
        
        /// <summary>
        /// Looks the element up only in the active model reference, not in attachments. Only cells
        /// are renamed; any other element type is left as it is without a message.
        /// </summary>
        public static void ChangeCellName(Element element, string name)
        {
            var comElement = ComApp.ActiveModelReference.GetElementByID64((long)element.ElementId);
            if (comElement.IsCellElement())
            {
                var cell = comElement.AsCellElement();
                cell.Name = name;
                cell.Rewrite();
            }
        }

        /// <summary>
        /// Rewrites the station line of a post label to "STA. &lt;station&gt;", or "STA. N/A" when
        /// station is null or empty; e.g. station "10+25" gives "STA. 10+25". The station line is
        /// recognised by containing '+', so text written as "STA. N/A" has no '+' and is not found
        /// again by a later call. Elements that are neither text nodes nor text are ignored.
        /// </summary>
        public static void UpdatePostLabelStation(Element postLabelElement, string station)
        {
            //update post station
            var newStation = string.Format("STA. {0}", string.IsNullOrEmpty(station) ? "N/A" : station);
            
            if (postLabelElement is TextNodeElement)
            {
                // The text node is edited through COM, found by id in the active model only; COM
                // text lines are numbered from 1, hence the loop from 1 to TextLinesCount.
                var te =  SignsApp.microstation.ActiveModelReference.GetElementByID64((long)postLabelElement.ElementId).AsTextNodeElement();
                
                for (int i = 1; i <= te.TextLinesCount; i++)
                {
                    var textLine = te.get_TextLine(i);
                    if (textLine.Contains("+"))
                    {
                        te.set_TextLine(i, newStation);
                        // Each matching line is redrawn and saved right after it is set, so every
                        // line that contains '+' receives the same station text.
                        te.Redraw(MsdDrawingMode.Normal);
                        te.Rewrite();
                    }
                }
            }
            else if (postLabelElement is TextElement)
            {
                // A single text element has one string; the whole text is replaced when it
                // contains '+'.
                var te =  SignsApp.microstation.ActiveModelReference.GetElementByID64((long) postLabelElement.ElementId).AsTextElement();

                if (te.Text.Contains("+"))
                {
                    te.Text = newStation;
                    te.Redraw(MsdDrawingMode.Normal);
                    te.Rewrite();
                }
            }
        }
        
        /// <summary>
        /// Same lookup as the two-argument overload, without the intersectable filter.
        /// </summary>
        public static Bentley.Interop.MicroStationDGN.Element GetElementByID64(long id)
        {
            return GetElementByID64(id, false);
        }

        /// <summary>
        /// Id 0 returns null at once. Otherwise the active model is tried first; if that call
        /// throws, the attachments are tried in order and the first one that yields a non-null
        /// element ends the search. With testinsterstaable true, a hit that is not an
        /// IntersectableElement does not end the search and the next attachment is tried. An
        /// attachment whose lookup throws is skipped. With testinsterstaable false, a null result
        /// means no attachment held the id.
        /// </summary>
        public static Bentley.Interop.MicroStationDGN.Element GetElementByID64(long id, bool testinsterstaable)
        {
            if (id == 0)
                return null;

            var elementId = new ElementId(ref id);
            Bentley.Interop.MicroStationDGN.Element element = null;
            try
            {
                // The attachment search runs only when this call throws; a null result from the
                // active model is returned as it is.
                element = ComApp.ActiveModelReference.GetElementByID64((long) elementId);
            }
            catch
            {
                foreach (Attachment item in ComApp.ActiveModelReference.Attachments)
                {
                    try
                    {
                        element = item.GetElementByID64((long) elementId);
                        if (testinsterstaable && !(element is IntersectableElement))
                        {
                            continue;
                        }

                        if (!(element == null))
                        {
                            try
                            {
                                var name = item.Name;
                            }
                            catch
                            {
                            }

                            // The first attachment with a hit wins; later attachments that hold
                            // the same id are not searched.
                            break;
                        }
                    }
                    catch
                    {
                    }
                }
            }

            return element;
        }
        
        /// <summary>
        /// DgnPlatform counterpart of GetElementByID64: active model first, then attachments whose
        /// files are present, the first hit winning. An exception is logged and the element found
        /// so far is returned. An element from an attachment comes back in its own model's
        /// coordinates, unlike FindElementByInstanceId, which applies the attachment offset.
        /// </summary>
        public static Element FindElementById(long id)
        {
            Element element = null;
            try
            {
                var elementId = new ElementId(ref id);
                element = SignsApp.GetActiveDgnModel().FindElementById(elementId);
                if (element == null)
                {
                    foreach (var dgnModelRef in SignsApp.GetActiveDgnModel().GetDgnAttachments())
                    {
                        // An attachment whose file cannot be found has no model to search, so it
                        // is skipped instead of being opened.
                        if (dgnModelRef.AsDgnAttachment().IsMissingFile)
                        {
                            continue;
                        }
                        
                        element = dgnModelRef.GetDgnModel().FindElementById(elementId);
                        if (element != null)
                        {
                            break;
                        }
                    }
                }
            }
            catch (Exception exception)
            {
                LogUtility.LogEx(exception);
            }

            return element;
        }
        
        /// <summary>
        /// Writes one LogError line for each item type the element passes; an element matching
        /// several types gives several lines, and one matching none gives no output.
        /// </summary>
        public static void DebugItemTypeIsValid(Element element)
        {
            if (new AssemblyItemType(element).IsValid)
            {
                LogUtility.LogError("DebugIsValid - Element is Assembly");
            }

            if (new ConnectorItemType(element).IsValid)
            {
                LogUtility.LogError("DebugIsValid - Element is Connector");
            }

            if (new LabelItemType(element).IsValid)
            {
                LogUtility.LogError("DebugIsValid - Element is Label");
            }

            if (new PanelItemType(element).IsValid)
            {
                LogUtility.LogError("DebugIsValid - Element is Panel");
            }

            if (new PostItemType(element).IsValid)
            {
                LogUtility.LogError("DebugIsValid - Element is Post");
            }

            if (new ShapeItemType(element).IsValid)
            {
                LogUtility.LogError("DebugIsValid - Element is Shape");
            }
        }

        /// <summary>
        /// Copies every element that model.GetElements yields, graphic or not, into a list that
        /// callers can count and walk more than once.
        /// </summary>
        public static List<Element> GetElementsFromModel(DgnModel model)
        {
            var elements = new List<Element>();
            foreach (var element in model.GetElements())
            {
                elements.Add(element);
            }

            return elements;
        }
        
        /// <summary>
        /// Wraps every element of the model, not only graphic ones, in a PostItemType and keeps the
        /// valid ones, in the model's enumeration order.
        /// </summary>
        public static List<PostItemType> FindPostItemTypesFromModel(DgnModel model)
        {
            var postItemTypes = new List<PostItemType>();
            foreach ( var element in model.GetElements())
            {
                var postItemType = new PostItemType(element);
                if (postItemType.IsValid)
                {
                    postItemTypes.Add(postItemType);
                }
            }

            return postItemTypes;
        }

        /// <summary>
        /// Draws a temporary line in the dynamics views of the active viewport. The LineElement is
        /// built with no template element and never added to the model, so nothing is stored.
        /// </summary>
        public static void DrawDynamicLine(DPoint3d startPoint, DPoint3d endPoint)
        {
            var redraw = new RedrawElems();
            redraw.SetDynamicsViewsFromActiveViewSet(Session.GetActiveViewport());
            redraw.DrawMode = DgnDrawMode.TempDraw;
            redraw.DrawPurpose = DrawPurpose.Dynamics;
            var segment = new DSegment3d(startPoint, endPoint);
            var lineElement = new LineElement(SignsApp.GetActiveDgnModel(), null, segment);
            redraw.DoRedraw(lineElement);
        }
        
        /// <summary>
        /// Shows the elements moved by the vector from startPoint to endPoint, e.g. start
        /// (100,50,0) and end (130,40,0) give a shift of (30,-10,0). Each element is drawn through
        /// its PlacementGuide.Clone result, so the originals are not moved.
        /// </summary>
        public static void DrawDynamicElements(List<Element> elements, DPoint3d startPoint, DPoint3d endPoint)
        {
            var transformDVector = new DVector3d(startPoint, endPoint);
            var redraw = new RedrawElems();
            redraw.SetDynamicsViewsFromActiveViewSet(Session.GetActiveViewport());
            redraw.DrawMode = DgnDrawMode.TempDraw;
            redraw.DrawPurpose = DrawPurpose.Dynamics;
            // The translation is set on the redraw itself, so the offset exists only in what is
            // displayed.
            redraw.Transform = DTransform3d.FromTranslation(transformDVector);
            foreach (var element in elements)
            {
                redraw.DoRedraw(PlacementGuide.Clone(element));
            }
        }

        
        /// <summary>
        /// Returns the first valid assembly among the active model's graphic elements whose Name
        /// equals name exactly, with a case-sensitive comparison; null when none matches.
        /// </summary>
        public static AssemblyItemType FindAssemblyByName(string name)
        {
            foreach (var element in SignsApp.GetActiveDgnModel().GetGraphicElements())
            {
                var assembly = new AssemblyItemType(element);
                if (assembly.IsValid)
                {
                    if (name == assembly.Name)
                    {
                        return assembly;
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Searches only the direct attachments of the active model, matching Name exactly; the
        /// first match wins and null means none matched.
        /// </summary>
        public static ModelReference GetModelReference(string modelName)
        {
            foreach (ModelReference mr  in SignsApp.microstation.ActiveModelReference.Attachments)
            {
                if (mr.Name == modelName)
                {
                    return mr;
                }
            }

            return null;
        }

        /// <summary>
        /// For an element of the active model this is the plain decimal ID64. For one in an
        /// attachment it is "design:model:logical:id" built from the attachment's design file name,
        /// model name and logical name, e.g. "roads.dgn:Default:REF1:12345".
        /// </summary>
        public static string GetElementInstanceId(Bentley.Interop.MicroStationDGN.Element element)
        {
            var id = element.ID64.ToString();
            if (!element.ModelReference.IsAttachment)
            {
                return id;
            }

            var design = element.ModelReference.DesignFile.Name;
            var model = element.ModelReference.Name;
            var logical = element.ModelReference.AsAttachment.LogicalName;

            return string.Format("{0}:{1}:{2}:{3}", design, model, logical, id);

        }

        /// <summary>
        /// Compares the element's file name, model name and default reference logical name with
        /// those of the active file and model; when all three match, the bare id is returned,
        /// otherwise the four-part form. A ':' inside a file, model or logical name yields more
        /// than four parts, which FindElementByInstanceId then rejects.
        /// </summary>
        public static string GetElementInstanceId(Element element)
        {
            var id = element.ElementId.ToString();
            var model = element.DgnModelRef.GetModelInfo().Name;
            var logical = element.DgnModelRef.GetModelInfo().DefaultRefLogical;
            var file = element.DgnModelRef.GetDgnFile().GetFileName();
            // The folder is removed so the comparison and the stored id use the bare file name, as
            // ActiveDesignFile.Name does.
            file = System.IO.Path.GetFileName(file);
            var activeFile = SignsApp.microstation.ActiveDesignFile.Name;
            var activeModel = SignsApp.microstation.ActiveModelReference.Name;
            var activeLogical = SignsApp.microstation.ActiveModelReference.DefaultLogicalName;
            if (model == activeModel && logical == activeLogical && file == activeFile)
            {
                return id;
            }

            return string.Format("{0}:{1}:{2}:{3}", file, model, logical, id);
        }

        /// <summary>
        /// Turns an instance id back into an element. A string without ':' is parsed as a bare id
        /// and looked up in the active model only; a non-numeric string makes Convert.ToInt64
        /// throw. A string with ':' must split into exactly four parts. The first attachment
        /// matching file name, model name and logical name is searched, and its result is final: no
        /// further attachment is tried.
        /// </summary>
        public static Element FindElementByInstanceId(string instanceId)
        {
            if (string.IsNullOrEmpty(instanceId))
            {
                return null;
            }

            if (!instanceId.Contains(':'))
            {
                var id = System.Convert.ToInt64(instanceId);
                var elementId = new ElementId(ref id);
                return SignsApp.GetActiveDgnModel().FindElementById(elementId);
            }

            var parts = instanceId.Split(':');
            if (parts.Length != 4)
            {
                return null;
            }

            var design = parts[0];
            var model = parts[1];
            var logical = parts[2];
            var element = parts[3];

            foreach (var attach in SignsApp.GetActiveDgnModel().GetDgnAttachments())
            {
                if (attach.AsDgnAttachment().IsMissingFile)
                {
                    continue;
                }
                var att = attach.GetDgnFile().GetFileName();
                att = System.IO.Path.GetFileName(att);
                if (design != att)
                {
                    continue;
                }

                var dgnModel = attach.GetDgnModel();
                var mod = dgnModel.ModelName;
                if (model != mod)
                {
                    continue;
                }

                // An attachment that is not a DgnAttachment is compared against an empty logical
                // name, so only ids whose third part is empty can match it.
                var log = attach.IsDgnAttachment ? attach.AsDgnAttachment().LogicalName : string.Empty;
                if (logical != log)
                {
                    continue;
                }

                // The id part is parsed only after an attachment has matched, so a non-numeric id
                // part throws only in that case.
                var id = System.Convert.ToInt64(element);
                var elementId = new ElementId(ref id);
                // The found element is moved by the attachment's offset so that its coordinates
                // are in the active model's space. A missing element gives null.
                var foundElement = dgnModel.FindElementById(elementId);
                if (foundElement == null)
                {
                    return null;
                }
                var transform = GetDgnTransformInfo(dgnModel);
                foundElement.ApplyTransform(transform);
                return foundElement;
            }
            return null;
        }
        
        /// <summary>
        /// Builds a translation-only TransformInfo from the attachment's reference-to-master
        /// transform; rotation and scale of the attachment are not carried over. The translation,
        /// read in master units, is scaled to UORs with the model's UorPerMaster, e.g. (12.5,-3,0)
        /// at 10000 UORs per master unit becomes (125000,-30000,0). The attachment is looked up by
        /// the model's name, and GetModelReference returns null when no attachment has that name.
        /// </summary>
        public static TransformInfo GetDgnTransformInfo(DgnModel dgnModel)
        {
            var uorResolution = (double) dgnModel.GetModelInfo().UorPerMaster;
            var attModel = GetModelReference(dgnModel.ModelName);
            var transform = attModel.AsAttachment.GetReferenceToMasterTransform();
            // Point3dFromTransform3d takes the translation part of the COM transform; the
            // transform is passed by ref as the interop signature requires.
            var comPoint = SignsApp.microstation.Point3dFromTransform3d(ref transform);
            var pointTransformed = new DPoint3d(comPoint.X * uorResolution, comPoint.Y * uorResolution,
                comPoint.Z * uorResolution);
            var pointOriginal = DPoint3d.Zero;
            return new TransformInfo(DTransform3d.FromTranslation(new DVector3d(pointOriginal,
                pointTransformed)));
        }

        /// <summary>
        /// Works out the station of a post cell from its snap origin along the post's alignment.
        /// The origin is in UORs and is divided by the active model's UORsPerMasterUnit, e.g.
        /// (1000000,250000,0) at 10000 gives (100,25,0). Returns an empty string when the post item
        /// type is invalid or its alignment cannot be made current. The element must be a cell
        /// header; for anything else the as-cast gives null and GetSnapOrigin throws.
        /// </summary>
        internal static string GetNewStation(Element post)
        {
            var pit = new PostItemType(post);
            if (pit.IsValid)
            {
                var p3 = new DPoint3d(0, 0, 0);
                var activeP3 = new DPoint3d(0, 0, 0);
                ((DisplayableElement) post as CellHeaderElement).GetSnapOrigin(out p3);
                var scale = SignsApp.microstation.ActiveModelReference.UORsPerMasterUnit;
                activeP3.X = p3.X / scale;
                activeP3.Y = p3.Y / scale;
                activeP3.Z = p3.Z / scale;
                // A station is computed only when the post's alignment was set as current;
                // otherwise the method falls through to the empty string.
                if (AlignmentUtility.SetCurrentAlignmentFromName(pit.Alignment))
                {
                    return PlacementGuide.GetStation(PeltelinSigns.m_al, activeP3);
                }
            }
            return string.Empty;
        }

        /// <summary>
        /// Recomputes a post's station, stores it on the post's item type and rewrites the station
        /// line of its label. Posts in attachments, whose instance id holds ':', are left as they
        /// are. The work runs inside a SuspendElementEventHandler scope that is disposed on every
        /// exit, the early return included.
        /// </summary>
        public static void UpdatePostAndLabelStation(Element postElement)
        {
            using (var suspend = new SuspendElementEventHandler())
            {
                var instanceId = GetElementInstanceId(postElement);
                if (instanceId.Contains(":"))
                {
                    return;
                }
                var newStation = GetNewStation(postElement);
                var pit = new PostItemType(postElement);
                // The raw station, possibly empty, is stored on the post, while the label below
                // receives the formatted "STA. ..." text.
                pit.Station = newStation;
                //update post station
                newStation = string.Format("STA. {0}", string.IsNullOrEmpty(newStation) ? "N/A" : newStation);
                // The label is found by the post's element id; when there is none, or it is not
                // text, only the post's station changes.
                var postLabel = PeltelinSigns.FindLabelWithPostId((long)postElement.ElementId);
                if (postLabel is TextNodeElement)
                {
                    var te =
                        SignsApp.microstation.ActiveModelReference.GetElementByID64((long) postLabel.ElementId)
                            .AsTextNodeElement();
                    for (var i = 1; i <= te.TextLinesCount; i++)
                    {
                        var textLine = te.get_TextLine(i);
                        if (textLine.Contains("+"))
                        {
                            te.set_TextLine(i, newStation);
                            te.Redraw(MsdDrawingMode.Normal);
                            te.Rewrite();
                        }
                    }
                }
                else if (postLabel is TextElement)
                {
                    var te =
                        SignsApp.microstation.ActiveModelReference.GetElementByID64((long) postLabel.ElementId)
                            .AsTextElement();
                    if (te.Text.Contains("+"))
                    {
                        te.Text = newStation;
                        te.Redraw(MsdDrawingMode.Normal);
                        te.Rewrite();
                    }
                }
            }
        }

        /// <summary>
        /// Replaces the connector between an assembly and a post. Nothing changes when either item
        /// type is invalid or either element cannot be found by id. Otherwise the old connector, if
        /// valid, is deleted, and a new line is drawn through PlacementGuide in the assembly's
        /// graphic group only when the userConnectOnPlace setting is on.
        /// </summary>
        public static void ReplaceConnector(AssemblyItemType assemblyItemType, PostItemType postItemType,
            ConnectorItemType connectorElement)
        {
            if (!assemblyItemType.IsValid || !postItemType.IsValid)
            {
                return;
            }

            var sign = GetElementByID64((long)assemblyItemType.Element.ElementId);
            var post = GetElementByID64((long)postItemType.Element.ElementId);

            if (sign == null || post == null)
            {
                return;
            }
            if (connectorElement.IsValid)
            {
                // The deletion comes before the setting check, so with the setting off the post is
                // left without any connector.
                connectorElement.Element.DeleteFromModel();
            }

            if(Dralelin.Properties.Settings.Default.userConnectOnPlace)
                PlacementGuide.DrawConnectorLine(sign.AsCellElement(), post.AsCellElement(), postItemType.AssemblyName, false, sign.GraphicGroup);
            

        }

        /// <summary>
        /// Returns the first connector whose TargetItemId equals the post's instance id, bare for
        /// an active-model post or four-part otherwise. Connectors lacking a source or target id
        /// are skipped; null when none matches.
        /// </summary>
        public static ConnectorItemType FindConnectorItemTypeForPost(PostItemType postItemType, List<ConnectorItemType> connectorItemTypes)
        {
            var id = GetElementInstanceId(postItemType.Element);
            foreach (var connectorItemType in connectorItemTypes)
            {
                if(string.IsNullOrEmpty(connectorItemType.TargetItemId))
                    continue;
                if (string.IsNullOrEmpty(connectorItemType.SourceItemId))
                    continue;
                if (id == connectorItemType.TargetItemId)
                {
                    return connectorItemType;
                }
            }

            return null;
        }

        /// <summary>
        /// Only labels whose HasShape text is exactly "True" are considered. The shape found is the
        /// one whose LabelId equals the label's bare element id. The active model's graphic
        /// elements are rescanned on every call.
        /// </summary>
        public static ShapeItemType FindShapeItemTypeForLabelItemType(LabelItemType labelItemType)
        {
            if (labelItemType.HasShape != "True")
            {
                return null;
            }

            var instanceId = labelItemType.Element.ElementId.ToString();
            var shapeItemTypes = FindShapeItemTypesFromActiveDgnModel();
            foreach (var shapeItemType in shapeItemTypes)
            {
                if (shapeItemType.LabelId == instanceId)
                {
                    return shapeItemType;
                }
            }

            return null;
        }

        /// <summary>
        /// Reverse of the label-to-shape lookup: the first label whose bare element id equals the
        /// shape's LabelId, with no HasShape check; the active model is rescanned on every call.
        /// </summary>
        public static LabelItemType FindLabelItemTypeForShapeItemType(ShapeItemType shapeItemType)
        {
            var labelItemTypes = FindLabelItemTypesFromActiveDgnModel();
            var shapeElementInstance = shapeItemType.LabelId;
            foreach (var labelItemType in labelItemTypes)
            {
                var labelItemTypeInstance = labelItemType.Element.ElementId.ToString();
                if (labelItemTypeInstance == shapeElementInstance)
                {
                    return labelItemType;
                }
            }

            return null;
        }

        /// <summary>
        /// For each post that has a connector, finds its assembly from the connector's
        /// SourceItemId, falling back to the assembly named by the post's AssemblyName, then
        /// redraws the connector and refreshes the post's station. Posts with no connector are left
        /// untouched. The connector list is gathered once before the loop, so connectors drawn
        /// during the loop are not seen by later posts.
        /// </summary>
        public static void ReplaceConnectors(List<PostItemType> postItemTypes)
        {
            using (var suspend = new SuspendElementEventHandler())
            {
                if (postItemTypes.Count == 0)
                {
                    return;
                }
                // Get all connectors for all posts        
                var connectorItemTypes = PeltelinSigns.FindConnectorItemTypeInActiveDgnModel();
                if (connectorItemTypes.Count == 0)
                {
                    return;
                }
                // Replace connectors for post
                foreach (var postItemType in postItemTypes)
                {
                    var connectorItemType = FindConnectorItemTypeForPost(postItemType, connectorItemTypes);
                    if (connectorItemType != null)
                    {
                        var assemblyItemType =
                            new AssemblyItemType(FindElementById(System.Convert.ToInt64(connectorItemType.SourceItemId)));

                        if (!assemblyItemType.IsValid)
                        {
                            assemblyItemType = FindAssemblyByName(postItemType.AssemblyName);
                        }

                        // FindAssemblyByName returns null when no assembly has that name, which
                        // this check catches.
                        if (assemblyItemType != null)
                        {
                            ReplaceConnector(assemblyItemType, postItemType, connectorItemType);
                            UpdatePostAndLabelStation(postItemType.Element);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Refreshes every post of the active model; each call opens its own suspend scope.
        /// </summary>
        public static void UpdatePostAndLabelStationFromActiveDgnModel()
        {
            var postItemTypes = FindPostItemTypesFromActiveDgnModel();
            foreach (var postItemType in postItemTypes)
            {
                UpdatePostAndLabelStation(postItemType.Element);
            }
        }

        public static List<PostItemType> FindPostItemTypesFromActiveDgnModel()
        {
            return FindPostItemTypesFromModel(SignsApp.GetActiveDgnModel());
        }

        /// <summary>
        /// Only graphic elements are scanned here, unlike FindPostItemTypesFromModel, which walks
        /// all elements.
        /// </summary>
        public static List<LabelItemType> FindLabelItemTypesFromActiveDgnModel()
        {
            var labelItemTypes = new List<LabelItemType>();
            foreach (var element in SignsApp.GetActiveDgnModel().GetGraphicElements())
            {
                var labelItemType = new LabelItemType(element);
                if (labelItemType.IsValid)
                {
                    labelItemTypes.Add(labelItemType);
                }
            }

            return labelItemTypes;
        }
        
        /// <summary>
        /// Same scan as for labels, keeping the valid shapes in the model's enumeration order.
        /// </summary>
        public static List<ShapeItemType> FindShapeItemTypesFromActiveDgnModel()
        {
            var shapeItemTypes = new List<ShapeItemType>();
            foreach (var element in SignsApp.GetActiveDgnModel().GetGraphicElements())
            {
                var shapeItemType = new ShapeItemType(element);
                if (shapeItemType.IsValid)
                {
                    shapeItemTypes.Add(shapeItemType);
                }
            }

            return shapeItemTypes;
        }

        /// <summary>
        /// Returns the assembly cell's own ID64 first, then the ID64 of each sub-element that
        /// GetSubElements returns, all as decimal strings. A lookup that fails or finds something
        /// other than a cell gives an empty list.
        /// </summary>
        public static List<string> GetAssemblyAndPanelIds(Element assemblyElement)
        {
            var ids = new List<string>();
            var comElement = GetElementByID64((long)assemblyElement.ElementId);
            if (!(comElement is CellElement))
            {
                return ids;
            }
            var cell = comElement as CellElement;
            ids.Add(cell.ID64.ToString());

            var children = cell.GetSubElements();
            // Reset places the enumerator before the first sub-element so the MoveNext loop starts
            // from the beginning.
            children.Reset();
            while (children.MoveNext())
            {
                ids.Add(children.Current.ID64.ToString());
            }

            return ids;
        }
        
        /// <summary>
        /// Same as GetAssemblyAndPanelIds, but without the assembly's own id.
        /// </summary>
        public static List<string> GetPanelIds(Element assemblyElement)
        {
            var ids = new List<string>();
            var comElement = GetElementByID64((long)assemblyElement.ElementId);
            if (!(comElement is CellElement))
            {
                return ids;
            }
            var cell = comElement as CellElement;

            var children = cell.GetSubElements();
            children.Reset();
            while (children.MoveNext())
            {
                ids.Add(children.Current.ID64.ToString());
            }

            return ids;
        }

        /// <summary>
        /// Shape to label through the shape's LabelId, then label to assembly through whatever
        /// element the label points at.
        /// </summary>
        static Element FindAssemblyElementFromItemType(ShapeItemType shapeItemType, List<ConnectorItemType> connectorItemTypes)
        {
            var labelItemType = FindLabelItemTypeForShapeItemType(shapeItemType);
            if (labelItemType == null)
            {
                return null;
            }

            return FindAssemblyElementFromItemType(labelItemType, connectorItemTypes);
        }

        /// <summary>
        /// A panel is a child of its assembly cell; the parent is accepted only when it is itself
        /// an assembly, so a top-level panel or one under another kind of cell gives null.
        /// </summary>
        static Element FindAssemblyElementFromItemType(PanelItemType panelItemType)
        {
            var assemblyElement = panelItemType.Element.ParentElement;
            if (assemblyElement != null && SignsItemTypeLibrary.IsAssemblyElement(assemblyElement))
            {
                return assemblyElement;
            }

            return null;
        }
        
        /// <summary>
        /// A valid connector's SourceItemId holds the assembly's bare id.
        /// </summary>
        static Element FindAssemblyElementFromItemType(ConnectorItemType connectorItemType)
        {
            if (!connectorItemType.IsValid)
            {
                return null;
            }
            return FindElementById(System.Convert.ToInt64(connectorItemType.SourceItemId));
        }

        /// <summary>
        /// Post to connector through the post's instance id, then connector to assembly through its
        /// SourceItemId.
        /// </summary>
        static Element FindAssemblyElementFromItemType(PostItemType postItemType, List<ConnectorItemType> connectorItemTypes)
        {
            if (!postItemType.IsValid)
            {
                return null;
            }
            var connectorType = FindConnectorItemTypeForPost(postItemType, connectorItemTypes);
            if (connectorType != null && connectorType.IsValid)
            {
                return FindElementById(System.Convert.ToInt64(connectorType.SourceItemId));
            }

            return null;
        }
        
        /// <summary>
        /// A label's Id holds the element it annotates, which may be the assembly itself, one of
        /// its panels or a post; each case is followed to the assembly. An empty Id gives null, and
        /// a non-numeric one makes Convert.ToInt64 throw.
        /// </summary>
        static Element FindAssemblyElementFromItemType(LabelItemType labelItemType, List<ConnectorItemType> connectorItemTypes)
        {
            if (string.IsNullOrEmpty(labelItemType.Id))
            {
                return null;
            }
            var element = FindElementById(System.Convert.ToInt64(labelItemType.Id));
            if (SignsItemTypeLibrary.IsAssemblyElement(element))
            {
                return element;
            }

            if (SignsItemTypeLibrary.IsPanelElement(element))
            {
                return FindAssemblyElementFromItemType(new PanelItemType(element));
            }
                
            if (SignsItemTypeLibrary.IsPostElement(element))
            {
                var connectorType = FindConnectorItemTypeForPost(new PostItemType(element), connectorItemTypes);
                if (connectorType == null)
                {
                    return null;
                }
                return FindElementById(System.Convert.ToInt64(connectorType.SourceItemId));
            }
            return null;
        }
        
        /// <summary>
        /// Collect-only entry point: a null transform makes the worker gather the assembly group
        /// without copying anything.
        /// </summary>
        public static List<Element> FindAssemblyElementsForElement(Element element)
        {
            return FindAssemblyElementsForElement(element, null);
        }

        /// <summary>
        /// Dispatches on the element's kind, checked in this order, so an element passing several
        /// checks is handled by the first one; an element of none of these kinds gives null.
        /// </summary>
        public static Element FindAssemblyElementForElement(Element element, List<ConnectorItemType> connectorItemTypes)
        {
            Element assemblyElement = null;
            if (SignsItemTypeLibrary.IsAssemblyElement(element))
            {
                assemblyElement = element;
            }
            else if (SignsItemTypeLibrary.IsPostElement(element))
            {
                assemblyElement = FindAssemblyElementFromItemType(new PostItemType(element), connectorItemTypes);
            }
            else if (SignsItemTypeLibrary.IsConnectorElement(element))
            {
                assemblyElement = FindAssemblyElementFromItemType(new ConnectorItemType(element));
            }
            else if (SignsItemTypeLibrary.IsLabelElement(element))
            {
                assemblyElement = FindAssemblyElementFromItemType(new LabelItemType(element), connectorItemTypes);
            }
            else if (SignsItemTypeLibrary.IsShapeElement(element))
            {
                assemblyElement = FindAssemblyElementFromItemType(new ShapeItemType(element), connectorItemTypes);
            }
            else if (SignsItemTypeLibrary.IsPanelElement(element))
            {
                assemblyElement = FindAssemblyElementFromItemType(new PanelItemType(element));
            }

            return assemblyElement;
        }

        /// <summary>
        /// Each Copy overload copies the wrapped element through CopyElement and wraps the copy in
        /// the same item type; when the copy fails, the wrapper is built from null.
        /// </summary>
        public static PanelItemType Copy(PanelItemType panelItemType, TransformInfo transform, uint graphicGroupNumber)
        {
            var element = CopyElement(panelItemType.Element, transform, graphicGroupNumber);
            
            return new PanelItemType(element);
        }
        public static AssemblyItemType Copy(AssemblyItemType assembyItemType, TransformInfo transform, uint graphicGroupNumber)
        {
            var element = CopyElement(assembyItemType.Element, transform, graphicGroupNumber);
            
            return new AssemblyItemType(element);
        }

        public static PostItemType Copy(PostItemType postItemType, TransformInfo transform, uint graphicGroupNumber)
        {
            var element = CopyElement(postItemType.Element, transform, graphicGroupNumber);
            
            return new PostItemType(element);
        }

        public static LabelItemType Copy(LabelItemType labelItemType, TransformInfo transform, uint graphicGroupNumber)
        {
            var element = CopyElement(labelItemType.Element, transform, graphicGroupNumber);
            
            return new LabelItemType(element);
        }

        public static ShapeItemType Copy(ShapeItemType shapeItemType, TransformInfo transform, uint graphicGroupNumber)
        {
            var element = CopyElement(shapeItemType.Element, transform, graphicGroupNumber);
            
            return new ShapeItemType(element);
        }
        /// <summary>
        /// Both cells are looked up only in the active model, so the assembly and the post must
        /// live there rather than in an attachment. The post's AssemblyName is passed to
        /// PlacementGuide.DrawConnectorLine along with the group number cast to int.
        /// </summary>
        public static void DrawConnectorLine(AssemblyItemType assemblyItemType, PostItemType postItemType, uint graphicGroupNumber)
        {
            var assemblyName = postItemType.AssemblyName;
            var assemblyCell =
                ComApp.ActiveModelReference.GetElementByID64((long) assemblyItemType.Element.ElementId)
                    .AsCellElement();
            var postCell =
                ComApp.ActiveModelReference.GetElementByID64((long) postItemType.Element.ElementId)
                    .AsCellElement();
            PlacementGuide.DrawConnectorLine(assemblyCell, postCell, assemblyName, false, (int)graphicGroupNumber);
        }
        
        /// <summary>
        /// Returns the first post label whose Id equals the post's bare element id; labels that are
        /// not post labels are skipped.
        /// </summary>
        public static LabelItemType FindLabelItemTypeForPostItemType(PostItemType postItemType, List<LabelItemType> labelItemTypes)
        {
            foreach (var labelItemType in labelItemTypes)
            {
                if (!labelItemType.IsPostLabel)
                {
                    continue;
                }
                if (labelItemType.Id == postItemType.Element.ElementId.ToString())
                {
                    return labelItemType;
                }
            }

            return null;
        }
        
        /// <summary>
        /// Returns the first panel label whose Id equals assemblyId, which may be the assembly's
        /// own id or a panel's id as listed by GetAssemblyAndPanelIds.
        /// </summary>
        public static LabelItemType FindLabelItemTypeForAssembyId(string assemblyId, List<LabelItemType> labelItemTypes)
        {
            foreach (var labelItemType in labelItemTypes)
            {
                if (!labelItemType.IsPanelLabel)
                {
                    continue;
                }
                if (assemblyId == labelItemType.Id)
                {
                    return labelItemType;
                }
            }

            return null;
        }

        /// <summary>
        /// Walks the assembly's direct children for the one whose element id equals id, and returns
        /// it only if it is a valid panel; the search stops at the first id match either way. A
        /// non-numeric id makes Convert.ToInt64 throw.
        /// </summary>
        public static PanelItemType FindPanelItemTypeForId(AssemblyItemType assemblyItemType, string id)
        {
            if (string.IsNullOrEmpty(id))
            {
                return null;
            }
            var idValue = System.Convert.ToInt64(id);
            foreach (var child in assemblyItemType.Element.GetChildren())
            {
                if ((long) child.ElementId == idValue)
                {
                    var pit = new PanelItemType(child);
                    if (pit.IsValid)
                    {
                        return pit;
                    }
                    return null;
                }
            }

            return null;
        }
        /// <summary>
        /// Returns the first valid panel child whose Location equals location. Copied panels
        /// receive new ids, so matching on Location is how a panel of the original assembly is
        /// paired with its copy.
        /// </summary>
        public static PanelItemType FindPanelItemTypeForLocation(AssemblyItemType assemblyItemType, string location)
        {
            if (string.IsNullOrEmpty(location))
            {
                return null;
            }
            foreach (var child in assemblyItemType.Element.GetChildren())
            {
                var pit = new PanelItemType(child);
                if (pit.IsValid && pit.Location == location)
                {
                    return pit;
                }
            }
            return null;
        }

        /// <summary>
        /// Finds the assembly for any sign part, then works in one of two modes. With a null
        /// transform it returns the assembly followed by its posts, panel labels, post labels,
        /// connectors, panel shapes and post shapes, skipping null and invalid entries. With a
        /// transform it copies the assembly under the next assembly name and a new graphic group,
        /// together with its labels, shapes and posts, relinks each copy to its copied target,
        /// draws connectors and refreshes stations, and returns an empty list. An element that
        /// leads to no assembly gives an empty list.
        /// </summary>
        static List<Element> FindAssemblyElementsForElement(Element element, TransformInfo transform)
        {
            List<Element> result = new List<Element>();
            
            // Shared filter for the collection loops; it drops the null entries left for posts
            // that have no connector or label.
            void AddElementOfItemTypeToResultsIfValid(BaseItemType itemType)
            {
                if (itemType != null && itemType.IsValid)
                {
                    result.Add(itemType.Element);
                }
            }
            
            AssemblyItemType assemblyItemType = null;
            List<PostItemType> postItemTypes = new List<PostItemType>();
            List<LabelItemType> panelLabelItemTypes = new List<LabelItemType>();
            List<LabelItemType> postLabelItemTypes = new List<LabelItemType>();
            List<ConnectorItemType> connectorItemTypes = new List<ConnectorItemType>();
            List<ShapeItemType> panelShapeItemTypes = new List<ShapeItemType>();
            List<ShapeItemType> postShapeItemTypes = new List<ShapeItemType>();
            AssemblyItemType newAssemblyItemType = null;
            var connectorTypes = PeltelinSigns.FindConnectorItemTypeInActiveDgnModel();
            var assemblyElement = FindAssemblyElementForElement(element, connectorTypes);
            if (assemblyElement == null)
            {
                return result;
            }

            // A fresh graphic group number is taken for the copies; it is taken on every call that
            // found an assembly, collect-only calls included.
            var groupNumber = (uint) SignsApp.microstation.UpdateGraphicGroupNumber();
            assemblyItemType = new AssemblyItemType(assemblyElement);
            // Ids are read from the original assembly before anything is copied, so the panel loop
            // below sees only the original's panels.
            var instanceIds = GetAssemblyAndPanelIds(assemblyElement);
            
            var panelLabels = FindLabelItemTypesFromActiveDgnModel();
            
            // The assembly's alignment is made current before any copying; the success flag is not
            // checked.
            AlignmentUtility.SetCurrentAlignmentFromName(assemblyItemType.Alignment);
            // Assembly
            if (transform != null)
            {
                // The next name is taken from the original's name before copying, and is then
                // written to the copy and to its panels.
                var newName = PeltelinSigns.GetNextAssemblyName(assemblyItemType.Name);
                newAssemblyItemType = Copy(assemblyItemType, transform, groupNumber);
                newAssemblyItemType.Name = newName;
                // Each valid copied panel gets the new assembly name both on its item type and as
                // its cell name, so it no longer carries the original's name.
                foreach (var ele in newAssemblyItemType.Element.GetChildren())
                {
                    var npit = new PanelItemType(ele);
                    if (npit.IsValid)
                    {
                        npit.AssemblyName = newName;
                        ChangeCellName(ele, newName);
                    }
                }
            }
            
            // Panels
            foreach (var instanceId in instanceIds)
            {
                // A label is kept when its Id is the assembly's id or one of its panels' ids.
                var panelLabel = FindLabelItemTypeForAssembyId(instanceId, panelLabels);
                if (panelLabel != null)
                {
                    panelLabelItemTypes.Add(panelLabel);
                    var panelShape = FindShapeItemTypeForLabelItemType(panelLabel);
                    if (panelShape != null)
                    {
                        panelShapeItemTypes.Add(panelShape);
                    }

                    if (transform != null)
                    {
                        // Panel Label
                        var newPanelLabel = Copy(panelLabel, transform, groupNumber);

                        var newInstanceId = string.Empty;
                        // A copied label is re-aimed at the matching copy. A label on the assembly
                        // gets the new assembly's id. A label on a panel takes the original
                        // panel's Location and gets the id of the copied panel at that Location,
                        // e.g. the original panel at "Top" becomes the copy at "Top". When no
                        // match is found, the Id is set to the empty string.
                        if (panelLabel.Id == assemblyItemType.Element.ElementId.ToString())
                        {
                            newInstanceId = newAssemblyItemType.Element.ElementId.ToString();
                        }
                        else
                        {
                            var originalPanelItemType = FindPanelItemTypeForId(assemblyItemType, instanceId);
                            if (originalPanelItemType != null)
                            {
                                var location = originalPanelItemType.Location;
                                var newPanelItemType = FindPanelItemTypeForLocation(newAssemblyItemType, location);
                                if (newPanelItemType != null)
                                {
                                    newInstanceId = newPanelItemType.Element.ElementId.ToString();
                                }
                            }
                        }

                        newPanelLabel.Id = newInstanceId;

                        if (panelShape != null)
                        {
                            // Shape
                            var newShape = Copy(panelShape, transform, groupNumber);
                            // The copied shape's LabelId is set to the copied label's id,
                            // mirroring how the original shape points at the original label.
                            newShape.LabelId = newPanelLabel.Element.ElementId.ToString();
                        }
                    }
                }
            }
            
            // Find all posts of the assembly
            postItemTypes = PeltelinSigns.FindAllPostsFromAssemblyElement(assemblyElement);
            foreach (var postItemType in postItemTypes)
            {
                PostItemType newPostItemType = null;
                if (transform != null)
                {
                    // Post and Connector
                    newPostItemType = Copy(postItemType, transform, groupNumber);
                    DrawConnectorLine(newAssemblyItemType, newPostItemType, groupNumber);
                }

                // Connector
                var connectorItemType = FindConnectorItemTypeForPost(postItemType, connectorTypes);
                connectorItemTypes.Add(connectorItemType);
                
                //Post Label
                var postLabelItemType = FindLabelItemTypeForPostItemType(postItemType, panelLabels);
                if (postLabelItemType != null)
                {
                    postLabelItemTypes.Add(postLabelItemType);

                    LabelItemType newPostLabelItemType = null;
                    if (transform != null)
                    {
                        newPostLabelItemType = Copy(postLabelItemType, transform, groupNumber);
                        // The copied post label points at the copied post's bare id.
                        newPostLabelItemType.Id = newPostItemType.Element.ElementId.ToString();
                    }

                    var postShapeItemType = FindShapeItemTypeForLabelItemType(postLabelItemType);
                    if (postShapeItemType != null)
                    {
                        postShapeItemTypes.Add(postShapeItemType);
                        if (transform != null)
                        {
                            var shape = Copy(postShapeItemType,transform, groupNumber);
                            // The copied post shape points at the copied post label.
                            shape.LabelId = newPostLabelItemType.Element.ElementId.ToString();
                        }
                    }
                }

                if (transform != null)
                {
                    // The copy sits at a new position, so its station is recomputed and written to
                    // its label.
                    UpdatePostAndLabelStation(newPostItemType.Element);
                }
            }

            // Only collect mode fills the result; in copy mode the list returned stays empty.
            if (transform == null)
            {
                result.Add(assemblyItemType.Element);
                foreach (var postItemType in postItemTypes)
                {
                    AddElementOfItemTypeToResultsIfValid(postItemType);
                }
                foreach (var labelItemType in panelLabelItemTypes)
                {
                    AddElementOfItemTypeToResultsIfValid(labelItemType);
                }
                foreach (var labelItemType in postLabelItemTypes)
                {
                    AddElementOfItemTypeToResultsIfValid(labelItemType);
                }                
                foreach (var connectorItemType in connectorItemTypes)
                {
                    AddElementOfItemTypeToResultsIfValid(connectorItemType);
                }                
                foreach (var shapeItemType in panelShapeItemTypes)
                {
                    AddElementOfItemTypeToResultsIfValid(shapeItemType);
                }               
                foreach (var shapeItemType in postShapeItemTypes)
                {
                    AddElementOfItemTypeToResultsIfValid(shapeItemType);
                }
            }

            return result;
        }

        /// <summary>
        /// Puts every graphic element of the active model into a displayable agenda and clears the
        /// highlight on all of them with one ClearHilite call. Elements in attachments are not
        /// included. Any exception is logged and not rethrown.
        /// </summary>
        public static void RemoveAllHighlightsFromDrawing()
        {
            try
            {
                var eCollection = Session.Instance.GetActiveDgnModel().GetGraphicElements();
                using (var eaDisplayable = new ElementAgendaDisplayable())
                {
                    foreach (Element element in eCollection)
                    {
                        eaDisplayable.Insert(element, true);
                    }

                    eaDisplayable.ClearHilite();
                }
            }
            catch (Exception exception)
            {
                LogUtility.LogEx(exception);
            }
        }
    }
    
}
