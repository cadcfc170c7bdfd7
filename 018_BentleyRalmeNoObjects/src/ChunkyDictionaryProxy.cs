/*
 * Builds, on each read of Data, a flat snapshot array of a ChunkyDictionary's key/value pairs;
 * RootHidden makes a debugger show the array's elements directly.
 */
using System.Diagnostics;
using System.Security.Permissions;

namespace Bentley.RalmeNo.Objects
    {
    #region ChunkyDictionaryProxy
    internal class ChunkyDictionaryProxy<TKey, TValue>
        {
        private readonly ChunkyDictionary<TKey, TValue> m_source;

        public ChunkyDictionaryProxy (ChunkyDictionary<TKey, TValue> source)
            {
            this.m_source = source;
            }

        [DebuggerBrowsable (DebuggerBrowsableState.RootHidden)]
        public GenericPair<TKey, TValue>[] Data
            {
            get
                {
                // Sized from Count, so enumeration must yield exactly Count entries; an empty
                // dictionary gives an empty array.
                var pairs = new GenericPair<TKey, TValue>[m_source.Count];

                int i = 0;
                foreach (var pair in m_source)
                    {
                    pairs[i] = new GenericPair<TKey, TValue> (pair.Key, pair.Value);
                    i++;
                    }
                return pairs;
                }
            }
        }

    #endregion
    }
