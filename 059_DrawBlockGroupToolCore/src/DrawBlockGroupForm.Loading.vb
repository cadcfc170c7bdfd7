' Sets up and tears down the block group drawing form. The constructor sorts up to three block
' collections into center, upstream and downstream slots, and preselects blocks whose pay item
' data match the given pay items. Load then fills the drop-downs from those collections, reads the
' center block's alignment into the station boxes and subscribes to three document events.
' FormClosing reverses that work: it disposes the held entities, clears the running flag and
' removes the same three handlers. The two shared helpers read the active drawing's alignments
' through a transaction, one listing names for the associate drop-down and one finding an
' alignment by name.
Imports System.Runtime.CompilerServices
Imports Autodesk.Civil
Imports Autodesk.Civil.DatabaseServices
Imports AeccDbMgd
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports Entity = Autodesk.Civil.DatabaseServices.Entity
Imports Autodesk.AutoCAD.PlottingServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports Autodesk.Aec.ApplicationServices
Imports System.Data.SqlClient
Imports DrawBlockGroupToolLibraryCore
Imports DrawBlockGroupToolLibraryCore.Block
Imports Autodesk.Aec.Arch
Imports Autodesk.AutoCAD.Colors
Imports Color = System.Drawing.Color
Imports Autodesk.Aec.PropertyData.DatabaseServices
Imports Autodesk.Aec.DatabaseServices
Imports Autodesk.AutoCAD.LayerManager
Imports Autodesk.AutoCAD.Publishing
Imports Autodesk.Aec.Gem
Imports Acaec = Autodesk.Aec.DatabaseServices
Imports System.Runtime.InteropServices
Imports DrawBlockGroupToolLibraryCore.GeneralMethods
Imports Autodesk.Aec.Land.Runtime
Imports Autodesk.Aec.Land
Imports PayItemDatabaseCore
Imports DrawBlockGroupToolCore.DataObject
Imports DrawBlockToolUserControlsCore
Imports System.Diagnostics.Metrics

Partial Public Class DrawBlockGroupForm
    Inherits System.Windows.Forms.Form

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Both arrays are read by position: index 0 feeds the center slot, 1 upstream and 2
    ''' downstream. Entries past the third are ignored, and a Nothing entry leaves that slot as it
    ''' was.
    ''' </summary>
    Public Sub New(blockCollections As Blocks(), selectedPayItems As Payitem())
        InitializeComponent()

        CreateXData = False

        'Assign the block collections in center, upstream, downstream order
        For index As Integer = 1 To blockCollections.Length
            Select Case index
                Case 1
                    If Not blockCollections(index - 1) Is Nothing Then
                        CenterBlockCollection = blockCollections(index - 1)
                    End If
                Case 2
                    If Not blockCollections(index - 1) Is Nothing Then
                        UpstreamBlockCollection = blockCollections(index - 1)
                    End If
                Case 3
                    If Not blockCollections(index - 1) Is Nothing Then
                        DownstreamBlockCollection = blockCollections(index - 1)
                    End If
            End Select
        Next

        'Preselect the blocks matching the selected pay items
        For index As Integer = 1 To selectedPayItems.Length
            ' The pay item at position n picks a block from the collection in the same slot. The
            ' inner loop has no early exit, so when several blocks match, the last matching block
            ' in the collection becomes the selection. A Nothing pay item leaves that slot's
            ' selected block untouched.
            Select Case index
                Case 1
                    If Not selectedPayItems(index - 1) Is Nothing Then
                        For Each blk As Block In CenterBlockCollection
                            ' Blocks without a pay item are skipped before ResultBuffer is called
                            ' on them. The match uses Equals on the two buffers built from each
                            ' pay item.
                            If Not blk.PayItem Is Nothing AndAlso blk.PayItem.ResultBuffer(Nothing).Equals(selectedPayItems(index - 1).ResultBuffer(Nothing)) Then
                                CenterSelectedBlock = blk
                            End If
                        Next
                    End If
                Case 2
                    If Not selectedPayItems(index - 1) Is Nothing Then
                        For Each blk As Block In UpstreamBlockCollection
                            If Not blk.PayItem Is Nothing AndAlso blk.PayItem.ResultBuffer(Nothing).Equals(selectedPayItems(index - 1).ResultBuffer(Nothing)) Then
                                UpstreamSelectedBlock = blk
                            End If
                        Next
                    End If
                Case 3
                    If Not selectedPayItems(index - 1) Is Nothing Then
                        For Each blk As Block In DownstreamBlockCollection
                            If Not blk.PayItem Is Nothing AndAlso blk.PayItem.ResultBuffer(Nothing).Equals(selectedPayItems(index - 1).ResultBuffer(Nothing)) Then
                                DownstreamSelectedBlock = blk
                            End If
                        Next
                    End If
            End Select
        Next
    End Sub

    Private Sub DrawBlockGroupForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        'Form Load Initialization
        Try
            Scales.GetAnnotationScales()

            If CenterBlockCollection.Count > 0 Then
                ' The fill routine returns the block it selected, and that block's alignment fills
                ' the begin and end boxes. With an empty center collection the station boxes are
                ' left untouched.
                Dim selectedBlock As Block = FillCenterBlockDropDown(CenterBlockCollection)

                selAlignment = selectedBlock.GetAlignment
                If Not IsNothing(selAlignment) Then
                    ' The alignment is kept as the curve entity and highlighted in the drawing.
                    ' FormClosing later disposes it.
                    CurveEntity = selAlignment
                    CurveEntity.Highlight()
                    LabelEntitySelected.Text = selAlignment.Name
                    'Update textbox values
                    TextBoxBeginPoint.Text = $"{selAlignment.StartingStation.ToString("00+00.00")}"
                    TextBoxBeginPoint.Tag = selAlignment.StartPoint
                    TextBoxEndPoint.Text = $"{selAlignment.EndingStation.ToString("00+00.00")}"
                    TextBoxEndPoint.Tag = selAlignment.EndPoint
                    ' Assigning the Double 0.0 to Text converts it to the string 0.
                    TextBoxBeginPointBufferDistance.Text = 0.0
                    TextBoxEndPointBufferDistance.Text = 0.0
                End If
            End If

            If UpstreamBlockCollection.Count > 0 Then
                FillUpstreamBlockDropDown(UpstreamBlockCollection)

                ' The upstream and downstream parts are only switched on when their collections
                ' hold blocks.
                CheckboxEnableUpstreamBlock.Checked = True
            End If

            If DownstreamBlockCollection.Count > 0 Then
                FillDownstreamBlockDropDown(DownstreamBlockCollection)

                CheckboxEnableDownstreamBlock.Checked = True
            End If

            ' Records the colours of one offset box at this point as the form's default text box
            ' colours.
            defaultTextBoxForeColor = TextBoxUpstreamBlockOffset.ForeColor
            defaultTextBoxBackColor = TextBoxUpstreamBlockOffset.BackColor

            FillUpstreamPlacementDropDown()
            FillDownstreamPlacementDropDown()
            FillElementDropDown()
            FillSpacingDropDown()
            FillAngleDropDown()
            FillJustificationBlockDropdownList()
            FillJustificationPlacementDropdownList()
            FillAssociatedAlignmentDropDownList()

            ' These handlers are attached last inside the Try, so a failure earlier in Load leaves
            ' them unattached. Removing them in FormClosing is still harmless, because removing a
            ' delegate that was never added does nothing.
            AddHandler DocumentManager.DocumentToBeDeactivated, AddressOf MonitorDoc_DocumentToBeDeactivated
            AddHandler DocumentManager.DocumentToBeDestroyed, AddressOf MonitorDoc_DocumentToBeDestroyed
            AddHandler DocumentManager.DocumentActivated, AddressOf MonitorDoc_DocumentActivated

            Me.BringToFront()

        Catch ex As Exception
            ' On failure the form still opens; only this message is shown.
            MessageBox.Show($"Unable to load draw block group tool: { ex.Message }", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub DrawBlockGroupForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Document cleanup runs before the entities below are released.
        CleanUpDoc()

        LabelEntitySelected.Text = ""

        If Not CurveEntity Is Nothing Then
            ' The alignment held and highlighted since Load is disposed here and its reference
            ' cleared.
            CurveEntity.Dispose()
            CurveEntity = Nothing
        End If

        If Not ent Is Nothing Then
            ' Unhighlight has to come before Dispose, since the object cannot be used once
            ' disposed.
            ent.Unhighlight()
            ent.Dispose()
        End If

        ' Clears the flag on the Commands class that marks this window as running.
        DrawBlockGroupTool.Commands.IsWindowRunning = False

        ' RemoveHandler needs the same AddressOf targets as in Load to find and detach each
        ' delegate.
        RemoveHandler DocumentManager.DocumentToBeDeactivated, AddressOf MonitorDoc_DocumentToBeDeactivated
        RemoveHandler DocumentManager.DocumentToBeDestroyed, AddressOf MonitorDoc_DocumentToBeDestroyed
        RemoveHandler DocumentManager.DocumentActivated, AddressOf MonitorDoc_DocumentActivated
    End Sub

    Private Sub FillAssociatedAlignmentDropDownList() Handles ButtonRefreshAlignments.Click
        Try
            ' DataSource must be cleared first, because Items cannot be changed while a data
            ' source is bound.
            ComboBoxAssociateAlignment.DataSource = Nothing
            ComboBoxAssociateAlignment.Items.Clear()

            ComboBoxAssociateAlignment.DataSource = GetListOfAlignmentNames()
            ' Index 0 is the None entry, which GetListOfAlignmentNames always puts first. So the
            ' selection falls back to None when no alignment name matches.
            ComboBoxAssociateAlignment.SelectedIndex = 0

            If Not selAlignment Is Nothing Then
                ' Names are compared ignoring case, and with no early exit a later duplicate name
                ' wins.
                For Each Name As String In ComboBoxAssociateAlignment.Items
                    If String.Equals(Name, selAlignment.Name, StringComparison.CurrentCultureIgnoreCase) Then
                        ComboBoxAssociateAlignment.SelectedItem = Name
                    End If
                Next

            End If

        Catch ex As System.Exception
            ' Any failure here, including one while listing alignments, ends with this fixed
            ' message.
            MessageBox.Show("Could not load alignment names", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Returns None followed by every alignment name, in the order the Civil document gives their
    ''' ids. Duplicate names are kept and nothing is filtered out.
    ''' </summary>
    Public Shared Function GetListOfAlignmentNames() As List(Of String)
        Dim doc As Document = DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim civDoc As Autodesk.Civil.ApplicationServices.CivilDocument = Autodesk.Civil.ApplicationServices.CivilApplication.ActiveDocument

        Dim oNames As New List(Of String)
        oNames.Add("None")

        ' The transaction is only used for reading and is never committed. Disposing it ends it
        ' without writing anything.
        Using t As Transaction = db.TransactionManager.StartTransaction()
            Dim alIds As Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection = civDoc.GetAlignmentIds()
            For Each oId As ObjectId In alIds
                Dim al As Alignment = t.GetObject(oId, OpenMode.ForRead)
                oNames.Add(al.Name)
            Next
        End Using

        Return oNames
    End Function

    ''' <summary>
    ''' Returns the first alignment whose name matches ignoring case, or Nothing when none does. A
    ''' name of Nothing throws on ToLower. ToLower uses the current culture. The alignment is
    ''' opened for read outside any transaction, so the caller disposes it to close it.
    ''' </summary>
    Public Shared Function GetAlignmentByName(name As String) As Alignment
        Dim doc As Document = DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database

        Dim retAlignment As Alignment = Nothing
        Dim retId As ObjectId = ObjectId.Null

        Using t As Transaction = db.TransactionManager.StartTransaction()
            Dim civDoc As Autodesk.Civil.ApplicationServices.CivilDocument = Autodesk.Civil.ApplicationServices.CivilApplication.ActiveDocument
            Dim alIds As Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection = civDoc.GetAlignmentIds()
            For Each oId As ObjectId In alIds
                Dim al As Alignment = t.GetObject(oId, OpenMode.ForRead)
                If name.ToLower = al.Name.ToLower Then
                    ' Only the id is kept, because objects fetched through the transaction should
                    ' not be used after it ends.
                    retId = oId
                    Exit For
                End If
            Next
            ' Committing a read-only transaction writes nothing. It ends the transaction before
            ' the id is reopened below.
            t.Commit()
        End Using

        If Not retId.IsNull Then
            retAlignment = CType(retId.Open(OpenMode.ForRead), Alignment)
        End If

        Return retAlignment
    End Function

End Class
