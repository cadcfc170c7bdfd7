Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Internal
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices

Namespace EntityManager
  Friend Class AlignmentUtilities
    ''' <summary>
    ''' Returns one entry per alignment in the active Civil 3D document, sorted by name. A
    ''' "&lt;None&gt;" entry always comes first, so the list is never empty.
    ''' </summary>
    Friend Shared Function GetComboBoxAlignmentData() As List(Of AlignmentData)

      Dim alignmentData As New List(Of AlignmentData)()

      Dim alignmentIds As ObjectIdCollection = CivilApplication.ActiveDocument.GetAlignmentIds()

      Using t As Transaction = moduleMain.db.TransactionManager.StartTransaction()

        For Each objId As ObjectId In alignmentIds
          Dim alignment As Alignment = DirectCast(t.GetObject(objId, OpenMode.ForRead), Alignment)
          Dim data As New AlignmentData()
          data.ObjectId = alignment.ObjectId
          data.Name = alignment.Name
          data.StartingStation = alignment.StartingStation
          data.EndingStation = alignment.EndingStation
          alignmentData.Add(data)
        Next

        t.Commit()
      End Using

      ' Sort alignments by name
      alignmentData.Sort(AddressOf CompareAlignmentsByName)

      ' "<None>" is inserted after sorting so that it stays at index 0 whatever its name would
      ' sort to. It carries a null ObjectId and zero stations, so callers must check for it before
      ' opening the id.
      Dim NONE As New AlignmentData()
      NONE.Name = "<None>"

      alignmentData.Insert(0, NONE)

      Return alignmentData

    End Function

    ''' <summary>
    ''' Gets alignment by name. The alignment is opened for read outside any transaction, so the
    ''' caller disposes it to close it.
    ''' </summary>
    Friend Shared Function GetAlignmentByName(alignmentName As String) As Alignment

      Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database

      Dim alignmentIds As ObjectIdCollection = CivilApplication.ActiveDocument.GetAlignmentIds()

      Dim alignment As Alignment = Nothing
      Dim alignmentId As ObjectId = ObjectId.Null

      Using t As Transaction = db.TransactionManager.StartTransaction()

        For Each objId As ObjectId In alignmentIds
          Dim candidate As Alignment = DirectCast(t.GetObject(objId, OpenMode.ForRead), Alignment)
          If candidate.Name = alignmentName Then
            alignmentId = objId
            Exit For
          End If
        Next

        t.Commit()
      End Using

      If Not alignmentId.IsNull Then
        alignment = DirectCast(alignmentId.Open(OpenMode.ForRead), Alignment)
      End If

      Return alignment

    End Function

    ''' <summary>
    ''' Puts a null name before any non-null name. Otherwise it uses String.CompareTo, which
    ''' compares by the current culture.
    ''' </summary>
    Private Shared Function CompareAlignmentsByName(x As AlignmentData, y As AlignmentData) As Integer

      If x.Name Is Nothing Then

        If y.Name Is Nothing Then

          ' If x.Name is null and y.Name is null, they're equal  
          Return 0

        Else

          ' If x.Name is null and y.Name is not null, y is greater  
          Return -1

        End If

      Else

        ' If x.Name is not null...  
        If y.Name Is Nothing Then
          ' ...and y.Name is null, x is greater.  
          Return 1

        Else

          ' ...and y.Name is not null, compare the   
          ' alignment names.  
          Return x.Name.CompareTo(y.Name)

        End If

      End If

    End Function

    ''' <summary>
    ''' Asks the user to pick one alignment on screen. Returns Nothing if the prompt is cancelled or
    ''' fails.
    ''' </summary>
    Friend Shared Function SelectAlignment() As Alignment

      Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
      Dim db As Database = ed.Document.Database

      Utils.SetFocusToDwgView()

      Dim peo As New PromptEntityOptions("" & vbLf & "Please select an Alignment:")
      peo.SetRejectMessage("" & vbLf & "Invalid selection, Please select an Alignment:")
      ' True also accepts classes derived from Alignment. Any other entity shows the reject
      ' message, and the prompt repeats.
      peo.AddAllowedClass(GetType(Alignment), True)

      Dim per As PromptEntityResult = ed.GetEntity(peo)

      If per.Status <> PromptStatus.OK Then
        Return Nothing
      End If

      Dim alignmentId As ObjectId = per.ObjectId
      Dim alignment As Alignment = Nothing

      Using t As Transaction = db.TransactionManager.StartTransaction()

        alignment = DirectCast(t.GetObject(alignmentId, OpenMode.ForRead), Alignment)
        ed.WriteMessage(vbLf & "Selected Alignment: " & String.Format("Alignment Id: {0} - Name: {1}", alignment.ObjectId.ToString(), alignment.Name) & vbLf)
        t.Commit()

      End Using

      ' The object read in the transaction closed with it; the one returned is opened for read
      ' outside any transaction, so the caller disposes it to close it.
      alignment = DirectCast(alignmentId.Open(OpenMode.ForRead), Alignment)
      Return alignment
    End Function
  End Class
End Namespace
