/*
 * Loads a catalog XML file into App.catalogCategoryItems and App.pipeDiameters, then matches
 * StructureItem objects against that list to fill in their catalog fields. Import must run before
 * GetCatalogInfo, since the lookup walks the shared list in the order Import built it. Categories
 * have two kinds: filter categories match on substrings of a part size name through secondary and
 * tertiary filter levels, and end categories match a part description exactly against structure
 * names. Both methods swallow every exception, so bad input yields partial data or no match rather
 * than an error.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using System.Xml.Linq;

namespace PelteNia
{
    class CatalogCategory
    {
        /// <summary>
        /// Rebuilds the category list from the file at catalogPath; pipe diameters are added to
        /// App.pipeDiameters in document order.
        /// </summary>
        public static void Import(string catalogPath)
        {
            // Any missing attribute or element, or a malformed file, throws and lands in the empty
            // catch, so the lists keep whatever was added before the failure.
            try
            {
                // The list is replaced before the existence check, so a missing file leaves an
                // empty list rather than the previous contents.
                App.catalogCategoryItems = new List<CatalogCategoryItem>();

                if (!File.Exists(catalogPath))
                {
                    return;
                }

                XDocument catalog;
                catalog = XDocument.Load(catalogPath);

                foreach (XElement catalogItem in catalog.Root.Elements("category"))
                {
                    CatalogCategoryItem catalogCategoryItem = new CatalogCategoryItem();
                    // bool.Parse accepts only "true" or "false" (any case, surrounding whitespace
                    // allowed); any other value, or a missing attribute, aborts the whole import.
                    catalogCategoryItem.end = bool.Parse(catalogItem.Attribute("end").Value);
                    catalogCategoryItem.description = catalogItem.Attribute("description").Value.ToUpper();
                    catalogCategoryItem.header = catalogItem.Attribute("header").Value.ToUpper();

                    // The item is added before its children are read, so a failure inside this
                    // category leaves it in the list partly filled.
                    App.catalogCategoryItems.Add(catalogCategoryItem);

                    if (!catalogCategoryItem.end)
                    {
                        // Filter categories require a filter child with a value attribute; end
                        // categories never read it and keep structureFilter as "".
                        catalogCategoryItem.structureFilter = catalogItem.Element("filter").Attribute("value").Value;

                        foreach (XElement catalogItemSecondary in catalogItem.Elements("secondary"))
                        {
                            CatalogFilterSecondary catalogFilterSecondary = new CatalogFilterSecondary();
                            catalogFilterSecondary.header = catalogItemSecondary.Attribute("value").Value;
                            catalogCategoryItem.catalogFilterSecondary.Add(catalogFilterSecondary);

                            foreach (XElement catalogItemSecondaryFilter in catalogItemSecondary.Elements("filter"))
                            {
                                // Filter values are kept as written, while the lookup lowercases
                                // the part size name, so only filters without uppercase letters
                                // can ever match.
                                catalogFilterSecondary.filters.Add(catalogItemSecondaryFilter.Attribute("value").Value);
                            }

                            foreach (XElement catalogItemTertiary in catalogItemSecondary.Elements("tertiary"))
                            {
                                CatalogFilterTertiary catalogFilterTertiary = new CatalogFilterTertiary();
                                catalogFilterTertiary.header = catalogItemTertiary.Attribute("value").Value;
                                catalogFilterSecondary.catalogFilterTertiary.Add(catalogFilterTertiary);

                                foreach (XElement catalogItemProperty in catalogItemTertiary.Elements("filter"))
                                {
                                    catalogFilterTertiary.filters.Add(catalogItemProperty.Attribute("value").Value);
                                }
                            }
                        }
                    }
                    else
                    {
                        foreach (XElement catalogItemStructure in catalogItem.Elements("structure"))
                        {
                            CatalogStructureItem catalogStructureItem = new CatalogStructureItem();
                            // Names are uppercased, so GetCatalogInfo only matches a
                            // partDescription that is already in uppercase.
                            catalogStructureItem.name = catalogItemStructure.Attribute("name").Value.ToUpper();

                            // The four attributes are optional; an absent one leaves the
                            // constructor's empty string.
                            if (catalogItemStructure.Attribute("barrels") != null)
                            {
                                catalogStructureItem.barrels = catalogItemStructure.Attribute("barrels").Value;
                            }
                            if (catalogItemStructure.Attribute("cy") != null)
                            {
                                catalogStructureItem.cy = catalogItemStructure.Attribute("cy").Value;
                            }
                            if (catalogItemStructure.Attribute("sy") != null)
                            {
                                catalogStructureItem.sy = catalogItemStructure.Attribute("sy").Value;
                            }
                            if (catalogItemStructure.Attribute("lb") != null)
                            {
                                catalogStructureItem.lb = catalogItemStructure.Attribute("lb").Value;
                            }

                            catalogCategoryItem.catalogStructureItems.Add(catalogStructureItem);
                        }
                    }
                }

                foreach (XElement pipeItem in catalog.Root.Elements("pipe"))
                {
                    App.pipeDiameters.Add(pipeItem.Attribute("diameter").Value);
                }
            }
            catch
            {

            }
        }

        /// <summary>
        /// Searches categories in list order and stops at the first match, writing into the object
        /// si refers to; si is never reassigned. With no match, or on an exception, si is left as
        /// it was, so found stays false for a new StructureItem.
        /// </summary>
        public static void GetCatalogInfo(ref StructureItem si)
        {
            try
            {
                foreach (CatalogCategoryItem catalogCategoryItem in App.catalogCategoryItems)
                {
                    if (!catalogCategoryItem.end)
                    {
                        // An empty structureFilter is contained in every string, so such a
                        // category admits every part at this step.
                        if (si.partSizeName.ToLower().Contains(catalogCategoryItem.structureFilter))
                        {
                            foreach (CatalogFilterSecondary catalogFilterSecondary in catalogCategoryItem.catalogFilterSecondary)
                            {
                                // A secondary passes only if every one of its filters is a
                                // substring; with no filters it passes. Example: "Concrete Pipe
                                // 24in" lowers to "concrete pipe 24in", which passes filters
                                // "concrete" and "24".
                                bool catalogFilterPassed = true;

                                foreach (string filter in catalogFilterSecondary.filters)
                                {
                                    if (!si.partSizeName.ToLower().Contains(filter))
                                    {
                                        catalogFilterPassed = false;
                                        break;
                                    }
                                }

                                if (catalogFilterPassed)
                                {
                                    // A matching secondary still needs a matching tertiary; a
                                    // secondary with no tertiary entries can never produce a
                                    // result.
                                    foreach (CatalogFilterTertiary catalogFilterTertiary in catalogFilterSecondary.catalogFilterTertiary)
                                    {
                                        // The flag is reset for each tertiary so one tertiary's
                                        // failure does not carry over to the next.
                                        catalogFilterPassed = true;

                                        foreach (string filter in catalogFilterTertiary.filters)
                                        {
                                            if (!si.partSizeName.ToLower().Contains(filter))
                                            {
                                                catalogFilterPassed = false;
                                                break;
                                            }
                                        }

                                        if (catalogFilterPassed)
                                        {
                                            // Only the filter-path fields are written; barrels and
                                            // the type strings keep their earlier values.
                                            si.end = false;
                                            si.description = catalogCategoryItem.description;
                                            si.header = catalogCategoryItem.header;
                                            si.secondary = catalogFilterSecondary.header;
                                            si.tertiary = catalogFilterTertiary.header;
                                            si.found = true;
                                            return;
                                        }
                                    }
                                }
                            }
                        }
                    }
                    else
                    {
                        foreach (CatalogStructureItem catalogStructureItem in catalogCategoryItem.catalogStructureItems)
                        {
                            // Exact, case-sensitive equality against the uppercased name, unlike
                            // the substring test used for filter categories.
                            if (catalogStructureItem.name == si.partDescription)
                            {
                                si.end = true;
                                si.description = catalogCategoryItem.description;
                                si.header = catalogCategoryItem.header;
                                si.barrels = catalogStructureItem.barrels;
                                si.lbType = catalogStructureItem.lb;
                                si.syType = catalogStructureItem.sy;
                                si.cyType = catalogStructureItem.cy;
                                si.found = true;
                                return;
                            }
                        }
                    }
                }
            }
            catch
            {

            }
        }
    }

    /// <summary>
    /// One category read from the file; end selects whether catalogStructureItems or
    /// structureFilter with catalogFilterSecondary is used.
    /// </summary>
    public class CatalogCategoryItem
    {
        public bool end { get; set; }
        public string description { get; set; }
        public string header { get; set; }
        public string structureFilter { get; set; }
        public List<CatalogFilterSecondary> catalogFilterSecondary { get; set; }
        public List<CatalogStructureItem> catalogStructureItems { get; set; }

        public CatalogCategoryItem()
        {
            end = false;
            description = "";
            header = "";
            structureFilter = "";
            catalogFilterSecondary = new List<CatalogFilterSecondary>();
            catalogStructureItems = new List<CatalogStructureItem>();
        }
    }

    /// <summary>
    /// A named structure within an end category; all values stay as the file's strings.
    /// </summary>
    public class CatalogStructureItem
    {
        public string name { get; set; }
        public string barrels { get; set; }
        public string cy { get; set; }
        public string sy { get; set; }
        public string lb { get; set; }

        public CatalogStructureItem()
        {
            name = "";
            barrels = "";
            cy = "";
            sy = "";
            lb = "";
        }
    }

    /// <summary>
    /// A filter level whose filters must all match before any of its tertiary entries are tried.
    /// </summary>
    public class CatalogFilterSecondary
    {
        public string header { get; set; }
        public List<string> filters { get; set; }
        public List<CatalogFilterTertiary> catalogFilterTertiary { get; set; }
        public CatalogFilterSecondary()
        {
            header = "";
            filters = new List<string>();
            catalogFilterTertiary = new List<CatalogFilterTertiary>();
        }
    }

    /// <summary>
    /// The innermost filter level; its header becomes StructureItem.tertiary on a match.
    /// </summary>
    public class CatalogFilterTertiary
    {
        public string header { get; set; }
        public List<string> filters { get; set; }
        public CatalogFilterTertiary()
        {
            header = "";
            filters = new List<string>();
        }
    }
}
