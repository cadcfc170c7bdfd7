/*
 * Collects pay-item quantity data for the active model: it reads item-type properties attached to
 * elements, places each element against a named alignment, and evaluates a formula per pay item to
 * get a quantity. GetElementQuantityData builds ElementQuantityData records, each holding one or
 * more PayItemData entries, and the report overload filters them by the report's pay item numbers
 * and an alignment name. ApplyComputeMethodOverrides copies per-element override strings onto each
 * pay item's compute data. LoadElementGeometricData fills lengths, areas, volume, a 2D/3D flag,
 * stations, offsets and coordinates, choosing a loader by element class. ComputePayItemQuantities
 * then substitutes those values into the formula text and evaluates it with NCalc, so it reads
 * what the earlier stages wrote and runs last on the same shared records.
 */
namespace MSCETakeoffManager
{
    using Bentley.DgnPlatformNET;
    using Bentley.DgnPlatformNET.DgnEC;
    using Bentley.DgnPlatformNET.Elements;
    using Bentley.ECObjects;
    using Bentley.ECObjects.Instance;
    using Bentley.GeometryNET;
    using Bentley.MstnPlatformNET;
    using PELTELIN.CADD.Bentley.Connect;
    using PELTELIN.CADD.Reports;
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Linq;
    using RalmeNo = Bentley.RalmeNo;

    /// <summary>
    /// Holds only static methods and constants. All working state travels in the
    /// ElementQuantityData and PayItemData objects passed from method to method, plus two alignment
    /// lookup collections that live for a single LoadElementGeometricData call.
    /// </summary>
    internal class QuantityTakeoffManager
    {
        /// <summary>
        /// Multiplier that turns meter values (projected offsets, eastings, northings and station
        /// distances) into feet; for example 10 m times this constant gives about 32.808 ft.
        /// </summary>
        const double FEET_PER_METER = 3.2808333333333337;
        /// <summary>
        /// Divisor that turns meter lengths into feet in LoadDrainagePipeData (30.48 / 0.3048 =
        /// 100), and a factor in the boundary search step: 1.0 / 12.0 × 0.3048 = 0.0254 m per step.
        /// </summary>
        const double METERS_PER_FOOT = 0.3048;
        /// <summary>
        /// Sampling step in feet. CalculateStartEndStationOfCurveVector samples each primitive
        /// about once per SAMPLE_LENGTH feet, and the boundary search moves its cross lines
        /// SAMPLE_LENGTH / 12 feet at a time.
        /// </summary>
        const double SAMPLE_LENGTH = 1.0;

        #region Take Off Methods
        /// <summary>
        /// GetElementQuantityData()
        /// Gets the Logical data of each "Pay Item" element in the file.
        /// </summary>
        internal static List<ElementQuantityData> GetElementQuantityData(bool includeReferrences)
        {
            // Every item-type instance found gets a record here, whether or not it has a pay item
            // number; this overload applies no report or alignment filter.
            List<ElementQuantityData> elementQuantityDataList = new List<ElementQuantityData>();
            // Each custom item-type schema of the active model is scanned in turn;
            // includeReferrences is passed through so the instance query can include attached
            // references.
            List<string> customSchemaNames = ItemTypes.GetCustomSchemasNamesForModel();
            foreach (string schemaName in customSchemaNames)
            {
                // Declared once per schema, not per instance, and set when a PayItemNumber
                // property is read; it decides whether the pay item is attached to the record
                // below.
                bool hasPayItemNumber = false;
                // All instances of this schema's item types; each one becomes exactly one record.
                List<IDgnECInstance> instances = ItemTypes.GetItemTypeInstances(schemaName, includeReferrences);
                foreach (IDgnECInstance instance in instances)
                {
                    // The element reference stored on the record is what later stages use to read
                    // geometry and further EC properties.
                    ElementQuantityData elementQuantityData = new ElementQuantityData();
                    elementQuantityData.Element = instance.Element;
                    PayItemData payItemData = new PayItemData();
                    // Properties are matched by exact, case-sensitive name and unmatched names are
                    // ignored. Values are kept as strings, so numbers are parsed only when a
                    // formula is evaluated; if a name occurred twice, the later value would
                    // overwrite the earlier one.
                    foreach (IECPropertyValue propValue in instance)
                    {
                        if (propValue.Property.Name == "PayItemNumber")
                        {
                            payItemData.PayItemNumber = propValue.StringValue;
                            hasPayItemNumber = true;
                        }
                        else if (propValue.Property.Name == "BarrierWidth")
                        {
                            elementQuantityData.BarrierWidth = propValue.StringValue;
                        }
                        else if (propValue.Property.Name == "ConstPhase")
                        {
                            elementQuantityData.ConstructionPhase = propValue.StringValue;
                        }
                        else if (propValue.Property.Name == "HazardWidth")
                        {
                            elementQuantityData.HazzardWidth = propValue.StringValue;
                        }
                        else if (propValue.Property.Name == "Width")
                        {
                            elementQuantityData.Width = propValue.StringValue;
                        }
                        else if (propValue.Property.Name == "LengthRestriction")
                        {
                            elementQuantityData.LengthRestriction = propValue.StringValue;
                        }
                        else if (propValue.Property.Name == "LocationDescription")
                        {
                            elementQuantityData.LocationDescription = propValue.StringValue;
                        }
                        else if (propValue.Property.Name == "TestLevel")
                        {
                            elementQuantityData.TestLevel = propValue.StringValue;
                        }
                        else if (propValue.Property.Name == "Thickness")
                        {
                            elementQuantityData.Thickness = propValue.StringValue;
                        }
                        else if (propValue.Property.Name == "WorkZoneSpeed")
                        {
                            elementQuantityData.WorkZoneSpeed = propValue.StringValue;
                        }
                        else if (propValue.Property.Name == "DesignNotes")
                        {
                            elementQuantityData.DesignNotes = propValue.StringValue;
                        }
                        else if(propValue.Property.Name == "ConstructionRemarks")
                        {
                            elementQuantityData.ConstructionRemarks = propValue.StringValue;
                        }
                        else if(propValue.Property.Name == "Duration")
                        {
                            elementQuantityData.Duration = propValue.StringValue;
                        }
                        else if(propValue.Property.Name == "Frequency")
                        {
                            elementQuantityData.Frequency = propValue.StringValue;
                        }
                        else if(propValue.Property.Name == "Cycles")
                        {
                            elementQuantityData.Cycles = propValue.StringValue;
                        }
                    }
                    // The pay item is attached only while the flag is set; records without a
                    // PayItemData entry are passed over by the loops in
                    // ApplyComputeMethodOverrides and ComputePayItemQuantities.
                    if (hasPayItemNumber)
                    {
                        elementQuantityData.PayItemDataList.Add(payItemData);
                    }
                    // The record is added even without a pay item, so the caller receives one
                    // entry per instance.
                    elementQuantityDataList.Add(elementQuantityData);
                }
            }

            return elementQuantityDataList;
        }

        /// <summary>
        /// Builds the records for one report: only instances whose pay item number is listed in
        /// selectedReport.PayItems and whose alignment equals alignmentName, or any alignment when
        /// it is "All", are returned. Two property layouts are read per schema: a single
        /// PayItemNumber property on the item type, and a PayItems array whose entries each carry
        /// their own pay item number, quantity factor and extra length.
        /// </summary>
        internal static List<ElementQuantityData> GetElementQuantityData(string alignmentName, SummaryReportDefinition selectedReport, bool includeReferrences)
        {
            List<ElementQuantityData> elementQuantityDataList = new List<ElementQuantityData>();
            List<string> customSchemaNames = ItemTypes.GetCustomSchemasNamesForModel();
            foreach (string schemaName in customSchemaNames)
            {
                bool hasPayItemNumber = false;
                bool hasPayItems = false;
                // The schema's class definitions are inspected before any instance is queried, so
                // a schema with neither property is skipped entirely. Property names are compared
                // exactly.
                var schema = ItemTypes.GetItemTypeSchema(schemaName);
                foreach (var schemaClass in schema.GetClasses())
                {
                    foreach (var schemaClassProp in schemaClass.Properties(false))
                    {
                        if (schemaClassProp.Name == "PayItemNumber")
                        {
                            hasPayItemNumber = true;
                        }
                        if (schemaClassProp.Name == "PayItems")
                        {
                            hasPayItems = true;
                        }
                    }
                }
                
                // Holds keys of the form "elementId|payItemNumber" already added from this schema,
                // so each element and pay item pair is added once; element 1234 with pay item A1
                // gives "1234|A1". The list is created per schema, so the same pair found under
                // two schemas is kept twice.
                List<string> elementPayItems = new List<string>();
                if (hasPayItemNumber)
                {
                    // Instances are queried only after the schema check, once for each of the two
                    // layouts that applies.
                    List<IDgnECInstance> instances = ItemTypes.GetItemTypeInstances(schemaName, includeReferrences);
                    foreach (IDgnECInstance instance in instances)
                    {
                        ElementQuantityData elementQuantityData = new ElementQuantityData();
                        PayItemData payItemData = new PayItemData();
                        // Both values come from this instance only; a property the instance lacks
                        // reads as an empty string.
                        payItemData.PayItemNumber = GetECStringValue(instance, "PayItemNumber");
                        // The quantity factor is stored as text and is parsed only inside
                        // ComputePayItemQuantities.
                        payItemData.ComputeMethodData.QuantityFactor = GetECStringValue(instance, "QuantityFactor");

                        // Any non-blank IsLumpSum value marks the pay item as lump sum.
                        payItemData.IsLumpSum = IsLumpSumPayItem(instance);

                        // Element id and pay item number joined by "|" form the key used for the
                        // duplicate check below.
                        string elementAndPayItem = instance.Element.ElementId.ToString() + "|" + payItemData.PayItemNumber;

                        // Fills the record's element, alignment and attribute fields and attaches
                        // payItemData, but applies no filter itself; the report and alignment test
                        // follows. A stored alignment that is blank or "select" becomes "Not
                        // Found", which passes only when alignmentName is "Not Found" or "All".
                        LoadElementData(instance, alignmentName, payItemData, selectedReport, elementQuantityData);

                        // Both comparisons are exact and case-sensitive: the pay item number must
                        // equal a report entry's Number, and the alignment must match unless the
                        // request is "All".
                        if (selectedReport.PayItems.PayItemNumbers.Any(n => n.Number == payItemData.PayItemNumber) && (alignmentName == "All" || elementQuantityData.AlignmentName == alignmentName))
                        {
                            if (!elementPayItems.Contains(elementAndPayItem))
                            {
                                elementQuantityDataList.Add(elementQuantityData);
                                elementPayItems.Add(elementAndPayItem);
                            }
                        }
                    }
                }
                // A schema may hold both properties, in which case both paths run and each adds
                // its own records.
                if (hasPayItems)
                {
                    // The same instance query is repeated for the array layout; each result is
                    // treated as a container of pay items.
                    List<IDgnECInstance> containerInstances = ItemTypes.GetItemTypeInstances(schemaName, includeReferrences);
                    foreach (IDgnECInstance containerInstance in containerInstances)
                    {
                        Element el = containerInstance.Element;
                        // All EC instances on the container's element are read, not only the
                        // container instance itself, so a PayItems array held by any instance on
                        // that element is expanded.
                        DgnECInstanceCollection properties = DgnECManager.Manager.GetElementProperties(el, ECQueryProcessFlags.None | ECQueryProcessFlags.UseCache | ECQueryProcessFlags.IncludeMultiple);
                        foreach (IDgnECInstance propInstance in properties)
                        {
                            foreach (IECPropertyValue prop in propInstance)
                            {
                                // The access string is compared case-insensitively; only an array
                                // value is expanded.
                                if (prop.AccessString.ToLower() == "payitems")
                                {
                                    if (prop.IsArray)
                                    {
                                        // Each array entry becomes a separate record with its own
                                        // PayItemData, even though all entries share one element.
                                        foreach (IECPropertyValue payItem in prop.ContainedValues)
                                        {
                                            ElementQuantityData elementQuantityData = new ElementQuantityData();
                                            PayItemData payItemData = new PayItemData();

                                            // Child values are matched by a case-insensitive
                                            // substring of their access string, so any access
                                            // string containing the word qualifies; a value whose
                                            // string read fails leaves that field at its default.
                                            foreach (var childValue in payItem.ContainedValues)
                                            {
                                                if (childValue.AccessString.ToLower().Contains("payitemnumber"))
                                                {
                                                    if (childValue.TryGetStringValue(out string payItemNumber))
                                                    {
                                                        payItemData.PayItemNumber = payItemNumber;
                                                        // Lump sum is taken from the container instance's
                                                        // IsLumpSum property, or from a unit of measure of
                                                        // "LS" already present on the compute data.
                                                        if (IsLumpSumPayItem(containerInstance) || payItemData.ComputeMethodData.UnitOfMeasure== "LS")
                                                        {
                                                            payItemData.IsLumpSum = true;
                                                        }
                                                    }
                                                }
                                                if (childValue.AccessString.ToLower().Contains("quantityfactor"))
                                                {
                                                    if (childValue.TryGetStringValue(out string qf))
                                                    {
                                                        payItemData.ComputeMethodData.QuantityFactor = qf;
                                                    }
                                                }
                                                if (childValue.AccessString.ToLower().Contains("extralength"))
                                                {
                                                    if(childValue.TryGetStringValue(out string childValueString))
                                                    {
                                                        elementQuantityData.ExtraLength = Convert.ToDouble(childValueString);
                                                    }
                                                }
                                            }
                                            // Each array entry reloads the same element-level
                                            // fields from the container instance; only the pay
                                            // item data and the extra length differ between
                                            // entries.
                                            LoadElementData(containerInstance, alignmentName, payItemData, selectedReport, elementQuantityData);
                                            // Same report and alignment test as the direct path,
                                            // but without the element and pay item key check, so
                                            // repeated array entries each produce their own
                                            // record.
                                            if (selectedReport.PayItems.PayItemNumbers.Any(n => n.Number == payItemData.PayItemNumber) && (alignmentName == "All" || elementQuantityData.AlignmentName == alignmentName))
                                            {
                                                {
                                                    elementQuantityDataList.Add(elementQuantityData);
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }

            return elementQuantityDataList;
        }
        
        /// <summary>
        /// Returns true for any non-blank IsLumpSum string on the instance, whatever its text; a
        /// property the instance lacks reads as empty and gives false.
        /// </summary>
        private static bool IsLumpSumPayItem(IDgnECInstance instance)
        {
            bool isLumpSum = false;
            if (!string.IsNullOrWhiteSpace(GetECStringValue(instance, "IsLumpSum")))
            {
                isLumpSum = true;
            }
            return isLumpSum;
        }

        /// <summary>
        /// LoadElementData()
        /// Loads the element's logical data in memory.
        /// </summary>
        /// <param name="element"></param>
        /// <param name="alignmentName"></param>
        /// <param name="payItemNumber"></param>
        /// <param name="selectedReport"></param>
        /// <param name="elementQuantitiyData"></param>
        private static void LoadElementData(Element element, string alignmentName, string payItemNumber, SummaryReportDefinition selectedReport, List<ElementQuantityData> elementQuantitiyData)
        {
            // Builds a complete record for one element and pay item number and appends it to
            // elementQuantitiyData only when it passes the report and alignment test. Unlike the
            // instance overload below, every value here is searched for across all EC instances on
            // the element.
            ElementQuantityData elementQuantityData = new ElementQuantityData();
            elementQuantityData.Element = element;
            PayItemData payItemData = new PayItemData();
            payItemData.PayItemNumber = payItemNumber;
            // The pay item is attached before the blank check, so the record carries it even when
            // the number is blank.
            elementQuantityData.PayItemDataList.Add(payItemData);
            // A blank pay item number skips every property read; such a record still reaches the
            // test at the end but can pass only if the report lists that same blank number.
            if (!string.IsNullOrWhiteSpace(payItemData.PayItemNumber))
            {
                // The element-level lookup returns the first Alignment property found on any
                // instance, with any "Schema::" prefix trimmed by GetECStringValue.
                elementQuantityData.AlignmentName = GetECStringValue(elementQuantityData.Element, "Alignment");
                // Blank names and the placeholder "select", in any letter case, are stored as "Not
                // Found"; LoadSingleElementGeometricData then looks up that name like any other
                // and finds no alignment.
                if (string.IsNullOrWhiteSpace(elementQuantityData.AlignmentName) || elementQuantityData.AlignmentName.ToLower() == "select")
                {
                    elementQuantityData.AlignmentName = "Not Found";
                }
                elementQuantityData.FinancialProjectNumber = GetECStringValue(elementQuantityData.Element, "FPID");
                // The placeholder "select", in any letter case, is cleared to an empty string so
                // it is not reported as a project number.
                if (elementQuantityData.FinancialProjectNumber.ToLower() == "select")
                {
                    elementQuantityData.FinancialProjectNumber = string.Empty;
                }
                elementQuantityData.FeatureName = GetECStringValue(elementQuantityData.Element, "FeatureName");
                elementQuantityData.BarrierWidth = GetECStringValue(elementQuantityData.Element, "BarrierWidth");
                elementQuantityData.ConstructionPhase = GetECStringValue(elementQuantityData.Element, "ConstPhase");
                elementQuantityData.HazzardWidth = GetECStringValue(elementQuantityData.Element, "HazardWidth");
                elementQuantityData.Width = GetECStringValue(elementQuantityData.Element, "Width");
                elementQuantityData.LengthRestriction = GetECStringValue(elementQuantityData.Element, "LengthRestriction");
                elementQuantityData.LocationDescription = GetECStringValue(elementQuantityData.Element, "LocationDescription");
                elementQuantityData.TestLevel = GetECStringValue(elementQuantityData.Element, "TestLevel");
                // Thickness is read from the property named "Lift", both here and again for the
                // compute override further down.
                elementQuantityData.Thickness = GetECStringValue(elementQuantityData.Element, "Lift");
                elementQuantityData.WorkZoneSpeed = GetECStringValue(elementQuantityData.Element, "WorkZoneSpeed");
                elementQuantityData.DesignNotes = GetECStringValue(elementQuantityData.Element, "DesignNotes");
                elementQuantityData.ConstructionRemarks = GetECStringValue(elementQuantityData.Element, "ConstructionRemarks");
                elementQuantityData.Duration = GetECStringValue(elementQuantityData.Element, "Duration");
                elementQuantityData.Frequency = GetECStringValue(elementQuantityData.Element, "Frequency");
                elementQuantityData.Cycles = GetECStringValue(elementQuantityData.Element, "Cycles");
                // Override fields are kept as raw strings; ApplyComputeMethodOverrides later
                // copies the non-blank ones over the pay item's compute data.
                elementQuantityData.ComputeMethodOverrides.AddQty = GetECStringValue(elementQuantityData.Element, "AddQty");
                elementQuantityData.ComputeMethodOverrides.Days = GetECStringValue(elementQuantityData.Element, "Days");
                elementQuantityData.ComputeMethodOverrides.Layers = GetECStringValue(elementQuantityData.Element, "Layers");
                elementQuantityData.ComputeMethodOverrides.Pounds = GetECStringValue(elementQuantityData.Element, "Pounds");
                elementQuantityData.ComputeMethodOverrides.Rate = GetECStringValue(elementQuantityData.Element, "Rate");
                elementQuantityData.ComputeMethodOverrides.Skip = GetECStringValue(elementQuantityData.Element, "Skip");
                elementQuantityData.ComputeMethodOverrides.Slope = GetECStringValue(elementQuantityData.Element, "Slope");
                elementQuantityData.ComputeMethodOverrides.Stripe = GetECStringValue(elementQuantityData.Element, "Stripe");
                elementQuantityData.ComputeMethodOverrides.Thickness = GetECStringValue(elementQuantityData.Element, "Lift");
                elementQuantityData.ComputeMethodOverrides.Weight = GetECStringValue(elementQuantityData.Element, "Weight");
            }

            // The same exact, case-sensitive test as in the report overload of
            // GetElementQuantityData; a record that fails it is discarded.
            if (selectedReport.PayItems.PayItemNumbers.Any(n => n.Number == payItemData.PayItemNumber) && (alignmentName == "All" || elementQuantityData.AlignmentName == alignmentName))
            {
                elementQuantitiyData.Add(elementQuantityData);
            }
        }

        /// <summary>
        /// Fills an existing record from one item-type instance and attaches payItemData to it,
        /// with no filtering; the caller applies the report test afterwards. Alignment, FPID and
        /// FeatureName are searched for across all EC instances on the element, while every other
        /// attribute comes only from this instance.
        /// </summary>
        private static void LoadElementData(IDgnECInstance instance, string alignmentName, PayItemData payItemData, SummaryReportDefinition selectedReport, ElementQuantityData elementQuantityData)
        {
            elementQuantityData.Element = instance.Element;
            // Attached before the blank check, so even a record with a blank pay item number
            // carries its PayItemData.
            elementQuantityData.PayItemDataList.Add(payItemData);
            if (!string.IsNullOrWhiteSpace(payItemData.PayItemNumber))
            {
                // Same "Not Found" replacement as the other overload, so both paths store
                // alignment names the same way.
                elementQuantityData.AlignmentName = GetECStringValue(instance.Element, "Alignment");
                if (string.IsNullOrWhiteSpace(elementQuantityData.AlignmentName) || elementQuantityData.AlignmentName.ToLower() == "select")
                {
                    elementQuantityData.AlignmentName = "Not Found";
                }
                elementQuantityData.FinancialProjectNumber = GetECStringValue(instance.Element, "FPID");
                if (elementQuantityData.FinancialProjectNumber.ToLower() == "select")
                {
                    elementQuantityData.FinancialProjectNumber = string.Empty;
                }
                elementQuantityData.FeatureName = GetECStringValue(instance.Element, "FeatureName");
                // From here on values are read from the given instance only, so a property held by
                // another instance on the element is not seen.
                elementQuantityData.BarrierWidth = GetECStringValue(instance, "BarrierWidth");
                elementQuantityData.ConstructionPhase = GetECStringValue(instance, "ConstPhase");
                elementQuantityData.HazzardWidth = GetECStringValue(instance, "HazardWidth");
                elementQuantityData.Width = GetECStringValue(instance, "Width");
                elementQuantityData.LengthRestriction = GetECStringValue(instance, "LengthRestriction");
                elementQuantityData.LocationDescription = GetECStringValue(instance, "LocationDescription");
                elementQuantityData.TestLevel = GetECStringValue(instance, "TestLevel");
                elementQuantityData.Thickness = GetECStringValue(instance, "Lift");
                elementQuantityData.WorkZoneSpeed = GetECStringValue(instance, "WorkZoneSpeed");
                elementQuantityData.DesignNotes = GetECStringValue(instance, "DesignNotes");
                elementQuantityData.ConstructionRemarks = GetECStringValue(instance, "ConstructionRemarks");
                elementQuantityData.Frequency = GetECStringValue(instance, "Frequency");
                elementQuantityData.Cycles = GetECStringValue(instance, "Cycles");
                // Duration is taken first, and Days then replaces it when Days is non-blank: with
                // Duration "5" and Days "7" the stored value is "7". When both are blank, Duration
                // keeps whatever it already held.
                if(!string.IsNullOrWhiteSpace(GetECStringValue(instance, "Duration"))) elementQuantityData.Duration = GetECStringValue(instance, "Duration");
                if(!string.IsNullOrWhiteSpace(GetECStringValue(instance, "Days"))) elementQuantityData.Duration = GetECStringValue(instance, "Days");
                // Days feeds both the Duration field above and the Days override here; the
                // override side is applied later by ApplyComputeMethodOverrides.
                elementQuantityData.ComputeMethodOverrides.AddQty = GetECStringValue(instance, "AddQty");
                elementQuantityData.ComputeMethodOverrides.Days = GetECStringValue(instance, "Days");
                elementQuantityData.ComputeMethodOverrides.Layers = GetECStringValue(instance, "Layers");
                elementQuantityData.ComputeMethodOverrides.Pounds = GetECStringValue(instance, "Pounds");
                elementQuantityData.ComputeMethodOverrides.Rate = GetECStringValue(instance, "Rate");
                elementQuantityData.ComputeMethodOverrides.Skip = GetECStringValue(instance, "Skip");
                elementQuantityData.ComputeMethodOverrides.Slope = GetECStringValue(instance, "Slope");
                elementQuantityData.ComputeMethodOverrides.Stripe = GetECStringValue(instance, "Stripe");
                elementQuantityData.ComputeMethodOverrides.Thickness = GetECStringValue(instance, "Lift");
                elementQuantityData.ComputeMethodOverrides.Weight = GetECStringValue(instance, "Weight");
            }
        }
        #endregion

        #region Compute Pay Items Quantities
        /// <summary>
        /// ApplyComputeMethodOverrides(List<ElementQuantityData> elementQuantityDataList
        /// Replaces values in the ComputeMethodData with any overrides that are in the ElementQuantityData.
        /// </summary>
        /// <param name="elementQuantityDataList"></param>
        internal static void ApplyComputeMethodOverrides(List<ElementQuantityData> elementQuantityDataList)
        {
            // Overrides belong to the element, so every pay item on the same element receives the
            // same values. A blank override leaves the pay item's value as it was: an override
            // Rate of "2.5" replaces a pay item Rate of "3", while an empty override keeps "3".
            // This has to run before ComputePayItemQuantities, which reads only ComputeMethodData.
            foreach (ElementQuantityData elementQuantityData in elementQuantityDataList)
            {
                foreach (PayItemData payItemData in elementQuantityData.PayItemDataList)
                {
                    if (!string.IsNullOrWhiteSpace(elementQuantityData.ComputeMethodOverrides.AddQty))
                        payItemData.ComputeMethodData.AddQty = elementQuantityData.ComputeMethodOverrides.AddQty;

                    if (!string.IsNullOrWhiteSpace(elementQuantityData.ComputeMethodOverrides.Days))
                        payItemData.ComputeMethodData.Days = elementQuantityData.ComputeMethodOverrides.Days;

                    if (!string.IsNullOrWhiteSpace(elementQuantityData.ComputeMethodOverrides.Layers))
                        payItemData.ComputeMethodData.Layers = elementQuantityData.ComputeMethodOverrides.Layers;

                    if (!string.IsNullOrWhiteSpace(elementQuantityData.ComputeMethodOverrides.Pounds))
                        payItemData.ComputeMethodData.Pounds = elementQuantityData.ComputeMethodOverrides.Pounds;

                    if (!string.IsNullOrWhiteSpace(elementQuantityData.ComputeMethodOverrides.Rate))
                        payItemData.ComputeMethodData.Rate = elementQuantityData.ComputeMethodOverrides.Rate;

                    if (!string.IsNullOrWhiteSpace(elementQuantityData.ComputeMethodOverrides.Skip))
                        payItemData.ComputeMethodData.Skip = elementQuantityData.ComputeMethodOverrides.Skip;

                    if (!string.IsNullOrWhiteSpace(elementQuantityData.ComputeMethodOverrides.Slope))
                        payItemData.ComputeMethodData.Slope = elementQuantityData.ComputeMethodOverrides.Slope;

                    if (!string.IsNullOrWhiteSpace(elementQuantityData.ComputeMethodOverrides.Stripe))
                        payItemData.ComputeMethodData.Stripe = elementQuantityData.ComputeMethodOverrides.Stripe;

                    if (!string.IsNullOrWhiteSpace(elementQuantityData.ComputeMethodOverrides.Thickness))
                        payItemData.ComputeMethodData.Thickness = elementQuantityData.ComputeMethodOverrides.Thickness;

                    if (!string.IsNullOrWhiteSpace(elementQuantityData.ComputeMethodOverrides.Weight))
                        payItemData.ComputeMethodData.Weight = elementQuantityData.ComputeMethodOverrides.Weight;
                }
            }
        }

        /// <summary>
        /// Evaluates a quantity for each pay item that has a compute method, writing
        /// ComputedQuantity and replacing ComputeMethod with the formula actually used. Values set
        /// by geometric loading and by ApplyComputeMethodOverrides are substituted into the
        /// formula, so both need to have run first. A failure on any pay item stops the whole run
        /// with an exception whose message lists the element, the pay item and any blank inputs.
        /// </summary>
        internal static void ComputePayItemQuantities(List<ElementQuantityData> elementQuantityDataList)
        {
            // Records are changed in place; every record in the list is visited, including those
            // without pay items, which simply have nothing to loop over.
            foreach (ElementQuantityData elementQuantityData in elementQuantityDataList)
            {
                foreach (PayItemData payItemData in elementQuantityData.PayItemDataList)
                {
                    // A pay item is skipped when its 2D ComputeMethod is blank, even when
                    // ComputeMethod3D is set.
                    if (string.IsNullOrWhiteSpace(payItemData.ComputeMethodData.ComputeMethod))
                    {
                        continue;
                    }

                    try
                    {
                        string[] computeTotalSplit;
                        // Elements flagged as 3D by geometric loading use ComputeMethod3D; the
                        // chosen string is split on commas with empty parts kept.
                        if(elementQuantityData.Is3DElement)
                        {
                            computeTotalSplit = payItemData.ComputeMethodData.ComputeMethod3D.Split(new string[] { "," }, StringSplitOptions.None);
                        }
                        else
                        {
                            computeTotalSplit = payItemData.ComputeMethodData.ComputeMethod.Split(new string[] { "," }, StringSplitOptions.None);
                        }
                        // The compute method needs at least three comma-separated parts: part 1 is
                        // the manual-quantity formula and part 2 the geometric formula with
                        // trailing ')' characters removed. A value such as
                        // "X(A,QTY*QF,ELEMENT_LENGTH*QF)" splits into "X(A", "QTY*QF" and
                        // "ELEMENT_LENGTH*QF)", giving "QTY*QF" and "ELEMENT_LENGTH*QF". Fewer
                        // parts throw IndexOutOfRangeException, which the catch below reports; a
                        // comma inside either formula shifts the parts.
                        string computeManualTotalFormula = computeTotalSplit[1];
                        string computeTotalFormula = computeTotalSplit[2].TrimEnd(new char[] { ')' });
                        string expressionToCompute;

                        // A positive manual quantity takes precedence over geometry: the result is
                        // QuantityValue × QuantityFactor, for example 12 × 1.5 = 18, and the
                        // manual formula text is stored but not evaluated. Both strings parse with
                        // the current culture, and empty or non-numeric text throws into the
                        // catch.
                        if (Convert.ToDouble(payItemData.ComputeMethodData.QuantityValue) > 0.0)
                        {
                            payItemData.ComputeMethodData.ComputeMethod = computeManualTotalFormula;
                            payItemData.ComputedQuantity = Convert.ToDouble(payItemData.ComputeMethodData.QuantityValue) * Convert.ToDouble(payItemData.ComputeMethodData.QuantityFactor);
                        }
                        else
                        {
                            // From here on the field holds only the chosen formula rather than the
                            // comma-separated original, and the error message below shows that
                            // formula.
                            payItemData.ComputeMethodData.ComputeMethod = computeTotalFormula;
                            // Length is changed on the record itself: with Length 100 and
                            // ExtraLength 5 the formula sees 105, the record keeps 105 afterwards,
                            // and the addition repeats for each pay item on the element that
                            // reaches this branch.
                            if(elementQuantityData.ExtraLength > 0.00)
                            {
                                elementQuantityData.Length += elementQuantityData.ExtraLength;
                            }
                            // Tokens are replaced in the order listed, and the order matters:
                            // SLOPED_AREA is replaced before SLOPE, so the SLOPE substitution
                            // cannot split it. Geometric numbers use the invariant culture so
                            // NCalc always sees a dot decimal separator; string attributes are
                            // inserted as stored, and a null value simply removes its token. SQRT
                            // is renamed to Sqrt, the function name NCalc recognises. Example:
                            // "ELEMENT_LENGTH*ITEMTYPE_WIDTH/9" with Length 120.5 and Width "12"
                            // becomes "120.5*12/9".
                            expressionToCompute = computeTotalFormula.Replace("ELEMENT_AREA", elementQuantityData.AreaPlanar.ToString(CultureInfo.InvariantCulture))
                                                                            .Replace("ELEMENT_COUNT", elementQuantityData.Count.ToString(CultureInfo.InvariantCulture))
                                                                            .Replace("ELEMENT_LENGTH", elementQuantityData.Length.ToString(CultureInfo.InvariantCulture))
                                                                            .Replace("ADDQTY", payItemData.ComputeMethodData.AddQty)
                                                                            .Replace("DAYS", payItemData.ComputeMethodData.Days)
                                                                            .Replace("ITEMTYPE_WIDTH", elementQuantityData.Width)
                                                                            .Replace("LAYERS", payItemData.ComputeMethodData.Layers)
                                                                            .Replace("PLANAR_AREA", elementQuantityData.AreaPlanar.ToString(CultureInfo.InvariantCulture))
                                                                            .Replace("POUNDS", payItemData.ComputeMethodData.Pounds)
                                                                            .Replace("RATE", payItemData.ComputeMethodData.Rate)
                                                                            .Replace("SKIP", payItemData.ComputeMethodData.Skip)
                                                                            .Replace("SLOPED_AREA", elementQuantityData.AreaSlope.ToString(CultureInfo.InvariantCulture))
                                                                            .Replace("SLOPE", payItemData.ComputeMethodData.Slope)
                                                                            .Replace("STRIPE", payItemData.ComputeMethodData.Stripe)
                                                                            .Replace("THICKNESS", payItemData.ComputeMethodData.Thickness)
                                                                            .Replace("VOLUME", elementQuantityData.Volume.ToString(CultureInfo.InvariantCulture))
                                                                            .Replace("WEIGHT", payItemData.ComputeMethodData.Weight)
                                                                            .Replace("CYCLES", elementQuantityData.Cycles)
                                                                            .Replace("QF", payItemData.ComputeMethodData.QuantityFactor)
                                                                            .Replace("SQRT", "Sqrt");
                            // NCalc parses and evaluates the substituted text; a token left
                            // unreplaced or a blank value that left a dangling operator makes the
                            // parse or evaluation throw into the catch.
                            NCalc.Expression ex = new NCalc.Expression(expressionToCompute);
                            // The evaluated result is converted to double; a non-numeric result
                            // would throw here and be reported like any other failure.
                            double computedQuantity = Convert.ToDouble(ex.Evaluate());
                            payItemData.ComputedQuantity = computedQuantity;
                        }
                    }
                    catch(Exception ex)
                    {
                        // The message is built from the formula now stored in ComputeMethod; the
                        // original exception is kept as the inner exception, and throwing here
                        // abandons all remaining records and pay items.
                        string errMsg = GetComputeMethodErrorMessage(payItemData.ComputeMethodData.ComputeMethod, payItemData, elementQuantityData);
                        throw new Exception(errMsg, ex);
                    }
                }
            }
        }

        /// <summary>
        /// Builds a multi-line message: four fixed lines naming the pay item description and
        /// number, the element id and the formula, then one line for each placeholder that appears
        /// in the formula (matched in lower case) while its source value is blank.
        /// </summary>
        internal static string GetComputeMethodErrorMessage(string expressionToCompute, PayItemData payItemData, ElementQuantityData elementQuantityData)
        {
            List<string> messages = new List<string>();
            string errMsg = "";

            messages.Add("Element missing quantity data for " + payItemData.Description);
            messages.Add("Pay Item Number: " + payItemData.PayItemNumber);
            // The element id lets the user find the failing element in the model.
            messages.Add("ElementID: " + elementQuantityData.Element.ElementId.ToString());
            messages.Add("Compute method: " + expressionToCompute);

            if (expressionToCompute.ToLower().Contains("element_area") && string.IsNullOrEmpty(elementQuantityData.AreaPlanar.ToString())) messages.Add("Area Planar property is blank");
            if (expressionToCompute.ToLower().Contains("element_count") && string.IsNullOrEmpty( elementQuantityData.Count.ToString())) messages.Add("Count property is blank");
            if (expressionToCompute.ToLower().Contains("element_length") && string.IsNullOrEmpty( elementQuantityData.Length.ToString())) messages.Add("Length property is blank");
            if (expressionToCompute.ToLower().Contains("addqty") && string.IsNullOrEmpty( payItemData.ComputeMethodData.AddQty)) messages.Add("Additional Quantity property is blank");
            if (expressionToCompute.ToLower().Contains("days") && string.IsNullOrEmpty( payItemData.ComputeMethodData.Days)) messages.Add("Days property is blank");
            if (expressionToCompute.ToLower().Contains("itemtype_width") && string.IsNullOrEmpty( elementQuantityData.Width.ToString())) messages.Add("Width property is blank");
            if (expressionToCompute.ToLower().Contains("layers") && string.IsNullOrEmpty( payItemData.ComputeMethodData.Layers.ToString())) messages.Add("Layers property is blank");
            if (expressionToCompute.ToLower().Contains("planer_area") && string.IsNullOrEmpty( elementQuantityData.AreaPlanar.ToString())) messages.Add("Planar Area property is blank");
            if (expressionToCompute.ToLower().Contains("pounds") && string.IsNullOrEmpty( payItemData.ComputeMethodData.Pounds.ToString())) messages.Add("Pounds property is blank");
            if (expressionToCompute.ToLower().Contains("rate") && string.IsNullOrEmpty( payItemData.ComputeMethodData.Rate.ToString())) messages.Add("Rate property is blank");
            if (expressionToCompute.ToLower().Contains("skip") && string.IsNullOrEmpty( payItemData.ComputeMethodData.Skip.ToString())) messages.Add("Skip property is blank");
            if (expressionToCompute.ToLower().Contains("sloped_area") && string.IsNullOrEmpty( elementQuantityData.AreaSlope.ToString())) messages.Add("Sloped Area property is blank");
            if (expressionToCompute.ToLower().Contains("slope") && string.IsNullOrEmpty( payItemData.ComputeMethodData.Slope.ToString())) messages.Add("Slope property is blank");
            if (expressionToCompute.ToLower().Contains("stripe") && string.IsNullOrEmpty( payItemData.ComputeMethodData.Stripe.ToString())) messages.Add("Stripe property is blank");
            if (expressionToCompute.ToLower().Contains("thickness") && string.IsNullOrEmpty( payItemData.ComputeMethodData.Thickness.ToString())) messages.Add("Thickness property is blank");
            if (expressionToCompute.ToLower().Contains("volume") && string.IsNullOrEmpty( elementQuantityData.Volume.ToString())) messages.Add("Volume property is blank");
            if (expressionToCompute.ToLower().Contains("weight") && string.IsNullOrEmpty( payItemData.ComputeMethodData.Weight.ToString())) messages.Add("Weight property is blank");
            if (expressionToCompute.ToLower().Contains("cycles") && string.IsNullOrEmpty( elementQuantityData.Cycles.ToString())) messages.Add("Cycles property is blank");
            if (expressionToCompute.ToLower().Contains("qf") && string.IsNullOrEmpty( payItemData.ComputeMethodData.QuantityFactor.ToString())) messages.Add("Quantity Factor property is blank");

            // Each line is followed by CRLF, so the text always ends with a line break; with only
            // the four fixed lines the result is four lines.
            foreach (string msg in messages)
            {
                errMsg += msg + "\r\n";
            }

            return errMsg;
        }
        #endregion

        #region Load Geometric Data
        /// <summary>
        /// LoadElementGeometricData(List<ElementQuantityData> elementQuantityDataList)
        /// Loads information on where the element exisits in relation to the LogicalAlignment/LinearGeometry.
        /// </summary>
        /// <param name="elementQuantityDataList"></param>
        internal static void LoadElementGeometricData(List<ElementQuantityData> elementQuantityDataList)
        {
            // Alignment lookups are cached by name for this call only: found alignments go in
            // loadedAlignments and failed names in notFoundAlignments, so each distinct name goes
            // through Alignments.GetAlignmentByName at most once on the cached path.
            Dictionary<string, RalmeNo.GeometryModel.SDK.Alignment> loadedAlignments = new Dictionary<string, RalmeNo.GeometryModel.SDK.Alignment>();
            List<string> notFoundAlignments = new List<string>();

            // Records are processed in list order and each is updated in place; both collections
            // are shared across all of them.
            foreach (ElementQuantityData elementQuantityData in elementQuantityDataList)
            {
                LoadSingleElementGeometricData(elementQuantityData, loadedAlignments, notFoundAlignments);
            }
        }

        /// <summary>
        /// Resolves the alignment for one record and chooses, by the element's runtime class name,
        /// the loader that fills stations, offsets, lengths, areas or volume. Cell handling runs
        /// before the type switch, so an element inside a cell can first receive the cell's values
        /// and then have them overwritten by its own class's loader.
        /// </summary>
        private static void LoadSingleElementGeometricData(ElementQuantityData elementQuantityData, Dictionary<string, RalmeNo.GeometryModel.SDK.Alignment> loadedAlignments, List<string> notFoundAlignments)
        {
            // UorPerMeter converts internal model coordinates to meters; every loader divides X
            // and Y by it before projecting onto the alignment.
            var dgnModel = Session.Instance.GetActiveDgnModel();
            double unitsPerMeter = dgnModel.GetModelInfo().UorPerMeter;

            RalmeNo.GeometryModel.SDK.Alignment alignment;
            // A name that failed earlier is not looked up again; a null alignment makes the
            // loaders write default stations.
            if (notFoundAlignments.Contains(elementQuantityData.AlignmentName))
            {
                alignment = null;
            }
            else if (loadedAlignments.ContainsKey(elementQuantityData.AlignmentName))
            {
                alignment = loadedAlignments[elementQuantityData.AlignmentName];
            }
            else
            {
                // First lookup of this name; the outcome is recorded so later records with the
                // same name take one of the branches above.
                alignment = Alignments.GetAlignmentByName(elementQuantityData.AlignmentName);
                if (alignment == null)
                {
                    notFoundAlignments.Add(elementQuantityData.AlignmentName);
                }
                else
                {
                    loadedAlignments.Add(elementQuantityData.AlignmentName, alignment);
                }
            }

            // Lower-cased runtime class name, compared with the case labels below; a class not
            // listed leaves the record's geometric fields unchanged.
            string strElementType = elementQuantityData.Element.GetType().Name.ToLower();
            Element parentElement = elementQuantityData.Element.ParentElement;
            // For an element whose parent is a cell header, the alignment comes from the cell's
            // own Alignment property, is looked up directly without the cache, and replaces the
            // record's AlignmentName.
            if (parentElement != null && parentElement.GetType() == typeof(CellHeaderElement))
            {
                CellHeaderElement cellHeaderElement = (CellHeaderElement)parentElement;
                string alignmentName = GetECStringValue(parentElement, "Alignment");
                elementQuantityData.AlignmentName = alignmentName;

                alignment = Alignments.GetAlignmentByName(alignmentName);

                // The element itself is not positioned here; the switch below may still run a
                // loader for its own class and overwrite these values.
                LoadCellData(alignment, elementQuantityData, cellHeaderElement, unitsPerMeter);
            }
            else if (strElementType == "cellheaderelement")
            {
                // A cell header is placed by its snap origin using the alignment resolved above;
                // no case in the switch below matches "cellheaderelement".
                CellHeaderElement cellHeaderElement = (CellHeaderElement)elementQuantityData.Element;

                LoadCellData(alignment, elementQuantityData, cellHeaderElement, unitsPerMeter);
            }

            switch (strElementType)
            {
                // Extended elements are handled only when they carry a drainage class: pipes are
                // placed by their linked center line, other drainage classes by stored baseline
                // properties. The result "false" from GetDrainageType matches neither test, so
                // nothing is loaded for other extended elements.
                case "extendedelementelement":
                    ExtendedElementElement extendedElementElement = (Bentley.DgnPlatformNET.Elements.ExtendedElementElement)elementQuantityData.Element;
                    string drainageType = GetDrainageType(elementQuantityData.Element);
                    if (drainageType != null)
                    {
                        if (drainageType == "drainagepipe")
                        {
                            LoadDrainagePipeData(alignment, elementQuantityData, unitsPerMeter);
                        }
                        else if (drainageType.ToLower().StartsWith("drainage"))
                        {
                            LoadDrainageStructureData(alignment, elementQuantityData, unitsPerMeter);
                        }
                    }
                    break;
                // Parametric cells are placed at a single point, like ordinary cells.
                case "parametriccellelement":
                    ParametricCellElement parametricCellElement = (Bentley.DgnPlatformNET.Elements.ParametricCellElement)elementQuantityData.Element;
                    LoadParametricCellData(alignment, elementQuantityData, parametricCellElement, unitsPerMeter);
                    break;
                // Meshes supply areas and volume as well as stations.
                case "meshheaderelement":
                    MeshHeaderElement meshHeaderElement = (Bentley.DgnPlatformNET.Elements.MeshHeaderElement)elementQuantityData.Element;
                    LoadMeshData(alignment, elementQuantityData, meshHeaderElement, unitsPerMeter);
                    break;
                // Solids are only flagged as 3D by their loader.
                case "solidelement":
                    SolidElement solidElement = (Bentley.DgnPlatformNET.Elements.SolidElement)elementQuantityData.Element;
                    LoadSolidData(alignment, elementQuantityData, solidElement, unitsPerMeter);
                    break;
                // Every curve-based class converts to a CurveVector and shares
                // LoadCurveVectorData, which sets length, closed-shape area and stations.
                case "arcelement":
                    ArcElement arcElement = (Bentley.DgnPlatformNET.Elements.ArcElement)elementQuantityData.Element;
                    CurveVector arcElementCurveVector = arcElement.GetCurveVector();
                    LoadCurveVectorData(alignment, elementQuantityData, arcElementCurveVector, unitsPerMeter);
                    break;
                case "bsplinecurveelement":
                    BSplineCurveElement bsplineCurveElement = (Bentley.DgnPlatformNET.Elements.BSplineCurveElement)elementQuantityData.Element;
                    CurveVector bsplineCurveElementCurveVector = bsplineCurveElement.GetCurveVector();
                    LoadCurveVectorData(alignment, elementQuantityData, bsplineCurveElementCurveVector, unitsPerMeter);
                    break;
                case "complexshapeelement":
                    ComplexShapeElement complexShapeElement = (Bentley.DgnPlatformNET.Elements.ComplexShapeElement)elementQuantityData.Element;
                    CurveVector complexShapeElementCurveVector = complexShapeElement.GetCurveVector();
                    LoadCurveVectorData(alignment, elementQuantityData, complexShapeElementCurveVector, unitsPerMeter);
                    break;
                case "complexstringelement":
                    ComplexStringElement complexStringElement = (Bentley.DgnPlatformNET.Elements.ComplexStringElement)elementQuantityData.Element;
                    CurveVector complexStringElementCurveVector = complexStringElement.GetCurveVector();
                    LoadCurveVectorData(alignment, elementQuantityData, complexStringElementCurveVector, unitsPerMeter);
                    break;
                case "curveelement":
                    CurveElement curveElement = (Bentley.DgnPlatformNET.Elements.CurveElement)elementQuantityData.Element;
                    CurveVector curveElementCurveVector = curveElement.GetCurveVector();
                    LoadCurveVectorData(alignment, elementQuantityData, curveElementCurveVector, unitsPerMeter);
                    break;
                case "ellipseelement":
                    EllipseElement ellipseElement = (Bentley.DgnPlatformNET.Elements.EllipseElement)elementQuantityData.Element;
                    CurveVector ellipseElementCurveVector = ellipseElement.GetCurveVector();
                    LoadCurveVectorData(alignment, elementQuantityData, ellipseElementCurveVector, unitsPerMeter);
                    break;
                case "ellipticarcbaseelement":
                    EllipticArcBaseElement ellipticArcBaseElement = (Bentley.DgnPlatformNET.Elements.EllipticArcBaseElement)elementQuantityData.Element;
                    CurveVector ellipticArcBaseElementCurveVector = ellipticArcBaseElement.GetCurveVector();
                    LoadCurveVectorData(alignment, elementQuantityData, ellipticArcBaseElementCurveVector, unitsPerMeter);
                    break;
                case "groupedholeelement":
                    GroupedHoleElement groupedHoleElement = (Bentley.DgnPlatformNET.Elements.GroupedHoleElement)elementQuantityData.Element;
                    CurveVector groupedHoleElementCurveVector = groupedHoleElement.GetCurveVector();
                    LoadCurveVectorData(alignment, elementQuantityData, groupedHoleElementCurveVector, unitsPerMeter);
                    break;
                case "lineelement":
                    LineElement lineElement = (Bentley.DgnPlatformNET.Elements.LineElement)elementQuantityData.Element;
                    CurveVector lineElementCurveVector = lineElement.GetCurveVector();
                    LoadCurveVectorData(alignment, elementQuantityData, lineElementCurveVector, unitsPerMeter);
                    break;
                case "linestringbaseelement":
                    LineStringBaseElement lineStringBaseElement = (Bentley.DgnPlatformNET.Elements.LineStringBaseElement)elementQuantityData.Element;
                    CurveVector lineStringBaseElementCurveVector = lineStringBaseElement.GetCurveVector();
                    LoadCurveVectorData(alignment, elementQuantityData, lineStringBaseElementCurveVector, unitsPerMeter);
                    break;
                case "linestringelement":
                    LineStringElement lineStringElement = (Bentley.DgnPlatformNET.Elements.LineStringElement)elementQuantityData.Element;
                    CurveVector lineStringElementCurveVector = lineStringElement.GetCurveVector();
                    LoadCurveVectorData(alignment, elementQuantityData, lineStringElementCurveVector, unitsPerMeter);
                    break;
                case "shapeelement":
                    ShapeElement shapeElement = (Bentley.DgnPlatformNET.Elements.ShapeElement)elementQuantityData.Element;
                    CurveVector shapeElementCurveVector = shapeElement.GetCurveVector();
                    LoadCurveVectorData(alignment, elementQuantityData, shapeElementCurveVector, unitsPerMeter);
                    break;
                // Associative regions are measured through their boundary curve.
                case "assocregioncellheaderelement":
                    AssocRegionCellHeaderElement assocRegionCellHeaderElement = (Bentley.DgnPlatformNET.Elements.AssocRegionCellHeaderElement)elementQuantityData.Element;
                    LoadRegionData(alignment, elementQuantityData, assocRegionCellHeaderElement, unitsPerMeter);
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// Returns the lower-cased display label of the first EC class on the element whose label
        /// is one of seven drainage names, or the string "false" when none matches; it never
        /// returns null.
        /// </summary>
        private static string GetDrainageType(Element element)
        {
            // Every EC instance on the element is checked in enumeration order, so the first
            // matching class wins.
            DgnECInstanceCollection instances = DgnECManager.Manager.GetElementProperties(element, ECQueryProcessFlags.None | ECQueryProcessFlags.UseCache | ECQueryProcessFlags.IncludeMultiple);
            foreach (IDgnECInstance propInstance in instances)
            {
                if (propInstance.ClassDefinition.DisplayLabel.ToLower() == "drainageinlet" ||
                    propInstance.ClassDefinition.DisplayLabel.ToLower() == "drainagemes" ||
                    propInstance.ClassDefinition.DisplayLabel.ToLower() == "drainagemh" ||
                    propInstance.ClassDefinition.DisplayLabel.ToLower() == "drainagepipe" ||
                    propInstance.ClassDefinition.DisplayLabel.ToLower() == "drainagesendwall" ||
                    propInstance.ClassDefinition.DisplayLabel.ToLower() == "drainageutype" ||
                    propInstance.ClassDefinition.DisplayLabel.ToLower() == "drainagefes")
                {
                    return propInstance.ClassDefinition.DisplayLabel.ToLower();
                }
            }
            return "false";
        }

        /// <summary>
        /// Reads station and offset for a drainage structure from its EC properties rather than
        /// from its geometry. Properties are visited in enumeration order: until a non-null
        /// baselinefeature property has been seen, every property resets the record to "Not Found"
        /// with "00+00.00" stations and zero offsets, and only properties after it can set station
        /// and offset. Begin and end are always set to the same value, and an error on any property
        /// is caught and that property is skipped.
        /// </summary>
        private static void LoadDrainageStructureData(
            RalmeNo.GeometryModel.SDK.Alignment alignment,
            ElementQuantityData elementQuantityData,
            double unitsPerMeter)
        {
            bool isCL = true;

            // All EC instances on the element are searched, each property in turn.
            DgnECInstanceCollection properties = DgnECManager.Manager.GetElementProperties(elementQuantityData.Element, ECQueryProcessFlags.None | ECQueryProcessFlags.UseCache | ECQueryProcessFlags.IncludeMultiple);

            bool bStationInputed = true;
            RalmeNo.GeometryModel.SDK.Alignment tmpAlignment = alignment;
            bool bHasAlignment = false;
            foreach (IDgnECInstance propInstance in properties)
            {
                foreach (IECPropertyValue prop in propInstance)
                {
                    try {
                        if (prop.AccessString != null && prop.AccessString.ToLower() == "baselinefeature")
                        {
                            if (prop.XmlStringValue != null)
                            {
                                // bStationInputed is always true here, so this sets bHasAlignment
                                // as soon as a baseline feature is found, and it stays set for the
                                // rest of both loops.
                                bHasAlignment |= bStationInputed;

                                // The feature text replaces the record's alignment name as stored,
                                // without the "::" trimming GetECStringValue applies.
                                elementQuantityData.AlignmentName = prop.XmlStringValue;
                                tmpAlignment = Alignments.GetAlignmentByName(elementQuantityData.AlignmentName);
                            }
                        }

                        if (bHasAlignment)
                        {
                            if (prop.AccessString != null && prop.AccessString.ToLower() == "baselinestation")
                            {
                                // The raw station value is formatted without any unit conversion,
                                // for example 1234.567 becomes "12+34.57'", while a blank value
                                // gives "00+00.00". Non-numeric text throws, the catch swallows
                                // it, and the station fields keep their earlier values.
                                string stationDouble = prop.XmlStringValue;
                                if(!string.IsNullOrEmpty(stationDouble))
                                {
                                    string stationString = ConvertDoubleToStationFormat(Convert.ToDouble(stationDouble));
                                    elementQuantityData.EndStation = stationString;
                                    elementQuantityData.BeginStation = stationString;
                                }
                                else
                                {
                                    elementQuantityData.BeginStation = "00+00.00";
                                    elementQuantityData.EndStation = "00+00.00";
                                }
                            }

                            if (prop.AccessString != null && prop.AccessString.ToLower() == "baselineoffset")
                            {
                                if(prop.XmlStringValue != null)
                                {
                                    // The offset is parsed with the current culture and stored as
                                    // read, without unit conversion.
                                    elementQuantityData.BeginOffset = Convert.ToDouble(prop.XmlStringValue);
                                    elementQuantityData.EndOffset = Convert.ToDouble(prop.XmlStringValue);
                                }
                            }
                        }
                        else
                        {
                            // Reached for every property before a baseline feature has been seen,
                            // so earlier properties repeatedly write these defaults.
                            elementQuantityData.AlignmentName = "Not Found";
                            elementQuantityData.BeginStation = "00+00.00";
                            elementQuantityData.EndStation = "00+00.00";
                            elementQuantityData.BeginOffset = 0.0;
                            elementQuantityData.EndOffset = 0.0;
                        }
                    }
                    catch (Exception)
                    {

                    }
                }
            }
        }

        /// <summary>
        /// Places a drainage pipe through the center-line element whose id is stored in its
        /// LinkMicroStation2dID property: the center line's planar and 3D lengths are read and
        /// converted to feet, and once an alignment name is known its curve is passed to
        /// LoadCurveVectorData. Errors are caught per property and ignored, so a missing center
        /// line or one that is not a complex string leaves the record partly filled.
        /// </summary>
        private static void LoadDrainagePipeData(
            RalmeNo.GeometryModel.SDK.Alignment alignment,
            ElementQuantityData elementQuantityData,
            double unitsPerMeter)
        {
            DgnECInstanceCollection properties = DgnECManager.Manager.GetElementProperties(elementQuantityData.Element, ECQueryProcessFlags.None | ECQueryProcessFlags.UseCache | ECQueryProcessFlags.IncludeMultiple);

            bool isCL = true;
            foreach (IDgnECInstance propInstance in properties)
            {
                foreach (IECPropertyValue prop in propInstance)
                {
                    try
                    {
                        if (isCL)
                        {
                            // The access string is compared exactly and case-sensitively, unlike
                            // the lower-case comparisons in LoadDrainageStructureData.
                            if (prop.AccessString != null && prop.AccessString == "LinkMicroStation2dID")
                            {
                                if (prop.XmlStringValue != null)
                                {
                                    // The id text is parsed as a 64-bit integer and looked up in
                                    // the active model only.
                                    Int64 elementId = Convert.ToInt64(prop.XmlStringValue);
                                    Element centerLineElement = Session.Instance.GetActiveDgnModel().FindElementById((ElementId)elementId);
                                    // Every EC instance on the center line is scanned for its
                                    // length and alignment properties.
                                    DgnECInstanceCollection ClProperties = DgnECManager.Manager.GetElementProperties(centerLineElement, ECQueryProcessFlags.None | ECQueryProcessFlags.UseCache | ECQueryProcessFlags.IncludeMultiple);
                                    foreach (IDgnECInstance clPropInstance in ClProperties)
                                    {
                                        if (isCL)
                                        {
                                            foreach (IECPropertyValue clProp in clPropInstance)
                                            {
                                                if (clProp.AccessString != null && clProp.AccessString == "LinearElement_Length")
                                                {
                                                    if (clProp.XmlStringValue != null)
                                                    {
                                                        double linearElement_Length = 0;
                                                        double.TryParse(clProp.XmlStringValue, out linearElement_Length);

                                                        // Dividing by 0.3048 turns meters into feet, for
                                                        // example 30.48 gives 100; text that fails to parse
                                                        // leaves 0.
                                                        elementQuantityData.LengthPlanar = linearElement_Length / METERS_PER_FOOT;
                                                    }
                                                }
                                                if (clProp.AccessString != null && clProp.AccessString == "LinearElement_Length3d")
                                                {
                                                    if (clProp.XmlStringValue != null)
                                                    {
                                                        double linearElement_Length = 0;
                                                        double.TryParse(clProp.XmlStringValue, out linearElement_Length);

                                                        // This 3D length is replaced by the curve's own
                                                        // length when LoadCurveVectorData runs below.
                                                        elementQuantityData.Length = linearElement_Length / METERS_PER_FOOT;
                                                    }
                                                }
                                                if (clProp.AccessString != null && clProp.AccessString == "Alignment")
                                                {
                                                    if (clProp.XmlStringValue != null)
                                                    {
                                                        // The center line's alignment replaces whatever name
                                                        // the pipe record held before.
                                                        elementQuantityData.AlignmentName = clProp.XmlStringValue;
                                                    }
                                                }
                                                // Checked after every center-line property, so if
                                                // AlignmentName already held a usable name from
                                                // earlier loading, the curve is loaded at the very
                                                // first property. The alignment is looked up by name
                                                // each time, outside the cache.
                                                if (elementQuantityData.AlignmentName != "" && elementQuantityData.AlignmentName.ToLower() != "not found")
                                                {
                                                    RalmeNo.GeometryModel.SDK.Alignment actAlignment = Alignments.GetAlignmentByName(elementQuantityData.AlignmentName);

                                                    // The cast requires the center line to be a complex
                                                    // string; any other class throws and the catch above
                                                    // swallows it.
                                                    ComplexStringElement complexStringElement = (Bentley.DgnPlatformNET.Elements.ComplexStringElement)centerLineElement;
                                                    CurveVector baseCurveVector = complexStringElement.GetCurveVector();
                                                    LoadCurveVectorData(actAlignment, elementQuantityData, baseCurveVector, unitsPerMeter);
                                                    // Clearing isCL stops further link properties and
                                                    // further center-line instances from being
                                                    // processed.
                                                    isCL = false;
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                    catch (Exception)
                    {

                    }
                }
            }
        }

        /// <summary>
        /// Treats an associative region as its boundary curve vector, so it receives length,
        /// closed-path area and stations like any other shape.
        /// </summary>
        private static void LoadRegionData(
    RalmeNo.GeometryModel.SDK.Alignment alignment,
    ElementQuantityData elementQuantityData,
    AssocRegionCellHeaderElement assocRegionCellHeaderElement,
    double unitsPerMeter)
        {
            CurveVector cv = assocRegionCellHeaderElement.GetCurveVector();
            LoadCurveVectorData(alignment, elementQuantityData, cv, unitsPerMeter);
        }

        /// <summary>
        /// Writes length, the 2D/3D flag, planar area and stations for a curve-based element.
        /// Length and area are in master units: length is the summed curve length divided by
        /// UorPerMaster, and a closed path's area is divided by UorPerMaster squared, for example
        /// 2,500,000,000 square units at 10,000 per master unit gives 25. Open paths get zero for
        /// all three areas, and sloped and mesh areas are zero in both cases.
        /// </summary>
        private static void LoadCurveVectorData(
            RalmeNo.GeometryModel.SDK.Alignment alignment,
            ElementQuantityData elementQuantityData,
            CurveVector curveVector,
            double unitsPerMeter)
        {
            var dgnModel = Session.Instance.GetActiveDgnModel();
            double unitsPerMaster = dgnModel.GetModelInfo().UorPerMaster;
            // SumOfLengths adds the lengths of every primitive in the vector, so a complex string
            // counts all its segments.
            double length = curveVector.SumOfLengths() / unitsPerMaster;

            DRange3d range;
            curveVector.GetRange(out range);
            // An element counts as 2D when its range has no height, so all its points share one Z;
            // ComputePayItemQuantities then uses the 2D formula.
            if (range.High.Z == range.Low.Z)
            {
                elementQuantityData.Is3DElement = false;
            }
            else
            {
                elementQuantityData.Is3DElement = true;
            }

            elementQuantityData.Length = length;

            if (curveVector.IsClosedPath)
            {
                double cvArea = 0.0;
                DPoint3d centroid;
                DVector3d normal;
                // The area comes from the centroid and normal calculation; only the area output is
                // kept.
                curveVector.CentroidNormalArea(out centroid, out normal, out cvArea);
                elementQuantityData.AreaPlanar = cvArea / (unitsPerMaster * unitsPerMaster);
                elementQuantityData.AreaSlope = 0.0;
                elementQuantityData.AreaMesh = 0.0;

            }
            else
            {
                elementQuantityData.AreaPlanar = 0.0;
                elementQuantityData.AreaSlope = 0.0;
                elementQuantityData.AreaMesh = 0.0;
            }

            // Plain lines are stationed from their two end points; every other curve uses the
            // cross-line search.
            if (alignment != null)
            {
                if (elementQuantityData.Element.GetType().Name.ToLower() == "lineelement")
                {
                    CalculateStartEndStationOfCurveVector(alignment, curveVector, elementQuantityData, unitsPerMeter);
                }
                else
                {
                    CalculateStartEndStationUsingBoundaryIntersection(alignment, curveVector, elementQuantityData, unitsPerMeter);
                }
            }
            else
            {
                // Without an alignment, stations become "00+00.00", offsets and SortStation zero,
                // and coordinates empty strings.
                elementQuantityData.BeginStation = "00+00.00";
                elementQuantityData.BeginOffset = 0.0;
                elementQuantityData.EastingBeginStation = string.Empty;
                elementQuantityData.NorthingBeginStation = string.Empty;
                elementQuantityData.EndStation = "00+00.00";
                elementQuantityData.EndOffset = 0.0;
                elementQuantityData.EastingEndStation = string.Empty;
                elementQuantityData.NorthingEndStation = string.Empty;
                elementQuantityData.SortStation = 0.0;
            }
        }

        /// <summary>
        /// Finds the first and last stations at which lines perpendicular to the alignment actually
        /// cross the curve. It projects the four corners of the curve's range to get the lowest and
        /// highest distances along, builds long cross lines there, and walks the low line forward
        /// and the high line backward in 1/12-foot steps until each touches the curve. If either
        /// walk fails, the curve's start and end points are projected instead.
        /// </summary>
        private static void CalculateStartEndStationUsingBoundaryIntersection(
            RalmeNo.GeometryModel.SDK.Alignment alignment,
            CurveVector curveVector,
            ElementQuantityData elementQuantityData,
            double unitsPerMeter)
        {
            DRange3d range;
            curveVector.GetRange(out range);

            // The four corners of the range's XY extents; their order does not matter, because
            // they are sorted by projected distance below.
            DPoint3d bottomRightPoint = new DPoint3d(range.Low.X, range.High.Y);
            DPoint3d topLeftPoint = new DPoint3d(range.High);
            DPoint3d bottomLeftPoint = new DPoint3d(range.Low);
            DPoint3d topRightPoint = new DPoint3d(range.High.X, range.Low.Y);
            DPoint3d[] pointsOfBoundaryBox = new DPoint3d[4];
            pointsOfBoundaryBox[0] = bottomRightPoint;
            pointsOfBoundaryBox[1] = topLeftPoint;
            pointsOfBoundaryBox[2] = topRightPoint;
            pointsOfBoundaryBox[3] = bottomLeftPoint;

            Bentley.DgnPlatformNET.Elements.ShapeElement shapeElement = new Bentley.DgnPlatformNET.Elements.ShapeElement(Session.Instance.GetActiveDgnModel(), null, pointsOfBoundaryBox);

            // Corner coordinates are scaled from model units to meters before projection onto the
            // alignment geometry.
            bottomRightPoint.X = bottomRightPoint.X / unitsPerMeter;
            bottomRightPoint.Y = bottomRightPoint.Y / unitsPerMeter;
            topLeftPoint.X = topLeftPoint.X / unitsPerMeter;
            topLeftPoint.Y = topLeftPoint.Y / unitsPerMeter;
            bottomLeftPoint.X = bottomLeftPoint.X / unitsPerMeter;
            bottomLeftPoint.Y = bottomLeftPoint.Y / unitsPerMeter;
            topRightPoint.X = topRightPoint.X / unitsPerMeter;
            topRightPoint.Y = topRightPoint.Y / unitsPerMeter;

            // Keyed by distance along, so First and Last give the lowest and highest projected
            // distances; a corner whose distance equals one already stored is skipped, which
            // avoids a duplicate-key exception.
            SortedDictionary<double, DPoint3d> distanceAlongAndPoint = new SortedDictionary<double, DPoint3d>();
            Bentley.RalmeNo.LinearGeometry.LinearPoint bottomRightLinearPoint = alignment.LinearGeometry.ProjectPointOnPerpendicular(bottomRightPoint);
            double bottomRightDistAlongVal = bottomRightLinearPoint.DistanceAlong;
            distanceAlongAndPoint.Add(bottomRightDistAlongVal, bottomRightPoint);

            Bentley.RalmeNo.LinearGeometry.LinearPoint topLeftLinearPoint = alignment.LinearGeometry.ProjectPointOnPerpendicular(topLeftPoint);
            double topLeftDistAlongVal = topLeftLinearPoint.DistanceAlong;
            if (!distanceAlongAndPoint.ContainsKey(topLeftDistAlongVal)) distanceAlongAndPoint.Add(topLeftDistAlongVal, topLeftPoint);

            Bentley.RalmeNo.LinearGeometry.LinearPoint topRightLinearPoint = alignment.LinearGeometry.ProjectPointOnPerpendicular(topRightPoint);
            double topRightDistAlongVal = topRightLinearPoint.DistanceAlong;
            if (!distanceAlongAndPoint.ContainsKey(topRightDistAlongVal)) distanceAlongAndPoint.Add(topRightDistAlongVal, topRightPoint);

            Bentley.RalmeNo.LinearGeometry.LinearPoint bottomLeftLinearPoint = alignment.LinearGeometry.ProjectPointOnPerpendicular(bottomLeftPoint);
            double bottomLeftDistAlongVal = bottomLeftLinearPoint.DistanceAlong;
            if (!distanceAlongAndPoint.ContainsKey(bottomLeftDistAlongVal)) distanceAlongAndPoint.Add(bottomLeftDistAlongVal, bottomLeftPoint);

            KeyValuePair<double, DPoint3d> lowestDistAlongAndPoint = distanceAlongAndPoint.First();
            KeyValuePair<double, DPoint3d> higestDistAlongAndPoint = distanceAlongAndPoint.Last();

            double lowestDistanceAlong = lowestDistAlongAndPoint.Key;
            double highestDistanceAlong = higestDistAlongAndPoint.Key;

            // Half-length of each cross line, passed through ConvertMasterToMeter and used as an
            // offset to either side of the alignment; the line has to reach the curve wherever it
            // lies relative to the alignment.
            double extensionMeter = 10000.0;
            double unitsPerMaster = Session.Instance.GetActiveDgnModel().GetModelInfo().UorPerMaster;
            // Point 1 lies on the alignment at the distance; points 2 and 3 are the ends of the
            // cross line at negative and positive offset.
            Bentley.RalmeNo.LinearGeometry.LinearPoint lowLinPoint1 = alignment.LinearGeometry.GetPointAtDistanceOffset(lowestDistanceAlong, 0.0);
            Bentley.RalmeNo.LinearGeometry.LinearPoint lowLinPoint2 = alignment.LinearGeometry.GetPointAtDistanceOffset(lowestDistanceAlong, GeometryHelper.ConvertMasterToMeter(extensionMeter * -1.0));
            Bentley.RalmeNo.LinearGeometry.LinearPoint lowLinPoint3 = alignment.LinearGeometry.GetPointAtDistanceOffset(lowestDistanceAlong, GeometryHelper.ConvertMasterToMeter(extensionMeter));
            Bentley.RalmeNo.LinearGeometry.LinearPoint highLinPoint1 = alignment.LinearGeometry.GetPointAtDistanceOffset(highestDistanceAlong, 0.0);
            Bentley.RalmeNo.LinearGeometry.LinearPoint highLinPoint2 = alignment.LinearGeometry.GetPointAtDistanceOffset(highestDistanceAlong, GeometryHelper.ConvertMasterToMeter(extensionMeter * -1.0));
            Bentley.RalmeNo.LinearGeometry.LinearPoint highLinPoint3 = alignment.LinearGeometry.GetPointAtDistanceOffset(highestDistanceAlong, GeometryHelper.ConvertMasterToMeter(extensionMeter));

            // Cross-line ends are converted from meters to master units and then multiplied by
            // UorPerMaster into model units, matching the curve's coordinates; Z is zero and
            // intersections are computed in XY.
            DPoint3d lowMasterPoint2 = new DPoint3d(GeometryHelper.ConvertMeterToMaster(lowLinPoint2.Coordinates.X) * unitsPerMaster, GeometryHelper.ConvertMeterToMaster(lowLinPoint2.Coordinates.Y) * unitsPerMaster, 0);
            DPoint3d lowMasterPoint3 = new DPoint3d(GeometryHelper.ConvertMeterToMaster(lowLinPoint3.Coordinates.X) * unitsPerMaster, GeometryHelper.ConvertMeterToMaster(lowLinPoint3.Coordinates.Y) * unitsPerMaster, 0);
            DSegment3d lowSegment = new DSegment3d(lowMasterPoint2, lowMasterPoint3);
            Bentley.DgnPlatformNET.Elements.LineElement lowLine = new Bentley.DgnPlatformNET.Elements.LineElement(Session.Instance.GetActiveDgnModel(), null, lowSegment);
            
            DPoint3d highMasterPoint2 = new DPoint3d(GeometryHelper.ConvertMeterToMaster(highLinPoint2.Coordinates.X) * unitsPerMaster, GeometryHelper.ConvertMeterToMaster(highLinPoint2.Coordinates.Y) * unitsPerMaster, 0);
            DPoint3d highMasterPoint3 = new DPoint3d(GeometryHelper.ConvertMeterToMaster(highLinPoint3.Coordinates.X) * unitsPerMaster, GeometryHelper.ConvertMeterToMaster(highLinPoint3.Coordinates.Y) * unitsPerMaster, 0);
            DSegment3d highSegment = new DSegment3d(highMasterPoint2, highMasterPoint3);
            Bentley.DgnPlatformNET.Elements.LineElement highLine = new Bentley.DgnPlatformNET.Elements.LineElement(Session.Instance.GetActiveDgnModel(), null, highSegment);

            List<DPoint3d> lowIntersectsPoints = new List<DPoint3d>();
            bool foundLowPoint = false;
            int count = 1;
            // The low line advances SAMPLE_LENGTH / 12 × METERS_PER_FOOT = 0.0254 m per pass and
            // stops at the first crossing or when it reaches the high line's distance. A 10 m span
            // needs at most about 394 passes, each building a new line element and intersecting it
            // with the curve.
            while (!foundLowPoint && lowLinPoint2.DistanceAlong < highLinPoint2.DistanceAlong)
            {
                // Any single-point crossing counts; the first point in the returned list is used
                // below for offset and coordinates.
                lowIntersectsPoints = QuantityTakeoffManager.GetIntersectionPoints(lowLine, curveVector);
                if (lowIntersectsPoints.Count > 0)
                {
                    foundLowPoint = true;
                }
                else
                {
                    // The distance is recomputed from lowestDistanceAlong as count steps of 0.0254
                    // m each time, so rounding does not build up across passes.
                    lowLinPoint1 = alignment.LinearGeometry.GetPointAtDistanceOffset(lowestDistanceAlong + count * (SAMPLE_LENGTH / 12.0 * METERS_PER_FOOT), 0.0);
                    lowLinPoint2 = alignment.LinearGeometry.GetPointAtDistanceOffset(lowestDistanceAlong + count * (SAMPLE_LENGTH / 12.0 * METERS_PER_FOOT), GeometryHelper.ConvertMasterToMeter(extensionMeter * -1.0));
                    lowLinPoint3 = alignment.LinearGeometry.GetPointAtDistanceOffset(lowestDistanceAlong + count * (SAMPLE_LENGTH / 12.0 * METERS_PER_FOOT), GeometryHelper.ConvertMasterToMeter(extensionMeter));
                    lowMasterPoint2 = new DPoint3d(GeometryHelper.ConvertMeterToMaster(lowLinPoint2.Coordinates.X) * unitsPerMaster, GeometryHelper.ConvertMeterToMaster(lowLinPoint2.Coordinates.Y) * unitsPerMaster, 0);
                    lowMasterPoint3 = new DPoint3d(GeometryHelper.ConvertMeterToMaster(lowLinPoint3.Coordinates.X) * unitsPerMaster, GeometryHelper.ConvertMeterToMaster(lowLinPoint3.Coordinates.Y) * unitsPerMaster, 0);
                    lowSegment = new DSegment3d(lowMasterPoint2, lowMasterPoint3);
                    lowLine = new Bentley.DgnPlatformNET.Elements.LineElement(Session.Instance.GetActiveDgnModel(), null, lowSegment);
                    count++;
                }
                
            }

            List<DPoint3d> highIntersectsPoints = new List<DPoint3d>();
            bool foundHighPoint = false;
            count = 1;
            // The high line walks back by the same step, stopping at its first crossing or once it
            // is no longer beyond the low line's final distance.
            while (!foundHighPoint && highLinPoint2.DistanceAlong > lowLinPoint2.DistanceAlong)
            {
                // Intersection uses the same XY-only test as the low walk.
                highIntersectsPoints = QuantityTakeoffManager.GetIntersectionPoints(highLine, curveVector);
                if (highIntersectsPoints.Count > 0)
                {
                    foundHighPoint = true;
                }
                else
                {
                    highLinPoint1 = alignment.LinearGeometry.GetPointAtDistanceOffset(highestDistanceAlong - count * (SAMPLE_LENGTH / 12.0 * METERS_PER_FOOT), 0.0);
                    highLinPoint2 = alignment.LinearGeometry.GetPointAtDistanceOffset(highestDistanceAlong - count * (SAMPLE_LENGTH / 12.0 * METERS_PER_FOOT), GeometryHelper.ConvertMasterToMeter(extensionMeter * -1.0));
                    highLinPoint3 = alignment.LinearGeometry.GetPointAtDistanceOffset(highestDistanceAlong - count * (SAMPLE_LENGTH / 12.0 * METERS_PER_FOOT), GeometryHelper.ConvertMasterToMeter(extensionMeter));
                    highMasterPoint2 = new DPoint3d(GeometryHelper.ConvertMeterToMaster(highLinPoint2.Coordinates.X) * unitsPerMaster, GeometryHelper.ConvertMeterToMaster(highLinPoint2.Coordinates.Y) * unitsPerMaster, 0);
                    highMasterPoint3 = new DPoint3d(GeometryHelper.ConvertMeterToMaster(highLinPoint3.Coordinates.X) * unitsPerMaster, GeometryHelper.ConvertMeterToMaster(highLinPoint3.Coordinates.Y) * unitsPerMaster, 0);
                    highSegment = new DSegment3d(highMasterPoint2, highMasterPoint3);
                    highLine = new Bentley.DgnPlatformNET.Elements.LineElement(Session.Instance.GetActiveDgnModel(), null, highSegment);
                    count++;
                }
            }

            // Both walks must have found a crossing. Stations then come from the cross lines'
            // on-alignment points, while offsets and coordinates come from the first intersection
            // point on each line, projected back onto the alignment.
            if (foundLowPoint & foundHighPoint)
            {
                elementQuantityData.BeginStation = GeometryHelper.GetStationFromDistanceAlong(alignment, lowLinPoint1.DistanceAlong + lowLinPoint1.DistanceOnExtension);

                DPoint3d tmpGeometryPoint = lowIntersectsPoints[0];
                tmpGeometryPoint.X = tmpGeometryPoint.X / unitsPerMeter;
                tmpGeometryPoint.Y = tmpGeometryPoint.Y / unitsPerMeter;
                Bentley.RalmeNo.LinearGeometry.LinearPoint tmpLinearPoint = alignment.LinearGeometry.ProjectPointOnPerpendicular(tmpGeometryPoint);
                // The projection's meter offset times FEET_PER_METER, for example 3 m gives about
                // 9.84 ft.
                double calcOffset = tmpLinearPoint.Offset * FEET_PER_METER;
                elementQuantityData.BeginOffset = calcOffset;
                // Eastings and northings are the intersection point's meter coordinates converted
                // to feet and stored as text in the current culture.
                elementQuantityData.EastingBeginStation = (tmpGeometryPoint.X * FEET_PER_METER).ToString();
                elementQuantityData.NorthingBeginStation = (tmpGeometryPoint.Y * FEET_PER_METER).ToString();
                elementQuantityData.EndStation = GeometryHelper.GetStationFromDistanceAlong(alignment, highLinPoint1.DistanceAlong + highLinPoint1.DistanceOnExtension);

                tmpGeometryPoint = highIntersectsPoints[0];
                tmpGeometryPoint.X = tmpGeometryPoint.X / unitsPerMeter;
                tmpGeometryPoint.Y = tmpGeometryPoint.Y / unitsPerMeter;
                tmpLinearPoint = alignment.LinearGeometry.ProjectPointOnPerpendicular(tmpGeometryPoint);
                calcOffset = tmpLinearPoint.Offset * FEET_PER_METER;
                elementQuantityData.EndOffset = calcOffset;
                elementQuantityData.EastingEndStation = (tmpGeometryPoint.X * FEET_PER_METER).ToString();
                elementQuantityData.NorthingEndStation = (tmpGeometryPoint.Y * FEET_PER_METER).ToString();
                // SortStation is taken from the low cross line's end point as distance along plus
                // extension, without conversion to feet.
                elementQuantityData.SortStation = lowLinPoint2.DistanceAlong + lowLinPoint2.DistanceOnExtension;
            }
            else
            {
                // No boundary intersection found: use the start and end points of the curve instead.
                DPoint3d startPoint, endPoint;
                // The start and end points are projected and ordered so the smaller distance along
                // gives the begin values; offsets are stored as the projection returns them.
                curveVector.GetStartEnd(out startPoint, out endPoint);
                startPoint.X = startPoint.X / unitsPerMeter;
                startPoint.Y = startPoint.Y / unitsPerMeter;
                Bentley.RalmeNo.LinearGeometry.LinearPoint startProjectedPoint = alignment.LinearGeometry.ProjectPointOnPerpendicular(startPoint);
                endPoint.X = endPoint.X / unitsPerMeter;
                endPoint.Y = endPoint.Y / unitsPerMeter;
                Bentley.RalmeNo.LinearGeometry.LinearPoint endProjectedPoint = alignment.LinearGeometry.ProjectPointOnPerpendicular(endPoint);

                double startStation = startProjectedPoint.DistanceAlong;
                double stationEndStation = endProjectedPoint.DistanceAlong;
                string beginStation = "00+00.00";
                double beginOffset = 0.0;
                string endStation = "00+00.00";
                double endOffset = 0.0;
                DPoint3d beginEastingNorthing;
                DPoint3d endEastingNorthting;
                Bentley.RalmeNo.LinearGeometry.LinearPoint sortLinearPoint;

                // Equal distances take this first branch, so the curve's start point becomes the
                // begin point.
                if (startStation <= stationEndStation)
                {
                    beginStation = GeometryHelper.GetStationFromDistanceAlong(alignment, startProjectedPoint.DistanceAlong + startProjectedPoint.DistanceOnExtension);
                    beginOffset = startProjectedPoint.Offset;
                    sortLinearPoint = startProjectedPoint;
                    beginEastingNorthing = startPoint;
                    endStation = GeometryHelper.GetStationFromDistanceAlong(alignment, endProjectedPoint.DistanceAlong + endProjectedPoint.DistanceOnExtension);
                    endOffset = endProjectedPoint.Offset;
                    endEastingNorthting = endPoint;
                }
                else
                {
                    beginStation = GeometryHelper.GetStationFromDistanceAlong(alignment, endProjectedPoint.DistanceAlong + endProjectedPoint.DistanceOnExtension);
                    beginOffset = endProjectedPoint.Offset;
                    sortLinearPoint = endProjectedPoint;
                    beginEastingNorthing = endPoint;
                    endStation = GeometryHelper.GetStationFromDistanceAlong(alignment, startProjectedPoint.DistanceAlong + startProjectedPoint.DistanceOnExtension);
                    endOffset = startProjectedPoint.Offset;
                    endEastingNorthting = startPoint;
                }

                elementQuantityData.BeginStation = beginStation;
                elementQuantityData.BeginOffset = beginOffset;
                elementQuantityData.EastingBeginStation = (beginEastingNorthing.X * FEET_PER_METER).ToString();
                elementQuantityData.NorthingBeginStation = (beginEastingNorthing.Y * FEET_PER_METER).ToString();
                elementQuantityData.EndStation = endStation;
                elementQuantityData.EndOffset = endOffset;
                elementQuantityData.EastingEndStation = (endEastingNorthting.X * FEET_PER_METER).ToString();
                elementQuantityData.NorthingEndStation = (endEastingNorthting.Y * FEET_PER_METER).ToString();
                // The begin point's distance along plus extension, so records sort by where they
                // start along the alignment.
                elementQuantityData.SortStation = sortLinearPoint.DistanceAlong + sortLinearPoint.DistanceOnExtension;
            }
        }

        /// <summary>
        /// Given a first element, search for intersections using a second curveVector
        /// </summary>
        /// <param name="firstElement"></param>
        /// <param name="secondCurve"></param>
        /// <returns></returns>
        public static List<DPoint3d> GetIntersectionPoints(Element firstElement, CurveVector secondCurve)
        {
            List<DPoint3d> intersectionPoints = new List<DPoint3d>();

            // A null element or curve returns an empty list instead of throwing.
            if (firstElement == null || secondCurve == null)
            {
                return intersectionPoints;
            }

            // The element is converted to a curve vector; the two open result vectors then receive
            // matching pieces of the first and second curve for each intersection found in XY.
            CurveVector firstCurveVector = CurvePathQuery.ElementToCurveVector(firstElement);
            CurveVector firstIntersectionList = CurveVector.Create(CurveVector.BoundaryType.Open);
            CurveVector secondIntersectionList = CurveVector.Create(CurveVector.BoundaryType.Open);
            CurveCurve.IntersectionsXY(firstIntersectionList, secondIntersectionList, firstCurveVector, secondCurve);

            // Entries in the two result vectors correspond by index, so the same i reads a
            // matching pair.
            for (uint i = 0; i < firstIntersectionList.Count; i++)
            {
                double first, second;
                DPoint3d firstPoint, secondPoint;

                // Only isolated single-point intersections are kept, taking the point on the first
                // curve; crossings that overlap along a length are left out.
                if (CurveCurve.IsSinglePointPair(firstIntersectionList, secondIntersectionList, i, out first, out firstPoint, out second, out secondPoint))
                {
                    intersectionPoints.Add(firstPoint);
                }
            }

            return intersectionPoints;
        }

        /// <summary>
        /// Stations a curve against the alignment. A line element uses its two end points, ordered
        /// by distance along. Any other curve is sampled primitive by primitive at about one point
        /// per foot plus each primitive's end point, keeping the lowest and highest stations found.
        /// Without an alignment, default stations and empty coordinates are written.
        /// </summary>
        private static void CalculateStartEndStationOfCurveVector(
            RalmeNo.GeometryModel.SDK.Alignment alignment,
            CurveVector curveVector,
            ElementQuantityData elementQuantityData,
            double unitsPerMeter)
        {
            if (alignment != null)
            {
                if (elementQuantityData.Element.ElementType == MSElementType.Line)
                {
                    LineElement lineElement = (LineElement)elementQuantityData.Element;
                    DPoint3d startPoint, endPoint;
                    // The end points come from the element's own curve vector; they are scaled to
                    // meters before projection.
                    lineElement.GetCurveVector().GetStartEnd(out startPoint, out endPoint);
                    startPoint.X = startPoint.X / unitsPerMeter;
                    startPoint.Y = startPoint.Y / unitsPerMeter;
                    RalmeNo.LinearGeometry.LinearPoint startProjectedPoint = alignment.LinearGeometry.ProjectPointOnPerpendicular(startPoint);
                    endPoint.X = endPoint.X / unitsPerMeter;
                    endPoint.Y = endPoint.Y / unitsPerMeter;
                    RalmeNo.LinearGeometry.LinearPoint endProjectedPoint = alignment.LinearGeometry.ProjectPointOnPerpendicular(endPoint);

                    double startStation = startProjectedPoint.DistanceAlong;
                    double stationEndStation = endProjectedPoint.DistanceAlong;
                    string beginStation = "00+00.00";
                    double beginOffset = 0.0;
                    string endStation = "00+00.00";
                    double endOffset = 0.0;
                    DPoint3d beginEastingNorthing;
                    DPoint3d endEastingNorthting;
                    Bentley.RalmeNo.LinearGeometry.LinearPoint tmpLinearPoint;

                    // Equal distances keep the line's start point as the begin point.
                    if (startStation <= stationEndStation)
                    {
                        beginStation = GeometryHelper.GetStationFromDistanceAlong(alignment, startProjectedPoint.DistanceAlong + startProjectedPoint.DistanceOnExtension);
                        beginOffset = startProjectedPoint.Offset;
                        tmpLinearPoint = startProjectedPoint;
                        beginEastingNorthing = startPoint;
                        endStation = GeometryHelper.GetStationFromDistanceAlong(alignment, endProjectedPoint.DistanceAlong + endProjectedPoint.DistanceOnExtension);
                        endOffset = endProjectedPoint.Offset;
                        endEastingNorthting = endPoint;
                    }
                    else
                    {
                        beginStation = GeometryHelper.GetStationFromDistanceAlong(alignment, endProjectedPoint.DistanceAlong + endProjectedPoint.DistanceOnExtension);
                        beginOffset = endProjectedPoint.Offset;
                        tmpLinearPoint = endProjectedPoint;
                        beginEastingNorthing = endPoint;
                        endStation = GeometryHelper.GetStationFromDistanceAlong(alignment, startProjectedPoint.DistanceAlong + startProjectedPoint.DistanceOnExtension);
                        endOffset = startProjectedPoint.Offset;
                        endEastingNorthting = startPoint;
                    }

                    elementQuantityData.BeginStation = beginStation;
                    elementQuantityData.BeginOffset = beginOffset;
                    elementQuantityData.EastingBeginStation = (beginEastingNorthing.X * FEET_PER_METER).ToString();
                    elementQuantityData.NorthingBeginStation = (beginEastingNorthing.Y * FEET_PER_METER).ToString();
                    elementQuantityData.EndStation = endStation;
                    elementQuantityData.EndOffset = endOffset;
                    elementQuantityData.EastingEndStation = (endEastingNorthting.X * FEET_PER_METER).ToString();
                    elementQuantityData.NorthingEndStation = (endEastingNorthting.Y * FEET_PER_METER).ToString();
                    // SortStation is the begin point's distance along plus extension, in alignment
                    // units.
                    elementQuantityData.SortStation = tmpLinearPoint.DistanceAlong + tmpLinearPoint.DistanceOnExtension;
                }
                else
                {
                    DPoint3d beginPoint;
                    double beginStationOffset = 0.0;
                    double beginStationEasting = 0.0;
                    double beginStationNorthing = 0.0;
                    double beginMasterStation = 0.0;
                    Bentley.RalmeNo.LinearGeometry.LinearPoint beginStationPoint;
                    double endStationOffset = 0.0;
                    double endStationEasting = 0.0;
                    double endStationNorthing = 0.0;
                    double endMasterStation = 0.0;
                    Bentley.RalmeNo.LinearGeometry.LinearPoint endStationPoint;

                    // Sampling starts from the curve's start point, which seeds both the lowest
                    // and the highest station.
                    curveVector.GetStartPoint(out beginPoint);
                    beginPoint.X = beginPoint.X / unitsPerMeter;
                    beginPoint.Y = beginPoint.Y / unitsPerMeter;
                    Bentley.RalmeNo.LinearGeometry.LinearPoint beginProjectedPoint = alignment.LinearGeometry.ProjectPointOnPerpendicular(beginPoint);
                    beginMasterStation = beginProjectedPoint.DistanceAlong;
                    beginStationOffset = beginProjectedPoint.Offset * FEET_PER_METER;
                    // GetStationOffsetValue replaces the two values just assigned, returning
                    // station and offset in feet; begin and end both start from the curve's start
                    // point.
                    GetStationOffsetValue(alignment, beginProjectedPoint, out beginMasterStation, out beginStationOffset);
                    beginStationPoint = beginProjectedPoint;
                    endMasterStation = beginProjectedPoint.DistanceAlong;
                    endStationOffset = beginProjectedPoint.Offset * FEET_PER_METER;
                    GetStationOffsetValue(alignment, beginProjectedPoint, out endMasterStation, out endStationOffset);
                    endStationPoint = beginProjectedPoint;
                    // Seed coordinates in feet, kept until a lower or higher station replaces
                    // them.
                    beginStationEasting = beginPoint.X * FEET_PER_METER;
                    endStationEasting = beginPoint.X * FEET_PER_METER;
                    beginStationNorthing = beginPoint.Y * FEET_PER_METER;
                    endStationNorthing = beginPoint.Y * FEET_PER_METER;

                    for (int i = 0; i < curveVector.Count; i++)
                    {
                        // Each primitive of the vector is sampled on its own scale of fractions 0
                        // to 1.
                        CurvePrimitive curvePrimitive = curveVector.GetPrimitive(i);

                        double curveDistanceInMeters = 0.0;
                        curvePrimitive.Length(out curveDistanceInMeters);
                        // The primitive length is converted from model units to meters and then to
                        // feet, so after this line the value is in feet.
                        curveDistanceInMeters = (curveDistanceInMeters / unitsPerMeter) * FEET_PER_METER;

                        // Fractions are spaced SAMPLE_LENGTH feet apart: a 10.5 ft primitive gives
                        // interval 1 / 10.5 ≈ 0.0952 and 10 segments, sampling fractions 0 to
                        // about 0.952; the end at fraction 1.0 is handled after this loop.
                        double interval = 1.0 / (curveDistanceInMeters / SAMPLE_LENGTH);
                        int iSegments = (int)(curveDistanceInMeters / SAMPLE_LENGTH);
                        for (int p = 0; p <= iSegments; p++)
                        {
                            double param = interval * p;
                            DPoint3d onCurvePoint;
                            curvePrimitive.FractionToPoint(param, out onCurvePoint);
                            onCurvePoint.X = onCurvePoint.X / unitsPerMeter;
                            onCurvePoint.Y = onCurvePoint.Y / unitsPerMeter;
                            // Each sample is flattened to meters in XY and projected perpendicular
                            // onto the alignment.
                            Bentley.RalmeNo.LinearGeometry.LinearPoint projectedPoint = alignment.LinearGeometry.ProjectPointOnPerpendicular(onCurvePoint);
                            double tempBeginStation = 0.0;
                            double tempEndStation = 0.0;
                            double tempBeginOffset = 0.0;
                            double tempEndOffset = 0.0;
                            GetStationOffsetValue(alignment, projectedPoint, out tempBeginStation, out tempBeginOffset);
                            tempEndStation = tempBeginStation;
                            tempEndOffset = tempBeginOffset;
                            // The lowest station seen so far becomes the begin point and the
                            // highest the end point; comparisons use the feet values from
                            // GetStationOffsetValue.
                            if (tempBeginStation < beginMasterStation)
                            {
                                beginMasterStation = tempBeginStation;
                                beginStationOffset = tempBeginOffset;
                                beginStationEasting = onCurvePoint.X * FEET_PER_METER;
                                beginStationNorthing = onCurvePoint.Y * FEET_PER_METER;
                                beginStationPoint = projectedPoint;
                            }

                            if (tempEndStation > endMasterStation)
                            {
                                endMasterStation = tempEndStation;
                                endStationOffset = tempEndOffset;
                                endStationEasting = onCurvePoint.X * FEET_PER_METER;
                                endStationNorthing = onCurvePoint.Y * FEET_PER_METER;
                                endStationPoint = projectedPoint;
                            }
                        }

                        //Get End Station
                        DPoint3d lastPoint;
                        // The primitive's end point is checked separately because sampling stops
                        // short of fraction 1.0; as an else-if, it can update only one of begin or
                        // end.
                        curvePrimitive.FractionToPoint(1.0, out lastPoint);
                        lastPoint.X = lastPoint.X / unitsPerMeter;
                        lastPoint.Y = lastPoint.Y / unitsPerMeter;
                        Bentley.RalmeNo.LinearGeometry.LinearPoint projectedLastPoint = alignment.LinearGeometry.ProjectPointOnPerpendicular(lastPoint);
                        double tempBeginStationLastPoint = 0.0;
                        double tempEndStationLastPoint = 0.0;
                        double tempBeginOffsetLastPoint = 0.0;
                        double tempEndOffsetLastPoint = 0.0;
                        GetStationOffsetValue(alignment, projectedLastPoint, out tempBeginStationLastPoint, out tempBeginOffsetLastPoint);
                        tempEndStationLastPoint = tempBeginStationLastPoint;
                        tempEndOffsetLastPoint = tempBeginOffsetLastPoint;
                        if (tempBeginStationLastPoint < beginMasterStation)
                        {
                            beginMasterStation = tempBeginStationLastPoint;
                            beginStationOffset = tempBeginOffsetLastPoint;
                            beginStationEasting = lastPoint.X * FEET_PER_METER;
                            beginStationNorthing = lastPoint.Y * FEET_PER_METER;
                            beginStationPoint = projectedLastPoint;
                        }
                        else if (tempEndStationLastPoint > endMasterStation)
                        {
                            endMasterStation = tempEndStationLastPoint;
                            endStationOffset = tempEndOffsetLastPoint;
                            endStationEasting = lastPoint.X * FEET_PER_METER;
                            endStationNorthing = lastPoint.Y * FEET_PER_METER;
                            endStationPoint = projectedLastPoint;
                        }

                        // Written after each primitive, so once the loop finishes the record
                        // reflects every primitive; the station strings come from distance along
                        // plus extension.
                        elementQuantityData.BeginStation = GeometryHelper.GetStationFromDistanceAlong(alignment, beginStationPoint.DistanceAlong + beginStationPoint.DistanceOnExtension);
                        elementQuantityData.BeginOffset = beginStationOffset;
                        elementQuantityData.EastingBeginStation = beginStationEasting.ToString();
                        elementQuantityData.NorthingBeginStation = beginStationNorthing.ToString();

                        elementQuantityData.EndStation = GeometryHelper.GetStationFromDistanceAlong(alignment, endStationPoint.DistanceAlong + endStationPoint.DistanceOnExtension);
                        elementQuantityData.EndOffset = endStationOffset;
                        elementQuantityData.EastingEndStation = endStationEasting.ToString();
                        elementQuantityData.NorthingEndStation = endStationNorthing.ToString();
                        // Sorting uses the lowest-station point found, as distance along plus
                        // extension.
                        elementQuantityData.SortStation = beginStationPoint.DistanceAlong + beginStationPoint.DistanceOnExtension;
                    }
                }
            }
            else
            {
                elementQuantityData.BeginStation = "00+00.00";
                elementQuantityData.BeginOffset = 0.0;
                elementQuantityData.EastingBeginStation = string.Empty;
                elementQuantityData.NorthingBeginStation = string.Empty;
                elementQuantityData.EndStation = "00+00.00";
                elementQuantityData.EndOffset = 0.0;
                elementQuantityData.EastingEndStation = string.Empty;
                elementQuantityData.NorthingEndStation = string.Empty;
                elementQuantityData.SortStation = 0.0;
            }
        }

        /// <summary>
        /// Places a cell at its snap origin: the origin is flattened to Z 0, projected onto the
        /// alignment, and used for both begin and end, so a cell has a single station and offset.
        /// The cell is flagged 2D. Without an alignment, stations default to "00+00.00" and
        /// coordinates are left unchanged.
        /// </summary>
        private static void LoadCellData(
            RalmeNo.GeometryModel.SDK.Alignment alignment,
            ElementQuantityData elementQuantityData,
            CellHeaderElement cellHeaderElement,
            double unitsPerMeter)
        {
            if (alignment != null)
            {
                DPoint3d pt = new DPoint3d(0, 0, 0);
                cellHeaderElement.GetSnapOrigin(out pt);
                elementQuantityData.Is3DElement = false;
                // The origin is scaled to meters for projection; Z is zeroed so height has no
                // effect.
                pt.X = pt.X / unitsPerMeter;
                pt.Y = pt.Y / unitsPerMeter;
                pt.Z = 0;
                Bentley.RalmeNo.LinearGeometry.LinearPoint linearPoint = alignment.LinearGeometry.ProjectPointOnPerpendicular(pt);
                // Begin and end coordinates are the same point, converted to feet.
                elementQuantityData.EastingBeginStation = (pt.X * FEET_PER_METER).ToString();
                elementQuantityData.NorthingBeginStation = (pt.Y * FEET_PER_METER).ToString();
                elementQuantityData.EastingEndStation = (pt.X * FEET_PER_METER).ToString();
                elementQuantityData.NorthingEndStation = (pt.Y * FEET_PER_METER).ToString();
                double totalStation = linearPoint.DistanceAlong;
                double totalOffset = linearPoint.Offset * FEET_PER_METER;
                // Only the offset from GetStationOffsetValue, in feet, is stored; the station
                // string is formatted from the projected distance along plus extension.
                GetStationOffsetValue(alignment, linearPoint, out totalStation, out totalOffset);
                elementQuantityData.BeginStation = (GeometryHelper.GetStationFromDistanceAlong(alignment, linearPoint.DistanceAlong + linearPoint.DistanceOnExtension));
                elementQuantityData.BeginOffset = totalOffset;
                // End equals begin because the cell is placed at one point.
                elementQuantityData.EndStation = elementQuantityData.BeginStation;
                elementQuantityData.EndOffset = totalOffset;
                elementQuantityData.SortStation = linearPoint.DistanceAlong + linearPoint.DistanceOnExtension;
            }
            else
            {
                elementQuantityData.BeginStation = "00+00.00";
                elementQuantityData.BeginOffset = 0.0;
                elementQuantityData.EndStation = "00+00.00";
                elementQuantityData.EndOffset = 0.0;
                elementQuantityData.SortStation = 0.0;
            }
        }

        /// <summary>
        /// Same placement as LoadCellData, using the parametric cell's snap origin and flagging it
        /// 2D.
        /// </summary>
        private static void LoadParametricCellData(
            RalmeNo.GeometryModel.SDK.Alignment alignment,
            ElementQuantityData elementQuantityData,
            ParametricCellElement parametricCellElement,
            double unitsPerMeter)
        {
            if (alignment != null)
            {
                DPoint3d point = new DPoint3d(0, 0, 0);
                parametricCellElement.GetSnapOrigin(out point);
                elementQuantityData.Is3DElement = false;
                point.X = point.X / unitsPerMeter;
                point.Y = point.Y / unitsPerMeter;
                point.Z = 0;
               
                Bentley.RalmeNo.LinearGeometry.LinearPoint linearPoint = alignment.LinearGeometry.ProjectPointOnPerpendicular(point);

                elementQuantityData.EastingBeginStation = (point.X * FEET_PER_METER).ToString();
                elementQuantityData.NorthingBeginStation = (point.Y * FEET_PER_METER).ToString();
                elementQuantityData.EastingEndStation = (point.X * FEET_PER_METER).ToString();
                elementQuantityData.NorthingEndStation = (point.Y * FEET_PER_METER).ToString();
                double totalStation = linearPoint.DistanceAlong;
                double totalOffset = linearPoint.Offset * FEET_PER_METER;
                // As in LoadCellData, the offset stored is the feet value from
                // GetStationOffsetValue.
                GetStationOffsetValue(alignment, linearPoint, out totalStation, out totalOffset);
                elementQuantityData.BeginStation = (GeometryHelper.GetStationFromDistanceAlong(alignment, linearPoint.DistanceAlong + linearPoint.DistanceOnExtension));
                elementQuantityData.BeginOffset = totalOffset;
                elementQuantityData.EndStation = elementQuantityData.BeginStation;
                elementQuantityData.EndOffset = totalOffset;
                elementQuantityData.SortStation = linearPoint.DistanceAlong + linearPoint.DistanceOnExtension;
            }
            else
            {
                elementQuantityData.BeginStation = "00+00.00";
                elementQuantityData.BeginOffset = 0.0;
                elementQuantityData.EndStation = "00+00.00";
                elementQuantityData.EndOffset = 0.0;
                elementQuantityData.SortStation = 0.0;
            }
        }

        /// <summary>
        /// Flags the solid as 3D, so ComputePayItemQuantities uses ComputeMethod3D for its pay
        /// items.
        /// </summary>
        private static void LoadSolidData(
            RalmeNo.GeometryModel.SDK.Alignment alignment, 
            ElementQuantityData elementQuantityData, 
            SolidElement solidElement, 
            double unitsPerMeter)
        {
            SolidPrimitiveQuery solidElementQuery = solidElement.AsSolidPrimitiveQuery();
            elementQuantityData.Is3DElement = true;
            DRange3d range = new DRange3d();
            solidElement.CalcElementRange(out range);
            var solidPrimitive = solidElement.GetSolidPrimitive();
            int enumCount = 0;
            DgnECInstanceCollection solidElementProperties = DgnECManager.Manager.GetElementProperties(solidElement, ECQueryProcessFlags.None | ECQueryProcessFlags.UseCache | ECQueryProcessFlags.IncludeMultiple);
            foreach (IDgnECInstance instance in solidElementProperties)
            {                
                IECPropertyValue volumeValue = instance.GetPropertyValue("Volume");
                if (volumeValue != null && volumeValue.TryGetDoubleValue(out double dvolumeValue))
                {
                    VolumeFormatter vf = new VolumeFormatter(Session.Instance.GetActiveDgnModel());
                    String strVolumeValue = vf.ToString(dvolumeValue);
                }

                IECPropertyValue surfaceAreaValue = instance.GetPropertyValue("SurfaceArea");
                if (surfaceAreaValue != null && surfaceAreaValue.TryGetDoubleValue(out double dsurfaceAreaValue))
                {
                    AreaFormatter af = new AreaFormatter(Session.Instance.GetActiveDgnModel());
                    String strAreaValue = af.ToString(dsurfaceAreaValue);
                    String strAreaValueFormatted = GeometryHelper.FormatArea(dsurfaceAreaValue);
                }
                DPoint3d point = new DPoint3d(0, 0, 0);
                solidElement.GetSnapOrigin(out point);
            }

        }

        /// <summary>
        /// Measures a mesh through a MeshElement built from its polyface: volume, sloped, planar
        /// and mesh areas, then stations from its vertices. Each vertex is flattened, projected
        /// onto the alignment and compared in feet, keeping the lowest and highest stations as the
        /// begin and end points.
        /// </summary>
        private static void LoadMeshData(
            RalmeNo.GeometryModel.SDK.Alignment alignment, 
            ElementQuantityData elementQuantityData, 
            MeshHeaderElement meshHeaderElement, 
            double unitsPerMeter)
        {
            PolyfaceHeader polyFace = meshHeaderElement.GetMeshData();
            // Meshes are always 3D, so their pay items use ComputeMethod3D.
            elementQuantityData.Is3DElement = true;
            IEnumerable<DPoint3d> vertices = polyFace.Point;
            RalmeNo.Geometry.MeshElement meshElement = new RalmeNo.Geometry.MeshElement(polyFace);
            double volume = meshElement.PolyfaceVolume;
            // A zero volume falls back to the value computed without the tolerance check.
            if (volume == 0) volume = meshElement.VolumeNoToleranceCheck;
            double slopedArea = meshElement.SlopedArea;
            double planarArea = meshElement.PlanarArea;
            double meshArea = meshElement.PolyfaceArea;
            double volumeNoTol = meshElement.VolumeNoToleranceCheck;

            double beginStation;
            double beginOffset = 0.0;
            double beginEasting = 0.0;
            double beginNorthing = 0.0;
            Bentley.RalmeNo.LinearGeometry.LinearPoint beginStationPoint;
            double endStation;
            double endOffset = 0.0;
            double endEasting = 0.0;
            double endNorthing = 0.0;
            double endMasterStation = 0.0;
            Bentley.RalmeNo.LinearGeometry.LinearPoint endStationPoint;

            // Without an alignment, station and coordinate fields become empty strings rather than
            // "00+00.00", while areas and volume are still stored.
            if (alignment == null)
            {
                elementQuantityData.EastingBeginStation = string.Empty;
                elementQuantityData.EastingEndStation = string.Empty;
                elementQuantityData.NorthingBeginStation = string.Empty;
                elementQuantityData.NorthingEndStation = string.Empty;
                elementQuantityData.BeginStation = string.Empty;
                elementQuantityData.BeginOffset = 0.0;
                elementQuantityData.EndStation = string.Empty;
                elementQuantityData.EndOffset = 0.0;
                // Each value passes through a format helper and back to double with the current
                // culture, so the stored number is whatever the formatted text parses to.
                elementQuantityData.AreaSlope = Convert.ToDouble(GeometryHelper.FormatArea(slopedArea));
                elementQuantityData.AreaPlanar = Convert.ToDouble(GeometryHelper.FormatArea(planarArea));
                elementQuantityData.Volume = Convert.ToDouble(GeometryHelper.FormatVolume(volume));
                elementQuantityData.AreaMesh = Convert.ToDouble(GeometryHelper.FormatArea(meshArea));
                elementQuantityData.SortStation = 0;
            }
            else
            {
                // With an alignment but no vertex collection, nothing is written to the record,
                // including areas and volume.
                if (vertices != null)
                {
                    // The first vertex seeds both begin and end before every vertex, including
                    // that one, is compared.
                    DPoint3d point = vertices.First();

                    point.X = point.X / unitsPerMeter;
                    point.Y = point.Y / unitsPerMeter;
                    point.Z = 0;
                    Bentley.RalmeNo.LinearGeometry.LinearPoint linearPoint = alignment.LinearGeometry.ProjectPointOnPerpendicular(point);

                    beginStation = linearPoint.DistanceAlong;
                    beginOffset = linearPoint.Offset * FEET_PER_METER;
                    // GetStationOffsetValue replaces the values just assigned with station and
                    // offset in feet.
                    GetStationOffsetValue(alignment, linearPoint, out beginStation, out beginOffset);
                    beginStationPoint = linearPoint;
                    endMasterStation = linearPoint.DistanceAlong;
                    endOffset = linearPoint.Offset * FEET_PER_METER;
                    endStationPoint = linearPoint;
                    GetStationOffsetValue(alignment, linearPoint, out endMasterStation, out endOffset);
                    beginEasting = point.X * FEET_PER_METER;
                    endEasting = point.X * FEET_PER_METER;
                    beginNorthing = point.Y * FEET_PER_METER;
                    endNorthing = point.Y * FEET_PER_METER;

                    foreach (DPoint3d vertex in vertices)
                    {
                        point = vertex;
                        point.X = point.X / unitsPerMeter;
                        point.Y = point.Y / unitsPerMeter;
                        point.Z = 0;
                        linearPoint = alignment.LinearGeometry.ProjectPointOnPerpendicular(point);
                        double tempBeginStation;
                        double tempBeginOffset;
                        GetStationOffsetValue(alignment, linearPoint, out tempBeginStation, out tempBeginOffset);
                        // A strictly lower station replaces the begin point, so with ties the
                        // earliest vertex is kept.
                        if (tempBeginStation < beginStation)
                        {
                            beginStation = tempBeginStation;
                            beginOffset = tempBeginOffset;
                            beginEasting = point.X * FEET_PER_METER;
                            beginNorthing = point.Y * FEET_PER_METER;
                            beginStationPoint = linearPoint;
                        }

                        double tempEndStation = tempBeginStation;
                        double tempEndOffset = tempBeginOffset;
                        // A strictly higher station replaces the end point; the same vertex can
                        // update both begin and end.
                        if (tempEndStation > endMasterStation)
                        {
                            endMasterStation = tempEndStation;
                            endOffset = tempEndOffset;
                            endEasting = point.X * FEET_PER_METER;
                            endNorthing = point.Y * FEET_PER_METER;
                            endStationPoint = linearPoint;
                        }
                    }

                    elementQuantityData.EastingBeginStation = (beginEasting).ToString();
                    elementQuantityData.EastingEndStation = (endEasting).ToString();
                    elementQuantityData.NorthingBeginStation = (beginNorthing).ToString();
                    elementQuantityData.NorthingEndStation = (endNorthing).ToString();
                    // Offsets are recomputed from the chosen points; the station strings come from
                    // distance along plus extension.
                    GetStationOffsetValue(alignment, beginStationPoint, out beginStation, out beginOffset);
                    elementQuantityData.BeginStation = GeometryHelper.GetStationFromDistanceAlong(alignment, beginStationPoint.DistanceAlong + beginStationPoint.DistanceOnExtension);
                    elementQuantityData.BeginOffset = beginOffset;
                    GetStationOffsetValue(alignment, endStationPoint, out endStation, out endOffset);
                    elementQuantityData.EndStation = GeometryHelper.GetStationFromDistanceAlong(alignment, endStationPoint.DistanceAlong + endStationPoint.DistanceOnExtension);
                    elementQuantityData.EndOffset = endOffset;
                    elementQuantityData.AreaSlope = Convert.ToDouble(GeometryHelper.FormatArea(slopedArea));
                    elementQuantityData.AreaPlanar = Convert.ToDouble(GeometryHelper.FormatArea(planarArea));
                    elementQuantityData.Volume = Convert.ToDouble(GeometryHelper.FormatVolume(volume));
                    elementQuantityData.AreaMesh = Convert.ToDouble(GeometryHelper.FormatArea(meshArea));
                    // Records sort by the begin vertex's distance along plus extension.
                    elementQuantityData.SortStation = beginStationPoint.DistanceAlong + beginStationPoint.DistanceOnExtension;
                }
            }
        }

        /// <summary>
        /// Returns station and offset in feet for a projected point, or zeros without an alignment.
        /// The station is (DistanceAlong + DistanceOnExtension) × FEET_PER_METER, with
        /// DistanceOnExtension × FEET_PER_METER added to that sum when the point lies on an
        /// extension; 100 m along and 0 on extension gives about 328.08. The offset uses
        /// OffsetOnExtension when it is non-zero and Offset otherwise.
        /// </summary>
        private static void GetStationOffsetValue(RalmeNo.GeometryModel.SDK.Alignment alignment, Bentley.RalmeNo.LinearGeometry.LinearPoint linearPoint, out double station, out double offset)
        {
            if (alignment != null)
            {
                string beginStation = GeometryHelper.GetStation(alignment, linearPoint);

                double totalStation = (linearPoint.DistanceAlong + linearPoint.DistanceOnExtension) * FEET_PER_METER;
                if (linearPoint.IsOnExtension)
                {
                    totalStation += (linearPoint.DistanceOnExtension * FEET_PER_METER);
                }

                double totalOffset;
                if (linearPoint.OffsetOnExtension != 0.0)
                {
                    totalOffset = linearPoint.OffsetOnExtension * FEET_PER_METER;
                }
                else
                {
                    totalOffset = linearPoint.Offset * FEET_PER_METER;
                }

                station = totalStation;
                offset = totalOffset;
            }
            else
            {
                station = 0;
                offset = 0;
            }
            

        }

        #endregion

        #region Design Notes Methods
        /// <summary>
        /// Get the double value of a custom property of the DesignNotes.
        /// </summary>
        /// <param name="element"></param>
        /// <param name="valueName"></param>
        /// <returns></returns>
        private static double GetECDoubleValue(Element element, string valueName)
        {
            // Searches every EC instance on the element for an exact, case-sensitive access-string
            // match and returns the first match's double. NaN means missing or unreadable, so a
            // caller must test with double.IsNaN, since NaN never compares equal to itself.
            DgnECInstanceCollection properties = DgnECManager.Manager.GetElementProperties(element, ECQueryProcessFlags.None | ECQueryProcessFlags.UseCache | ECQueryProcessFlags.IncludeMultiple);

            foreach (IDgnECInstance propInstance in properties)
            {
                foreach (IECPropertyValue prop in propInstance)
                {
                    if (prop.AccessString == valueName)
                    {
                        try
                        {
                            return prop.DoubleValue;
                        }
                        catch
                        {
                            return Double.NaN;
                        }
                    }
                }
            }
            return Double.NaN;
        }

        /// <summary>
        /// Get the string value of a custom property of the DesignNotes.
        /// </summary>
        /// <param name="element"></param>
        /// <param name="valueName"></param>
        /// <returns></returns>
        private static string GetECStringValue(Bentley.DgnPlatformNET.Elements.Element element, string valueName)
        {
            // All EC instances on the element are searched in order, and the first property with
            // the exact, case-sensitive access string wins, even if a later instance holds a
            // non-blank value.
            DgnECInstanceCollection properties = DgnECManager.Manager.GetElementProperties(element, ECQueryProcessFlags.None | ECQueryProcessFlags.UseCache | ECQueryProcessFlags.IncludeMultiple);

            string retString = string.Empty;

            foreach (IDgnECInstance propInstance in properties)
            {
                foreach (IECPropertyValue prop in propInstance)
                {
                    if (prop.AccessString == valueName)
                    {
                        try
                        {
                            retString = prop.StringValue;

                            // An Alignment value containing "::" keeps only the text after the
                            // last colon: "Roads::CL-1" splits on ':' into "Roads", "" and "CL-1"
                            // and returns "CL-1".
                            if(valueName == "Alignment")
                            {
                                if (retString.Contains("::"))
                                {
                                    string[] splitData = retString.Split(':');
                                    retString = splitData[splitData.Length - 1];
                                }
                            }
                            return retString;
                        }
                        catch
                        {
                            return string.Empty;
                        }
                    }
                }
            }
            return string.Empty;
        }

        /// <summary>
        /// Get the string value of a custom property of the DesignNotes.
        /// </summary>
        /// <param name="ecInstance"></param>
        /// <param name="valueName"></param>
        /// <returns></returns>
        private static string GetECStringValue(IDgnECInstance ecInstance, string valueName)
        {
            // Only this one instance is searched, and Alignment values are not trimmed; the
            // element overload above covers every instance on the element.
            foreach (IECPropertyValue prop in ecInstance)
            {
                if (prop.AccessString == valueName)
                {
                    try
                    {
                        return prop.StringValue;
                    }
                    catch
                    {
                        return string.Empty;
                    }
                }
            }
            return string.Empty;
        }
        #endregion
        #region Common methods
        /// <summary>
        /// Formats a distance as a station string: the value is rounded to two decimals, the whole
        /// part is divided by 100 in integer arithmetic for the part before '+', and the remainder
        /// after dividing by 100 is padded to two digits and two decimals. Example: 1234.567 rounds
        /// to 1234.57, giving 12 and 34.57, so "12+34.57'"; 5.2 gives "0+05.20'". Both parts use
        /// the current culture's number format, and the result ends with an apostrophe.
        /// </summary>
        internal static string ConvertDoubleToStationFormat(double stationValue)
        {
            double unrounded_value = Math.Round(stationValue, 2);
            // The cast to int happens before the division, so the division is integer division:
            // 1234.57 becomes 1234, and 1234 / 100 gives 12.
            int stationIntValue = (int)unrounded_value / 100;
            double checkValue = unrounded_value % 100;
            return stationIntValue.ToString("###0") + "+" + checkValue.ToString("00.00") + "'";
        }
        #endregion
    }
}
