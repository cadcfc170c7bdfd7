/*
 * Generates names not yet present in an INamedList by splitting a prefix into a text base and a
 * trailing number, then counting up from that number with zero padding until ExistName reports a
 * free name. PrefixInfo holds the parsed base, the digit width and the next number to try.
 * GetNextAvailableName caches one PrefixInfo per prefix in the caller's dictionary, so later calls
 * resume counting where earlier ones stopped. GetIncrementalName parses the prefix afresh on every
 * call.
 */
using System;
using System.Collections.Generic;
using Bentley.Collections;

namespace Bentley.RalmeNo.Objects
    {
    /// <summary>
    /// Parsed form of a name prefix; NamedListHelper moves NextAvailableNumber forward after each
    /// numbered search.
    /// </summary>
    internal class PrefixInfo
        {
        private int m_nextAvailableNumber;
        private int m_numberLength;
        private string m_basePrefix;
        /// <summary>
        /// Nine digits always fit Convert.ToInt32 (999999999 is below int.MaxValue), so longer
        /// digit runs are treated as plain text instead of being parsed.
        /// </summary>
        private const int MAX_INCREMENTAL_LENGTH = 9;

        public PrefixInfo (string prefix)
            {
            m_nextAvailableNumber = 1;
            AnalyzePrefix (prefix);
            }

        /// <summary>
        /// Counts trailing digits from the end. For "Road09": base "Road", width 2, next number 10.
        /// For "Road" with no digits: base "Road", width 0, next 1. For "42": base "", width 2,
        /// next 43.
        /// </summary>
        private void AnalyzePrefix (string prefix)
            {
            int length = prefix.Length;
            int numberStartPosition = length;

            for (int i = length - 1; i >= 0; i--)
                {
                char nextChar = prefix[i];

                // At the first non-digit, i is set to 0 and the loop's decrement then ends it, so
                // only the trailing digit run is counted.
                if (nextChar >= '0' && nextChar <= '9')
                    {
                    numberStartPosition--;
                    }
                else
                    {
                    // Break out of loop
                    i = 0;
                    }
                }

            m_basePrefix = prefix;

            if (numberStartPosition != length)
                {
                if (numberStartPosition > 0)
                    {
                    m_basePrefix = prefix.Substring (0, numberStartPosition);
                    }
                else
                    {
                    m_basePrefix = "";
                    }
                string numberStr = prefix.Substring (numberStartPosition, length - numberStartPosition);
                m_numberLength = numberStr.Length;
                // For a run longer than nine digits, such as "A1234567890", the whole prefix plus
                // "-" becomes the base and counting starts at 1 with width 1, giving
                // "A1234567890-1".
                if (m_numberLength > MAX_INCREMENTAL_LENGTH)
                    {
                    m_basePrefix = prefix + "-";
                    m_numberLength = 1;
                    }
                else
                    {
                    m_nextAvailableNumber = Convert.ToInt32 (numberStr);
                    m_nextAvailableNumber++;
                    }
                }
            }

        public int NumberLength { get { return m_numberLength; } }
        public string BasePrefix { get { return m_basePrefix; } }
        public int NextAvailableNumber
            {
            get
                {
                return m_nextAvailableNumber;
                }
            set
                {
                m_nextAvailableNumber = value;
                }
            }
        }
    internal static class NamedListHelper
        {
        public static string GetNextAvailableName (INamedList list, IDictionary<string, PrefixInfo> prefixList, string prefix, string suffix)
            {
            if (prefix == null)
                {
                prefix = "";
                }

            string nextAvailableName;
            PrefixInfo prefixInfo;

            // A cached PrefixInfo keeps the number reached by earlier calls, so repeated requests
            // for the same prefix do not rescan from the parsed start.
            if (prefixList.ContainsKey (prefix))
                {
                prefixInfo = prefixList[prefix];
                nextAvailableName = GetNextCandidate (list, prefix, suffix, prefixInfo);
                }
            else
                {
                prefixInfo = new PrefixInfo (prefix);
                prefixList.Add (prefix, prefixInfo);
                nextAvailableName = GetNextCandidate (list, prefix, suffix, prefixInfo);
                }

            return nextAvailableName;
            }

        public static string GetIncrementalName (INamedList list, string prefix)
            {
            if (prefix == null)
                {
                prefix = "";
                }
            // Nothing is cached here, so every call starts from the number parsed out of prefix.
            PrefixInfo prefixInfo = new PrefixInfo (prefix);
            return GetNextCandidate (list, prefix, prefixInfo);
            }
        /// <summary>
        /// Returns prefix+suffix unchanged when that name is free, or "1" when both are empty. Only
        /// a taken name starts the numbered search, which stores one past the found number for the
        /// next call.
        /// </summary>
        private static string GetNextCandidate (INamedList list, string prefix, string suffix, PrefixInfo prefixInfo)
            {
            int nextAvailableName = prefixInfo.NextAvailableNumber;
            string basePrefix = prefixInfo.BasePrefix;

            string candidate = prefix + suffix;
            if (candidate == "")
                {
                candidate = "1";
                }
            if (list.ExistName (candidate))
                {
                while (true)
                    {
                    string nextAvailableNameLength = nextAvailableName.ToString();
                    string newName = basePrefix;

                    // Left-pads with zeros up to the prefix's digit width: width 3 and number 8
                    // give "008", while numbers already that wide get no padding.
                    for (int i = 0; i < prefixInfo.NumberLength - nextAvailableNameLength.Length; i++)
                        {
                        newName = newName + "0";
                        }

                    candidate = newName + nextAvailableName.ToString();
                    candidate += suffix;
                    if (!list.ExistName (candidate))
                        {
                        break;
                        }
                    nextAvailableName++;
                    }
                prefixInfo.NextAvailableNumber = nextAvailableName + 1;
                }
            return candidate;
            }
        /// <summary>
        /// Unlike the suffix overload, this one never returns prefix itself. For prefix "Pt" with
        /// no digits it tries "Pt1", "Pt2" and so on, and returns the first free name.
        /// </summary>
        private static string GetNextCandidate (INamedList list, string prefix, PrefixInfo prefixInfo)
            {
            int nextAvailableName = prefixInfo.NextAvailableNumber;
            string basePrefix = prefixInfo.BasePrefix;

            string candidate = prefix;
            if (candidate == "")
                {
                candidate = "1";
                }
            while (true)
                {
                string nextAvailableNameLength = nextAvailableName.ToString();
                string newName = basePrefix;

                for (int i = 0; i < prefixInfo.NumberLength - nextAvailableNameLength.Length; i++)
                    {
                    newName = newName + "0";
                    }

                candidate = newName + nextAvailableName.ToString();
                if (!list.ExistName (candidate))
                    {
                    break;
                    }
                nextAvailableName++;
                }
            prefixInfo.NextAvailableNumber = nextAvailableName + 1;
            return candidate;
            }
        }
    }
