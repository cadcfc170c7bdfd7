''' <summary>
''' The point, link and shape codes the subassemblies draw with, one entry a name; each entry's Code is the
''' text the corridor carries.
''' </summary>
Public Class CodesSpecific

    ''' <summary>
    ''' Holds one code's text, fixed at construction; nothing checks it, so an empty or Nothing
    ''' string would be carried as given.
    ''' </summary>
    Public Class CodeEntry
        ''' <summary>
        ''' ReadOnly with no setter on Code, so an entry's text cannot change once the entry exists.
        ''' </summary>
        Private ReadOnly _code As String

        Public Sub New(ByVal code As String)
            _code = code
        End Sub

        ''' <summary>
        ''' Callers read this, as TrafficSeparator does with CodesSpecific.Codes.Top.Code, to get
        ''' the string the corridor carries for a point, link or shape.
        ''' </summary>
        Public ReadOnly Property Code() As String
            Get
                Return _code
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Nested inside CodesSpecific, so every reference goes through CodesSpecific.Codes. Its shared
    ''' fields are built once, when the class is first used, and each field's text is exactly its
    ''' own name.
    ''' </summary>
    Public Class Codes
        ''' <summary>
        ''' ReadOnly fixes which CodeEntry each field points to, so no caller can swap one code for
        ''' another at run time.
        ''' </summary>
        Public Shared ReadOnly BackCurb As New CodeEntry("BackCurb")
        Public Shared ReadOnly Barrier As New CodeEntry("Barrier")
        Public Shared ReadOnly Base As New CodeEntry("Base")
        Public Shared ReadOnly Base_Inside As New CodeEntry("Base_Inside")
        Public Shared ReadOnly Base_Outside As New CodeEntry("Base_Outside")
        Public Shared ReadOnly BottomCurb As New CodeEntry("BottomCurb")
        Public Shared ReadOnly BSWK_Bottom As New CodeEntry("BSWK_Bottom")
        Public Shared ReadOnly CIPCoping As New CodeEntry("CIPCoping")
        Public Shared ReadOnly Curb As New CodeEntry("Curb")
        Public Shared ReadOnly Datum As New CodeEntry("Datum")
        Public Shared ReadOnly Ditch As New CodeEntry("Ditch")
        Public Shared ReadOnly DitchBottom As New CodeEntry("DitchBottom")
        Public Shared ReadOnly DitchIn As New CodeEntry("DitchIn")
        Public Shared ReadOnly DitchOut As New CodeEntry("DitchOut")
        Public Shared ReadOnly DitchTop As New CodeEntry("DitchTop")
        Public Shared ReadOnly Driveway As New CodeEntry("Driveway")
        Public Shared ReadOnly DrivewaySlopeLabel As New CodeEntry("DrivewaySlopeLabel")
        Public Shared ReadOnly EPS As New CodeEntry("EPS")
        Public Shared ReadOnly ESUnpaved As New CodeEntry("ESUnpaved")
        Public Shared ReadOnly ETW As New CodeEntry("ETW")
        Public Shared ReadOnly ETWBase As New CodeEntry("ETWBase")
        Public Shared ReadOnly Face_Curb As New CodeEntry("Face_Curb")
        Public Shared ReadOnly Flange As New CodeEntry("Flange")
        Public Shared ReadOnly FlowlineDitch As New CodeEntry("FlowlineDitch")
        Public Shared ReadOnly Flowline_Gutter As New CodeEntry("Flowline_Gutter")
        Public Shared ReadOnly Footing As New CodeEntry("Footing")
        ''' <summary>
        ''' Differs from Guardrail below only in case and its suffix, so any code matched by text
        ''' must be spelled with this exact case.
        ''' </summary>
        Public Shared ReadOnly GuardRail_FeatureLine As New CodeEntry("GuardRail_FeatureLine")
        Public Shared ReadOnly Guardrail As New CodeEntry("Guardrail")
        Public Shared ReadOnly Lane As New CodeEntry("Lane")
        Public Shared ReadOnly Pave As New CodeEntry("Pave")
        ''' <summary>
        ''' Pave1, Pave2 and Pave3 are separate entries from Pave, each carrying its own distinct
        ''' text.
        ''' </summary>
        Public Shared ReadOnly Pave1 As New CodeEntry("Pave1")
        Public Shared ReadOnly Pave2 As New CodeEntry("Pave2")
        Public Shared ReadOnly Pave3 As New CodeEntry("Pave3")
        Public Shared ReadOnly PipeRail_FeatureLine As New CodeEntry("PipeRail_FeatureLine")
        Public Shared ReadOnly PrecastCoping As New CodeEntry("PrecastCoping")
        Public Shared ReadOnly Rail As New CodeEntry("Rail")
        Public Shared ReadOnly RWall As New CodeEntry("RWall")
        Public Shared ReadOnly RWBack As New CodeEntry("RWBack")
        Public Shared ReadOnly RWFront As New CodeEntry("RWFront")
        Public Shared ReadOnly RWHinge As New CodeEntry("RWHinge")
        Public Shared ReadOnly RWTop As New CodeEntry("RWTop")
        Public Shared ReadOnly Sidewalk As New CodeEntry("Sidewalk")
        Public Shared ReadOnly SidewalkIn As New CodeEntry("SidewalkIn")
        Public Shared ReadOnly SidewalkOut As New CodeEntry("SidewalkOut")
        Public Shared ReadOnly Slab As New CodeEntry("Slab")
        Public Shared ReadOnly SlopeLabel As New CodeEntry("SlopeLabel")
        Public Shared ReadOnly Sod As New CodeEntry("Sod")
        Public Shared ReadOnly SubBase As New CodeEntry("SubBase")
        ''' <summary>
        ''' Used by TrafficSeparator as its top link code.
        ''' </summary>
        Public Shared ReadOnly Top As New CodeEntry("Top")
        Public Shared ReadOnly TopCurb As New CodeEntry("TopCurb")
        Public Shared ReadOnly Wall As New CodeEntry("Wall")
        ''' <summary>
        ''' To add a code, add a line in the same form, with the text the corridor should carry.
        ''' </summary>
        Public Shared ReadOnly Wall_System As New CodeEntry("Wall_System")
    End Class

End Class
