Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.Runtime

''' <summary>
''' The base of every corridor subassembly. The corridor engine calls the public steps by name on the
''' class its catalog names; each step takes the corridor state of the active document and hands it to
''' the matching Implement method, which a subassembly overrides. An exception a step throws is recorded
''' on the corridor state as an error, so one subassembly's failure does not stop the corridor.
''' </summary>
Public MustInherit Class SATemplate

    Protected Overridable Sub GetLogicalNamesImplement(ByVal corridorState As CorridorState)
    End Sub

    Protected Overridable Sub GetInputParametersImplement(ByVal corridorState As CorridorState)
    End Sub

    Protected Overridable Sub GetOutputParametersImplement(ByVal corridorState As CorridorState)
    End Sub

    Protected Overridable Sub DrawImplement(ByVal corridorState As CorridorState)
    End Sub

    Public Sub GetLogicalNames()
        RunStep(AddressOf GetLogicalNamesImplement)
    End Sub

    Public Sub GetInputParameters()
        RunStep(AddressOf GetInputParametersImplement)
    End Sub

    Public Sub GetOutputParameters()
        RunStep(AddressOf GetOutputParametersImplement)
    End Sub

    Public Sub Draw()
        RunStep(AddressOf DrawImplement)
    End Sub

    Private Sub RunStep(ByVal stepImplement As Action(Of CorridorState))
        Dim corridorState As CorridorState = CivilApplication.ActiveDocument.CorridorState
        Try
            stepImplement(corridorState)
        Catch ex As System.Exception
            FDOTSAUtilities.RecordError(corridorState, ex)
        End Try
    End Sub

End Class
