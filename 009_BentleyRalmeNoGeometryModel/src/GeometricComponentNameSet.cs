/*
 * Holds GeometricComponent objects by name on top of NamedEntitySetReferencing. It adds
 * type-filtered counting and enumeration, a typed lookup, and internal Add overloads that store
 * either the component itself or whatever an IFeatureFactory builds from it.
 */
using Bentley.RalmeNo.Model;
using System.Collections.Generic;

namespace Bentley.RalmeNo.GeometryModel
    {
    public class GeometricComponentNameSet : NamedEntitySetReferencing
        {
        protected GeometricComponentNameSet ()
            {
            }

        internal new static GeometricComponentNameSet Create ()
            {
            return new GeometricComponentNameSet ();
            }
        /// <summary>
        /// Counts stored components for which type.IsInstanceOfType is true, so subclasses count
        /// too: with three components of which two derive from type, the result is 2.
        /// </summary>
        public int GetCountByType (System.Type type)
            {
            int count = 0;

            foreach (GeometricComponent gc in this)
                {
                if (type.IsInstanceOfType (gc))
                    count++;
                }

            return count;
            }

        /// <summary>
        /// Lazy: the filter runs on each enumeration, so a null type throws only once iteration
        /// starts.
        /// </summary>
        public IEnumerable<GeometricComponent> GetComponentsByType (System.Type type)
            {
            foreach (GeometricComponent gc in this)
                {
                if (type.IsInstanceOfType (gc))
                    yield return gc;
                }
            }
        public GeometricComponent Get (string name)
            {
            return base.Get (name) as GeometricComponent;
            }
        internal void Add (string name, GeometricComponent element)
            {
            base.Add (name, element);
            }
        internal void Add (string name, GeometricComponent element, IFeatureFactory factory)
            {
            var result = factory.CreateFeature (element);
            base.Add (name, result);
            }
        }
    }
