// AN2APlan: a file transition the main panel runs when it opens (declared nowhere in 099; written from that call
// and the data the add-in keeps): posts placed along an alignment by an older version hold only the alignment's
// element number (the user attribute data PlacementGuide writes); the plan stores the alignment's name in their item
// type, where this version reads it. The flag asks for every such post to be renamed, not only those with no name.
using System;
using Bentley.DgnPlatformNET;
using Common;
using Bentley.Interop.MicroStationDGN;

namespace BraviLia.VersionTools.TransitionPlans
{
    internal class AN2APlan
    {
        private readonly bool renameAll;

        public AN2APlan(bool renameAll)
        {
            this.renameAll = renameAll;
        }

        public void ExecutePlan()
        {
            try
            {
                foreach (PostItemType post in ElementUtility.FindPostItemTypesFromActiveDgnModel())
                {
                    if (!renameAll && !string.IsNullOrEmpty(post.Alignment))
                        continue;
                    var cell = ElementUtility.GetElementByID64((long)post.ElementId);
                    if (cell == null || !cell.IsCellElement())
                        continue;
                    var data = cell.AsCellElement().GetUserAttributeData(PeltelinSigns.AttributeId);
                    if (data == null || data.Length == 0)
                        continue;
                    int alignmentNumber = 0;
                    data[0].CopyLong(ref alignmentNumber, false);
                    long id = alignmentNumber;
                    var alignmentElement = SignsApp.GetActiveDgnModel().FindElementById(new ElementId(ref id));
                    var alignment = AlignmentUtility.CreateFromElement(alignmentElement);
                    if (alignment != null)
                        post.Alignment = AlignmentUtility.GetAlignmentName(alignment);
                }
            }
            catch (Exception ex)
            {
                LogUtility.LogEx(ex);
            }
        }
    }
}
