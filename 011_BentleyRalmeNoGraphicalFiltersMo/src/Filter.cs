using Bentley.RalmeNo.CadSystem;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;
using System;
using System.Collections.Generic;

namespace Bentley.RalmeNo.GraphicalFiltersModel
{
    #region OnRenameEventArgs
    /// <summary>
    /// Custom EventArgs for Rename of Filter.
    /// </summary>
    public class OnRenameEventArgs : EventArgs
    {
        private string m_newName;
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="newName"></param>
        public OnRenameEventArgs(string newName)
        {
            m_newName = newName;
        }
        /// <summary>
        /// New Name for the Filter to be renamed.
        /// </summary>
        public string NewName { get { return m_newName; } }
    } // OnRenameEventArgs
    #endregion

    /// <summary>
    /// Abstract class for Filter
    /// </summary>
    /// <remarks>
    /// The following slots are supported:
    /// ColorFilter, LevelFilter, LineWeightFilter, LineStyleFilter, TypeFilter, CellNameFilter, FeatureDefinitionFilter and TransparencyFilter.
    /// The slots are in a list.
    /// The Filter has methods to set the variables for when the filter is applied.
    /// </remarks>
    public abstract class Filter : NamedEntityEmbedded
    {
        private List<String> m_elevationsFilter = new List<String>();
        private List<uint> m_colorFilter = new List<uint>();
        private List<String> m_levelFilter = new List<String>();
        private List<uint> m_lineWeightFilter = new List<uint>();
        private List<String> m_lineStyleFilter = new List<String>();
        private List<ElementType> m_typeFilter = new List<ElementType>();
        private List<String> m_cellNameFilter = new List<String>();
        private List<String> m_featureDefinitionFilter = new List<String>();
        private List<TransparencyFilterItem> m_trasparencyFilter = new List<TransparencyFilterItem>();
        private List<String> m_templateFilter = new List<String>();
        private bool m_applyColors = false;
        private bool m_applyLevels = false;
        private bool m_applyLineStyles = false;
        private bool m_applyLineWeights = false;
        private bool m_applyTypes = false;
        private bool m_applyCellNames = false;
        private bool m_applyFeatureDefinitions = false;
        private bool m_applyTransparency = false;
        private bool m_applyTemplates = false;
        private bool m_applyElevationExclusions = false;
        private bool m_persistFlag = false;
        private bool m_canBeRenamed = true;

        private string m_copiedName = string.Empty;
        private bool m_copyFromActiveModel = true;

        /// <summary>
        /// Constructor
        /// </summary>
        public Filter() { }

        /// <summary>
        /// The Name given to a filter that is set to be Copied.
        /// </summary>
        public string CopiedName { get { return m_copiedName; } set { m_copiedName = value; } }

        /// <summary>
        /// The flag used to check if the Copy is from the Active Model of not.
        /// </summary>
        public bool IsCopyFromActiveModel { get { return m_copyFromActiveModel; } set { m_copyFromActiveModel = value; } }

        #region Copy
        /// <summary>
        /// Copy method.
        /// </summary>
        public Filter Copy(Filter targetFilter)
        {
            // The subclass hook runs first, so it sees the target before any shared setting is
            // written; its return value is not used, and Copy always returns the target it was
            // given.
            OnCopy(targetFilter);

            targetFilter.ApplyColors = this.ApplyColors;
            targetFilter.ApplyLevels = this.ApplyLevels;
            targetFilter.ApplyTypes = this.ApplyTypes;
            targetFilter.ApplyLineStyles = this.ApplyLineStyles;
            targetFilter.ApplyLineWeights = this.ApplyLineWeights;
            targetFilter.ApplyCellNames = this.ApplyCellNames;
            targetFilter.ApplyFeatureDefinitions = this.ApplyFeatureDefinitions;
            targetFilter.ApplyTransparency = this.ApplyTransparency;
            targetFilter.ApplyTemplates = this.ApplyTemplates;
            targetFilter.ApplyElevationExclusions = this.ApplyElevationExclusions;

            // Items are appended, not replacing what the target already holds, so copying into a
            // filter that already has entries merges both lists and may leave duplicates.
            foreach (uint color in m_colorFilter)
                targetFilter.ColorFilter.Add(color); // Add Color

            foreach (string level in m_levelFilter)
                targetFilter.LevelFilter.Add(level);

            foreach (ElementType type in m_typeFilter)
                targetFilter.ElementTypeFilter.Add(type); // Add Element Type

            foreach (String lineStyle in m_lineStyleFilter)
                targetFilter.LineStyleFilter.Add(lineStyle); // Add Line Style

            foreach (uint lineWeight in m_lineWeightFilter)
                targetFilter.LineWeightFilter.Add(lineWeight); // Add LineWeight

            foreach (string cellName in m_cellNameFilter)
                targetFilter.CellNameFilter.Add(cellName); // Add Cell Name

            foreach (string featureDef in m_featureDefinitionFilter)
                targetFilter.FeatureDefinitionFilter.Add(featureDef);

            // TransparencyFilterItem entries are added by reference, so source and target share
            // the same item objects.
            foreach (TransparencyFilterItem trans in m_trasparencyFilter)
                targetFilter.TransparencyFilter.Add(trans);

            foreach (string template in m_templateFilter)
                targetFilter.TemplateFilter.Add(template);

            foreach (string elevation in m_elevationsFilter)
                targetFilter.ElevationsFilter.Add(elevation);

            // The rename flag is copied, but the name, CopiedName and IsCopyFromActiveModel are
            // not.
            targetFilter.CanBeRenamed = m_canBeRenamed;

            return targetFilter;
        }

        /// <summary>
        /// OnCopy - abstract
        /// </summary>
        protected abstract Filter OnCopy(Filter targetFilter);

        /// <summary>
        /// Creates a copy of this Filter for use in the UI.
        /// </summary>
        public abstract Filter CreateUICopy();
        #endregion

        #region Update
        /// <summary>
        /// Updates this Filter from a template filter (Used in FilterGroup).
        /// </summary>
        /// <param name="templateFilter"></param>
        public void Update(Filter templateFilter)
        {
            if (templateFilter != null)
            {
                // PersistFlag is toggled rather than set, so every update changes its value; a
                // second update with the same template restores the previous value.
                m_persistFlag = !m_persistFlag;
                m_applyColors = templateFilter.ApplyColors;
                m_applyLevels = templateFilter.ApplyLevels;
                m_applyTypes = templateFilter.ApplyTypes;
                m_applyLineStyles = templateFilter.ApplyLineStyles;
                m_applyLineWeights = templateFilter.ApplyLineWeights;
                m_applyCellNames = templateFilter.ApplyCellNames;
                m_applyFeatureDefinitions = templateFilter.ApplyFeatureDefinitions;
                m_applyTransparency = templateFilter.ApplyTransparency;
                m_applyTemplates = templateFilter.ApplyTemplates;
                m_applyElevationExclusions = templateFilter.ApplyElevationExclusions;

                // Each list is cleared before refilling, so the result mirrors the template
                // exactly, unlike Copy, which appends.
                m_colorFilter.Clear();
                foreach (uint color in templateFilter.ColorFilter)
                    m_colorFilter.Add(color); // Add Color

                m_levelFilter.Clear();
                foreach (string level in templateFilter.LevelFilter)
                    m_levelFilter.Add(level);

                m_typeFilter.Clear();
                foreach (ElementType type in templateFilter.ElementTypeFilter)
                    m_typeFilter.Add(type); // Add Element Type

                m_lineStyleFilter.Clear();
                foreach (String lineStyle in templateFilter.LineStyleFilter)
                    m_lineStyleFilter.Add(lineStyle); // Add Line Style

                m_lineWeightFilter.Clear();
                foreach (uint lineWeight in templateFilter.LineWeightFilter)
                    m_lineWeightFilter.Add(lineWeight); // Add LineWeight

                m_cellNameFilter.Clear();
                foreach (string cellName in templateFilter.CellNameFilter)
                    m_cellNameFilter.Add(cellName); // Add Cell Name

                m_featureDefinitionFilter.Clear();
                foreach (string featureName in templateFilter.FeatureDefinitionFilter)
                    m_featureDefinitionFilter.Add(featureName);

                m_trasparencyFilter.Clear();
                foreach (TransparencyFilterItem trans in templateFilter.TransparencyFilter)
                    m_trasparencyFilter.Add(trans);

                m_templateFilter.Clear();
                foreach (String template in templateFilter.TemplateFilter)
                    m_templateFilter.Add(template);

                m_elevationsFilter.Clear();
                foreach (String elevation in templateFilter.ElevationsFilter)
                    m_elevationsFilter.Add(elevation);
            }
        }
        #endregion

        #region ApplyColors
        /// <summary>
        /// Determines whether the Colors Filter should be applied
        /// </summary>
        public bool ApplyColors { get { return m_applyColors; } set { m_applyColors = value; } }
        #endregion

        #region ApplyLevels
        /// <summary>
        /// Determines whether the Levels Filter should be applied
        /// </summary>
        public bool ApplyLevels { get { return m_applyLevels; } set { m_applyLevels = value; } }
        #endregion

        #region ApplyTypes
        /// <summary>
        /// Determines whether the Element Types Filter should be applied
        /// </summary>
        public bool ApplyTypes { get { return m_applyTypes; } set { m_applyTypes = value; } }
        #endregion

        #region ApplyLineStyles
        /// <summary>
        /// Determines whether the LineStyles Filter should be applied
        /// </summary>
        public bool ApplyLineStyles { get { return m_applyLineStyles; } set { m_applyLineStyles = value; } }
        #endregion

        #region ApplyLineWeights
        /// <summary>
        /// Determines whether the LineWeights Filter should be applied
        /// </summary>
        public bool ApplyLineWeights { get { return m_applyLineWeights; } set { m_applyLineWeights = value; } }
        #endregion

        #region ApplyCellNames
        /// <summary>
        /// Determines whether the CellNames Filter should be applied
        /// </summary>
        public bool ApplyCellNames { get { return m_applyCellNames; } set { m_applyCellNames = value; } }
        #endregion

        #region ApplyFeatureDefinitions
        /// <summary>
        /// Determines whether the FeatureDefinitions Filter should be applied
        /// </summary>
        public bool ApplyFeatureDefinitions { get { return m_applyFeatureDefinitions; } set { m_applyFeatureDefinitions = value; } }
        #endregion

        #region ApplyTransparency
        /// <summary>
        /// Determines whether the Transparency Filter should be applied
        /// </summary>
        public bool ApplyTransparency { get { return m_applyTransparency; } set { m_applyTransparency = value; } }
        #endregion

        #region ApplyTemplates
        /// <summary>
        /// Determines whether the Templates Filter should be applied
        /// </summary>
        public bool ApplyTemplates { get { return m_applyTemplates; } set { m_applyTemplates = value; } }
        #endregion

        #region ApplyElevationExclusion
        /// <summary>
        /// Determines whether the ApplyElevationExclusion Filter should be applied
        /// </summary>
        public bool ApplyElevationExclusions { get { return m_applyElevationExclusions; } set { m_applyElevationExclusions = value; } }
        #endregion

        #region ColorFilter
        /// <summary>
        /// ColorFilter = List of colors.
        /// If ApplyColors = true, the filter will only show those elements that have a color which is defined in ColorFilter list.
        /// </summary>
        public List<uint> ColorFilter { get { return m_colorFilter; } }
        #endregion

        #region LevelFilter
        /// <summary>
        /// LevelFilter = List of levels (strings).
        /// If ApplyLevels = true, the filter will only show those elements that are placed on a level which is named in LevelFilter list.
        /// </summary>
        public List<string> LevelFilter { get { return m_levelFilter; } }
        #endregion

        #region LineWeightFilter
        /// <summary>
        /// LineWeightFilter = List of Line Weights (unsigned ints).
        /// If ApplyLineWeights = true, the filter will only show those elements that have a line weight which is defined in LineWeightFilter list.
        /// </summary>
        public List<uint> LineWeightFilter { get { return m_lineWeightFilter; } }
        #endregion

        #region LineStyleFilter
        /// <summary>
        /// LineStyleFilter = List of line styles (strings).
        /// If ApplyLineStyles = true, the filter will only show those elements that have a line style which is defined in LineStyleFilter list.
        /// </summary>
        public List<string> LineStyleFilter { get { return m_lineStyleFilter; } }
        #endregion

        #region ElementTypeFilter
        /// <summary>
        /// ElementTypeFilter = List of element types.
        /// If ApplyTypes = true, the filter will only show those elements that are of an element type which is named in ElementTypeFilter list.
        /// </summary>
        public List<ElementType> ElementTypeFilter { get { return m_typeFilter; } }
        #endregion

        #region CellNameFilter
        /// <summary>
        /// CellNameFilter = List of cell names (strings).
        /// If ApplyCellNames = true, the filter will only show those elements that have a cell name which is defined in CellNameFilter list.
        /// </summary>
        public List<string> CellNameFilter { get { return m_cellNameFilter; } }
        #endregion

        #region FeatureDefinitionFilter
        /// <summary>
        /// FeatureDefinitionFilter = List of feature definition names (strings).
        /// If ApplyFeatureDefinitions = true, the filter will only show those elements that have a feature definition which is defined in FeatureDefinitionFilter list.
        /// </summary>
        public List<string> FeatureDefinitionFilter { get { return m_featureDefinitionFilter; } }
        #endregion

        #region TransparencyFilter

        /// <summary>
        /// TransparencyFilter = List of TransparencyFilterItem.
        /// If ApplyTransparency = true, the filter will only show those elements that have none of the transparency definitions as defined in TransparencyFilter.
        /// </summary>
        public List<TransparencyFilterItem> TransparencyFilter { get { return m_trasparencyFilter; } }
        #endregion

        #region TemplateFilter
        /// <summary>
        /// TemplateFilter = List of Template names (strings).
        /// If ApplyTemplates = true, the filter will only show those elements that are used to create a template with the name defined in TemplateFilter list.
        /// </summary>
        public List<string> TemplateFilter { get { return m_templateFilter; } }
        #endregion

        #region ElevationsFilter
        /// <summary>
        /// ElevationsFilter = List of Elevation (strings).
        /// If ApplyElevationExclusions = true, the filter will ignore those elements which are placed at the elevations
        /// </summary>
        public List<string> ElevationsFilter { get { return m_elevationsFilter; } }
        #endregion

        #region CanBeRenamed
        /// <summary>
        /// If true, this filter will utilize a Renaming Pop-up if the user tries to rename it.
        /// </summary>
        public bool CanBeRenamed { get { return m_canBeRenamed; } set { m_canBeRenamed = value; } }
        #endregion

        #region GetSupportedElementTypes()
        /// <summary>
        /// Only Used for UI, to show list of supported ElementTypes.
        /// </summary>
        public virtual List<ElementType> GetSupportedElementTypes()
        {
            List<ElementType> list = new List<ElementType>()
            {
                ElementType.Cell,
                ElementType.DgnTagElement,
                ElementType.Model,
                ElementType.ClosedPath,
                ElementType.ClosedSolid,
                ElementType.ClosedSurface,
                ElementType.ClosedFaceted,
                ElementType.Ellipse,
                ElementType.OpenedPath,
                ElementType.Point,
                ElementType.DgnTextElement,
                ElementType.Solid,
                ElementType.Surface,
                ElementType.Template,
                ElementType.Faceted,
                ElementType.Shape2D
            };

            return list;
        }
        #endregion

        #region PersistFlag
        /// <summary>
        /// GetPersistFlag
        /// </summary>
        internal bool PersistFlag { get { return m_persistFlag; } set { m_persistFlag = value; } }
        #endregion

        #region GetFilterItem()
        /// <summary>
        /// Get FilterItem.
        /// Returns a GraphicalFilterItem using all of the relevant filters as defined in Filter.
        /// </summary>
        public virtual GraphicalFilterItem GetFilterItem()
        {
            // A feature definition filter needs the custom item, because the base item has no
            // feature definition list of its own.
            GraphicalFilterItem item = null;

            if (ApplyFeatureDefinitions)
            {
                item = new CustomGraphicalFilterItem();
                // This inner check is always true here, since the outer branch already tested the
                // same flag.
                if (ApplyFeatureDefinitions)
                    (item as CustomGraphicalFilterItem).FeatureDefinitions = FeatureDefinitionFilter;
            }
            else
                item = new GraphicalFilterItem();

            // UserData points back to this filter, so the item keeps this filter alive and its
            // owner can be found again from the item.
            item.UserData = this;

            // The item is handed the live lists, not copies, so later edits to this filter's lists
            // also change the item.
            if (ApplyTypes)
                item.ElementTypes = this.ElementTypeFilter;

            if (ApplyLevels)
                item.Levels = this.LevelFilter;

            if (ApplyColors)
                item.Colors = this.ColorFilter;

            if (ApplyLineStyles)
                item.LineStyles = this.LineStyleFilter;

            if (ApplyLineWeights)
                item.LineWeights = this.LineWeightFilter;

            if (ApplyTransparency)
                item.Transparencies = this.m_trasparencyFilter;

            if (ApplyTemplates)
                item.TemplateNames = this.TemplateFilter;

            if (ApplyCellNames)
                item.CellNames = this.CellNameFilter;

            return item;
        }
        #endregion

        /// <summary>
        /// A value marked with the "Wildcard:" prefix is matched as a pattern after the prefix and
        /// surrounding spaces are removed; any other value must be exactly equal, case included. A
        /// null comparisonValue throws.
        /// </summary>
        private static bool CompareStringValue(string elementValue, string comparisonValue)
        {
            // String has wildcard
            if (comparisonValue.StartsWith("Wildcard:"))
            {
                String wildCard = comparisonValue.Replace("Wildcard:", "").Trim();
                return Match(elementValue, wildCard);
            }
            else
            {
                return (elementValue == comparisonValue);
            }
        } // CompareStringValue

        #region Match(string valueString, string wildCardString)

        /// <summary>
        /// Checks match between value and wildcard.
        /// ?	= Matches any single character.
        /// <paramref name="valueString"/> = String to compare to wildcard.
        /// <paramref name="wildCardString"/> = The wildcard pattern which <paramref name="valueString"/> is going to be compared against.
        ///*	= Matches zero or more characters.
        ///*?	= Same results as using just ?. Using 0 or more characters followed by exactly 1 character matches 1 or more characters, which is the same result as using ?.
        ///?*	= Same results as using just *. Using 1 or more characters followed by 0 or more characters matches 1 or more characters, which is the same result as using *.
        /// </summary>
        public static bool Match(String valueString, String wildCardString)
        {
            // The loop repeats the replacements until the pattern stops changing, so runs such as
            // "a?*?b" collapse to "a*b".
            String newWildCardString  = wildCardString;
            String sCompare = string.Empty;
            // Replace *? and ?* and ** with single * until nothing changes
            while (newWildCardString !=  sCompare)
            {
                // An empty result from the previous pass leaves the pattern unchanged, so a
                // pattern that starts out empty passes through untouched.
                if (sCompare != string.Empty)
                     newWildCardString = sCompare;
                sCompare = newWildCardString.Replace("?*", "*");
                sCompare = sCompare.Replace("*?", "*");
                sCompare = sCompare.Replace("**", "*");
            };

            //do checks and return the result.
            Char[] valueChars = valueString.ToCharArray();
            Char[] wildCardChars = newWildCardString.ToCharArray();
            int offset = 0; // value index minus pattern index
            for (int i = 0; i < wildCardChars.Length; ++i)
            {
                // The value is shorter than the pattern at this point, so it cannot match unless
                // only a trailing '*' remains, which matches zero characters.
                if (i + offset > valueString.Length-1)
                {
                    return (wildCardChars[i] == '*' && i == wildCardChars.Length-1);
                }
                // After the collapse above, a '?' simply skips a single character of the value.
                if ((wildCardChars[i] == '?') || (wildCardChars[i] == '*'))
                {
                    if (wildCardChars[i] != '?')
                    {
                        //Wildcard is *
                        if (wildCardChars[i] == '*')
                        {
                            // A trailing '*' matches any remainder, so the method returns true at
                            // once.
                            int remainderIdx = i + 1;
                            if (remainderIdx == wildCardChars.Length)
                                return (true);

                            // Only the literal text up to the next wildcard is searched for, at
                            // its first occurrence from i on; the pattern and value indexes are
                            // then kept in step from there. Example: value "abcXdef", pattern
                            // "ab*def": "def" is found at index 4 and the value position jumps to 6.
                            String remainder  = newWildCardString.Substring(remainderIdx).Replace('?', '*');
                            String[] subRemainders = remainder.Split(new Char[] {'*'});
                            if (!valueString.Substring(i + offset).Contains(subRemainders[0]))
                                return (false);

                            int nextIdx = valueString.IndexOf(subRemainders[0], i + offset) + subRemainders[0].Length-1;
                            offset = nextIdx - (i + subRemainders[0].Length);
                            i = nextIdx - offset;
                        }
                        // Once the pattern is used up, the method returns true even if value
                        // characters remain unchecked.
                        if (i >= wildCardChars.Length-1)
                            return (true);
                        continue;
                    }
                }
                else if (wildCardChars[i] != valueChars[i + offset])
                {
                    return (false); // Doesn't match, return false.
                }
            }

            // Reaching this point means every pattern character was checked; trailing value
            // characters are not compared, so "abc" matches the pattern "ab".
            return (true); // Everything matched.
        }
        #endregion

        #region CustomGraphicalFilterItem

        /// <summary>
        /// Custom GraphicalFilterItem
        /// Should only be used if ApplyFeatureDefinitions is true
        /// </summary>
        private class CustomGraphicalFilterItem : GraphicalFilterItem
        {
            /// <summary>
            /// Reporting true makes the filter engine call DoesMatchCustomGraphicalFilter for each
            /// result item.
            /// </summary>
            public override bool HasCustomGraphicalFilter { get { return true; } }

            #region DoesMatchCustomGraphicalFilter
            /// <summary>
            /// Custom filter logic: checks if feature definition is in feature definition list.
            /// </summary>
            public override int DoesMatchCustomGraphicalFilter(IGraphicalFilterResultItem item, object userArg)
            {
                // The method returns the match count: 0 means no match, and it is at most 1
                // because the loop stops at the first match. An empty list returns 0 as well.
                int numberOfMatches = 0;

                // If more than one featuredefinition is selected, then return true if any one matches an element.
                if (this.FeatureDefinitions.Count > 0)
                {
                    bool foundFeatureDef = false;
                    ObjectKey objKey = item.ObjectKey;
                    if (objKey != null)
                    {
                        // userArg must be an IObjectTracker; any other type gives a null
                        // dereference.
                        FeaturizedEntity featuredEntity = (userArg as IObjectTracker).GetObject(objKey) as FeaturizedEntity;
                        if (featuredEntity != null && featuredEntity.ObjectSettings != null)
                        {
                            String featureStyleName = featuredEntity.ObjectSettings.Name;
                            String featureStyleNameWithoutRelations = featureStyleName;
                            // Both the full name and the part before ">~" are tested, so a feature
                            // definition name matches even when graphic relations are appended to
                            // it.
                            if (featureStyleNameWithoutRelations.Contains(">~"))  // Remove graphic relations from Feature definition name
                                featureStyleNameWithoutRelations = featureStyleNameWithoutRelations.Substring(0, featureStyleNameWithoutRelations.IndexOf(">~"));
                            foreach (String featureDef in FeatureDefinitions)
                            {
                                if (CompareStringValue(featureStyleName, featureDef) || CompareStringValue(featureStyleNameWithoutRelations, featureDef))
                                {
                                    foundFeatureDef = true;
                                    numberOfMatches++;
                                    break;
                                }
                            }
                        }
                    }
                    if (!foundFeatureDef) // no featuredefinition found, means false is returned
                        return 0;
                }

                return numberOfMatches;
            } // DoesMatchCustomGraphicalFilter
            #endregion

            /// <summary>
            /// List of feature definitions
            /// </summary>
            public List<String> FeatureDefinitions { get { return m_featureDefinitions; } set { m_featureDefinitions = value; } }
            private List<String> m_featureDefinitions;

        } // CustomGraphicalFilterItem
        #endregion
        #region Rename Filter
        /// <summary>
        /// RenameFilter()
        /// </summary>
        /// <param name="newName"></param>
        public void RenameFilter(string newName)
        {
            // Important to have the check for null before the invoke below!
            if (OnRename != null)
                OnRename(this, new OnRenameEventArgs(newName));
        }

        /// <summary>
        /// Delegate for Rename method
        /// </summary>
        /// <param name="source"></param>
        /// <param name="e"></param>
        public delegate void OnRenameEventHandler(object source, OnRenameEventArgs e);

        /// <summary>
        /// Event for renaming filter
        /// </summary>
        public event OnRenameEventHandler OnRename;
        #endregion Rename Filter

        #region ExcludePointElevation
        /// <summary>
        /// Checks if an elevation in the filter matches the elevation of the Point.
        /// Returns true if any Elevation matches, false is there are no elevations in the filter or none match.
        /// </summary>
        public static bool ExcludePointElevation(Filter currentFilter, DPoint3d currentPoint)
        {
            // With no elevations, nothing is excluded, whatever ApplyElevationExclusions is set
            // to.
            if (currentFilter.ElevationsFilter.Count == 0)
            { 
                return false;
            }

            int numberOfMatches = 0;           

            // Filter values are entered in master units and scaled to meters before being compared
            // with Z. For example, a scale of 0.3048 turns ">=10" into a limit of 3.048.
            double scale = FormatSettingsConstants.GetMasterUnitsToMeters();

            foreach (String elevation in currentFilter.ElevationsFilter)
            {
                if (!string.IsNullOrEmpty(elevation))
                {
                    //The order is important because ">" contains ">=" for example 
                    if (elevation.StartsWith("="))
                    {
                        // This is an exact floating-point equality, so a Z that differs only by
                        // rounding after scaling does not match.
                        if (Convert.ToDouble(elevation.Replace("=", string.Empty)) * scale == currentPoint.Z)
                            numberOfMatches++;

                    }
                    else if (elevation.StartsWith("<="))
                    {                        
                        double valueLimit = Convert.ToDouble(elevation.Replace("<=", string.Empty));
                        valueLimit *= scale;

                        if (currentPoint.Z <= valueLimit)
                            numberOfMatches++;
                    }
                    else if (elevation.StartsWith(">="))
                    {                        
                        double valueLimit = Convert.ToDouble(elevation.Replace(">=", string.Empty));
                        valueLimit *= scale;

                        if (currentPoint.Z >= valueLimit)
                            numberOfMatches++;
                    }
                    else if (elevation.StartsWith(">"))
                    {                        
                        double valueLimit = Convert.ToDouble(elevation.Replace(">", string.Empty));
                        valueLimit *= scale;


                        if (currentPoint.Z > valueLimit)
                            numberOfMatches++;
                    }
                    else if (elevation.StartsWith("<"))
                    {                        
                        double valueLimit = Convert.ToDouble(elevation.Replace("<", string.Empty));
                        valueLimit *= scale;

                        if (currentPoint.Z < valueLimit)
                            numberOfMatches++;
                    }
                }
            }
            // The point is excluded as soon as any one entry matches, so several entries act as OR
            // conditions.
            if (numberOfMatches > 0)
                return true;
            return false;
        }
        #endregion ExcludePointElevation

        #region ExcludeElementElevations
        /// <summary>
        /// Checks all points of the element and returns list of all those that don't match with the filter
        /// </summary>
        public static DPoint3d[] ExcludeElementElevations(Filter currentFilter, DPoint3d[] points)
        {
            if (currentFilter.ElevationsFilter.Count == 0)
            {
                return points;
            }

            List<DPoint3d> significantPoints = new List<DPoint3d>();
            significantPoints.AddRange(points);

            // The loop walks backwards so each RemoveAt leaves the indexes of points not yet
            // visited unchanged, and they still line up with the original array.
            for (int i = points.Length - 1; i >= 0; i--)
            {
                DPoint3d currentPoint = points[i];

                if (ExcludePointElevation(currentFilter, currentPoint))
                {
                    significantPoints.RemoveAt(i);
                }
            }
            // This returns null, not an empty array, when every point is excluded; callers must
            // check for null.
            if (significantPoints.Count > 0)
                return significantPoints.ToArray();
            return null;
        }
        #endregion ExcludeElementElevations

        #region GetDefaultsEntityFromFilter
        /// <summary>
        /// Get DefaultsEntity
        /// </summary>
        /// <remarks>
        /// Returns the DefaultsEntity matching the filter-settings.
        /// If no filtering on DefaultsEntity is needed, then null is returned.
        /// </remarks>
        public virtual Entity GetDefaultsEntityFromFilter()
        {
            // The base filter never narrows by defaults entity; subclasses override this to return
            // one.
            return null;
        }
        #endregion GetDefaultsEntityFromFilter
    } // Filter
}
