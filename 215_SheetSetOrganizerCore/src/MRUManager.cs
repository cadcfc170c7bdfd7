/*
 * Keeps an in-memory list of recently used entries, newest first and capped at maxEntries, and
 * mirrors it to a current-user registry key. AddEntry removes any copy that differs only in case,
 * inserts the entry at the front and trims the tail. LoadSettingsFromRegistry rebuilds the list
 * from the numbered values. SaveSettingsToRegistry deletes the old values and writes the list
 * back, so load once before adding and save last.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.Win32;

namespace SheetSetOrganizerCore
{
    /// <summary>
    /// The most recently used project folders, newest first, kept in the current user's registry under
    /// Settings.UserRegistryMRUProjectList as values "{name}0", "{name}1", ... At most maxEntries are kept.
    /// </summary>
    public class MRUManager
    {
        private readonly int maxEntries;
        private readonly string name;
        private readonly List<string> entries = new List<string>();

        /// <summary>
        /// The defaults keep 50 entries under the prefix "Projects", so the values run from
        /// "Projects0" to "Projects49".
        /// </summary>
        public MRUManager() : this(50, "Projects") { }

        public MRUManager(int maxEntries, string name)
        {
            this.maxEntries = maxEntries;
            this.name = name;
        }

        public List<string> GetMRUProjectsList()
        {
            return new List<string>(entries);
        }

        /// <summary>Puts the entry first (moving it when already listed).</summary>
        public void AddEntry(string entry)
        {
            RemoveEntry(entry);
            entries.Insert(0, entry);
            // With maxEntries 50 and 50 entries listed, adding a new entry gives 51, and the
            // oldest entry at index 50 is dropped.
            if (entries.Count > maxEntries)
                entries.RemoveRange(maxEntries, entries.Count - maxEntries);
        }

        public void RemoveEntry(string entry)
        {
            entries.RemoveAll(e => string.Equals(e, entry, StringComparison.OrdinalIgnoreCase));
        }

        public void LoadSettingsFromRegistry()
        {
            entries.Clear();
            using (RegistryKey key = Registry.CurrentUser.OpenSubKey(Settings.Default.UserRegistryMRUProjectList))
            {
                if (key == null)
                    return;
                for (int i = 0; i < maxEntries; i++)
                {
                    string value = key.GetValue(name + i) as string;
                    // Reading stops at the first missing or empty value, so a gap at "Projects3"
                    // hides every later value.
                    if (string.IsNullOrEmpty(value))
                        break;
                    entries.Add(value);
                }
            }
        }

        public void SaveSettingsToRegistry()
        {
            using (RegistryKey key = Registry.CurrentUser.CreateSubKey(Settings.Default.UserRegistryMRUProjectList))
            {
                // Deleting every value with the prefix before writing removes the leftovers when
                // the list has shrunk, for example from five saved entries to three.
                foreach (string valueName in key.GetValueNames().Where(v => v.StartsWith(name)))
                    key.DeleteValue(valueName);
                for (int i = 0; i < entries.Count; i++)
                    key.SetValue(name + i, entries[i]);
            }
        }
    }
}
