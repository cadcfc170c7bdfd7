Option Explicit On
Option Strict On

Partial Public Class LandXMLConvertModules

    ''' <summary>
    ''' Public function that invokes the local instance of the function without exposing module details
    ''' </summary>
    ''' <param name="fout_SRV">Output file stream name of interim SRV file</param>
    ''' <param name="fout_KCP">Output file stream name of interim KCP file</param>
    ''' <param name="wlog">Output diagnostic message file stream.</param>
    ''' <param name="z">Default vertical coordinate not otherwise specified</param>
    ''' <param name="frmMain">Reference to calling Windows Form, can be null or empty but this procedure will not assert the menu update</param>
    ''' <param name="WindowsFormEnabled">Can update or not update the Windows Form MenuStrip reference depending if the procedure is being called on behalf of a Windows Form</param>
    ''' <returns>Success or failure of the conversion</returns>
    Public Shared Function Convert2CAiCE(ByVal fout_SRV As String, ByVal fout_KCP As String, ByVal wlog As IO.StreamWriter, ByVal z As String, ByVal frmMain As Object, ByVal WindowsFormEnabled As Boolean) As Boolean
        ' Converts whatever document the shared lxml field holds at call time, since nothing is
        ' loaded here. The file names, log writer and default z pass straight through, and the
        ' private routine's result is returned unchanged.
        Return _Convert2CAiCE(lxml, fout_SRV, fout_KCP, wlog, z, frmMain, WindowsFormEnabled)
    End Function

End Class
