' Provides drawing-data helpers. GetAllLayers locks the active document, reads every layer record
' in one transaction into classLayer items, and returns them sorted by name. The two line type
' helpers return Nothing. ConvertFeetAndInchesToDecimalFeet turns a feet-and-inches string into a
' decimal-feet string.
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Public Class classUtiles
    Public Shared Function GetAllLayers() As List(Of classLayer)
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = doc.Database

        Dim pointLayers As List(Of classLayer) = New List(Of classLayer)

        ' The document lock lets the read run outside a command context, such as from a modeless
        ' dialog.
        Using acAppDoc As DocumentLock = doc.LockDocument()
            Using ctx As Transaction = acCurDb.TransactionManager.StartTransaction()
                Dim lyrTbl As LayerTable = CType(ctx.GetObject(acCurDb.LayerTableId, OpenMode.ForRead), LayerTable)

                For Each layerId As ObjectId In lyrTbl
                    Using lyrTblRec As LayerTableRecord = CType(ctx.GetObject(layerId, OpenMode.ForRead, False), LayerTableRecord)
                        Dim pointLayer As classLayer = New classLayer
                        pointLayer.Name = lyrTblRec.Name
                        pointLayer.Color = lyrTblRec.Color.ToString
                        pointLayer.LineType = Nothing 'for testing only
                        ' The lineweight enum is stored as its integer value.
                        pointLayer.Lineweight = CType(lyrTblRec.LineWeight, Integer)
                        pointLayers.Add(pointLayer)
                    End Using
                Next

                ctx.Commit()
            End Using
        End Using

        ' OrderBy sorts by layer name and keeps equal names in their table order.
        Return pointLayers.OrderBy(Function(x) x.Name).ToList()
    End Function

    Public Shared Function GetAllLineTypes() As List(Of classLineType)
        Return Nothing
    End Function

    Public Shared Function GetLineTypeImageByName(name As String) As System.Drawing.Image
        Return Nothing
    End Function

    Public Shared Function ConvertFeetAndInchesToDecimalFeet(value As String) As String
        'Do string manipulation to convert value to decimalfeet
        Dim result As String = Nothing
        ' Example: 5' 6" splits at the apostrophe into 5 and 6, giving 5.5. Double.Parse throws
        ' when either part is not numeric.
        If value.Contains("'") And value.Contains(Chr(34)) Then
            Dim feet As Double = Double.Parse(value.Split("'"c)(0).Trim)
            Dim inches As Double = Double.Parse(value.Split("'"c)(1).Trim.Replace(Chr(34), ""))
            result = (feet + (inches / 12)).ToString
        ElseIf value.Contains("'") Then
            ' With feet only, the mark is stripped and the text is returned unparsed, so 7' gives
            ' 7.
            result = value.Replace("'", "")
        ElseIf value.Contains(Chr(34)) Then
            value = value.Replace(Chr(34), "")
            If IsNumeric(value) Then
                ' With inches only, 18" gives 1.5. Non-numeric text comes back with just the quote
                ' removed.
                result = (Double.Parse(value) / 12).ToString
            Else
                result = value
            End If

        Else
            ' With no marks, the value is taken as already being in decimal feet. A Nothing value
            ' throws at Contains above.
            result = value
        End If
        Return result
    End Function
End Class
