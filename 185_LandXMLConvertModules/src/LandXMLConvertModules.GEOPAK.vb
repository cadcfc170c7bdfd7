Option Explicit On
Option Strict On

Partial Public Class LandXMLConvertModules

    ''' <summary>
    ''' Public function that invokes the local instance of the function without exposing module details
    ''' </summary>
    ''' <param name="fout_INP">Output file stream name of interim GEOPAK INP file</param>
    ''' <param name="wlog">Output diagnostic message file stream.</param>
    ''' <param name="frmMain">Reference to calling Windows Form, can be null or empty but this procedure will not assert the menu update</param>
    ''' <param name="WindowsFormEnabled">Can update or not update the Windows Form MenuStrip reference depending if the procedure is being called on behalf of a Windows Form</param>
    ''' <returns>Success or failure of the conversion</returns>
    Public Shared Function Convert2GEOPAK(ByVal fout_INP As String, ByVal wlog As IO.StreamWriter, ByVal frmMain As Object, ByVal WindowsFormEnabled As Boolean) As Boolean
        ' Converts whatever document the shared lxml field holds at call time, since nothing is
        ' loaded here. Unlike the CAiCE path, there is one output file and no default elevation.
        Return _Convert2GEOPAK(lxml, fout_INP, wlog, frmMain, WindowsFormEnabled)
    End Function

End Class
