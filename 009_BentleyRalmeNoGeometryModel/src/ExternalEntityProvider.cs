/*
 * Keeps static registries, keyed by GeometricEntityType, of callbacks through which outside code
 * supplies linear elements by name and point data with custom properties by object key. Register
 * methods replace any existing entry for the same type, and deregistering an unregistered type
 * does nothing. The GetExtensionEnumerator overloads call the registered callbacks and return
 * their enumerators, or empty enumerators when no callback exists for the type. A single release
 * callback, set together with the key lookups, is run by ReleaseTemporaryObjectSpaces.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.Eventing.Reader;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel
    {
    public class ExternalEntityProvider
        {
        public delegate IEnumerable<LinearElement> GetElementByNameDelegate(String elementName);
        public delegate IEnumerable<ComboEntityCustomProperties> GetElementByECKeyDelegate(IEnumerable<ObjectKey> objKey);
        public delegate void ReleaseObjectSpaceDelegate();

        public struct CustomProperty
            {
            public string PropertyName;
            public string PropertyValue;
            };
        /// <summary>
        /// One key-lookup result: a point entity, its object key and its list of custom name/value
        /// properties.
        /// </summary>
        public struct ComboEntityCustomProperties
            {
            public List<CustomProperty> CustomProperties;
            public PointEntity2d PointEntity3d;
            public ObjectKey ObjectKey;
            };

        private static Dictionary<GeometricEntityType, GetElementByNameDelegate> s_dGetElementByName = new Dictionary<GeometricEntityType, GetElementByNameDelegate>();
        private static Dictionary<GeometricEntityType, GetElementByECKeyDelegate> s_dGetElementByECKey = new Dictionary<GeometricEntityType, GetElementByECKeyDelegate>();
        /// <summary>
        /// Only one release callback exists for all types. Each RegisterGetElementByECKey call
        /// overwrites it, and any DeregisterGetElementByECKey call clears it, even while other
        /// types remain registered.
        /// </summary>
        private static ReleaseObjectSpaceDelegate s_dReleaseObjectSpaces = null;

        /// <summary>
        /// Removing before adding turns registration into an overwrite, so registering the same
        /// type twice keeps the second function and never raises a duplicate-key error.
        /// </summary>
        public static void RegisterGetElementByName(GetElementByNameDelegate function, GeometricEntityType type)
            {
            if (s_dGetElementByName.ContainsKey(type))
                {
                s_dGetElementByName.Remove(type);
                }
            s_dGetElementByName.Add(type, function);
            }

        public static void DeregisterGetElementByName(GeometricEntityType type)
            {
            if (s_dGetElementByName.ContainsKey(type))
                {
                s_dGetElementByName.Remove(type);
                }
            }

        public static void RegisterGetElementByECKey(GetElementByECKeyDelegate function, GeometricEntityType type, ReleaseObjectSpaceDelegate releaseMethod)
            {
            if (s_dGetElementByECKey.ContainsKey(type))
                {
                s_dGetElementByECKey.Remove(type);
                }
            s_dGetElementByECKey.Add(type, function);
            s_dReleaseObjectSpaces = releaseMethod;
            }

        public static void DeregisterGetElementByECKey(GeometricEntityType type)
            {
            if (s_dGetElementByECKey.ContainsKey(type))
                {
                s_dGetElementByECKey.Remove(type);
                }
            s_dReleaseObjectSpaces = null;
            }

        /// <summary>
        /// Calls every name callback with String.Empty and joins their results in dictionary
        /// enumeration order. All callbacks run before the enumerator is returned.
        /// </summary>
        public static System.Collections.Generic.IEnumerator<LinearElement> GetExtensionEnumerator()
            {
            List<LinearElement> list = new List<LinearElement>();
            foreach (GetElementByNameDelegate del in s_dGetElementByName.Values)
                {
                list.AddRange(del(String.Empty));
                }
            return list.GetEnumerator();
            }


        /// <summary>
        /// Only the callback registered for entityType is invoked; with none registered, an empty
        /// enumerator is returned.
        /// </summary>
        public static System.Collections.Generic.IEnumerator<LinearElement> GetExtensionEnumerator(String name, GeometricEntityType entityType)
            {
            if (s_dGetElementByName.ContainsKey(entityType))
                {
                return s_dGetElementByName[entityType](name).GetEnumerator();
                }
            return new List<LinearElement>().GetEnumerator();
            }

        public static System.Collections.Generic.IEnumerator<ComboEntityCustomProperties> GetExtensionEnumerator(IEnumerable<ObjectKey> objKeys, GeometricEntityType entityType)
            {
            if (s_dGetElementByECKey.ContainsKey(entityType))
                {
                return s_dGetElementByECKey[entityType](objKeys).GetEnumerator();
                }
            return new List<ComboEntityCustomProperties>().GetEnumerator();
            }

        /// <summary>
        /// Does nothing when no release callback is set.
        /// </summary>
        public static void ReleaseTemporaryObjectSpaces()
            {
            if (s_dReleaseObjectSpaces != null)
                {
                s_dReleaseObjectSpaces();
                }
            }
        }
    }
