' Keeps a shared in-memory list of Scale entries that mirrors the active drawing's annotation
' scales. GetAnnotationScales rebuilds the list from the drawing's ACDB_ANNOTATIONSCALES context
' collection. AddAnnotationScale registers a scale in the drawing and in the list, then returns
' the scale's position in the list. GetAnnotationScaleByName loads the list on first use and then
' searches it. The list is shared across documents, so callers that switch drawings must call
' GetAnnotationScales again.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports Autodesk.AutoCAD.DatabaseServices

Public Class Scales

    ''' <summary>
    ''' Stays Nothing until GetAnnotationScales or AddAnnotationScale first creates it.
    ''' </summary>
    Shared ScaleCollection As List(Of Scale)
    Shared ReadOnly Property Collection() As List(Of Scale)
        Get
            Return ScaleCollection
        End Get
    End Property

    Public Shared Sub GetAnnotationScales()
        Dim doc As Document = DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim objCntxtMngr As ObjectContextManager
        Dim objCntxtCol As ObjectContextCollection
        Dim objCntxt As ObjectContext

        Try

            ' The list is replaced rather than cleared, so entries that AddAnnotationScale added
            ' earlier are dropped and rebuilt from the drawing.
            ScaleCollection = New List(Of Scale)
            'get list of scales from the current drawing
            objCntxtMngr = db.ObjectContextManager
            If objCntxtMngr IsNot Nothing Then
                objCntxtCol = objCntxtMngr.GetContextCollection("ACDB_ANNOTATIONSCALES")
                If objCntxtCol IsNot Nothing Then
                    For Each objCntxt In objCntxtCol
                        Dim tempScale As AnnotationScale = New AnnotationScale
                        ' Contexts that are not AnnotationScale instances come back as Nothing and
                        ' are skipped.
                        tempScale = TryCast(objCntxt, AnnotationScale)

                        If tempScale IsNot Nothing Then
                            ScaleCollection.Add(New Scale(tempScale.Name, tempScale.Scale))

                        End If
                    Next

                End If
            End If


        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    'return the index of the newly added scale
    Public Shared Function AddAnnotationScale(name As String, paperunits As Double, drawingunits As Double) As Integer

        Dim doc As Document = DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim objCntxtMngr As ObjectContextManager
        Dim objCntxtCol As ObjectContextCollection
        Dim AnnoScaleObject As AnnotationScale
        Dim newScale As Scale
        Dim newScaleCreated As Scale

        Try

            ' A scale can be added before the list is ever loaded; in that case the list holds
            ' only the scales added through this method.
            If ScaleCollection Is Nothing Then
                ScaleCollection = New List(Of Scale)
            End If

            objCntxtMngr = db.ObjectContextManager

            If objCntxtMngr IsNot Nothing Then
                'Attach list to obejct context collection of (annoscale)
                objCntxtCol = objCntxtMngr.GetContextCollection("ACDB_ANNOTATIONSCALES")


                If objCntxtCol IsNot Nothing Then
                    'Sets and initializes a new scale using the name, paper units
                    'Paperunits is the scale in paper space and drawing units is the scale in modelspace.
                    AnnoScaleObject = New Autodesk.AutoCAD.DatabaseServices.AnnotationScale
                    AnnoScaleObject.Name = name '"1.5in=100ft"
                    AnnoScaleObject.PaperUnits = paperunits
                    AnnoScaleObject.DrawingUnits = drawingunits

                    'Add new scale to the drawing if it's not there
                    If Not objCntxtCol.HasContext(AnnoScaleObject.Name) Then
                        ' Changing the database from outside a command needs the document lock.
                        Using doc.LockDocument
                            Using TRANSACTION As Transaction = db.TransactionManager.StartTransaction

                                ' A drawing opened read-only is upgraded to writable before the
                                ' scale is added.
                                If doc.IsReadOnly Then
                                    doc.UpgradeDocOpen()
                                End If
                                'add anno scale to the drawing
                                objCntxtCol.AddContext(AnnoScaleObject)
                                TRANSACTION.Commit()

                            End Using
                        End Using
                        'create a new scale and add it to the saved list of annoscales
                        newScaleCreated = New Scale(AnnoScaleObject.Name, AnnoScaleObject.Scale)
                        ' Example: with three cached scales, the new one is appended at position
                        ' 3, and IndexOf reports that position.
                        ScaleCollection.Add(newScaleCreated)
                        Return ScaleCollection.IndexOf(newScaleCreated)
                    Else
                        ' The drawing already has this name, so nothing is written to it. The
                        ' cached entry's index is returned, or, if the list lacks that name, an
                        ' entry built from the given units is appended.
                        newScale = New Scale(AnnoScaleObject.Name, AnnoScaleObject.Scale)
                        ' An existing entry is matched by its scale name.
                        Dim existingIndex As Integer = ScaleCollection.FindIndex(Function(s) s.ScaleName = newScale.ScaleName)
                        If existingIndex >= 0 Then
                            Return existingIndex

                        Else
                            ScaleCollection.Add(newScale)
                            Return ScaleCollection.IndexOf(newScale)

                        End If
                    End If

                End If
            End If
            ' Reached only when the context manager or the scale collection is unavailable.
            Return 0

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Shared Function GetActiveAnnotationScale() As String

        Try

            ' CANNOSCALE holds the name of the current annotation scale; the Object result is
            ' converted to String on return.
            Return Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("CANNOSCALE")

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Shared Function GetAnnotationScaleByName(name As String) As Scale

        ' A Nothing or empty list triggers a fresh load from the active drawing. A non-empty list
        ' is searched as it is, so scales added to the drawing by other means stay unseen until
        ' GetAnnotationScales runs again.
        If ScaleCollection Is Nothing OrElse ScaleCollection.Count = 0 Then
            GetAnnotationScales()
        End If

        For Each scale As Scale In ScaleCollection
            If (scale.ScaleName = name) Then
                Return scale
            End If
        Next

        Return Nothing

    End Function

End Class
