Option Compare Text
Option Explicit On
Option Strict On

Imports LandXMLNamespace


Partial Public Class LandXMLConvertModules

    ''' <summary>
    ''' Maps each alias to a "feature~alias" string. It is filled once by the shared constructor and
    ''' read by getFeatureCode.
    ''' </summary>
    Private Shared slAlias As New SortedList
    ''' <summary>
    ''' Keyed "feature~alias". An entry with a blank alias is keyed "feature~", so getFeature can
    ''' find it by feature alone.
    ''' </summary>
    Private Shared slFeatureCode As New SortedList
    Public Shared lxml As LandXML


    ''' <summary>
    ''' Runs once, before any shared member is first used. A missing or unreadable SOLVETRA file only
    ''' shows a message box, and the lists stay without its entries.
    ''' </summary>
    Shared Sub New()

        Dim sDirPath As String = My.Application.Info.DirectoryPath
        Dim fiSettings As New IO.FileInfo(IO.Path.Combine(sDirPath, "SOLVETRA_Settings.xml"))
        Dim solvetraMetaDataHandle As SOLVETRAMetaDataFeatureCodes
        Dim mdoHandle As Object
        Dim Key As String
        Dim sAlias As String
        Dim sFeature As String
        Dim fcItem As SOLVETRAMetaDataFeatureCodesFeatureCode

        If fiSettings.Exists Then

            Dim solvetraMDO As SOLVETRAMetaData = SOLVETRAMetaData.Read(fiSettings.FullName)

            If solvetraMDO IsNot Nothing Then
                For Each mdoHandle In solvetraMDO.Items

                    ' Only the first FeatureCodes item is read, because the Exit For below stops
                    ' there.
                    If mdoHandle.GetType Is GetType(SOLVETRAMetaDataFeatureCodes) Then
                        solvetraMetaDataHandle = DirectCast(mdoHandle, SOLVETRAMetaDataFeatureCodes)
                        For Each fcItem In solvetraMetaDataHandle.FeatureCode

                            sAlias = Trim(fcItem.[alias])
                            sFeature = Trim(fcItem.feature)

                            ' Blank aliases are not stored, and a repeated alias keeps its first
                            ' mapping.
                            If sAlias <> "" Then
                                If Not slAlias.Contains(sAlias) Then
                                    slAlias.Add(sAlias, String.Concat(sFeature, "~", sAlias))
                                End If
                            End If
                            Key = String.Concat(sFeature, "~", sAlias)
                            ' A "~" key means both feature and alias were blank, so the entry is
                            ' skipped.
                            If Key <> "~" Then
                                If Not slFeatureCode.Contains(Key) Then
                                    slFeatureCode.Add(Key, fcItem)
                                End If
                            ElseIf Key = "~" Then
                            End If
                            ' Runs for every entry, including skipped and duplicate ones.
                            DataCleanupWarnings(fcItem)

                        Next fcItem
                        Exit For
                    End If
                Next mdoHandle
            Else
                MsgBox("Failure: Required SOLVETRA settings data read failed for - " & IO.Path.Combine(sDirPath, "SOLVETRA_Settings.xml"), MsgBoxStyle.OkOnly)
            End If
        Else
            MsgBox("Failure: Required SOLVETRA settings file is missing - " & IO.Path.Combine(sDirPath, "SOLVETRA_Settings.xml"), MsgBoxStyle.OkOnly)
        End If

        ' The office file is read second, so it only adds aliases and keys that SOLVETRA_Settings.xml
        ' did not already supply and never overrides them.
        fiSettings = New IO.FileInfo(IO.Path.Combine(sDirPath, "Office_Settings.xml"))

        ' Unlike the SOLVETRA file, a missing office file shows no message. Only a failed read is
        ' reported.
        If fiSettings.Exists Then

            Dim solvetraMDO As SOLVETRAMetaData = SOLVETRAMetaData.Read(fiSettings.FullName)

            If solvetraMDO IsNot Nothing Then

                Dim solvetraMetaDataOffHandle As SOLVETRAMetaDataFeatureCodes
                Dim itemHandle As Object

                For Each itemHandle In solvetraMDO.Items

                    If itemHandle.GetType Is GetType(SOLVETRAMetaDataFeatureCodes) Then

                        solvetraMetaDataOffHandle = DirectCast(itemHandle, SOLVETRAMetaDataFeatureCodes)
                        For Each fcItem In solvetraMetaDataOffHandle.FeatureCode

                            sAlias = Trim(fcItem.[alias])
                            sFeature = Trim(fcItem.feature)

                            If sAlias <> "" Then
                                If slAlias.Contains(sAlias) = False Then
                                    slAlias.Add(sAlias, sFeature & "~" & sAlias)
                                End If
                            End If
                            Key = sFeature & "~" & sAlias
                            If Key <> "~" Then
                                If slFeatureCode.Contains(Key) = False Then
                                    slFeatureCode.Add(Key, fcItem)
                                End If
                            ElseIf Key = "~" Then
                            End If
                            DataCleanupWarnings(fcItem)

                        Next
                        Exit For

                    End If

                Next

            Else
                MsgBox("Failure: Addendum Office settings data read failed for - " & IO.Path.Combine(sDirPath, "Office_Settings.xml"), MsgBoxStyle.OkOnly)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Examples of input data that send this routine sometime offending warnings include
    ''' </summary>
    ''' <remarks>
    ''' the various templates can be token rich and input data can simply be missing subsequent tokens,
    ''' The guessing game is always what parameters should expand or collapse based on input points content
    ''' </remarks>

    Private Shared Sub DataCleanupWarnings(ByVal fc As SOLVETRAMetaDataFeatureCodesFeatureCode)

        ' Checks that each bracket pair is balanced. badChar collects the short side: "((a)" gives
        ' ")", and then more "[" than "]" appends ", ]".
        Dim sTemplate As String = Trim(fc.builder_template)
        Dim badChar As String = ""

        If sTemplate <> "" Then
            Dim nl As Integer = CountCharacter(sTemplate, "("c)
            Dim nr As Integer = CountCharacter(sTemplate, ")"c)
            If nl <> nr Then
                badChar = If(nl > nr, ")", "(")
            End If
            nl = CountCharacter(sTemplate, "["c)
            nr = CountCharacter(sTemplate, "]"c)
            If nl <> nr Then
                If nl > nr Then
                    badChar = If(badChar = "", "]", badChar & ", ]")
                Else
                    badChar = If(badChar = "", "[", badChar & ", [")
                End If
            End If
            nl = CountCharacter(sTemplate, "<"c)
            nr = CountCharacter(sTemplate, ">"c)
            If nl <> nr Then
                If nl > nr Then
                    badChar = If(badChar = "", ">", badChar & ", >")
                Else
                    badChar = If(badChar = "", "<", badChar & ", <")
                End If
            End If
            If badChar <> "" Then

            End If
        End If

    End Sub

    ''' <summary>
    ''' Utility function to search SOLVETRA Settings file for valid EFBDTCode alias values
    ''' </summary>
    ''' <param name="alias">alias Description key value</param>
    ''' <returns>Matching EFBFTCode settings portion</returns>
    Friend Shared Function getFeatureCode(ByVal [alias] As String) As String

        Try
            ' A Nothing alias makes Contains throw, and the catch lets it fall through to the
            ' return below.
            If slAlias.Contains([alias]) Then
                Return CStr(slAlias([alias]))
            End If
        Catch ex As Exception

        End Try

        ' Unknown aliases come back unchanged, so callers can use the result whether or not a
        ' mapping exists.
        Return [alias]

    End Function

    ''' <summary>
    ''' Utility function to search SOLVETRA Settings file for valid EFBDTCode pcode value
    ''' </summary>
    ''' <param name="code">pcode Description matching key value</param>
    ''' <returns>Matching EFBFTCode group</returns>
    Friend Shared Function getFeature(ByVal code As String) As SOLVETRAMetaDataFeatureCodesFeatureCode

        Try
            Dim probeCode As String = code ' handles both direct calls or calls that pass the ~ sep char
            ' A bare code such as "CL" is probed as "CL~", which matches only the entry stored
            ' with a blank alias.
            If InStr(probeCode, "~") = 0 Then
                probeCode = probeCode & "~"
            End If
            If slFeatureCode.Contains(probeCode) Then
                Return CType(slFeatureCode(probeCode), SOLVETRAMetaDataFeatureCodesFeatureCode)
            End If
        Catch ex As Exception

        End Try

        Return Nothing

    End Function

End Class
