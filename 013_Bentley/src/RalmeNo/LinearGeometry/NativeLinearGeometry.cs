// Natives of this mixed-mode assembly that its linear element wrappers call by plain names, declared without bodies
// (the native civil geometry engine is not in the tree): point arrays, distances along, clone, reverse, areas and cant
// points.
using System.Runtime.CompilerServices;
using System.Security;
using Bentley;
using Bentley.Cif.LinearGeometry;

namespace Bentley.RalmeNo.LinearGeometry
{
    internal static class NativeLinearGeometry
    {
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe ReleaseMarshaller* CreateReleaseMarshaller();

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe int GetCount(IBcLinearElPointArray* points);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe int SetAllDistancesAlong(IBcLinearElPointArray* points);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe void RemoveDuplicates(IBcLinearElPointArray* points, double tolerance);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe void FilterByVertical(IBcLinearElPointArray* points, double horTolerance, double variance);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe void Merge(IBcLinearElPointArray* points, IBcLinearElPointArray* otherPoints);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe void DeletePointByIndex(IBcLinearElPointArray* points, int index);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe void ResetToUseChordDistanceAlong(IBcLinearElPointArray* points);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe void GetZFromPointCollection(IBcLinearElPointArray* points, IBcLinearElPointArray* otherPoints, bool isMergeCollections);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe void SetZForPoint(IBcLinearElPointArray* points, int index, double z);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe void OffsetZ(IBcLinearElPointArray* points, double z);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe void SetDefaultCircleChordReferenceLength(double chordRefLength);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe bool IsEqual(IBcLinearEl* element1, IBcLinearEl* element2);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe bool IsEqual(IBcLinearEl* element1, IBcLinearEl* element2, double tolerance);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcProfiledLinearEl* GetAsProfiledElement(IBcLinearEl* element);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe double GetChordDistanceFromDistanceAlong(IBcLinearEl* element, double distance, double chordRefLength, double ptToPtTolerance);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe double GetChordDistanceFromDistanceAlong(IBcLinearEl* element, double distance, double ptToPtTolerance);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe double GetChordDistanceFromParameter(IBcLinearEl* element, double parameter, double chordRefLength, double ptToPtTolerance);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe double GetChordDistanceFromParameter(IBcLinearEl* element, double parameter, double ptToPtTolerance);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe double GetDistanceAlongFromChordDistance(IBcLinearEl* element, double chordDistance, double chordRefLength, double ptToPtTolerance);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe double GetDistanceAlongFromChordDistance(IBcLinearEl* element, double chordDistance, double ptToPtTolerance);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe double GetDistanceFromParameter(IBcLinearEl* element, double parameter, double ptToPtTolerance);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe double GetLength(IBcLinearEl* element);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe double GetLength(IBcLinearEl* element, double ptToPtTolerance);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe double GetParameterDifference(IBcLinearEl* element);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe double GetParameterFromDistance(IBcLinearEl* element, double distance, double ptToPtTolerance);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearEl* Clone(IBcLinearEl* element);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe void Reverse(IBcLinearEl* element);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe double CalculateArea(IBcLinearElClosed* element);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe bool IsDefinedAtX(IBcVLinearEl* element, double x, double ptToPtTolerance);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe int GetSpiralType(IBcLinearSpiral* spiral);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe BcCantPoint* GetNextCantPoint(BcCant* cant, BcCantPoint* current);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe double GetCant(BcCantPoint* point);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe int GetTransition(BcCantPoint* point);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe int GetCurvatureBend(BcCantPoint* point);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe bool IsAdverse(BcCantPoint* point);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe bool IsScissors(BcCantPoint* point);

    }
}
