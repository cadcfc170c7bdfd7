Option Explicit On
Option Strict On

Imports System.Xml.XPath

Partial Public Class LandXMLConvertModules

    ''' <summary>
    ''' Utility function to verify LandXML output
    ''' </summary>
    Public Shared Sub VerifyLandXML(ByVal wlog As System.IO.StreamWriter)

        ' Checks whatever document the shared lxml field currently holds and logs to wlog.
        _VerifyLandXML(lxml, wlog)

    End Sub

End Class
