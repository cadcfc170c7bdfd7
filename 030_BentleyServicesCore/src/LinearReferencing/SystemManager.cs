using System;
using System.Collections.Generic;
using System.Linq;
using Bentley.Services.Core.PlugInSystem;

namespace Bentley.Services.Core.LinearReferencing
{
    
    /// <summary>
    /// The linear reference system manager
    /// </summary>
    public class SystemManager : PlugInDictionary<LinearReferencingSystem>
    {
        /// <summary>
        /// Removes systems that don't have the necessary dependencies to operate
        /// </summary>
        public void StripInvalidSystems()
        {
            // we need to make a copy of this pair set because we can't change the 
            // contents of a collection when iterating over it
            var tempSystems = new List<LinearReferencingSystem>();
            tempSystems.AddRange(this.Values);
            
            // now we can check each system for dependencies
            foreach (var system in tempSystems)
            {
                try
                {
                    // Any exception thrown here counts as a missing dependency. The system is then
                    // removed using the name it was stored under.
                    system.TestForDependencies();
                }
                catch (Exception)
                {
                    Remove(system.InternalPlugInName);
                }
            }
        }
        
        /// <summary>
        /// Returns a list of all the friendly (i.e. user-viewable) system names
        /// </summary>
        /// <returns>List containing system names</returns>
        public List<string> UserFriendlyNames()
        {
            // The names are sorted, and duplicates are kept because more than one system can share
            // a display name.
            var names = from pair in this select pair.Value.UserFriendlyPlugInName;
            List<string> list = names.ToList();
            list.Sort();
            return list;
        }

        /// <summary>
        /// Returns an array of systems that have the given friendly name
        /// </summary>
        /// <param name="name">The required friendly (i.e. user-defined) name </param>
        /// <returns>The systems that have the passed name</returns>
        public List<LinearReferencingSystem> SystemsByFriendlyName(string name)
        {
            // Uses exact, case-sensitive matching and returns an empty list when nothing matches.
            var lrs = from pair in this where pair.Value.UserFriendlyPlugInName == name select pair.Value;
            return lrs.ToList();
        }
    }
}
