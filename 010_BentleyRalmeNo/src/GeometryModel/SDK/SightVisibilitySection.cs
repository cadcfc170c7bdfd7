/*
 * Exposes a native sight visibility section as a managed featurized entity and reads its sight
 * line display flag through a native call. It also supplies an adaptor that builds a sight
 * visibility cursor straight from a native collection pointer.
 */
using System;

using Bentley.Cif.SDK;
using Bentley.RalmeNo.SDK;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    using unsafe NativeSightVisibilitySection = Bentley.Cif.GeometryModel.SDK.SightVisibilitySection;
    using unsafe NativeSightVisibilitySectionAdaptor = Bentley.Cif.SDK.NativeSightVisibilitySectionCollection;
    using unsafe NativeLinearElement = Bentley.Cif.LinearGeometry.SDK.LinearElement;
    using unsafe NativeProfileElement = Bentley.Cif.LinearGeometry.SDK.ProfileElement;
    using global::Bentley.RalmeNo.LinearGeometry;
    using Bentley.RalmeNo.Dgn;

    /// <summary>
    /// Strongly typed base class for Sight Visibilitys.
    /// </summary>
    public abstract class SightVisibilitySection : FeaturizedModelEntity
    {
        /// <summary>
        /// Constructor for internal use only.
        /// </summary>
        /// <param name="native"></param>
        protected internal unsafe SightVisibilitySection(NativeSightVisibilitySection* native)
        : base((Cif.SDK.ConsensusItem*)native) 
        {
        }

        /// <summary>
        /// Casts the pointer stored by the base class back to the section type the constructor
        /// received.
        /// </summary>
        internal unsafe NativeSightVisibilitySection* GetNativeP()
        {
            return (NativeSightVisibilitySection*)this.m_native;
        }

        /// <summary>
        /// Gets the SightLineDisplayFlag the sightLine to display.
        /// </summary>
        public unsafe int SightLineDisplayFlag
        {
            get
            {
                int iTmp;
                // The value comes from the native section as it is; this getter does no range
                // checking or mapping.
                iTmp = Module1.bwo(this.GetNativeP());
                GC.KeepAlive(this);
                return iTmp;
            }
        }
    }

    /// <summary>
    /// Adds no members; it exists so that a native collection pointer can become a cursor through
    /// the base constructor.
    /// </summary>
    internal class SightVisibilitySectionAdaptor : SightVisibilitySectionCollectionBase
    {
        internal unsafe SightVisibilitySectionAdaptor(NativeSightVisibilitySectionAdaptor* col) : base(col)
        {
        }
    }
}
