/*
 * Wraps a native corridor transition as a named model entity and hands its native pointer back out
 * on request.
 */
using Bentley.RalmeNo.Geometry.SDK;
using Bentley.GeometryNET;
using Bentley.GeometryNET.ProfileExtensions;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.SDK;
using Bentley.ECObjects.MixedMode.SchemaAccess;

namespace Bentley.RalmeNo.GeometryModel.SDK
    {
    /// <summary>
    /// Represents a transition in a corridor.
    /// </summary>
    /// <doc_internal/>
    public abstract class Transition : NamedModelEntity
        {
        /// <summary>
        /// Internal, so only this assembly can wrap a native pointer; the base stores it as a
        /// ConsensusItem pointer.
        /// </summary>
        internal unsafe Transition(Bentley.Cif.GeometryModel.SDK.Transition* native) : base((Bentley.Cif.SDK.ConsensusItem*)native) { }

        /// <doc_exclude/>
        public unsafe Bentley.Cif.GeometryModel.SDK.Transition* GetNativeP()
            {
            // Casts the stored base pointer back to the transition type without a null check.
            return (Bentley.Cif.GeometryModel.SDK.Transition*) m_native;
            }
        }
    }
