''' <summary>
''' Lists the problems a template run found (one a line in txtErrors); shown modeless after the run.
''' </summary>
Public Class frmErrors

End Class
