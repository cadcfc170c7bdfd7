/*
 * Walks a tree of pay-item categories depth first and collects each pay item whose text contains
 * "panel only", in any letter case, into PeltelinSigns.PanelOnlyPayItems. The text is built as "Id
 * - Description", so a match in either the id or the description counts.
 */
using System.Collections.Generic;
using System.Linq;

using logger = Common.LogUtility;

using AcAp = Autodesk.AutoCAD.ApplicationServices.Core.Application;
using RXC = Autodesk.AutoCAD.Runtime.RXClass;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;
using CivDb = Autodesk.Civil.DatabaseServices;
using Autodesk.AutoCAD.Runtime;
using SignsCommon;

namespace APP.PeltelinSigns
{
    public static class PanelOnlyInitialize
    {
        private static Common.PayitemDatabase pid { get; set; }

        private static void getCategories(List<Common.Category> cats)
        {
            foreach (Common.Category c in cats)
            {
                // Subcategories are searched before this category's own pay items, so matches from
                // deeper levels are added ahead of the parent's.
                getCategories(c.Categories);
                getPayItems(c);
            }
        }
        private static void getPayItems(Common.Category cat)
        {
            // A category without a pay-item list is skipped, but its subcategories have already
            // been searched by the caller.
            if (cat.PayItems == null)
                return;

            foreach (Common.PayItem pi in cat.PayItems)
            {
                string temp = pi.attributes.Id + " - " + pi.attributes.Description;

                // Lowercasing first makes "Panel Only" and "PANEL ONLY" match the lowercase
                // pattern.
                if (temp.ToLower().Contains("panel only"))
                    PeltelinSigns.PanelOnlyPayItems.Add(temp);
            }
        }
    }
}
