Imports System.Reflection

Module modUtilities

    ''' <summary>
    ''' Writes the embedded resource LandXMLConvertFrm.&lt;name&gt; to a file of the same name in the
    ''' temp folder and returns that file's full path, for a viewer that opens files only. An
    ''' existing copy is overwritten.
    ''' </summary>
    Public Function StreamEmbeddedResource(ByVal name As String) As String
        Dim target As String = IO.Path.Combine(IO.Path.GetTempPath, name)
        Using src As IO.Stream = Assembly.GetExecutingAssembly.GetManifestResourceStream("LandXMLConvertFrm." & name)
            If src Is Nothing Then Throw New IO.FileNotFoundException("Embedded resource not found.", name)
            Using dst As New IO.FileStream(target, IO.FileMode.Create, IO.FileAccess.Write)
                src.CopyTo(dst)
            End Using
        End Using
        Return target
    End Function

End Module
