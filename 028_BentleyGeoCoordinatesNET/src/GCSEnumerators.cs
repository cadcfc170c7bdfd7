/*
 * Enumerates coordinate system names, or definitions built from them, and reads a native library's
 * member names. Both enumerators start at index -1 and advance one member on each MoveNext. When
 * no native library pointer is set, the first MoveNext takes a name list from the group, else from
 * the system library. Otherwise names are read from the native library by index until the native
 * call returns null.
 */
using System;
using System.Collections.Generic;
using Bentley.GeoCoordinates;

namespace Bentley.GeoCoordinatesNET
{
    // Member names come from the group when there is one, else from the library: the coordinate system library
    // itself when no native library is given, else the native library.
    public partial class GCSNameEnumerator
    {
        private IList<string> m_names;

        internal unsafe GCSNameEnumerator(Library* library)
        {
            this.m_currentIndex = -1;
            this.m_current = null;
            this.m_library = library;
            this.m_group = null;
        }

        public virtual unsafe bool MoveNext()
        {
            // A group is consulted only when no native library is set. The list is fetched once
            // and then reused.
            if (null == m_names && null == m_library)
                m_names = null != m_group ? m_group.MemberNames : GCSLibraryNames();
            ++m_currentIndex;
            if (null != m_names)
                m_current = m_currentIndex < m_names.Count ? m_names[m_currentIndex] : null;
            else
                m_current = GCSNativeLibrary.MemberName(m_library, m_currentIndex);
            // True while a name was found. After the end, m_current is null.
            return null != m_current;
        }

        /// <summary>
        /// Builds a fresh list on each call, in the order CoordinateSystemLibrary.Systems gives.
        /// </summary>
        internal static IList<string> GCSLibraryNames()
        {
            List<string> names = new List<string>();
            foreach (CoordinateSystemLibrary.Definition definition in CoordinateSystemLibrary.Systems)
                names.Add(definition.Name);
            return names;
        }

        /// <summary>
        /// Only drops the references. The native library is not freed here.
        /// </summary>
        private unsafe void ReleaseNative()
        {
            m_library = null;
            m_names = null;
        }
    }

    public partial class GCSMemberEnumerator
    {
        private IList<string> m_names;

        public virtual unsafe bool MoveNext()
        {
            if (null == m_names && null == m_library)
                m_names = null != m_group ? m_group.MemberNames : GCSNameEnumerator.GCSLibraryNames();
            while (true)
            {
                ++m_currentIndex;
                // Past the list's end, or when the native call returns null, the enumeration
                // stops.
                string name = null != m_names ? (m_currentIndex < m_names.Count ? m_names[m_currentIndex] : null) : GCSNativeLibrary.MemberName(m_library, m_currentIndex);
                if (null == name)
                {
                    m_current = null;
                    return false;
                }
                try
                {
                    // A name whose definition fails to construct is skipped, and the loop moves to
                    // the next index.
                    m_current = new BaseGCS(name);
                    return true;
                }
                catch (GeoCoordinateException.ConstructorFailure)
                {
                    // a member the library cannot define is skipped
                }
            }
        }

        private unsafe void ReleaseNative()
        {
            m_library = null;
            m_names = null;
        }
    }

    // The names of a native (user) library's coordinate systems, read through the module's natives.
    internal static class GCSNativeLibrary
    {
        internal static unsafe string MemberName(Library* library, int index)
        {
            // A null pointer from the native call marks the index past the last member. Otherwise
            // the characters are copied into a managed string.
            char* name = Module1.GeoCoordLib_GetMemberName(library, index);
            return null == name ? null : new string(name);
        }
    }
}
