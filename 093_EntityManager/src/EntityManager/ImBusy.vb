' Two independent flags guard against reentry. Busy returns False and claims its flag on the first
' call; later calls return True until NotBusy runs. NotFinished and Finished work the same way,
' without a message.
Namespace EntityManager
Public Class ImBusy

    Private _Busy As Boolean = False
    Private _NotFinished As Boolean = False

    Private _WhatImDoing As String = ""

    Public Function Busy(ByVal WhatImDoing As String) As Boolean

        If _Busy Then
            ' The message names the task that claimed the flag, not the task now asking.
            ed_WriteMessage("I'm busy... " & _WhatImDoing)
            Return True
        Else
            _Busy = True
            _WhatImDoing = WhatImDoing
            Return False
        End If

    End Function

    Public Sub NotBusy()

        _Busy = False

    End Sub

    Public Function NotFinished() As Boolean
        If _NotFinished Then
            Return True
        Else
            _NotFinished = True
            Return False
        End If
    End Function

    Public Sub Finished()
        _NotFinished = False
    End Sub

End Class
End Namespace
