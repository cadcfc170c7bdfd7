#Region " Imports "
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Drawing
Imports System.Linq
Imports System.Windows.Forms
Imports System.Xml.XPath
Imports System.Xml.Schema
Imports System.Xml.Serialization
Imports PayItemDataBase
Imports DrawBlockToolUserControls
Imports DrawBlockToolUserControls.Controls
Imports DrawBlockGroupToolLibrary
Imports DrawBlockGroupTool.DataObject
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.Aec.DatabaseServices
Imports DrawBlockGroupTool.DrawBlockGroupTool
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.ApplicationServices
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports acad = Autodesk.AutoCAD.ApplicationServices.Application
Imports adoc = Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports edoc = Autodesk.AutoCAD.EditorInput.Editor
Imports atov = Autodesk.AutoCAD.DatabaseServices.Database
Imports actr = Autodesk.AutoCAD.DatabaseServices.TransactionManager
Imports System.Runtime.InteropServices
Imports acgi = Autodesk.AutoCAD.GraphicsInterface
#End Region

#Region " Classes "
Partial Public Class DrawBlockGroupForm
    Inherits System.Windows.Forms.Form

#Region " Controls "

#End Region

#Region " Load And Constructor "

    Public Sub New()
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Creates a new instance of the form from an array of block collections and the
    ''' pay items that were selected for each of them
    ''' </summary>
    ''' <param name="blockCollections">The block collections</param>
    ''' <param name="selectedPayItems">The selected pay items</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal blockCollections() As Blocks, ByVal selectedPayItems() As PayItem)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        CreateXData = False
        ' Slot 0 of the array is the center row, slot 1 the upstream row and slot 2 the downstream
        ' row. A Nothing slot leaves the empty default collection in place, and any slot past the
        ' third is ignored.
        For x As Integer = 1 To blockCollections.Length
            Select Case x
                Case 1 'center block index
                    If blockCollections(x - 1) Is Nothing Then Continue For
                    CenterBlockCollection = blockCollections(x - 1)

                Case 2 'upstream block index
                    If blockCollections(x - 1) Is Nothing Then Continue For
                    UpstreamBlockCollection = blockCollections(x - 1)

                Case 3 ' downstream block index
                    If blockCollections(x - 1) Is Nothing Then Continue For
                    DownstreamBlockCollection = blockCollections(x - 1)


            End Select

        Next

        ' This handles setting the selected item if one was selected.
        For x As Integer = 1 To selectedPayItems.Length
            ' This loop has to run after the one above, because it searches the collections that
            ' loop assigned. A pay item with no match leaves that row's selected block as Nothing.
            Select Case x
                Case 1 'center block index
                    If selectedPayItems(x - 1) IsNot Nothing Then
                        For Each blockObj As Block In CenterBlockCollection
                            If blockObj.PayItem IsNot Nothing Then
                                ' Blocks are matched by ResultBuffer.Equals. The loop never stops
                                ' early, so when several blocks match, the last one wins.
                                If blockObj.PayItem.ResultBuffer.Equals(selectedPayItems(x - 1).ResultBuffer()) Then
                                    CenterSelectedBlock = blockObj
                                End If
                            End If
                        Next
                    End If
                Case 2 'upstream block index
                    If selectedPayItems(x - 1) IsNot Nothing Then
                        For Each blockObj As Block In UpstreamBlockCollection
                            If blockObj.PayItem IsNot Nothing Then
                                If blockObj.PayItem.ResultBuffer.Equals(selectedPayItems(x - 1).ResultBuffer()) Then
                                    UpstreamSelectedBlock = blockObj
                                End If
                            End If
                        Next
                    End If
                Case 3 ' downstream block index
                    If selectedPayItems(x - 1) IsNot Nothing Then
                        For Each blockObj As Block In DownstreamBlockCollection
                            If blockObj.PayItem IsNot Nothing Then
                                If blockObj.PayItem.ResultBuffer.Equals(selectedPayItems(x - 1).ResultBuffer) Then
                                    DownstreamSelectedBlock = blockObj
                                End If
                            End If
                        Next
                    End If
            End Select
        Next

    End Sub

    ''' <summary>
    ''' Handles loading the form
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub DrawBlockGroupForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' Load Scales
            Scales.GetAnnotationScales()

            'Check to see if there are any blocks loaded and try to default to the first in the list
            If CenterBlockCollection.Count > 0 Then

                'Try loading in data for the block
                Dim centerBlock As Block = FillCenterBlockDropDown(CenterBlockCollection)
                ' Get the alignment of the block
                selAlignment = centerBlock.GetAlignment

                ' When the block has no alignment, the station and buffer boxes keep their
                ' designer values.
                If Not IsNothing(selAlignment) Then
                    ' Populate the UI with the default curve and start and end points if 
                    ' one is found
                    CurveEntity = selAlignment
                    ' The alignment is cast to Entity so it can be highlighted in the drawing
                    ' while the form is open.
                    DirectCast(CurveEntity, Autodesk.AutoCAD.DatabaseServices.Entity).Highlight()
                    LabelEntitySelected.Text = selAlignment.Name
                    ' The custom format puts a literal plus sign among the integer digits, so
                    ' 1234.5 shows as "12+34.50" and 50 as "00+50.00". The exact point goes in the
                    ' Tag, and the text is only for display.
                    TextBoxBeginPoint.Text = selAlignment.StartingStation.ToString("00+00.00")
                    TextBoxBeginPoint.Tag = selAlignment.StartPoint
                    TextBoxEndPoint.Text = selAlignment.EndingStation.ToString("00+00.00")
                    TextBoxEndPoint.Tag = selAlignment.EndPoint
                    ' The Double 0.0 is converted to the text "0" when it is assigned.
                    TextBoxBeginPointBufferDistance.Text = 0.0
                    TextBoxEndPointBufferDistance.Text = 0.0
                End If

            End If
            If UpstreamBlockCollection.Count > 0 Then
                FillUpstreamBlockDropDown(UpstreamBlockCollection)
                ' Checking the box raises CheckedChanged, which enables the upstream controls and
                ' also fills the spacing and justification lists before they are filled below.
                CheckboxEnableUpstreamBlock.Checked = True
            End If
            If DownstreamBlockCollection.Count > 0 Then
                FillDownstreamBlockDropDown(DownstreamBlockCollection)
                ' Checking the box raises the downstream CheckedChanged handler, the same as for
                ' the upstream row.
                CheckboxEnableDownstreamBlock.Checked = True
            End If

            ' Save the original text box colors
            defaultTextBoxForeColor = TextBoxUpstreamBlockOffset.ForeColor

            ' These colors are read once from the upstream offset box and kept as the default text
            ' box colors.
            defaultTextBoxBackColor = TextBoxUpstreamBlockOffset.BackColor


            FillUpstreamPlacementDropDown()
            FillDownstreamPlacementDropDown()
            FillElementDropDown()
            FillSpacingDropDown()
            FillAngleDropDown()
            FillJustificationBlockDropdownList()
            FillJustificationPlacementDropdownList()
            FillAssociatedAlignmentDropDownList()

            ' Monitor document deactivation
            AddHandler Application.DocumentManager.DocumentToBeDeactivated, AddressOf MonitorDoc_DocumentToBeDeactivated
            ' These handlers are registered last inside the Try, so a failure earlier in the load
            ' leaves them unattached.
            AddHandler Application.DocumentManager.DocumentToBeDestroyed, AddressOf MonitorDoc_DocumentToBeDestroyed

            AddHandler Application.DocumentManager.DocumentActivated, AddressOf MonitorDoc_DocumentActivated

            Me.BringToFront()

        Catch ex As System.Exception
            ' A load failure is reported, but the form stays open, and everything after the
            ' failing step is skipped.
            MessageBox.Show("Unable to load draw block group tool: " + ex.Message, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Sub

    Private Sub DrawBlockGroupForm_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        CleanUpDoc()
        LabelEntitySelected.Text = ""
        If Not CurveEntity Is Nothing Then
            CurveEntity.Dispose()
            CurveEntity = Nothing

        End If
        If ent IsNot Nothing Then
            ' Unhighlight has to come before Dispose, because the entity cannot be used once it is
            ' disposed.
            ent.Unhighlight()
            ent.Dispose()
        End If

        ' The flag is cleared so it no longer reports this window as open.
        Commands.IsWindowRunning = False

        ' Remove doc handlers
        RemoveHandler Application.DocumentManager.DocumentToBeDeactivated, AddressOf MonitorDoc_DocumentToBeDeactivated
        RemoveHandler Application.DocumentManager.DocumentToBeDestroyed, AddressOf MonitorDoc_DocumentToBeDestroyed
        RemoveHandler Application.DocumentManager.DocumentActivated, AddressOf MonitorDoc_DocumentActivated

    End Sub

#End Region

#Region " Datafields "

    Dim settings As New AppSettings
    ''' <summary>
    ''' The collections start out empty, so the Count checks in Load work with the parameterless
    ''' constructor or with Nothing slots.
    ''' </summary>
    Dim UpstreamBlockCollection As New Blocks
    Dim CenterBlockCollection As New Blocks
    Dim DownstreamBlockCollection As New Blocks
#End Region

#Region " Properties "

    ''' <summary>
    ''' Gets the collection of all blocks
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property AllBlocksCollection() As New Blocks

#End Region

#Region " Methods "


    ''' <summary>
    ''' Refresh the alignment combo box list from the database
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub FillAssociatedAlignmentDropDownList() Handles ButtonRefreshAlignments.Click
        Try
            ' The DataSource has to be cleared before Items.Clear, because Windows Forms does not
            ' allow changes to Items while a data source is bound.
            ComboBoxAssociateAlignment.DataSource = Nothing
            ComboBoxAssociateAlignment.Items.Clear()
            ComboBoxAssociateAlignment.DataSource = GetListOfAlignmentNames()
            ' Index 0 is always there, because the list always starts with "None".
            ComboBoxAssociateAlignment.SelectedIndex = 0

            If selAlignment IsNot Nothing Then
                ' Set the selected item if its not nothing, if it is nothing
                ' The "None" is automatically selected because its set to the first item in the list
                For Each al As String In ComboBoxAssociateAlignment.Items
                    ' The names are compared ignoring case. Because the loop does not stop, the
                    ' last entry that matches is the one left selected.
                    If String.Equals(al, selAlignment.Name, StringComparison.CurrentCultureIgnoreCase) Then
                        ComboBoxAssociateAlignment.SelectedItem = al

                    End If

                Next
            End If

        Catch ex As System.Exception
            MessageBox.Show("Could not load alignment names", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub

    ''' <summary>
    ''' Gets a list of the alignment names in the current open Civil3D drawing
    ''' </summary>
    ''' <returns>The alignment names, with "None" first</returns>
    ''' <remarks></remarks>
    Public Shared Function GetListOfAlignmentNames() As List(Of String)
        ' This needs an active document; with none open it throws, and the caller's Catch reports
        ' it.
        Dim acDb As Database = Application.DocumentManager.MdiActiveDocument.Database
        Dim acCurDb As CivilDocument = CivilApplication.ActiveDocument
        GetListOfAlignmentNames = New List(Of String)

        GetListOfAlignmentNames.Add("None")

        ' Alignments are only opened for read here, so disposing the transaction without a commit
        ' changes nothing.
        Using acTrans As Transaction = acDb.TransactionManager.StartTransaction

            Dim alignIds As ObjectIdCollection = acCurDb.GetAlignmentIds()


            For Each alignId As ObjectId In alignIds
                Dim alignInst As Alignment = DirectCast(acTrans.GetObject(alignId, OpenMode.ForRead), Alignment)

                GetListOfAlignmentNames.Add(alignInst.Name)
            Next

        End Using
    End Function

    ''' <summary>
    ''' Gets the specified alignment by name
    ''' </summary>
    ''' <param name="name">The name of the  alignment</param>
    ''' <returns>The alignment object if found, or nothing</returns>
    ''' <remarks></remarks>
    Public Shared Function GetAlignmentByName(ByVal name As String) As Alignment
        Dim acDb As Database = Application.DocumentManager.MdiActiveDocument.Database

        Dim foundAlignment As Alignment = Nothing
        Dim foundId As ObjectId = ObjectId.Null
        ' Start a transaction
        Using acTrans As Transaction = acDb.TransactionManager.StartTransaction

            Dim acCurDb As CivilDocument = CivilApplication.ActiveDocument

            Dim alignIds As ObjectIdCollection = acCurDb.GetAlignmentIds()

            For Each alignId As ObjectId In alignIds
                Dim alignInst As Alignment = DirectCast(acTrans.GetObject(alignId, OpenMode.ForRead), Alignment)

                ' Case is ignored through ToLower. The first alignment that matches is returned,
                ' and "None" gives Nothing unless an alignment really has that name.
                If name.ToLower = alignInst.Name.ToLower Then
                    foundId = alignId
                    Exit For
                End If
            Next

            ' The transaction is committed even when no alignment was found.
            acTrans.Commit()
        End Using

        ' Objects of the committed transaction are closed, so the alignment is opened again for
        ' read outside it; the caller disposes it to close it.
        If Not foundId.IsNull Then
            foundAlignment = CType(foundId.Open(OpenMode.ForRead), Alignment)
        End If

        GetAlignmentByName = foundAlignment
    End Function

#End Region

    Private Sub CheckboxEnableUpstreamBlock_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckboxEnableUpstreamBlock.CheckedChanged
        ' Enable or Disable Upstream Block
        If CheckboxEnableUpstreamBlock.Checked = True Then
            DropDownUpstreamBlock.Enabled = True
            TextBoxUpstreamBlockOffset.Enabled = True
            TextBoxUpstreamBlockSpacing.Enabled = True
            PictureBoxUpstreamBlock.Enabled = True
            DropDownUpstreamBlockPlacement.Enabled = True
            ButtonBrowseForUpstreamBlock.Enabled = True
            PictureBoxUpstreamBlock.Image = GetBlockImage(DropDownUpstreamBlock, DropDownUpstreamBlock.SelectedItem)
        Else
            DropDownUpstreamBlock.Enabled = False
            TextBoxUpstreamBlockOffset.Enabled = False
            TextBoxUpstreamBlockSpacing.Enabled = False
            PictureBoxUpstreamBlock.Enabled = False
            DropDownUpstreamBlockPlacement.Enabled = False
            ButtonBrowseForUpstreamBlock.Enabled = False
            ' With the row turned off, the preview is cleared rather than left showing the last
            ' block.
            PictureBoxUpstreamBlock.Image = Nothing
        End If
        ' Both lists are rebuilt in either state, so they are refreshed every time the upstream
        ' row is turned on or off.
        FillSpacingDropDown()
        FillJustificationBlockDropdownList()

    End Sub

End Class
#End Region
