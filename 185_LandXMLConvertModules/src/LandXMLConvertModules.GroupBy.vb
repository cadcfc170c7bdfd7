Option Explicit On
Option Strict On

Imports System.Xml.XPath
Imports LandXMLNamespace

Partial Public Class LandXMLConvertModules

    ''' <summary>
    ''' Public function that invokes the local instance of the function without exposing module details
    ''' </summary>
    ''' <param name="gb">Point group decription</param>
    <System.Diagnostics.DebuggerStepThrough()>
    Public Shared Function XMLGroupBy(ByVal gb As GroupBy, wlog As IO.StreamWriter, RemoveSurveyMetadata As Boolean) As LandXML
        ' Groups the shared lxml document and returns the resulting LandXML. The debugger steps
        ' over this wrapper.
        Return _XMLGroupBy(lxml, gb, wlog, RemoveSurveyMetadata)
    End Function

End Class
