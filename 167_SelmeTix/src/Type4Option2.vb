Imports Autodesk.Civil.Runtime
Imports Autodesk.Civil.DatabaseServices
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Geometry
Imports PELTELIN_Support
Imports PELTELINSupportMethods

Public Class Type4Option2
	Inherits SATemplate

	Private FrictionCourseDepth As Double = Units.ThreeQuarterInch
	Protected Overrides Sub GetLogicalNamesImplement(corridorState As Autodesk.Civil.Runtime.CorridorState)
		' Adds no logical names beyond those the base template registers.
		MyBase.GetLogicalNamesImplement(corridorState)

	End Sub
  Protected Overrides Sub GetInputParametersImplement(ByVal corridorState As Autodesk.Civil.Runtime.CorridorState)
    ' Base parameters are registered first; the additions below extend that set, each keyed by a
    ' string name and defaulting to the matching TrafficSeparator member.
    MyBase.GetInputParametersImplement(corridorState)
    With corridorState.ParamsLong
      .Add("SeparatorSize", TrafficSeparator.SeparatorSize)
    End With
    With corridorState.ParamsDouble
      ' Layer depths are registered as double parameters (friction course, then pavement, then
      ' base), each defaulting to its TrafficSeparator value.
      .Add("FrictionCourseDepth", TrafficSeparator.FrictionCourseDepth)
      .Add("PavementDepth", TrafficSeparator.PavementDepth)
      .Add("BaseDepth", TrafficSeparator.BaseDepth)
    End With
    With corridorState.ParamsString
      .Add("MarkedPointName", TrafficSeparator.MarkedPointName)
      .Add("LinkCodeTop", TrafficSeparator.LinkCodeTop)
      .Add("LinkCodeDatum", TrafficSeparator.LinkCodeDatum)
      ' The key names a traffic separator shape, while its default is the barrier shape code from
      ' TrafficSeparator.
      .Add("ShapeCodeTrafficSeparator", TrafficSeparator.ShapeCodeBarrier)
    End With
  End Sub


  Protected Overrides Sub GetOutputParametersImplement(ByVal corridorState As Autodesk.Civil.Runtime.CorridorState)
		' Outputs are left entirely to the base template.
		MyBase.GetOutputParametersImplement(corridorState)
	End Sub
End Class
