' Hosts a pavement-marking panel in an AutoCAD WPF window, swapping a striping, separation or
' diverge control into GridContent and wiring it to pay items passed in at construction. Shared
' state ties the pieces together: ExternalCollection holds ids of curves that the CleanUpDoc
' overloads erase from the active drawing, and settings holds per-marking pay-item history lists
' that UpdateHistory keeps in most-recent-first order. Loading subscribes to document-manager
' events so that temporary curves are erased and the panel reset before a drawing loses focus.
' Closing unsubscribes those handlers, and unloading saves the settings.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports TalvoVio
Imports System.Windows.Controls.Control
Imports System.Windows.Input
Imports PayItemDataBase

Public Class MarkingToolWindow
    ''' <summary>
    ''' Kept on the instance, unlike the shared pay items, so each window has its own value.
    ''' </summary>
    Public payItmDBPath As String = String.Empty

    ''' <summary>
    ''' Shared across every window instance; CleanUpDoc casts each id in it to Curve, so only curve
    ''' ids belong here.
    ''' </summary>
    Public Shared ExternalCollection As New ObjectIdCollection
    Public Shared settings As AppSettings
    ''' <summary>
    ''' Shared and overwritten by each constructor, so the most recently built window decides which
    ''' pay item LoadStriping, LoadSeparation and LoadDiverge force.
    ''' </summary>
    Public Shared mainPayItem As Payitem = Nothing
    Public Shared secondaryPayItem As Payitem = Nothing

    Public Structure ExternalElement
        Dim id As ObjectId
        Dim docName As String
    End Structure

    Private _myTitle As String
    Public Enum MarkingType
        Striping
        Separation
        Chevrons
    End Enum

    ''' <summary>
    ''' Exposed for binding; the Loaded handler sets DataContext to the window before assigning it.
    ''' </summary>
    Public Property MyTitle() As String
        Get
            Return _myTitle
        End Get
        Set(ByVal value As String)
            _myTitle = value
        End Set
    End Property

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Every constructor reloads settings, replacing any shared history lists already in
        ' memory.
        Call initSettings()
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub New(ByVal dbPath As String, ByVal payItem As Payitem, ByVal markType As Integer)
        ' This call is required by the designer.
        InitializeComponent()
        Call initSettings()
        'Add any initialization after the InitializeComponent() call.
        payItmDBPath = dbPath
        mainPayItem = payItem
        ' Cleared explicitly because the field is shared and may still hold a value from an
        ' earlier window.
        secondaryPayItem = Nothing

    End Sub
    Public Sub New(ByVal dbPath As String, ByVal payItem1 As Payitem, payItem2 As Payitem, ByVal markType As Integer)
        ' This call is required by the designer.
        InitializeComponent()
        Call initSettings()
        'Add any initialization after the InitializeComponent() call.
        payItmDBPath = dbPath
        mainPayItem = payItem1
        secondaryPayItem = payItem2

    End Sub

    ''' <summary>
    ''' Escape first erases the temporary curves, then asks the active control to clear its own
    ''' state; any exception is swallowed so a key press never escapes as an error.
    ''' </summary>
    Private Sub frm_KeyUp(ByVal sender As Object, ByVal e As Windows.Input.KeyEventArgs) Handles Me.KeyUp
        Try
            If e.Key = Key.Escape Then
                CleanUpDoc()
                Call UnHighlightElement()
            End If
        Catch ex As System.Exception

        End Try
    End Sub

#Region "Peforms Setup of the Window"

    Private Sub PavementMarkingWindow_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        Activate()
        ' Works from whatever is in GridContent at this moment, before LoadStriping replaces the
        ' children.
        Call ButtonStatus()
        Me.DataContext = Me
        ' Built from the assembly version, so the title follows the build without edits here.
        Me.MyTitle = "PELTELIN Pavement Marking Tool - v" + My.Application.Info.Version.ToString

        ' Both nested branches pass the same values, so this is equivalent to
        ' LoadStriping(mainPayItem, secondaryPayItem).
        If mainPayItem IsNot Nothing Then
            If secondaryPayItem IsNot Nothing Then
                Call LoadStriping(mainPayItem, secondaryPayItem)
            Else
                Call LoadStriping(mainPayItem, Nothing)
            End If

        Else
            Call LoadStriping(Nothing, Nothing)

        End If


        '' monitor the open documents
        AddHandler Core.Application.DocumentManager.DocumentBecameCurrent, AddressOf MonitorDoc_DocumentBecameCurrent
        AddHandler Core.Application.DocumentManager.DocumentToBeDeactivated, AddressOf MonitorDoc_DocumentToBeDeactivated
        AddHandler Core.Application.DocumentManager.DocumentToBeDestroyed, AddressOf MonitorDoc_DocumentToBeDestroyed

    End Sub

    Private Sub PavementMarkingWindow_Unloaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Unloaded
        Try

            ' Only the main pay item is cleared; secondaryPayItem keeps its shared value.
            mainPayItem = Nothing

            If ExternalCollection IsNot Nothing And ExternalCollection.Count > 0 Then
                CleanUpDoc()
            End If

            Commands.IsWindowRunning = False

            ' Persists the history lists built up through AddPavementMarkingHistory.
            settings.SaveSettings()
        Catch ex As System.Exception

        End Try
    End Sub

#End Region

#Region "User Clicked a Button Event"

    Private Sub ButtonStriping_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Call LoadStriping()
    End Sub

    Private Sub ButtonSeparation_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Call LoadSeparation()
    End Sub

    Private Sub ButtonDiverge_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Call LoadDiverge()
    End Sub

#End Region

#Region "User Has Mouse Over the Button"

    Private Sub ButtonStriping_MouseEnter(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs)
        ButtonStriping.Opacity = 1.0
    End Sub

    Private Sub ButtonSeparation_MouseEnter(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs)
        ButtonSeparation.Opacity = 1.0
    End Sub

    Private Sub ButtonDiverge_MouseEnter(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs)
        ButtonDiverge.Opacity = 1.0
    End Sub

#End Region

    ''' <summary>
    ''' Compares type names case-insensitively and dims the other two buttons; if several children
    ''' match, the last one decides the opacities.
    ''' </summary>
    Private Sub ButtonStatus()
        For Each item As System.Windows.UIElement In GridContent.Children
            Dim itemType As Type = item.GetType
            If itemType.Name.ToLower = "stripingcontrol" Then
                ButtonStriping.Opacity = 1.0
                ButtonDiverge.Opacity = 0.5
                ButtonSeparation.Opacity = 0.5
            ElseIf itemType.Name.ToLower = "divergecontrol" Then
                ButtonStriping.Opacity = 0.5
                ButtonDiverge.Opacity = 1.0
                ButtonSeparation.Opacity = 0.5
            ElseIf itemType.Name.ToLower = "separationcontrol" Then
                ButtonStriping.Opacity = 0.5
                ButtonDiverge.Opacity = 0.5
                ButtonSeparation.Opacity = 1.0
            End If
        Next
    End Sub


    ''' <summary>
    ''' Erases every recorded curve in the active drawing inside one transaction, skipping ids
    ''' already erased, and then empties the collection. The document lock is needed because the
    ''' window is modeless and edits the database outside a command. If anything throws, a message
    ''' is shown and Clear is skipped, so the ids remain for a later attempt.
    ''' </summary>
    Public Shared Sub CleanUpDoc()
        Try
            Dim doc As Document
            Dim db As Database

            If ExternalCollection IsNot Nothing Then
                If ExternalCollection.Count > 0 Then
                    doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
                    db = doc.Database

                    Using doc.LockDocument
                        Using tr As Transaction = doc.TransactionManager.StartTransaction
                            For Each selectedId As ObjectId In ExternalCollection
                                If selectedId.IsErased Then Continue For
                                Dim curve As Curve = tr.GetObject(selectedId, OpenMode.ForRead)

                                ' Opened for read and upgraded only just before Erase.
                                curve.UpgradeOpen()
                                curve.Erase()
                                curve.Dispose()
                            Next
                            tr.Commit()
                        End Using
                    End Using

                End If
                ExternalCollection.Clear()
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            System.Windows.Forms.MessageBox.Show("Error trying to clean up document: " & ex.Message, "ERROR", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        Catch exx As System.Exception
            System.Windows.Forms.MessageBox.Show("Error trying to clean up document: " & exx.Message, "ERROR", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Erases only the curve whose id matches, within the same lock-and-transaction pattern as the
    ''' parameterless overload; no null check on the collection is made here.
    ''' </summary>
    Public Shared Sub CleanUpDoc(ByVal id As ObjectId)
        Try
            Dim doc As Document
            Dim db As Database

            If ExternalCollection.Count > 0 Then
                doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
                db = doc.Database

                Using doc.LockDocument
                    Using tr As Transaction = doc.TransactionManager.StartTransaction
                        For Each selectedId As ObjectId In ExternalCollection
                            If id = selectedId Then
                                Dim curve As Curve = tr.GetObject(selectedId, OpenMode.ForRead)
                                curve.UpgradeOpen()
                                curve.Erase()
                                curve.Dispose()
                                ExternalCollection.Remove(selectedId)
                            End If
                        Next
                        tr.Commit()
                    End Using
                End Using

            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            System.Windows.Forms.MessageBox.Show("Error trying to clean up document: " & ex.Message, "ERROR", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        Catch exx As System.Exception
            System.Windows.Forms.MessageBox.Show("Error trying to clean up document: " & exx.Message, "ERROR", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' When a main pay item exists, it always wins: a missing pi or one with a different
    ''' Attributes.Id is replaced by it. For example, a call with no arguments after constructing
    ''' with item A shows A. pi2 is passed through unchanged, so calls without it drop any secondary
    ''' item.
    ''' </summary>
    Private Sub LoadStriping(Optional pi As Payitem = Nothing, Optional pi2 As Payitem = Nothing)
        Dim striping As New StripingControl

        ' The panel shows only one control at a time, and UnHighlightElement relies on it being
        ' child 0.
        GridContent.Children.Clear()

        If mainPayItem IsNot Nothing Then

            If pi IsNot Nothing Then

                If pi.Attributes.Id <> mainPayItem.Attributes.Id Then
                    pi = mainPayItem
                End If

            Else
                pi = mainPayItem
            End If

        End If

        If pi IsNot Nothing Then

            If pi2 IsNot Nothing Then
                striping = New StripingControl(pi, pi2)
            Else
                striping = New StripingControl(pi)

            End If
        Else
            striping = New StripingControl()
        End If

        Call GridContent.Children.Add(striping)
    End Sub
    ''' <summary>
    ''' Same pay-item override rule as LoadStriping, with no secondary item.
    ''' </summary>
    Private Sub LoadSeparation(Optional pi As Payitem = Nothing)
        Dim separation As New SeparationControl
        GridContent.Children.Clear()

        If mainPayItem IsNot Nothing Then

            If pi IsNot Nothing Then

                If pi.Attributes.Id <> mainPayItem.Attributes.Id Then
                    pi = mainPayItem
                End If

            Else
                pi = mainPayItem
            End If

        End If

        If pi IsNot Nothing Then
            separation = New SeparationControl(pi)
        Else
            separation = New SeparationControl()
        End If

        Call GridContent.Children.Add(separation)
    End Sub
    ''' <summary>
    ''' Same pay-item override rule as LoadStriping, with no secondary item.
    ''' </summary>
    Private Sub LoadDiverge(Optional pi As Payitem = Nothing)

        Dim diverge As DivergeControl = Nothing
        GridContent.Children.Clear()


        If mainPayItem IsNot Nothing Then

            If pi IsNot Nothing Then

                If pi.Attributes.Id <> mainPayItem.Attributes.Id Then
                    pi = mainPayItem
                End If

            Else
                pi = mainPayItem
            End If

        End If

        If pi IsNot Nothing Then
            diverge = New DivergeControl(pi)
        Else
            diverge = New DivergeControl()
        End If

        Call GridContent.Children.Add(diverge)
    End Sub

#Region "Date for the histories for each pavement marking"

    ''' <summary>
    ''' The lists are created empty before LoadSettings, so each history exists even when nothing is
    ''' loaded into it.
    ''' </summary>
    Public Shared Sub initSettings()

        settings = New AppSettings()
        settings.InsideStripePayItemHistory = New List(Of PavementMarking)
        settings.OutsideStripePayItemHistory = New List(Of PavementMarking)
        settings.SeperatorPayItemHistory = New List(Of PavementMarking)
        settings.ChevronPayItemHistory = New List(Of PavementMarking)

        settings.LoadSettings()

    End Sub

    ''' <summary>
    ''' Lazily creates settings when no window has done so; history types without a case are
    ''' ignored.
    ''' </summary>
    Public Shared Sub AddPavementMarkingHistory(ByVal histType As AppSettings.HistoryType, ByVal pm As PavementMarking)

        If settings Is Nothing Then
            initSettings()
        End If

        Select Case histType
            Case AppSettings.HistoryType.insidestripe
                UpdateHistory(settings.InsideStripePayItemHistory, pm)
            Case AppSettings.HistoryType.outsidestripe
                UpdateHistory(settings.OutsideStripePayItemHistory, pm)
            Case AppSettings.HistoryType.seperator
                UpdateHistory(settings.SeperatorPayItemHistory, pm)
            Case AppSettings.HistoryType.chevron
                UpdateHistory(settings.ChevronPayItemHistory, pm)
            Case Else
        End Select


    End Sub

    ''' <summary>
    ''' Keeps the list most-recent-first, matching entries by PayitemDisplay. Example: [A,B,C] with
    ''' a new entry matching C gives [new,A,B]; one matching A is replaced in place at index 0. An
    ''' unmatched entry goes to the front, and at exactly 10 entries the last is dropped first,
    ''' keeping the count at 10.
    ''' </summary>
    Private Shared Sub UpdateHistory(ByVal history As List(Of PavementMarking), ByVal pm As PavementMarking)

        If history.Count > 0 Then

            'checks to see if the pay item already exists within the history list
            'if it exists then remove it from the list.

            For Each pm1 In history
                If pm1.PayitemDisplay.Equals(pm.PayitemDisplay) Then
                    Dim ind As Integer = history.IndexOf(pm1)
                    'If it is the first item in the list replace it in place, otherwise move the new one to the top
                    If ind > 0 Then
                        history.RemoveAt(ind)
                        If ind > 0 Then
                            ind = ind - 1
                        End If

                        history.Insert(0, pm)
                    Else
                        history.RemoveAt(ind)
                        history.Insert(ind, pm)
                    End If
                    ' Leaving right after the list changes ends the For Each before the modified
                    ' list could be enumerated again.
                    Exit Sub
                End If
            Next

            'reaches here if the pay item is not in the list of histories. It will insert the pay item at the first of the list and remove
            'any pay items that exceed the MAX (10) allowed.
            If history.Count = 10 Then
                history.RemoveAt(history.Count - 1)
                history.Insert(0, pm)
            Else
                history.Insert(0, pm)
            End If

        Else
            history.Add(pm)

        End If


    End Sub
#End Region

#Region "Un-Highlights any Highlighted Element when tool changed"
    ''' <summary>
    ''' Assumes the panel has a child and dispatches on the exact type name of the first one.
    ''' </summary>
    Private Sub UnHighlightElement()
        'gets the control type

        Dim item As System.Windows.UIElement = GridContent.Children.Item(0)
        Dim typeName As String = item.GetType.Name

        Select Case typeName
            Case "StripingControl"
                CType(item, StripingControl).StripingControl_Clear()
            Case "SeparationControl"
                CType(item, SeparationControl).SeparationControl_Clear()
            Case "DivergeControl"
                CType(item, DivergeControl).DivergeControl_Clear()
        End Select

    End Sub


#End Region

#Region "MonitorDoc"
    ''' <summary>
    ''' Runs while the outgoing drawing is still the MDI-active one, which CleanUpDoc needs to erase
    ''' its curves; the panel is then reset to striping.
    ''' </summary>
    Private Sub MonitorDoc_DocumentToBeDeactivated(sender As Object, e As DocumentCollectionEventArgs)
        CleanUpDoc()
        UnHighlightElement()
        LoadStriping()
    End Sub

    Private Sub MonitorDoc_DocumentToBeDestroyed(sender As Object, e As DocumentCollectionEventArgs)
        CleanUpDoc()
        UnHighlightElement()
        LoadStriping()
    End Sub

    ''' <summary>
    ''' Rebuilds the striping control for the newly current drawing, dropping any secondary pay
    ''' item.
    ''' </summary>
    Private Sub MonitorDoc_DocumentBecameCurrent(sender As Object, e As DocumentCollectionEventArgs)
        LoadStriping()
    End Sub

#End Region

    ''' <summary>
    ''' Erases the temporary curves before the window goes away and detaches the document-manager
    ''' handlers.
    ''' </summary>
    Private Sub PavementMarkingWindow_Closing(sender As Object, e As ComponentModel.CancelEventArgs) Handles Me.Closing, MyBase.Closing
        CleanUpDoc()
        RemoveHandlers()
    End Sub

    Private Sub RemoveHandlers()
        ' Removing by AddressOf on this same instance matches the delegates added in the Loaded
        ' handler.
        RemoveHandler Core.Application.DocumentManager.DocumentBecameCurrent, AddressOf MonitorDoc_DocumentBecameCurrent
        RemoveHandler Core.Application.DocumentManager.DocumentToBeDeactivated, AddressOf MonitorDoc_DocumentToBeDeactivated
        RemoveHandler Core.Application.DocumentManager.DocumentToBeDestroyed, AddressOf MonitorDoc_DocumentToBeDestroyed
    End Sub

End Class
