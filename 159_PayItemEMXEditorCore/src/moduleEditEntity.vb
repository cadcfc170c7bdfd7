' Turns adhoc DataGridView rows into adhoc arrays, in the EMX entity format or the AEC pay item
' format, skipping rows whose first cell is empty.
Imports System.Windows.Forms
Imports entityDM

Module moduleEditEntity

    Public Function getAdhocsFromGridEMX(ByVal dg As DataGridView) As EntityAttributes.Adhoc()
        Dim ea As New EntityAttributes(True)
        For Each row As DataGridViewRow In dg.Rows
            Try
                ' Any row that throws is dropped silently, so fewer adhocs than rows can come
                ' back.
                If row.Cells(0).Value <> "" Then
                    ' Builds one comma-joined text: quoted name, type code from the second cell,
                    ' raw third cell, quoted fourth cell.
                    ea.AddAdhocs(New EntityAttributes.Adhoc(Quote(row.Cells(0).Value) & "," &
                                                            EntityAttributes.Adhoc.String2Type(row.Cells(1).Value) & "," &
                                                            row.Cells(2).Value & "," &
                                                            Quote(row.Cells(3).Value)))
                End If
            Catch ex As Exception
            End Try
        Next
        Return ea.Adhocs
    End Function

    Public Function getAdhocsFromGridAEC(ByVal dg As DataGridView) As GEOPayItems.PayItem.AdhocClass()
        Dim ea As New GEOPayItems.PayItem
        For Each row As DataGridViewRow In dg.Rows
            Try
                If row.Cells(0).Value <> "" Then
                    ' Only the first two cells are used here.
                    ea.AddAdhoc(New GEOPayItems.PayItem.AdhocClass(row.Cells(0).Value, row.Cells(1).Value))
                End If
            Catch ex As Exception
            End Try
        Next
        Return ea.Adhocs
    End Function

End Module
