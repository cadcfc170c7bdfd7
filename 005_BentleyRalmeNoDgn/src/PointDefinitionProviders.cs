/*
 * Converts managed DgnPlatformNET objects into typed native pointers, reads a point from a native
 * element handle, and keeps a registry of point-definition providers keyed by a uint id. Callers
 * reach the one shared manager through Instance, register a provider under an id, and later look
 * it up with GetProvider. CutGraphicsSymbology holds a point definition together with color,
 * weight and style values that start at fixed non-zero defaults.
 */
using System;
using System.Collections.Generic;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;

namespace Bentley.RalmeNo.Dgn
{
    public partial class Convert
    {

        /// <summary>
        /// The private constructor stops outside code from creating instances, so the conversions
        /// here are called statically.
        /// </summary>
        private Convert () { }
        /// <summary>
        /// The allowNull flag is marshalled as a one-byte boolean and passed through unchanged to
        /// the native lookup.
        /// </summary>
        public static unsafe Bentley.DgnPlatform.ISolidKernelEntity* ISolidKernelEntityFromNative (Bentley.DgnPlatformNET.SolidKernelEntity managed, [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.U1)] System.Boolean allowNull)
        {
            // The lookup returns an untyped native pointer, and the cast gives it the
            // ISolidKernelEntity pointer type that native callers expect.
            return (Bentley.DgnPlatform.ISolidKernelEntity*)SolidKernelEntity.GetNativeISolidKernelEntityP(managed,allowNull);
        }
        public static unsafe Bentley.DgnPlatform.NamedBoundary* NamedBoundaryFromNative (Bentley.DgnPlatformNET.NamedBoundary managed, [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.U1)] System.Boolean allowNull)
        {
            // This follows the same pattern as the solid kernel conversion, casting the native
            // result to NamedBoundary*.
            return (Bentley.DgnPlatform.NamedBoundary*)Bentley.DgnPlatformNET.NamedBoundary.GetNativeNamedBoundaryP(managed,allowNull);
        }
        public static unsafe Bentley.DgnPlatform.NamedBoundaryGroup* NamedBoundaryGroupFromNative (Bentley.DgnPlatformNET.NamedBoundaryGroup managed, [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.U1)] System.Boolean allowNull)
        {
            return (Bentley.DgnPlatform.NamedBoundaryGroup*)Bentley.DgnPlatformNET.NamedBoundaryGroup.GetNativeNamedBoundaryGroupP(managed,allowNull);
        }
    }

    public partial class PointDefinitionConverter
    {
        private static unsafe Bentley.GeometryNET.DPoint3d ConvertUORs (Bentley.DgnPlatform.ElementHandle* elem)
        {
            // Reading the point is handed entirely to Module1.GetPointUors, and its result is
            // returned as is.
            return global::Module1.GetPointUors(elem);
        }
        public static unsafe Bentley.GeometryNET.DPoint3d Convert (Bentley.DgnPlatform.ElementHandle* elem)
        {
            // GetModelRef is called twice on the same handle: once cast to DgnModelRef* and once
            // passed uncast, to match the two parameters of the wider overload.
            return PointDefinitionConverter.Convert(elem,(Bentley.DgnPlatform.DgnModelRef*)global::Module1.GetModelRef(elem),global::Module1.GetModelRef(elem));
        }
    }

    public abstract class PointDefinitionProvider
    {
        /// <summary>
        /// Subclasses write the point data from value into the editable element handle.
        /// </summary>
        public abstract unsafe void CreatePoint (Bentley.DgnPlatform.EditElementHandle* hand, PointDefinition value);
        /// <summary>
        /// The base implementation always returns true, and subclasses may override it.
        /// </summary>
        public virtual System.Boolean CreateDefaultPoint
        {
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.U1)]
            get
            {
                return true;
            }
        }
    }

    public class PointDefinitionProviderManager
    {
        /// <summary>
        /// Each id maps to at most one provider.
        /// </summary>
        private Dictionary<uint, PointDefinitionProvider> m_providers = new Dictionary<uint, PointDefinitionProvider>();
        private static PointDefinitionProviderManager s_instance = null;
        /// <summary>
        /// The manager is created on first read and the same instance is reused after that.
        /// </summary>
        public static PointDefinitionProviderManager Instance
        {
            get
            {
                if (null == s_instance)
                {
                    s_instance = new PointDefinitionProviderManager();
                }
                return s_instance;
            }
        }
        public void RegisterProvider (uint id, PointDefinitionProvider provider)
        {
            // Assigning through the indexer replaces any provider already registered under id
            // instead of throwing.
            m_providers[id] = provider;
        }
        public void UnregisterProvider (uint id, PointDefinitionProvider provider)
        {
            // An id with no registration is skipped without raising an error.
            if (m_providers.ContainsKey(id))
            {
                m_providers.Remove(id);
            }
        }
        public PointDefinitionProvider GetProvider (uint id)
        {
            PointDefinitionProvider p = null;
            // When id is missing, TryGetValue sets p to null, so callers must check for a null
            // result.
            m_providers.TryGetValue(id, out p);
            return p;
        }
    }

    public class CutGraphicsSymbology
    {
        private PointDefinition m_pointDefinition;
        private uint m_color;
        private uint m_weight;
        private int m_style;

        public PointDefinition PointDefinition
        {
            get
            {
                return m_pointDefinition;
            }
            set
            {
                m_pointDefinition = value;
            }
        }
        public uint Color
        {
            get
            {
                return m_color;
            }
            set
            {
                m_color = value;
            }
        }
        public uint Weight
        {
            get
            {
                return m_weight;
            }
            set
            {
                m_weight = value;
            }
        }
        public int Style
        {
            get
            {
                return m_style;
            }
            set
            {
                m_style = value;
            }
        }

        public CutGraphicsSymbology ()
        {
            // unchecked((uint)-2) wraps around to 4294967294, which is uint.MaxValue - 1.
            m_color = unchecked((uint)-2);
            m_weight = unchecked((uint)-2);
            // Style starts at int.MaxValue - 1, which is 2147483646.
            m_style = int.MaxValue - 1;
        }
    }
}
