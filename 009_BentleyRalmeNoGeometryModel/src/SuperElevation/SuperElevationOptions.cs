/*
 * Gathers the choices offered for superelevation settings (pivot methods, design speeds, E
 * selections and L selections) and their defaults from a settings file. Only a path ending in
 * ".xml" is loaded; any other path leaves every list empty and makes IsValidFile false. E, L and
 * design-speed lists come from a SuperelevationCalculator built over the settings file, while the
 * pivot list is a fixed set of localized names. The constructor's order matters. E selections load
 * before design speeds, which may fall back to the first E entry. Pivot methods load before
 * LoadDefaultOptions, whose numeric pivot default indexes that list. SetESelection rebuilds the
 * design speeds for a new E selection.
 */
using System;
using System.Collections.Generic;
using System.IO;

namespace Bentley.RalmeNo.GeometryModel.SuperElevation
{
    public class SuperElevationOptions
    {
        /// <summary>
        /// Picks which list GetOptions rebuilds.
        /// </summary>
        public enum FieldType
        {
            PivotMethod,
            DesignSpeed,
            ESelection,
            LSelection
        }

        /// <summary>
        /// Leaves everything empty, with IsXML false and no calculator.
        /// </summary>
        public SuperElevationOptions()
        {

        }

        public SuperElevationOptions(string settingsFile, bool designSpeedOnCivilGeometry)
        {
            m_settingsFile = settingsFile;
            m_isXML = false;
            m_eSelection = string.Empty;
            // The extension test ignores case, so "Options.XML" loads, while "options.txt" keeps
            // every list empty. A null settingsFile throws here.
            if (settingsFile.EndsWith(".xml", true, null))
            {
                m_isXML = true;
                m_eSelectionList = GetOptions(FieldType.ESelection, false);
                m_lSelectionList = GetOptions(FieldType.LSelection, false);
                m_designSpeedList = GetOptions(FieldType.DesignSpeed, designSpeedOnCivilGeometry);
                m_pivotMethodList = GetOptions(FieldType.PivotMethod, false);

                // LoadDefaultOptions creates its own calculator, replacing the one GetOptions
                // built lazily.
                LoadDefaultOptions();
            }
        }

        public bool IsXML
        {
            get { return m_isXML; }
        }

        /// <summary>
        /// Same value as IsXML.
        /// </summary>
        public bool IsValidFile
        {
            get
            {
                if (IsXML)
                    return true;
                return false;
            }
        }

        public List<String> PivotMethodList
        {
            get { return m_pivotMethodList; }
        }

        /// <summary>
        /// True when num is below the list size. With the seven pivot entries, 6 gives true and 7
        /// gives false; a negative num also gives true.
        /// </summary>
        public bool ContainsPivot(int num)
        {
            if (m_pivotMethodList.Count > num)
                return true;
            return false;
        }

        public List<String> DesignSpeedList
        {
            get { return m_designSpeedList; }
        }

        public List<String> ESelectionList
        {
            get { return m_eSelectionList; }
        }

        public List<String> LSelectionList
        {
            get { return m_lSelectionList; }
        }

        public string DefaultPivotMethod
        {
            get { return m_defaultPivotMethod; }
        }

        public string DefaultDesignSpeed
        {
            get { return m_defaultDesignSpeed; }
        }

        public string DefaultESelection
        {
            get { return m_defaultESelection; }
        }

        public string DefaultLSelection
        {
            get { return m_defaultLSelection; }
        }

        /// <summary>
        /// Each branch clears its backing list and refills it in place, returning that same
        /// instance, so a list obtained earlier shows the new contents. An unrecognized type
        /// returns a new empty list.
        /// </summary>
        public List<String> GetOptions(FieldType listType, bool designSpeedOnCivilGeometry)
        {
            if (listType == FieldType.DesignSpeed)
            {
                m_designSpeedList.Clear();
                // The optional localized "FromCivilGeometry" entry is always placed first, ahead
                // of the calculator's speeds.
                if (designSpeedOnCivilGeometry)
                {
                    m_designSpeedList.Add(StringLocalizer.Instance.GetLocalizedString("FromCivilGeometry"));
                }

                if (m_xmlSuperelevation == null)
                    m_xmlSuperelevation = new SuperelevationCalculator(m_settingsFile);

                if (m_xmlSuperelevation != null)
                {
                    List<String> list;
                    // The E selection is resolved only when none is set. The corridor setting's
                    // ESelection is used if non-empty. Otherwise the first loaded E entry is used,
                    // or, with no entries, the empty or null setting itself. Example: setting
                    // empty and E list ["A","B"] gives "A". Once set, it stays until SetESelection
                    // changes it.
                    if (String.IsNullOrEmpty(m_eSelection))
                    {
                        string eSelection = null;
                        if (m_xmlSuperelevation.CreationByCorridorSettings != null)
                        {
                            eSelection = m_xmlSuperelevation.CreationByCorridorSettings.ESelection;
                        }

                        if (string.IsNullOrEmpty(eSelection) && m_eSelectionList.Count > 0)
                        {
                            m_eSelection = m_eSelectionList[0];
                        }
                        else
                        {
                            m_eSelection = eSelection;
                        }
                    }

                    list = m_xmlSuperelevation.GetDesignSpeeds(m_eSelection);
                    for (int i = 0; i < list.Count; i++)
                    {
                        m_designSpeedList.Add(list[i]);
                    }
                }
                return m_designSpeedList;
            }
            else if (listType == FieldType.PivotMethod)
            {
                // Seven localized names in a fixed order, so positions 0 through 6 run from Crown
                // to Centerline. LoadDefaultOptions relies on these positions.
                m_pivotMethodList.Clear();
                m_pivotMethodList.Add(StringLocalizer.Instance.GetLocalizedString("Crown"));
                m_pivotMethodList.Add(StringLocalizer.Instance.GetLocalizedString("InsideEdge"));
                m_pivotMethodList.Add(StringLocalizer.Instance.GetLocalizedString("OutsideEdge"));
                m_pivotMethodList.Add(StringLocalizer.Instance.GetLocalizedString("LeftEdge"));
                m_pivotMethodList.Add(StringLocalizer.Instance.GetLocalizedString("RightEdge"));
                m_pivotMethodList.Add(StringLocalizer.Instance.GetLocalizedString("DividedInside"));
                m_pivotMethodList.Add(StringLocalizer.Instance.GetLocalizedString("Centerline"));
                return m_pivotMethodList;
            }
            else if (listType == FieldType.ESelection)
            {
                // Refills the list in place from the calculator's E options, creating the
                // calculator if it does not exist yet.
                m_eSelectionList.Clear();
                if (m_xmlSuperelevation == null)
                    m_xmlSuperelevation = new SuperelevationCalculator(m_settingsFile);

                if (m_xmlSuperelevation != null)
                {
                    List<string> list = m_xmlSuperelevation.GetEListOptions();
                    for (int i = 0; i < list.Count; i++)
                    {
                        m_eSelectionList.Add(list[i]);
                    }
                }

                return m_eSelectionList;
            }
            else if (listType == FieldType.LSelection)
            {
                // Refills the list in place from the calculator's L options, creating the
                // calculator if it does not exist yet.
                m_lSelectionList.Clear();
                if (m_xmlSuperelevation == null)
                    m_xmlSuperelevation = new SuperelevationCalculator(m_settingsFile);

                if (m_xmlSuperelevation != null)
                {
                    List<string> list = m_xmlSuperelevation.GetLListOptions();
                    for (int i = 0; i < list.Count; i++)
                    {
                        m_lSelectionList.Add(list[i]);
                    }
                }

                return m_lSelectionList;
            }
            else
                return new List<string>();
        }


        /// <summary>
        /// An empty value makes GetOptions resolve the E selection again from the settings or the
        /// first E entry.
        /// </summary>
        public void SetESelection(string value, bool designSpeedOnCivilGeometry)
        {
            m_eSelection = value;
            m_designSpeedList = GetOptions(FieldType.DesignSpeed, designSpeedOnCivilGeometry);
        }

        /// <summary>
        /// Each default is replaced only when the corresponding setting is non-empty; otherwise it
        /// stays "".
        /// </summary>
        private void LoadDefaultOptions()
        {
            m_xmlSuperelevation = new SuperelevationCalculator(m_settingsFile);
            CreationByCorridorSettings settings = m_xmlSuperelevation.CreationByCorridorSettings;
            if (settings != null)
            {
                if (!String.IsNullOrEmpty(settings.DesignSpeed))
                    m_defaultDesignSpeed = settings.DesignSpeed;

                if (!String.IsNullOrEmpty(settings.ESelection))
                    m_defaultESelection = settings.ESelection;

                if (!String.IsNullOrEmpty(settings.LSelection))
                    m_defaultLSelection = settings.LSelection;

                // A numeric pivot setting is used as an index into the pivot list, so "2" becomes
                // the OutsideEdge entry. Any non-numeric text is replaced by the first entry,
                // Crown, not kept as written.
                if (!String.IsNullOrEmpty(settings.PivotMethod))
                {
                    m_defaultPivotMethod = settings.PivotMethod;
                    int pivotNum;
                    if (int.TryParse(m_defaultPivotMethod, out pivotNum))
                    {
                        m_defaultPivotMethod = m_pivotMethodList[pivotNum];
                    }
                    else
                    {
                        m_defaultPivotMethod = m_pivotMethodList[0];
                    }
                }
            }
        }

        /// <summary>
        /// Reads a comma-separated table. A header line is any line containing '['. Its first
        /// field, stripped of one character at each end, is compared case-insensitively with the
        /// selection. On a match, the fields after the first on the next line are appended as
        /// speeds. Example: "[A],..." followed by "Speed,30,40" adds "30" and "40". The list is not
        /// cleared, and reading stops at the first match.
        /// </summary>
        private void loadDesignSpeedListFromTableFile(ref List<String> designSpeedList, string currentESelection, string tableFileName)
        {
            if (String.IsNullOrEmpty(tableFileName) == false && File.Exists(tableFileName))
            {
                using (FileStream fs = new FileStream(tableFileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                {
                    using (StreamReader sr = new StreamReader(fs))
                    {
                        char[] delimterChars = { ',' };

                        while (sr.Peek() > 0)
                        {
                            string line = sr.ReadLine().Trim();
                            if (line.Contains("["))
                            {
                                string[] row = line.Split(delimterChars);
                                if (string.Compare(row[0].Substring(1, row[0].Length - 2), currentESelection, true) == 0)
                                {
                                    line = sr.ReadLine();
                                    string[] words = line.Split(delimterChars, StringSplitOptions.RemoveEmptyEntries);
                                    for (int i = 1; i < words.Length; i++)
                                    {
                                        if (String.IsNullOrEmpty(words[i].Trim()) == false)
                                        {
                                            designSpeedList.Add(words[i].Trim());
                                        }
                                    }
                                    return;         // Found, stop reading
                                }
                            }
                        }
                    }
                }
            }
        }

        // Read selection from first line of each line property block
        private void loadSelectionListFromTableFile(ref List<String> selectionList, string tableFileName)
        {
            // Unlike the speed reader, this clears the list first and reads to the end. It adds
            // one entry per header line, so "[B],x" adds "B".
            selectionList.Clear();
            if (String.IsNullOrEmpty(tableFileName) == false && File.Exists(tableFileName))
            {
                using (FileStream fs = new FileStream(tableFileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                {
                    using (StreamReader sr = new StreamReader(fs))
                    {
                        char[] delimterChars = { ',' };

                        while (sr.Peek() > 0)
                        {
                            string line = sr.ReadLine().Trim();
                            if (line.Contains("["))
                            {
                                string[] row = line.Split(delimterChars);
                                string eSelection = row[0].Substring(1, row[0].Length - 2);
                                selectionList.Add(eSelection);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Shared by all GetOptions branches. It is created there on first need and replaced in
        /// LoadDefaultOptions.
        /// </summary>
        private SuperelevationCalculator m_xmlSuperelevation;
        private bool m_isXML = false;
        private List<String> m_pivotMethodList = new List<String>();
        private List<String> m_designSpeedList = new List<String>();
        private List<String> m_eSelectionList = new List<string>();	
        private List<String> m_lSelectionList = new List<string>();	

        private string m_defaultPivotMethod = "";
        private string m_defaultDesignSpeed = "";
        private string m_defaultESelection = "";
        private string m_defaultLSelection = "";

        private string m_settingsFile = string.Empty;
        /// <summary>
        /// The current E selection, passed to GetDesignSpeeds when the design-speed list is
        /// rebuilt.
        /// </summary>
        private string m_eSelection = string.Empty;
    }
}
