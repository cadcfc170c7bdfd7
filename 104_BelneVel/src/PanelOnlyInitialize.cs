/*
 * Walks a category tree depth first and adds to PeltelinSigns.PanelOnlyPayItems each pay item
 * whose "Id - Description" text contains "panel only" in any letter case.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace BelneVel
{
    public static class PanelOnlyInitialize
    {
        private static Common.PayitemDatabase pid { get; set; }
        private static void getCategories(List<Common.Category> cats)
        {
            foreach (Common.Category cat in cats)
            {
                // Recursion comes before the category's own pay items, so nested categories'
                // matches are added before the parent's.
                getCategories(cat.Categories);
                getPayItems(cat);
            }
        }
        private static void getPayItems(Common.Category cat)
        {
            if (cat.PayItems == null)
                return;
            foreach (Common.PayItem pi in cat.PayItems)
            {
                // For example, Id "7" and Description "Sign Panel Only" give "7 - Sign Panel
                // Only", which matches once lowered; text in the Id can match as well.
                string check = pi.attributes.Id + " - " + pi.attributes.Description;
                if (check.ToLower().Contains("panel only"))
                {
                    PeltelinSigns.PanelOnlyPayItems.Add(check);
                }
            }
        }
    }
}
