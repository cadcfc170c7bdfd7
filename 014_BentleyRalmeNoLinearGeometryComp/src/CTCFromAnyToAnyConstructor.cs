// The chamfer construction the geometry model's chamfer rule builds: an arc, a connecting element set by a
// chamfer parameter, and an arc, from one element to another, each element offset. Set up managed; solved by the
// civil engine's native constructor, reached through this assembly's Module1 (declared without bodies).
using System;
using System.Runtime.CompilerServices;
using System.Security;
using Bentley.Cif.LinearGeometry;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.LinearGeometry.ComplexConstructions
{
    public class CTCFromAnyToAnyConstructor
    {
        private readonly LinearElement m_backElement;
        private readonly LinearElement m_aheadElement;

        public CTCFromAnyToAnyConstructor(LinearElement backElement, LinearElement aheadElement)
        {
            m_backElement = backElement;
            m_aheadElement = aheadElement;
        }

        public double StartOffset { get; set; }
        public double EndOffset { get; set; }
        public ChamferParameter ConnectingChamferParameter { get; set; }
        public DPoint3d StartPoint { get; set; }
        public DPoint3d EndPoint { get; set; }
        public DPoint3d NearPoint { get; set; }
        public double ArcRadius1 { get; set; }
        public double ArcRadius2 { get; set; }

        /// <summary>The chamfer (arc, connection, arc) for the settings, or null when none fits.</summary>
        public unsafe LinearElement GetSolution(bool backIsReverseCurve, bool aheadIsReverseCurve)
        {
            IBcLinearEl* solution = Module1.GetChamferSolution(m_backElement.GetNativeElement(), m_aheadElement.GetNativeElement(),
                StartOffset, EndOffset, (int)ConnectingChamferParameter.Type, ConnectingChamferParameter.ParameterValue,
                StartPoint, EndPoint, NearPoint, ArcRadius1, ArcRadius2, backIsReverseCurve, aheadIsReverseCurve);
            GC.KeepAlive(m_backElement);
            GC.KeepAlive(m_aheadElement);
            return NativeResults.Element(solution);
        }
    }
}

internal partial class Module1
{
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe IBcLinearEl* GetChamferSolution(IBcLinearEl* back, IBcLinearEl* ahead, double startOffset, double endOffset,
      int parameterType, double parameterValue, DPoint3d startPoint, DPoint3d endPoint, DPoint3d nearPoint, double radius1, double radius2,
      bool backIsReverseCurve, bool aheadIsReverseCurve);
}
