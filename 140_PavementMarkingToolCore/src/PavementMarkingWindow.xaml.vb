' Hosts a WPF window inside AutoCAD that shows one of three marking controls (striping,
' separation, diverge) in GridContent and keeps a shared ObjectIdCollection of curves that
' CleanUpDoc erases from the active drawing. The constructors store the given pay items in Shared
' fields, and Loaded uses them to build the first striping control, sets the button opacities and
' subscribes to three DocumentManager events. Escape, document deactivation or destruction,
' Unloaded and Closing each erase the tracked curves. Document events also reset the current
' control. Closing removes the document handlers. initSettings runs in every constructor, and
' AddPavementMarkingHistory keeps four most-recent-first pay item lists in the Shared settings,
' which Unloaded saves.
Imports System.Windows
Imports System.ComponentModel
Imports Autodesk.AutoCAD.ApplicationServices
Imports System.Windows.Input
Imports System.Windows.Shapes
Imports TalvoVioCore
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports PayItemDataBase

Public Class PavementMarkingWindow
    Inherits Window

    'Store related information.
    Public Structure ExternalElement
        Dim id As ObjectId
        Dim docName As String
    End Structure
    ''' <summary>
    ''' Ids of curves that CleanUpDoc erases. It is Shared, so every window instance and both Shared
    ''' CleanUpDoc overloads work on the same collection.
    ''' </summary>
    Public Shared ExternalCollection As New ObjectIdCollection
    ''' <summary>
    ''' Set from the dbPath constructor argument. It stays empty when the parameterless constructor
    ''' is used.
    ''' </summary>
    Public payItmDBPath As String = String.Empty

    ''' <summary>
    ''' Leaves mainPayItem and secondaryPayItem as they are. Because those fields are Shared, a
    ''' window built this way shows whatever pay item an earlier constructor stored, unless Unloaded
    ''' has since cleared mainPayItem.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        'Init the settings
        initSettings()

    End Sub
    ''' <summary>
    ''' Stores one pay item and clears the secondary one, so Loaded builds a striping control from a
    ''' single item.
    ''' </summary>
    Public Sub New(dbPath As String, payItem As Payitem, markType As Integer)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        'Init the settings
        initSettings()
        payItmDBPath = dbPath
        mainPayItem = payItem
        secondaryPayItem = Nothing
    End Sub
    ''' <summary>
    ''' Stores both pay items, so Loaded passes the pair to the two-item StripingControl
    ''' constructor.
    ''' </summary>
    Public Sub New(dbPath As String, payItem1 As Payitem, payItem2 As Payitem, markType As Integer)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        'Init the settings
        initSettings()
        payItmDBPath = dbPath
        mainPayItem = payItem1
        secondaryPayItem = payItem2
    End Sub

    Public Property MyTitle As String
    ''' <summary>
    ''' Shared rather than per instance, so the window constructed last decides which pay item every
    ''' Load method forces.
    ''' </summary>
    Public Shared mainPayItem As Payitem = Nothing
    Public Shared secondaryPayItem As Payitem = Nothing
    ''' <summary>
    ''' Replaced with a new AppSettings by each initSettings call. Each new window therefore reloads
    ''' history from LoadSettings.
    ''' </summary>
    Public Shared settings As AppSettings

    Enum MarkingType
        Striping 'Solid
        Separation 'Dashed
        Chevrons 'Zig Zags
    End Enum

    Private Sub frm_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        'Handles the escape key being pressed to mimic its functionality
        'In AutoCAD without an MFC event triggering
        Try
            ' Erases every tracked curve and then clears the current control's state.
            ' UnHighlightElement reads child 0 of GridContent, so it needs a control already
            ' loaded. Any exception is absorbed by the empty Catch.
            If e.Key = Key.Escape Then
                CleanUpDoc()
                UnHighlightElement()
            End If
        Catch ex As System.Exception

        End Try
    End Sub
    ''' <summary>
    ''' ButtonStatus runs before LoadStriping, so it only sees the children GridContent already
    ''' holds at this point. Setting DataContext to Me lets bindings in the XAML resolve against
    ''' this window's properties, such as MyTitle.
    ''' </summary>
    Private Sub PavementMarkingWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Me.Activate()
        Me.ButtonStatus()
        Me.DataContext = Me

        'Set the title of the window.
        Me.MyTitle = "PELTELIN Pavement Marking Tool - v" & My.Application.Info.Version.ToString

        'load the Striping window.
        If mainPayItem IsNot Nothing Then
            ' Both branches reach the same control. LoadStriping replaces pi with mainPayItem
            ' whenever mainPayItem is set, and it uses pi2 only when pi is not Nothing.
            If secondaryPayItem IsNot Nothing Then
                Me.LoadStriping(mainPayItem, secondaryPayItem)
            Else
                Me.LoadStriping(mainPayItem, Nothing)

            End If
        Else
            Me.LoadStriping()

        End If

        'add Mdi Handlers.
        AddHandler Core.Application.DocumentManager.DocumentBecameCurrent,
            AddressOf MonitorDoc_DocumentBecameCurrent
        ' These subscriptions are matched by RemoveHandlers, which the Closing handler calls. They
        ' must name the same methods on the same instance, or the removal will not match.
        AddHandler Core.Application.DocumentManager.DocumentToBeDeactivated,
            AddressOf MonitorDoc_DocumentToBeDeactivated
        AddHandler Core.Application.DocumentManager.DocumentToBeDestroyed,
            AddressOf MonitorDoc_DocumentToBeDestroyed
    End Sub

    Private Sub PavementMarkingWindow_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        'Unload windows.
        Try
            ' Only the main pay item is cleared here. secondaryPayItem keeps its value for the
            ' next window.
            mainPayItem = Nothing

            If ExternalCollection IsNot Nothing And ExternalCollection.Count > 0 Then
                Me.CleanUpDoc()
            End If
            Commands.IsWindowRunning = False
            ' Persists the history lists filled by initSettings and updated through
            ' AddPavementMarkingHistory.
            settings.SaveSettings()

        Catch ex As System.Exception

        End Try
    End Sub

#Region "Buttons"
    ''' <summary>
    ''' Each button discards the current control and builds a fresh one. The Load methods use
    ''' mainPayItem whenever it is set.
    ''' </summary>
    Private Sub ButtonStriping_Click(sender As Object, e As RoutedEventArgs)
        Me.LoadStriping()
    End Sub
    Private Sub ButtonSeparation_Click(sender As Object, e As RoutedEventArgs)
        Me.LoadSeparation()
    End Sub
    Private Sub ButtonDiverge_Click(sender As Object, e As RoutedEventArgs)
        Me.LoadDiverge()
    End Sub

    ''' <summary>
    ''' Hovering raises the button to full opacity. In this window only ButtonStatus sets opacities
    ''' back to 0.5.
    ''' </summary>
    Private Sub ButtonStriping_MouseEnter(sender As Object, e As MouseEventArgs)
        ButtonStriping.Opacity = 1
    End Sub
    Private Sub ButtonSeparation_MouseEnter(sender As Object, e As MouseEventArgs)
        ButtonSeparation.Opacity = 1
    End Sub
    Private Sub ButtonDiverge_MouseEnter(sender As Object, e As MouseEventArgs)
        ButtonDiverge.Opacity = 1
    End Sub
    ''' <summary>
    ''' Compares type names in lower case. If GridContent held several matching controls, the last
    ''' one in the loop would decide the opacities.
    ''' </summary>
    Private Sub ButtonStatus()
        'Tests to see what control to highlight in the left panel.
        For Each item As UIElement In GridContent.Children
            Dim result = item.GetType()
            If result.Name.ToLower = "stripingcontrol" Then
                ButtonStriping.Opacity = 1
                ButtonDiverge.Opacity = 0.5
                ButtonSeparation.Opacity = 0.5

            ElseIf result.Name.ToLower = "divergecontrol" Then
                ButtonStriping.Opacity = 0.5
                ButtonDiverge.Opacity = 1
                ButtonSeparation.Opacity = 0.5

            ElseIf result.Name.ToLower = "separationcontrol" Then
                ButtonStriping.Opacity = 0.5
                ButtonDiverge.Opacity = 0.5
                ButtonSeparation.Opacity = 1
            End If
        Next
    End Sub

#End Region

#Region "Database Modification"
    ''' <summary>
    ''' Locks the active document because the modeless window changes the database outside a
    ''' command. Each curve is opened ForRead, upgraded, erased, and then everything is committed
    ''' once. The collection is cleared even when it was empty. If an exception is thrown, Clear is
    ''' skipped and the ids stay in the collection.
    ''' </summary>
    Public Shared Sub CleanUpDoc()
        'All functions that will cleanup the Autocad Database when stuff is done.
        'This will cleanup everything, not just for a certain Id sent.

        Try
            'This whole if statement was to clean everything up. Not just for a single ObjectId linestring.
            If ExternalCollection IsNot Nothing Then
                If ExternalCollection.Count > 0 Then
                    Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument
                    Dim db As Database = doc.Database
                    Using docLock As DocumentLock = doc.LockDocument
                        Using t As Transaction = doc.TransactionManager.StartTransaction()
                            For Each id As ObjectId In ExternalCollection
                                ' Skips ids that are already erased, for example by undo or by the
                                ' user, because opening an erased object would throw.
                                If id.IsErased Then Continue For
                                ' Casting to Curve means a tracked id for a non-curve entity
                                ' throws and ends the cleanup at that point. The transaction is
                                ' then not committed.
                                Dim line As Curve = t.GetObject(id, OpenMode.ForRead)
                                line.UpgradeOpen()
                                line.Erase()
                                line.Dispose()
                            Next
                            t.Commit()
                        End Using
                    End Using
                End If
                ExternalCollection.Clear()
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            System.Windows.Forms.MessageBox.Show("Error trying to clean up document: " & ex.Message, "ERROR", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("Error trying to clean up document: " & ex.Message, "ERROR", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Erases only the curve whose id equals the argument and removes that id from the collection.
    ''' Other tracked curves are left in place. Unlike the parameterless overload, it does not check
    ''' IsErased.
    ''' </summary>
    Public Shared Sub CleanUpDoc(id As ObjectId)
        'User selects escape.

        Try
            If ExternalCollection.Count > 0 Then
                Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument
                Dim db As Database = doc.Database
                Using docLock As DocumentLock = doc.LockDocument
                    Using t As Transaction = doc.TransactionManager.StartTransaction()
                        For Each pId As ObjectId In ExternalCollection
                            If id = pId Then
                                Dim line As Curve = t.GetObject(pId, OpenMode.ForRead)
                                line.UpgradeOpen()
                                line.Erase()
                                line.Dispose()
                                ExternalCollection.Remove(pId)
                            End If
                        Next
                        t.Commit()
                    End Using
                End Using

            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            System.Windows.Forms.MessageBox.Show("Error trying to clean up document: " & ex.Message, "ERROR", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("Error trying to clean up document: " & ex.Message, "ERROR", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

#Region "Load Content"
    Private Sub LoadStriping(Optional pi As Payitem = Nothing, Optional pi2 As Payitem = Nothing)
        Dim stripingCtl As New StripingControl()
        'We clear the Grid with all the children.
        GridContent.Children.Clear()

        'The pay item if there is one.
        If Me.mainPayItem IsNot Nothing Then
            ' Whenever mainPayItem is set, the control always receives it. For example, if
            ' mainPayItem has Id 5 and pi has Id 7, pi becomes mainPayItem. If pi is Nothing, it
            ' also becomes mainPayItem. Only a pi with the same Id is kept.
            If pi IsNot Nothing Then
                If pi.Attributes.Id <> mainPayItem.Attributes.Id Then
                    pi = mainPayItem
                End If
            Else
                pi = mainPayItem
            End If
        End If
        'We want to load the control with a pay item.
        If pi IsNot Nothing Then
            ' The second pay item is used only when there is a first one. A pi2 passed together
            ' with a Nothing pi is dropped.
            If pi2 IsNot Nothing Then
                stripingCtl = New StripingControl(pi, pi2)
            Else
                stripingCtl = New StripingControl(pi)
            End If
        Else
            stripingCtl = New StripingControl()
        End If
        'Finally we add the control
        GridContent.Children.Add(stripingCtl)
    End Sub

    ''' <summary>
    ''' Follows the same rule as LoadStriping: mainPayItem, if set, overrides the argument unless
    ''' their Ids match.
    ''' </summary>
    Private Sub LoadSeparation(Optional pi As Payitem = Nothing)
        Dim sepCtl As New SeparationControl()
        GridContent.Children.Clear()
        If Me.mainPayItem IsNot Nothing Then
            If pi IsNot Nothing Then
                If pi.Attributes.Id <> mainPayItem.Attributes.Id Then
                    pi = mainPayItem
                End If
            Else
                pi = mainPayItem
            End If
        End If
        'We want to load the control with a pay item.
        If pi IsNot Nothing Then
            sepCtl = New SeparationControl(pi)
        Else
            sepCtl = New SeparationControl()
        End If
        'Finally we add the control
        GridContent.Children.Add(sepCtl)
    End Sub

    ''' <summary>
    ''' Applies the same override rule before building the diverge control. Clearing the grid first
    ''' keeps the current control at index 0, where UnHighlightElement looks for it.
    ''' </summary>
    Private Sub LoadDiverge(Optional pi As Payitem = Nothing)
        Dim divergeCtl As DivergeControl = Nothing
        'We clear the Grid with all the children.
        GridContent.Children.Clear()
        'The pay item if there is one.

        If Me.mainPayItem IsNot Nothing Then
            If pi IsNot Nothing Then
                If pi.Attributes.Id <> mainPayItem.Attributes.Id Then
                    pi = mainPayItem
                End If
            Else
                pi = mainPayItem
            End If
        End If

        'We want to load the control with a pay item.
        If pi IsNot Nothing Then
            divergeCtl = New DivergeControl(pi)
        Else
            divergeCtl = New DivergeControl()
        End If

        'Finally we add the control
        GridContent.Children.Add(divergeCtl)

    End Sub
#End Region

#Region "Payitem History"
    ''' <summary>
    ''' The four lists are created empty before LoadSettings runs, so each history list exists even
    ''' if LoadSettings adds nothing.
    ''' </summary>
    Public Shared Sub initSettings()
        'Reload settings.
        settings = New AppSettings
        settings.InsideStripePayItemHistory = New List(Of PavementMarking)
        settings.OutsideStripePayItemHistory = New List(Of PavementMarking)
        settings.SeperatorPayItemHistory = New List(Of PavementMarking)
        settings.ChevronPayItemHistory = New List(Of PavementMarking)
        settings.LoadSettings()
    End Sub
    ''' <summary>
    ''' Creates settings on first use when no window has run initSettings yet. A history type
    ''' outside the four cases changes nothing.
    ''' </summary>
    Public Shared Sub AddPavementMarkingHistory(histType As AppSettings.HistoryType, pm As PavementMarking)
        'Reset settings.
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
        End Select
    End Sub
    ''' <summary>
    ''' Edits the settings list in place, matching entries by PayitemDisplay. A match at index 0 is
    ''' replaced where it stands. A match further down is removed and pm goes to the front: [A, B,
    ''' C] with pm matching C becomes [pm, A, B]. The Return after a match stops the For Each,
    ''' because the list has just been changed. Without a match, pm goes to the front, and a list of
    ''' exactly ten first drops its last entry, so it stays at ten.
    ''' </summary>
    Private Shared Sub UpdateHistory(history As List(Of PavementMarking), pm As PavementMarking)
        Dim data As List(Of PavementMarking) = history

        If data.Count > 0 Then
            For Each p As PavementMarking In data
                If p.PayitemDisplay.Equals(pm.PayitemDisplay) = True Then
                    Dim item = data.IndexOf(p)
                    If item > 0 Then
                        data.RemoveAt(item)
                        If item > 0 Then item -= 1
                        data.Insert(0, pm)
                    Else
                        data.RemoveAt(item)
                        data.Insert(item, pm)
                    End If
                    Return
                End If
            Next
            If data.Count = 10 Then
                data.RemoveAt(data.Count - 1)
                data.Insert(0, pm)
            Else
                data.Insert(0, pm)
            End If
        Else
            data.Add(pm)
        End If

    End Sub

#End Region

#Region "Clear Tools"
    ''' <summary>
    ''' Needs at least one child in GridContent. Type names are matched with exact case, and any
    ''' other control type is left untouched.
    ''' </summary>
    Private Sub UnHighlightElement()
        'Unhighlights and resets the current control primitive flag showing what current type of face is being modified.
        Dim currentControl As UIElement = GridContent.Children.Item(0)
        Select Case currentControl.GetType.Name
            Case "StripingControl"
                CType(currentControl, StripingControl).StripingControl_Clear()
            Case "SeparationControl"
                CType(currentControl, SeparationControl).SeparationControl_Clear()
            Case "DivergeControl"
                CType(currentControl, DivergeControl).DivergeControl_Clear()
        End Select
    End Sub

    ''' <summary>
    ''' Erases the tracked curves while the outgoing document is still the MDI active one, then
    ''' resets the control and loads a fresh striping control.
    ''' </summary>
    Private Sub MonitorDoc_DocumentToBeDeactivated(ByVal sender As Object,
                                        ByVal e As DocumentCollectionEventArgs)
        CleanUpDoc()
        UnHighlightElement()
        LoadStriping()

    End Sub

    ''' <summary>
    ''' Follows the same order as deactivation, so curves are erased before the drawing goes away.
    ''' </summary>
    Private Sub MonitorDoc_DocumentToBeDestroyed(ByVal sender As Object,
                                        ByVal e As DocumentCollectionEventArgs)
        CleanUpDoc()
        UnHighlightElement()
        LoadStriping()

    End Sub

    ''' <summary>
    ''' Only reloads the striping control. Curves were already erased when the previous document was
    ''' deactivated.
    ''' </summary>
    Private Sub MonitorDoc_DocumentBecameCurrent(ByVal sender As Object,
                                        ByVal e As DocumentCollectionEventArgs)
        LoadStriping()

    End Sub

    ''' <summary>
    ''' Erases the remaining curves and detaches the document handlers, so a closed window no longer
    ''' reacts to document events.
    ''' </summary>
    Private Sub PavementMarkingWindow_Closing(sender As Object, e As CancelEventArgs) Handles MyBase.Closing, Me.Closing
        CleanUpDoc()
        RemoveHandlers()
    End Sub
    Private Sub RemoveHandlers()
        'Stops handlers from closing windows and unloading controls.
        RemoveHandler Core.Application.DocumentManager.DocumentToBeDeactivated,
        AddressOf MonitorDoc_DocumentToBeDeactivated
        RemoveHandler Core.Application.DocumentManager.DocumentToBeDestroyed,
        AddressOf MonitorDoc_DocumentToBeDestroyed
        RemoveHandler Core.Application.DocumentManager.DocumentBecameCurrent,
        AddressOf MonitorDoc_DocumentBecameCurrent
    End Sub

#End Region

End Class
