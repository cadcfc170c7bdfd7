''' <summary>
''' Loads a project index and condenses its sheet list into keysheets, one for each run of sheets
''' that share a sheet order. Within a keysheet, consecutive sheet numbers with the same completion
''' value collapse into one entry. Read drives the work: it deserializes the file, refills the
''' shared component table that maps integer ref ids to titles, then walks the sheets once, flushing
''' each finished run before starting the next keysheet. Arrays grow one slot at a time through
''' ReDim Preserve. Failures are recorded in Error rather than thrown.
''' </summary>
Public Class KeysheetData
    Public Class Component
        Public Sub New()
        End Sub
        'Constructor
        Public Sub New(ByVal cTitle As String, ByVal cRefId As String)
            Me.RefId = cRefId
            Me.Title = cTitle
        End Sub

        '// Data Members (Attributes)
        Private _RefId As String
        Private _Title As String

        '// Object Properties
        Public Property RefId() As Integer
            Get
                Return CInt(_RefId)
            End Get
            Set(ByVal value As Integer)
                _RefId = CStr(value)
            End Set
        End Property

        '*****************************************************************************************************************************************************************
        Public Property Title() As String
            Get
                Return _Title
            End Get
            Set(ByVal value As String)
                _Title = value
            End Set
        End Property
    End Class

    Public Class ReturnStatus
        Public Property Status As ErrLevel = ErrLevel.OK
        Public Property Exceptions As SheetExceptions()
        Public Class SheetExceptions
            Public Sub New(ByVal ex As Exception, ByVal ErrorMessage As String)
                Exception = ex
                Message = ErrorMessage
            End Sub
            Public Property Exception As Exception
            Public Property Message As String = ""
        End Class
        ''' <summary>
        ''' Grows Exceptions by one and fills the last slot; while Exceptions is still Nothing,
        ''' LastIndex gives -1, so the copy is sized to one element at index 0. Status is not
        ''' touched.
        ''' </summary>
        Public Function AddExceptions(ByVal ex As Exception, ByVal message As String) As SheetExceptions
            Dim Excepts() As SheetExceptions = Exceptions
            ReDim Preserve Excepts(LastIndex(Exceptions) + 1)
            Exceptions = Excepts
            Exceptions(LastIndex(Exceptions)) = New SheetExceptions(ex, message)
            Return Exceptions(LastIndex(Exceptions))
        End Function
    End Class
    ''' <summary>
    ''' Shared by all KeysheetData instances, so a Read on any instance replaces the table that
    ''' every CompTitleByRefId call and Sheet.CompTitle sees.
    ''' </summary>
    Private Shared _Components() As Component
    Private _Error As New ReturnStatus
    Private _inputFile As String
    Public Sub LoadComponents(ByVal ProjectComponents() As PROJECTComponentMetadataComponentsComponent)
        For Each Comp As PROJECTComponentMetadataComponentsComponent In ProjectComponents
            AddComponent(New Component(Comp.name, Comp.ref_id))
        Next
    End Sub
    Public Shared Property Components() As Component()
        Get
            Return _Components
        End Get
        Set(ByVal value As Component())
            _Components = value
        End Set
    End Property

    Public Property [Error]() As ReturnStatus
        Get
            Return _Error
        End Get
        Set(ByVal value As ReturnStatus)
            _Error = value
        End Set
    End Property
    Private Function AddComponent(ByVal Comp As Component) As Integer
        Dim compArray As Component()
        compArray = Components
        ReDim Preserve compArray(LastIndex(Components) + 1)
        Components = compArray
        Components(LastIndex(Components)) = Comp
        Return LastIndex(Components)
    End Function
    ''' <summary>
    ''' Linear search in which the first component whose ref id equals Discipline wins, and
    ''' "Unknown" is returned when none matches. The table must already be loaded, because For Each
    ''' over Nothing throws.
    ''' </summary>
    Public Shared Function CompTitleByRefId(ByVal Discipline As Integer) As String
        Dim retval As String = "Unknown"
        For Each Comp As Component In Components
            If Discipline = Val(Comp.RefId) Then
                retval = Comp.Title
                Exit For
            End If
        Next
        Return retval
    End Function
    ''' <summary>
    ''' Case-insensitive substring match against each keysheet's component title; Keysheets must
    ''' already be filled, or the loop throws.
    ''' </summary>
    Public Function inContractSet(ByVal keyname As String) As Boolean
        Dim retval As Boolean = False
        For Each ks As Keysheet In Keysheets
            If InStr(ks.Component.Title, keyname, CompareMethod.Text) > 0 Then
                Return True
            End If
        Next
        Return False
    End Function

    ' Accessory Functions
    '******************************************************************************************************************************************************************************************************************************************************
    Private Shared Function LastIndex(ByVal obj As Object) As Integer
        ' Late-bound Length: a 3-element array gives 2, while Nothing or an object without Length
        ' gives -1, so callers can ReDim to LastIndex + 1 even on an unset array.
        Try
            If obj IsNot Nothing Then
                Return obj.Length - 1
            End If
        Catch
        End Try
        Return -1
    End Function

    ' Keysheets Property
    '******************************************************************************************************************************************************************************************************************************************************
    Public Class Keysheet
        ''' <summary>
        ''' The Component property initializer runs before this body; RefId must be numeric text, or
        ''' the integer conversion throws.
        ''' </summary>
        Public Sub New(ByVal Title As String, ByVal RefId As String)
            Me.Component.RefId = RefId
            Me.Component.Title = Title
        End Sub
        Public Property Component As New Component
        Public Class Sheet
            ''' <summary>
            ''' Val reads the leading number, so "0012" becomes 12 and text with no leading digits
            ''' becomes 0.
            ''' </summary>
            Public Sub New(ByVal ComponentKey As String, ByVal sNumber As String, ByVal sDescription As String)
                CompRefId = Val(ComponentKey)
                Number = sNumber
                Description = sDescription
            End Sub
            Public Property Number As String
            Public Property Description As String
            Public Property CompRefId As Integer
            Public ReadOnly Property CompTitle() As String
                Get
                    Return CompTitleByRefId(CompRefId)
                End Get
            End Property
        End Class
        Public Property Sheets As Sheet()
        ''' <summary>
        ''' Stores a copy of s rather than s itself, sending CompRefId back through the string
        ''' constructor; returns the new entry's index.
        ''' </summary>
        Public Function AddSheet(ByVal s As Sheet) As Integer
            Dim Sheets2() As Sheet
            Sheets2 = Sheets
            ReDim Preserve Sheets2(LastIndex(Sheets) + 1)
            Sheets = Sheets2
            Sheets(LastIndex(Sheets)) = New Sheet(s.CompRefId, s.Number, s.Description)
            Return LastIndex(Sheets)
        End Function
    End Class
    Private _Keysheets() As Keysheet
    Public Property Keysheets() As Keysheet()
        Get
            Return _Keysheets
        End Get
        Set(ByVal value As Keysheet())
            _Keysheets = value
        End Set
    End Property
    ''' <summary>
    ''' CInt needs integer text; the title comes from the shared table, or is "Unknown" when no
    ''' component has that ref id.
    ''' </summary>
    Public Function AddKeysheet(ByVal Ref_id As String) As Keysheet
        Dim sheetArray() As Keysheet
        sheetArray = Me.Keysheets
        ReDim Preserve sheetArray(LastIndex(Me.Keysheets) + 1)
        Me.Keysheets = sheetArray
        Me.Keysheets(LastIndex(Me.Keysheets)) = New Keysheet(CompTitleByRefId(CInt(Ref_id)), Ref_id)
        Return Me.Keysheets(LastIndex(Me.Keysheets))
    End Function
    ''' <summary>
    ''' Returns Me in every case; the first three stages stop early as Critical, so callers must
    ''' check Error.Status.
    ''' </summary>
    Public Function Read(ByVal ProjectIndex_XML As String) As KeysheetData
        Dim currentNum As String, lastNum As String
        Dim currKeysheet As Keysheet
        Dim dsgn As New PELTELINProjectIndex
        Dim lastSheet As PROJECTFileSheetInfoSheetInfo ' last sheet read
        Dim compList As New SortedList
        Try
            dsgn = PELTELINProjectIndex.Read(ProjectIndex_XML)
        Catch ex As Exception
            [Error].Status = ErrLevel.Critical
            [Error].AddExceptions(ex, "Failed to deserialize index data.")
            Return Me
        End Try
        Try
            Components = Nothing
            LoadComponents(dsgn.ComponentMetadata.Components)
        Catch ex As Exception
            [Error].Status = ErrLevel.Critical
            [Error].AddExceptions(ex, "Failed to extract components from index data.")
            Return Me
        End Try
        Try
            For Each compObj As PROJECTComponentMetadataComponentsComponent In dsgn.ComponentMetadata.Components
                ' Keys are ref ids padded to four digits, for example "7" becomes "0007";
                ' SortedList.Add throws on a repeated key, so two components with the same numeric
                ' ref id end the read as Critical.
                compList.Add(Format(Val(compObj.ref_id), "0000"), compObj.name)
            Next
        Catch ex As Exception
            [Error].Status = ErrLevel.Critical
            [Error].AddExceptions(ex, "Failed to sort components for lookup.")
            Return Me
        End Try
        lastSheet = Nothing
        currentNum = ""
        lastNum = ""
        [Error].Status = ErrLevel.OK
        currKeysheet = Nothing
        Try
            ' Sheets from all design files form one ordered stream, and a run continues while
            ' consecutive sheets share both SheetOrder and Complete. Example: 1 (order 10, Y), 2
            ' (10, Y), 3 (10, N), 4 (20, N) gives keysheet 10 with "1 - 2" and "3", then keysheet
            ' 20 with "4".
            For Each dgObj As PROJECTFileSheetInfo In dsgn.FileSheetInfo
                Try
                    For Each shtObj As PROJECTFileSheetInfoSheetInfo In dgObj.SheetInfo
                        Try
                            If lastSheet Is Nothing Then
                                currentNum = shtObj.Number
                                lastNum = shtObj.Number
                                currKeysheet = AddKeysheet(shtObj.SheetOrder)
                            Else
                                If lastSheet.Complete = shtObj.Complete And lastSheet.SheetOrder = shtObj.SheetOrder Then
                                    lastNum = shtObj.Number
                                Else
                                    ' The finished run is written with the previous sheet's order
                                    ' and completion value, either as one number or as "first -
                                    ' last".
                                    If currentNum = lastNum Then
                                        currKeysheet.AddSheet(New Keysheet.Sheet(lastSheet.SheetOrder, _
                                                                lastSheet.Number, lastSheet.Complete))
                                    Else
                                        currKeysheet.AddSheet(New Keysheet.Sheet(lastSheet.SheetOrder, _
                                                               currentNum & " - " & lastNum, lastSheet.Complete))
                                    End If
                                    currentNum = shtObj.Number
                                    lastNum = shtObj.Number
                                End If
                                ' This check comes after the flush, so the finished run lands in
                                ' the old keysheet before a new one opens for the new order.
                                If lastSheet.SheetOrder <> shtObj.SheetOrder Then
                                    currKeysheet = AddKeysheet(shtObj.SheetOrder)
                                End If
                            End If
                            lastSheet = shtObj
                        Catch ex As Exception
                            Me.Error.Status = ErrLevel.Warning
                            Me.Error.AddExceptions(ex, "Error reading sheet information.")
                        End Try
                    Next
                Catch ex As Exception
                    Me.Error.Status = ErrLevel.Warning
                    Me.Error.AddExceptions(ex, "Error reading design file information.")
                End Try
            Next
            ' Flushes the final run, which no later sheet can trigger. With no sheets at all,
            ' currKeysheet and lastSheet are still Nothing, so this throws and the outer handler
            ' marks the read Critical.
            If currentNum = lastNum Then
                currKeysheet.AddSheet(New Keysheet.Sheet(lastSheet.SheetOrder, _
                                        lastSheet.Number, lastSheet.Complete))
            Else
                currKeysheet.AddSheet(New Keysheet.Sheet(lastSheet.SheetOrder, _
                                       currentNum & " - " & lastNum, lastSheet.Complete))
            End If
        Catch ex As Exception
            Me.Error.Status = ErrLevel.Critical
            Me.Error.AddExceptions(ex, "Error writing project sheet index.")
        End Try
        Return Me
    End Function
End Class
