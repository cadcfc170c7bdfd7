' Shared helpers and enums for the add-in. GetSettingVariablePath cleans a settings value by
' dropping a trailing # comment and expanding a leading [VAR] environment variable, using
' AppendSlash to end the variable's value in a backslash. The enums name modes and grid column
' indexes.
Imports System.IO

Module modUtils
    Enum ComputeMethodEnum
        Standard
        Criteria
        Equation
        Adhoc
    End Enum
    Enum FavCols
        Path
        Description
        Icon
        Layer
        Block
    End Enum

    Enum AdhocType
        ''' <summary>
        ''' Adhoc types are numbered from 1, unlike the other enums here, which start at 0.
        ''' </summary>
        [String] = 1
        [Numeric] = 2
        [Unit] = 3
        Remarks = 4
        Quantity = 5
        None = 6
    End Enum

    Enum AdhocCol
        Name
        Type
        Locked
        Value
    End Enum

    Public Function Unquote(ByVal s As String) As String
        Return Trim(s).Replace("""", "")
    End Function

    Function GetSettingVariablePath(ByVal inPath As String) As String
        GetSettingVariablePath = Trim(inPath)
        Try
            If Len(GetSettingVariablePath) = 0 Then GetSettingVariablePath = "" : Exit Function
            Dim x As Integer

            ' Remove comments beginning with #
            x = InStr(GetSettingVariablePath, "#")
            ' For example, "[TEMP]\x # note" becomes "[TEMP]\x".
            If x > 0 Then GetSettingVariablePath = Trim(Left(GetSettingVariablePath, x - 1))
            If GetSettingVariablePath = "" Then Exit Function
            x = InStr(GetSettingVariablePath, "[")
            If x > 0 Then
                Dim y As Integer = InStr(GetSettingVariablePath, "]")
                ' Any text before "[" is dropped. Without a "]", y is 0, Mid gets a negative
                ' length and throws, so the comment-stripped value is returned.
                Dim envVar As String = Mid(GetSettingVariablePath, x + 1, y - x - 1)
                Dim subPath As String = Mid(GetSettingVariablePath, y + 1)
                GetSettingVariablePath = Path.Combine(AppendSlash(Environment.GetEnvironmentVariable(envVar)), subPath)
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        Catch ex As Exception
        End Try
    End Function

    Function AppendSlash(ByVal fs As String) As String
        AppendSlash = Trim(fs)
        If AppendSlash Is Nothing OrElse AppendSlash.Length = 0 Then Exit Function
        ' A value already ending in a backslash is returned unchanged.
        If Mid(AppendSlash, AppendSlash.Length, 1) = "\" Then Exit Function
        AppendSlash = AppendSlash & "\"
    End Function

End Module

Public Enum PayitemCol
    PayItem
    Description
    ComputeMethodType
    ComputeMethod
    Layer
    Block
    BlockScale
    BlockLibrary

    ''' <summary>
    ''' Follows the eight column members, so its value is 8 and equals the column count.
    ''' </summary>
    TotalCount
End Enum
