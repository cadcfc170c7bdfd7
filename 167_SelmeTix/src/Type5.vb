Imports PELTELIN_Support
Imports PELTELINSupportMethods

Public Class Type5
	Inherits SATemplate
	Protected Overrides Sub GetLogicalNamesImplement(corridorState As Autodesk.Civil.Runtime.CorridorState)
		' Logical names come only from the base template.
		MyBase.GetLogicalNamesImplement(corridorState)
	End Sub
  Protected Overrides Sub GetInputParametersImplement(ByVal corridorState As Autodesk.Civil.Runtime.CorridorState)
    ' Adds the separator size and the marked point, link and shape codes under the same keys as
    ' Type4Option2, but registers no depth parameters of its own.
    MyBase.GetInputParametersImplement(corridorState)
    With corridorState.ParamsLong
      .Add("SeparatorSize", TrafficSeparator.SeparatorSize)
    End With
    With corridorState.ParamsString
      .Add("MarkedPointName", TrafficSeparator.MarkedPointName)
      .Add("LinkCodeTop", TrafficSeparator.LinkCodeTop)
      .Add("LinkCodeDatum", TrafficSeparator.LinkCodeDatum)
      .Add("ShapeCodeTrafficSeparator", TrafficSeparator.ShapeCodeBarrier)
    End With
  End Sub
  Protected Overrides Sub GetOutputParametersImplement(ByVal corridorState As Autodesk.Civil.Runtime.CorridorState)
    ' No outputs are added beyond those of the base template.
    MyBase.GetOutputParametersImplement(corridorState)
  End Sub
End Class
