// Stand-in for the host's coordinate system search (Bentley.GeoCoordinatesNET.LibrarySearcher): the library's
// coordinate systems whose key name, description, projection, datum, ellipsoid or units hold the words (any of them, or
// all), case-insensitively; empty words are skipped. Progress is reported per coordinate system; a true answer stops.
using System;
using System.Collections.Generic;
using System.Linq;

namespace Bentley.GeoCoordinatesNET
{
    public class LibrarySearcher : IDisposable
    {
        public delegate bool ProgressDelegate(uint percentComplete, object userArg);

        public List<BaseGCS> FindInLibrary(string[] words, bool anyWord, ProgressDelegate progress, object userArg)
        {
            string[] wanted = (words ?? new string[0]).Where(w => !string.IsNullOrEmpty(w)).Select(w => w.ToLowerInvariant()).ToArray();
            var found = new List<BaseGCS>();
            IList<CoordinateSystemLibrary.Definition> systems = CoordinateSystemLibrary.Systems;
            for (int i = 0; i < systems.Count; i++)
            {
                if (progress != null && progress((uint)(i * 100 / systems.Count), userArg))
                    break;
                CoordinateSystemLibrary.Definition s = systems[i];
                string text = string.Join(" ", s.Name, s.Description, s.Projection, s.Datum, s.Ellipsoid, s.Units).ToLowerInvariant();
                bool match = wanted.Length > 0 && (anyWord ? wanted.Any(w => text.Contains(w)) : wanted.All(w => text.Contains(w)));
                if (match)
                    found.Add(new BaseGCS(s.Name));
            }
            return found;
        }

        public void Dispose()
        {
        }
    }
}
