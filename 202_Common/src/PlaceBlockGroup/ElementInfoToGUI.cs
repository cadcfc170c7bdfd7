using Bentley.Interop.MicroStationDGN;
using System.Collections.Generic;
using Common;
using static Bentley.DgnPlatformNET.DgnAttachmentQueries;
using Bentley.RalmeNo.SDK.Edit;
using Bentley.RalmeNo.GeometryModel.SDK;

namespace PlaceBlockGroup
{
    /// <summary>
    /// Class used to show element info on GUI.
    /// </summary>
    internal static class ElementInfoToGUI
    {
        /// <summary>
        /// Used to display the alignment name in the Alignment textbox of GUI.
        /// </summary>
        /// <param name="e"></param>
        private static void DisplayAlignmentName(Element e)
        {
            // get the element from the model by its ID
            long elementId = e.ID64;
            Bentley.DgnPlatformNET.ElementId id = new Bentley.DgnPlatformNET.ElementId(ref elementId);
            Bentley.DgnPlatformNET.Elements.Element element = Program.ActiveDgnModel.FindElementById(id);
            // When the element is not in the active model, every attachment whose model is
            // loaded is searched.
            if (element == null)
            {
                // check reference attachments for the element
                foreach (var attachement in Program.ActiveDgnModel.GetDgnAttachments())
                {
                    var attachedModel = attachement.GetDgnModel();
                    if (attachedModel == null)
                        continue;
                    element = attachedModel.FindElementById(id);
                    if (element != null)
                        break;
                }
                if (element == null)
                {
                    return;
                }
            }

            // now get the parent element from the iModel as a chain element that is a ConsensusItem
            ConsensusConnectionEdit activeConsensusConnectionEdit = ConsensusConnectionEdit.GetActive();
            Alignment cifAlignment = element.ParentElement == null ? 
                Alignment.CreateFromElement(activeConsensusConnectionEdit, element) : 
                Alignment.CreateFromElement(activeConsensusConnectionEdit, element.ParentElement);
            if (cifAlignment == null)
            {
                return;
            }
            // A blank alignment name leaves the element ID set by ShowElementTypeInGUI in the
            // field.
            if (cifAlignment.Name.Trim() == string.Empty)
            {
                return;
            }
            Properties.Settings.Default.userElementId = cifAlignment.Name;
        }

        /// <summary>
        /// Pulls the element id of a line element and it's parent element and fills the Alighnment
        /// text box in the Panel Placement GUI.
        /// </summary>
        /// <param name="e"></param>
        public static void ShowElementTypeInGUI(Element e)
        {
            // The numeric ID is written first as a fallback, and it is overwritten by the
            // alignment name when one can be resolved.
            Properties.Settings.Default.userElementId = e.ID64.ToString();
            DisplayAlignmentName(e);
        }


        public static List<Element> GetComplexElementComponents(Element e)
        {
            List<Element> components = new List<Element>();
            // Components are returned in enumeration order. The start and end helpers rely on the
            // first item being the start and the last item being the end.
            ElementEnumerator complexComponents = e.AsComplexElement().GetSubElements();
            complexComponents.Reset();

            while (complexComponents.MoveNext())
            {
                Element subelement = (Element)complexComponents.Current;
                if (subelement.IsGraphical)
                {
                    //the IsGraphical parameter discards the header element that Line Strings have.
                    components.Add(subelement);
                }
            }

            return components;
        }

        public static Point3d GetStartPointFromComplexElement(List<Element> components)
        {
            Point3d startPoint = Program.microstation.Point3dZero();

            // An empty component list throws here. Components that are neither lines nor arcs
            // leave the point at zero.
            if (components[0].IsLineElement() || components[0].IsComplexStringElement())
            {
                startPoint = components[0].AsLineElement().StartPoint;
            }
            else if (components[0].IsArcElement())
            {
                startPoint = components[0].AsArcElement().StartPoint;
            }

            return startPoint;
        }

        public static Point3d GetEndPointFromComplexElement(List<Element> components)
        {
            Point3d endPoint = Program.microstation.Point3dZero();

            // The last component gives the end point. If it is not a line or an arc, the point
            // stays at zero.
            if (components[components.Count - 1].IsLineElement() || components[components.Count - 1].IsComplexStringElement())
            {
                endPoint = components[components.Count - 1].AsLineElement().EndPoint;
            }
            else if (components[components.Count - 1].IsArcElement())
            {
                endPoint = components[components.Count - 1].AsArcElement().EndPoint;
            }

            return endPoint;
        }

        /// <summary>
        /// Pulls the start and end points of the element and fills the placement range
        /// in the Panel Placement GUI.
        /// </summary>
        /// <param name="e"></param>
        public static void ShowPlacementRangeInGUI(Element e)
        {
            try
            {
                // Element types that are not handled below show a range of 0.0, 0.0, 0.0.
                Point3d startPoint = Program.microstation.Point3dZero();
                Point3d endPoint = Program.microstation.Point3dZero();

                if (e.IsLineElement())
                {
                    startPoint = e.AsLineElement().StartPoint;
                    endPoint = e.AsLineElement().EndPoint;
                }
                else if (e.IsArcElement())
                {
                    startPoint = e.AsArcElement().StartPoint;
                    endPoint = e.AsArcElement().EndPoint;
                }
                else if (e.IsComplexStringElement())
                {
                    startPoint = e.AsComplexStringElement().StartPoint;
                    endPoint = e.AsComplexStringElement().EndPoint;
                }
                else if (e.IsComplexElement())
                {
                    List<Element> components = GetComplexElementComponents(e);
                    startPoint = GetStartPointFromComplexElement(components);
                    endPoint = GetEndPointFromComplexElement(components);
                }

                // add elements
                Properties.Settings.Default.userBeginPoint = startPoint.X.ToString("F1") + ", " + startPoint.Y.ToString("F1") + ", " + startPoint.Z.ToString("F1");
                Properties.Settings.Default.userEndPoint = endPoint.X.ToString("F1") + ", " + endPoint.Y.ToString("F1") + ", " + endPoint.Z.ToString("F1");
            }
            catch (System.Exception ex)
            {
                Program.LogEx(ex);
            }
        }
    }
}
