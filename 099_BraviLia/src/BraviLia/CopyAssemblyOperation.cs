/*
 * Copies a sign assembly, found from any of its elements, along with its panels, posts, labels and
 * label shapes. The copy gets the next assembly name and one new graphic group number. The fields
 * carry state between steps, which must run in order because later steps read the names, ids and
 * copied assembly set by earlier ones. An identity transform puts each copy where its original is.
 * Result gathers the copies, and its UpdateElementsAndDrawConnectorLines commits non-text copies
 * and draws the connector lines.
 */
using System.Collections.Generic;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.GeometryNET;
using static BraviLia.PeltelinSigns;

namespace BraviLia
{
    internal class CopyAssemblyOperation
    {
        public class Result
        {
            public string OldAssemblyName;
            public string NewAssemblyName;
            public uint GraphicGroupNumber;
            public AssemblyItemType AssemblyItemTypeCopy;
            public List<PostItemType> CopiedPostItemTypes = new List<PostItemType>();
            public List<Element> CopiedElements = new List<Element>();
            
            /// <summary>
            /// Writes each non-text copy back into its model. A failure is logged for that element,
            /// and the loop continues.
            /// </summary>
            private void UpdateCopiedElements()
            {
                foreach (var element in CopiedElements)
                {
                    try
                    {
                        if (ElementUtility.IsText(element) == false)
                        {
                            element.ReplaceInModel(element);
                        }
                    }
                    catch (System.Exception ex)
                    {
                        Common.LogUtility.LogError("CopyAssemblyOperation.UpdateCopiedElements() " + ex.Message);
                    }
                }
            }

            private void DrawConnectorLines()
            {
                // Draws one connector line from the copied assembly to each copied post, in the
                // copy's graphic group.
                CopiedPostItemTypes.ForEach(pit => ElementUtility.DrawConnectorLine(AssemblyItemTypeCopy, pit, GraphicGroupNumber));
            }

            public void UpdateElementsAndDrawConnectorLines()
            {
                UpdateCopiedElements();
               DrawConnectorLines();
            }
        }
       
        List<PostItemType> postItemTypes = new List<PostItemType>();
        List<string> assemblyAndPanelIds = new List<string>();
        List<LabelItemType> labelItemTypes = new List<LabelItemType>();
        
        Result result;
        Element element;
        TransformInfo transform;
        AssemblyItemType assemblyItemType;
        List<ConnectorItemType> allConnectorItemTypes;
        Element assemblyElement;
        
        private CopyAssemblyOperation()
        {
        }

        private bool TryToFindAndSetAssemblyElement()
        {
            assemblyElement = ElementUtility.FindAssemblyElementForElement(element, allConnectorItemTypes);
            return assemblyElement != null;
        }

        private void SetGraphicGroupNumber()
        {
            // One number is shared by every copy made in this operation.
            result.GraphicGroupNumber = (uint)SignsApp.microstation.UpdateGraphicGroupNumber();
        }

        private void SetAssemblyItemTypeAndPanelIds()
        {
            assemblyItemType = new AssemblyItemType(assemblyElement);
            assemblyAndPanelIds = ElementUtility.GetAssemblyAndPanelIds(assemblyElement);
        }

        private void SetAssemblyNames()
        {
            result.OldAssemblyName = assemblyItemType.Name;
            result.NewAssemblyName = GetNextAssemblyName(assemblyItemType.Name);
        }

        private void CopyAssemblyItemType()
        {
            result.AssemblyItemTypeCopy = ElementUtility.Copy(assemblyItemType, transform, result.GraphicGroupNumber);
            // The copy takes the new name and joins CopiedElements, so UpdateCopiedElements later
            // writes it back.
            result.AssemblyItemTypeCopy.Name = result.NewAssemblyName;
            result.CopiedElements.Add(result.AssemblyItemTypeCopy.Element);
        }

        private void UpdateCopiedPanelAssemblyNames()
        {
            // Only children that form a valid PanelItemType get the new assembly name, in both
            // their item data and their cell name.
            foreach (var element in result.AssemblyItemTypeCopy.Element.GetChildren())
            {
                PanelItemType panelItemType = new PanelItemType(element);

                if (panelItemType.IsValid)
                {
                    panelItemType.AssemblyName = result.NewAssemblyName;
                    ElementUtility.ChangeCellName(element, result.NewAssemblyName);
                }
            }
        }

        //If the LabelItemType found belongs to assembly, then find a copy of that assembly and return the new assembly Id.
        //
        //Example: LabelItemType.Id is the "PostLabelableParameterSet" which is the id oof the assembly that the label goes with.
        //We want that to point to the copy of the assembly, and not the original.
        //
        //if it doesn't belong to assembly, then we know it belongs to a panel.  In that case we search through the copies to find
        //the corresponding copy of that panel and return its new Id.
        private string FindLabelSourceId(LabelItemType labelItemType, string id)
        {
            // A label on the assembly points to the copied assembly. A panel label is matched to
            // the original panel by id, then to the copy's panel at the same location. An empty
            // string is returned when neither is found.
            if (labelItemType.Id == assemblyItemType.Element.ElementId.ToString())
            {
                return result.AssemblyItemTypeCopy.Element.ElementId.ToString();
            }

            PanelItemType panelItemType = ElementUtility.FindPanelItemTypeForId(assemblyItemType, id);

            if (panelItemType != null)
            {
                var location = panelItemType.Location;
                var pitCopy = ElementUtility.FindPanelItemTypeForLocation(result.AssemblyItemTypeCopy, location);

                if (pitCopy != null)
                {
                    return pitCopy.Element.ElementId.ToString();
                }
            }

            return string.Empty;
        }

        private void CopyLabels()
        {
            // Each label found for the assembly or one of its panels is copied with its shape. The
            // label is relinked to the new source id, and the shape's LabelId to the copied label.
            foreach (string id in assemblyAndPanelIds)
            {
                var labelItemType = ElementUtility.FindLabelItemTypeForAssembyId(id, labelItemTypes);

                if (labelItemType != null)
                {
                    ShapeItemType shapeItemType = ElementUtility.FindShapeItemTypeForLabelItemType(labelItemType);

                    LabelItemType labelItemTypeCopy = ElementUtility.Copy(labelItemType, transform, result.GraphicGroupNumber);
                    string newId = FindLabelSourceId(labelItemType, id);
                    labelItemTypeCopy.Id = newId;
                    result.CopiedElements.Add(labelItemTypeCopy.Element);

                    if (shapeItemType != null)
                    {
                        ShapeItemType shapeItemTypeCopy = ElementUtility.Copy(shapeItemType, transform, result.GraphicGroupNumber);
                        shapeItemTypeCopy.LabelId = labelItemTypeCopy.Element.ElementId.ToString();
                        result.CopiedElements.Add(shapeItemTypeCopy.Element);
                    }
                }
            }
        }

        private void CopyPosts()
        {
            postItemTypes = FindAllPostsFromAssemblyElement(assemblyElement);

            foreach (var postItemType in postItemTypes)
            {
                var postItemTypeCopy = ElementUtility.Copy(postItemType, transform, result.GraphicGroupNumber);

                // A post named for this assembly gets the new name; a post of another assembly
                // gets the next name derived from its own.
                if (postItemType.AssemblyName == assemblyItemType.Name)
                {
                    postItemTypeCopy.AssemblyName = result.NewAssemblyName;
                }
                else
                {
                    postItemTypeCopy.AssemblyName = GetNextAssemblyName(postItemType.AssemblyName); 
                }

                result.CopiedElements.Add(postItemTypeCopy.Element);
                result.CopiedPostItemTypes.Add(postItemTypeCopy);

                var labelItemType = ElementUtility.FindLabelItemTypeForPostItemType(postItemType, labelItemTypes);

                if (labelItemType != null)
                {
                    LabelItemType labelItemTypeCopy = ElementUtility.Copy(labelItemType, transform, result.GraphicGroupNumber);
                    // The copied label is linked to the copied post, not the original.
                    labelItemTypeCopy.Id = postItemTypeCopy.Element.ElementId.ToString();
                    result.CopiedElements.Add(labelItemTypeCopy.Element);

                    ShapeItemType shapeItemType = ElementUtility.FindShapeItemTypeForLabelItemType(labelItemType);
                    if (shapeItemType != null)
                    {
                        ShapeItemType shapeItemTypeCopy = ElementUtility.Copy(shapeItemType, transform, result.GraphicGroupNumber);
                        shapeItemTypeCopy.LabelId = labelItemTypeCopy.Element.ElementId.ToString();
                        result.CopiedElements.Add(shapeItemTypeCopy.Element);
                    }
                }

                ElementUtility.UpdatePostAndLabelStation(postItemTypeCopy.Element);
            }
        }

        private Result CopyAssemblyElementsForElementOperation(Element e)
        {
            // A fresh Result is made on each run. When no assembly element is found, it comes back
            // with null names and no copies.
            result = new Result();
            element = e;
            transform = new TransformInfo(DTransform3d.Identity);
            allConnectorItemTypes = FindConnectorItemTypeInActiveDgnModel();
            
            if (!TryToFindAndSetAssemblyElement())
            {
                return result;
            }

            SetGraphicGroupNumber();
            SetAssemblyItemTypeAndPanelIds();
            labelItemTypes = ElementUtility.FindLabelItemTypesFromActiveDgnModel();
            // The return value is ignored, so if no alignment matches, the previous current
            // alignment stays in place.
            AlignmentUtility.SetCurrentAlignmentFromName(assemblyItemType.Alignment);
            SetAssemblyNames();
            CopyAssemblyItemType();
            UpdateCopiedPanelAssemblyNames();
            CopyLabels();
            CopyPosts();

            return result;
        }

        /// <summary>
        /// A new instance is made per call because its fields hold the state of a single copy.
        /// </summary>
        public static Result CopyAssemblyElementsForElement(Element element)
        {
            CopyAssemblyOperation op = new CopyAssemblyOperation();
            return op.CopyAssemblyElementsForElementOperation(element);
        }
    }
}
