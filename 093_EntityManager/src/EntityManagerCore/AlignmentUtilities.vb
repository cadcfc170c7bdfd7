' Reads Civil 3D alignments from the active document for use in the UI. GetComboBoxAlignmentData
' copies each alignment's id, name and station range into plain AlignmentData objects inside one
' transaction, sorts them by name and puts a <None> entry first. GetAlignmentByName finds an
' alignment by name and SelectAlignment by a pick in the drawing. Both return the alignment opened
' for read outside any transaction. Each method opens its own transaction and commits it after
' reading.
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.EditorInput

Namespace EntityManagerCore
''' <summary>
''' A plain copy of alignment values that stays usable after the transaction ends. A default
''' instance, like the &lt;None&gt; entry, has ObjectId.Null and zero stations.
''' </summary>
Public Class AlignmentData
    Public Property ObjectId() As ObjectId
    Public Property Name() As String = ""
    Public Property StartingStation() As Double
    Public Property EndingStation() As Double
End Class

Friend Class AlignmentUtilities
    ''' <summary>
    ''' Returns the sorted list with &lt;None&gt; at index 0, so the list has at least one entry
    ''' even in a drawing with no alignments.
    ''' </summary>
    Friend Shared Function GetComboBoxAlignmentData() As List(Of AlignmentData)

        Dim alignmentData As New List(Of AlignmentData)

        Dim curAlignmentCollection As ObjectIdCollection = CivilApplication.ActiveDocument.GetAlignmentIds

        Using tx As Transaction = moduleMain.db.TransactionManager.StartTransaction

            For Each alignmentObj In curAlignmentCollection
                Dim alignmentID As ObjectId = alignmentObj
                Dim alignment As Alignment = tx.GetObject(alignmentID, OpenMode.ForRead)
                Dim A As New AlignmentData
                A.ObjectId = alignment.ObjectId
                A.Name = alignment.Name
                A.StartingStation = alignment.StartingStation
                A.EndingStation = alignment.EndingStation
                alignmentData.Add(A)
            Next alignmentObj

            tx.Commit()

        End Using

        ' Sorting happens before <None> is inserted, so that entry stays first no matter how its
        ' name would sort.
        alignmentData.Sort(AddressOf CompareAlignmentsByName)

        Dim alignmentNone As New AlignmentData
        alignmentNone.Name = "<None>"
        alignmentData.Insert(0, alignmentNone)

        Return alignmentData
    End Function

    ''' <summary>
    ''' Returns the first alignment whose name matches, or Nothing when none does. The alignment is
    ''' opened for read outside any transaction, so the caller disposes it to close it.
    ''' </summary>
    Friend Shared Function GetAlignmentByName(alignmentName As String) As Alignment

        Dim curReturnAlignment As Alignment = Nothing
        Dim curReturnId As ObjectId = ObjectId.Null

        Dim db As Database = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database

        Dim curAlignmentCollection As ObjectIdCollection = CivilApplication.ActiveDocument.GetAlignmentIds
        Using tx As Transaction = db.TransactionManager.StartTransaction
            For Each alignmentObj In curAlignmentCollection
                Dim alignmentID As ObjectId = alignmentObj
                Dim curAlignment As Alignment = tx.GetObject(alignmentID, OpenMode.ForRead)
                ' Stops at the first match, so when names repeat, the first id in the document's
                ' collection wins.
                If curAlignment.Name = alignmentName Then
                    curReturnId = alignmentID
                    Exit For
                End If
            Next alignmentObj

            tx.Commit()
        End Using

        ' The id is opened again here because the object read inside the transaction is no longer
        ' usable once the transaction ends.
        If Not curReturnId.IsNull Then
            curReturnAlignment = CType(curReturnId.Open(OpenMode.ForRead), Alignment)
        End If

        Return curReturnAlignment

    End Function
    ''' <summary>
    ''' Puts Nothing names before all others and otherwise uses String.CompareTo, which is
    ''' culture-sensitive. For example, "a1" sorts before "B2", where an ordinal compare would put
    ''' "B2" first.
    ''' </summary>
    Private Shared Function CompareAlignmentsByName(ByVal x As AlignmentData, ByVal y As AlignmentData) As Integer
        If x.Name Is Nothing Then
            If y.Name Is Nothing Then
                Return 0
            Else
                Return -1
            End If
        Else
            If y.Name Is Nothing Then
                Return 1
            Else
                Return x.Name.CompareTo(y.Name)
            End If
        End If
    End Function

    ''' <summary>
    ''' Prompts the user to pick an alignment and returns it opened for read. It returns Nothing
    ''' when the prompt ends with any status other than OK, such as Esc.
    ''' </summary>
    Friend Shared Function SelectAlignment() As Autodesk.Civil.DatabaseServices.Alignment

        Dim doc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = doc.Editor
        Dim db As Database = doc.Database

        ' Make sure the focus is set to the drawing window, so that
        ' pressing [Esc] will close the edit box in the vista family
        ' of operating systems.
        Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView()

        Dim pEntOpts As New PromptEntityOptions(vbLf + "Please select an Alignment:")
        ' The AutoCAD API requires the reject message to be set before AddAllowedClass. The True
        ' argument there accepts only the Alignment class itself.
        pEntOpts.SetRejectMessage(vbLf + "Invalid selection, Please select an Alignment:")
        pEntOpts.AddAllowedClass(GetType(Autodesk.Civil.DatabaseServices.Alignment), True)
        Dim pEntRes As PromptEntityResult = ed.GetEntity(pEntOpts)
        If pEntRes.Status <> PromptStatus.OK Then
            Return Nothing
        End If
        Dim id As ObjectId = pEntRes.ObjectId

        Dim alignment As Autodesk.Civil.DatabaseServices.Alignment = Nothing

        ' Show the selected alignment
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            ' Read only to echo the id and name to the command line; this object is valid just
            ' inside the transaction.
            alignment = tr.GetObject(id, OpenMode.ForRead)

            ed.WriteMessage(vbLf + "Selected Alignment: " & String.Format("Alignment Id: {0} - Name: {1}", alignment.ObjectId.ToString, alignment.Name) + vbLf)
            tr.Commit()

        End Using

        ' The object read in the transaction closed with it; the one returned is opened for read
        ' outside any transaction, so the caller disposes it to close it.
        alignment = CType(id.Open(OpenMode.ForRead), Autodesk.Civil.DatabaseServices.Alignment)
        Return alignment

    End Function

End Class
End Namespace
