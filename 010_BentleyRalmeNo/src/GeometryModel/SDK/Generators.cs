using System;
using System.Collections.Generic;
using Bentley.DgnPlatformNET;

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    // The generator halves of the wrappers whose collections are walked lazily: each builds the engine's native
    // collection for this item and wraps it in its adaptor (the natives are declared without bodies in Module1).
    public abstract partial class GeometricModel
    {
        internal unsafe Bentley.RalmeNo.SDK.AlignmentCollectionWrapper _GetAlignments()
        {
            Bentley.RalmeNo.SDK.AlignmentCollectionWrapper r = new AlignmentAdaptor(Module1.GeometricModel_GetAlignments(GetNativeP()));
            GC.KeepAlive(this);
            return r;
        }

        internal unsafe Bentley.RalmeNo.SDK.AlignmentCollectionWrapper _GetNamedAlignments()
        {
            Bentley.RalmeNo.SDK.AlignmentCollectionWrapper r = new AlignmentAdaptor(Module1.GeometricModel_GetNamedAlignments(GetNativeP()));
            GC.KeepAlive(this);
            return r;
        }

        internal unsafe Bentley.RalmeNo.SDK.CantCollectionBase _GetCants()
        {
            Bentley.RalmeNo.SDK.CantCollectionBase r = new CantAdaptor(Module1.GeometricModel_GetCants(GetNativeP()));
            GC.KeepAlive(this);
            return r;
        }
    }

    public abstract partial class Alignment
    {
        /// <summary>
        /// The alignment of the connection's geometric models whose element is the given one, or null when the element
        /// is no alignment there.
        /// </summary>
        public static Alignment CreateFromElement(Bentley.RalmeNo.SDK.ConsensusConnection connection, Bentley.DgnPlatformNET.Elements.Element element)
        {
            if (null == connection || null == element)
                return null;
            foreach (GeometricModel model in connection.GetAllGeometricModels())
                foreach (Alignment alignment in model.Alignments)
                    if (alignment.Element != null && alignment.Element.ElementId == element.ElementId)
                        return alignment;
            return null;
        }

        internal unsafe Bentley.RalmeNo.SDK.CantCollectionBase _GetCants()
        {
            Bentley.RalmeNo.SDK.CantCollectionBase r = new CantAdaptor(Module1.Alignment_GetCants(GetNativeP()));
            GC.KeepAlive(this);
            return r;
        }

        /// <summary>
        /// Gets the XS cut points at the location along this alignment, limited to the named secondary alignments when
        /// they are given (null: all).
        /// </summary>
        public unsafe XSCutPoint[] GetXSCutPoints(DgnModelRef model, double distAlong, double leftWidth, double rightWidth, double leftOffset, WhichFeatures whichFeatures, IEnumerable<string> namedSecondaryAlignments)
        {
            XSCutPoint[] r = Module1.Alignment_GetXSCutPoints(GetNativeP(), model.GetNative(), distAlong, leftWidth, rightWidth, leftOffset, (int)whichFeatures,
                null == namedSecondaryAlignments ? null : new List<string>(namedSecondaryAlignments).ToArray());
            GC.KeepAlive(this);
            return r;
        }
    }

    public abstract partial class Cant
    {
        internal unsafe Bentley.RalmeNo.SDK.CantCollectionBase _GetProjectedCants()
        {
            Bentley.RalmeNo.SDK.CantCollectionBase r = new CantAdaptor(Module1.Cant_GetProjectedCants(GetNativeP()));
            GC.KeepAlive(this);
            return r;
        }

        internal unsafe Bentley.RalmeNo.SDK.CantStationPointCollectionBase _GetStationPoints()
        {
            Bentley.RalmeNo.SDK.CantStationPointCollectionBase r = new CantStationPointAdaptor(Module1.Cant_GetStationPoints(GetNativeP()));
            GC.KeepAlive(this);
            return r;
        }
    }
}
