/*
 * Applies an element template, found by its path, to an element through ElementTemplateMgr.
 */
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.DgnPlatformNET.XDataTree;
using Bentley.MstnPlatformNET;
using Bentley.MstnPlatformNET.XDataTree;

namespace LevelAddEdit
{
    class ElementTemplateAddEdit
    {
        public void ElementTemplatemplateEdit()
        {
            DgnFile dgnfile = Session.Instance.GetActiveDgnFile();
            string elementTemplatePath;
            bool elementGroupEnabled;
            ulong propertyIndex;
            int tag;
            bool prefixName;
            ECIXDataTreeOwner elementTemplate;

        }

        /// <summary>
        /// Returns false without changes when the element is not a DisplayableElement (a null
        /// element also fails this test) or when no template exists at elementTemplatePath.
        /// Otherwise it returns the manager's result. addTemplateReference is passed through
        /// unchanged.
        /// </summary>
        public static bool ApplyElementTemplate(string elementTemplatePath, Element element, bool addTemplateReference)
        {
            if (!(element is DisplayableElement))
            {
                return false;
            }

            XDataTreeNode xTreeNode = ElementTemplateMgr.FindTemplateByPath(elementTemplatePath);
            if (xTreeNode != null && element != null)
            {
                //returns true if element props changed
                return ElementTemplateMgr.ApplyTemplateDefaultsToElement(ref element, xTreeNode, addTemplateReference);
            }
            else
            {
                return false;
            }
        }

    }
}
