''' <summary>
''' How XMLGroupBy regroups the points: all in one group, by feature code, by the point groups the
''' file already has, by the description code (the text before the first tab of desc), or by
''' point group and feature code together.
''' </summary>
Public Enum GroupBy
    ''' <summary>
    ''' The numbers are written out, so a stored or passed integer keeps the same grouping even if
    ''' the members are reordered.
    ''' </summary>
    UNGROUPED = 0
    FEATURECODE = 1
    POINTGROUP = 2
    DESCCODE = 3
    FEATUREPOINTGROUP = 4
End Enum

''' <summary>
''' Holds one point: its name, its coordinate string split on spaces, and its description split at
''' tabs. The two-argument constructor derives Coors and Status once. The nested types turn many
''' points into chains: DCBucket merges their description and comment text, ChainRange compresses
''' consecutive point names, and SurveyChain writes the result.
''' </summary>
Public Class PointValue
    Private _name As String = ""
    Private _point As String = ""
    ''' <summary>
    ''' Stays Nothing until numPoints runs, which happens only from the two-argument constructor;
    ''' setting PointString later does not refresh Coors or Status.
    ''' </summary>
    Private _coors As String() = Nothing
    ''' <summary>
    ''' An instance made with New() reports Normal2pt even though no coordinates were checked.
    ''' </summary>
    Private _status As PointStatus = PointStatus.Normal2pt
    Private _command As String = ""
    Private _zone As String = ""
    Private _role As String = ""
    Private _code As String = ""
    Private _desc As String = ""
    Private _geometry As String = ""
    Private _attribute As String = ""

    ''' <summary>
    ''' Written only by the Desc setter: _pd is the text before the first tab and _cm the text after
    ''' it.
    ''' </summary>
    Private _pd As String = ""
    Private _cm As String = ""

    Public Sub New()
    End Sub

    ''' <summary>
    ''' PointString must be set before SetStatus, because SetStatus splits that string to count the
    ''' coordinates.
    ''' </summary>
    Public Sub New(ByVal Pointname As String, ByVal Pointstr As String)
        Me.PointString = Pointstr
        Me.Name = Pointname
        SetStatus()
    End Sub

    ''' <summary>
    ''' The status comes from the number of space-separated parts: "100.5 200.25" gives 2
    ''' (Normal2pt), "1 2 3" gives 3 (Normal3pt), a single value gives Warning, and four or more
    ''' give Error. Repeated spaces create empty parts that are counted, so "1  2" counts as 3. An
    ''' empty string splits into one empty part, giving Warning, so Case 0 is reached only when
    ''' numPoints catches an exception.
    ''' </summary>
    Private Sub SetStatus()
        Select Case Me.numPoints
            Case 0
                Me._status = PointStatus.Error
            Case 1
                Me._status = PointStatus.Warning
            Case 2
                Me._status = PointStatus.Normal2pt
            Case 3
                Me._status = PointStatus.Normal3pt
            Case Else
                Me._status = PointStatus.Error
        End Select
    End Sub


    Public Property Attribute() As String
        Get
            Return _attribute
        End Get
        Set(ByVal value As String)
            _attribute = value
        End Set
    End Property

    Public Property Code() As String
        Get
            Return _code
        End Get
        Set(ByVal value As String)
            _code = value
        End Set
    End Property

    Public Property Command() As String
        Get
            Return _command
        End Get
        Set(ByVal value As String)
            _command = value
        End Set
    End Property

    Public ReadOnly Property Coors() As String()
        Get
            Return _coors
        End Get
    End Property

    Public Property Desc() As String
        Get
            Return _desc
        End Get
        Set(ByVal value As String)
            ' The split keeps only the first two tab parts: "CURB\tnew\tx" gives PD "CURB" and CM
            ' "new", and the "x" is dropped. Without a tab, PD is the whole text and CM is empty.
            ' The parts are not trimmed here, unlike in DCBucket.
            _desc = value
            _pd = _desc
            _cm = ""
            Try
                Dim prts As String() = Split(_desc, vbTab)
                _pd = prts(0)
                If prts.Length > 1 Then
                    _cm = prts(1)
                End If
            Catch
            End Try
        End Set
    End Property

    Public Property Geometry() As String
        Get
            Return _geometry
        End Get
        Set(ByVal value As String)
            _geometry = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property

    Public Property PointString() As String
        Get
            Return _point
        End Get
        Set(ByVal value As String)
            _point = value
        End Set
    End Property

    Public Property Role() As String
        Get
            Return _role
        End Get
        Set(ByVal value As String)
            _role = value
        End Set
    End Property

    Public ReadOnly Property Status() As PointStatus
        Get
            Return _status
        End Get
    End Property

    Enum PointStatus
        Normal2pt
        Normal3pt
        Warning
        [Error]
    End Enum

    ''' <summary>
    ''' Has a side effect: it stores the split array in _coors, which is how Coors gets filled.
    ''' </summary>
    Private Function numPoints() As Integer
        Try
            _coors = Split(Me.PointString, " ")
            Return Coors.Length
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Public Property Zone() As String
        Get
            Return _zone
        End Get
        Set(ByVal value As String)
            _zone = value
        End Set
    End Property


    Public ReadOnly Property PD() As String
        Get
            Return _pd
        End Get
    End Property

    Public ReadOnly Property CM() As String
        Get
            Return _cm
        End Get
    End Property


    ''' <summary>
    ''' Collects the distinct description and comment parts from a series of
    ''' "description&lt;tab&gt;comment" strings. Each new part is joined to the earlier ones with "
    ''' - ", in the order it was first seen.
    ''' </summary>
    Public Class DCBucket
        Private _cm As String = ""
        Private _ds As String = ""
        ''' <summary>
        ''' Each SortedList is used through its keys only, as a record of parts already added; the
        ''' stored value is just the count at insertion time.
        ''' </summary>
        Private _slcm As New SortedList
        Private _slds As New SortedList

        Private _comments As String = ""
        Private _descriptions As String = ""

        Public Sub New()
            _comments = ""
            _descriptions = ""
        End Sub

        ''' <summary>
        ''' Resets both parts before splitting, so a string without a tab cannot carry over the
        ''' previous call's comment.
        ''' </summary>
        Private Sub SplitDC(ByVal s As String)
            _cm = ""
            _ds = ""
            Try

                Dim prts As String() = Split(s, vbTab)
                _ds = Trim(prts(0))
                If prts.Length > 1 Then
                    _cm = Trim(prts(1))
                End If
            Catch

            End Try
        End Sub

        ''' <summary>
        ''' Example: "CURB\tnew", "CURB\told", "EP\tnew" in turn give Descriptions "CURB - EP" and
        ''' Comments "new - old". Empty or whitespace-only parts are skipped. Each half has its own
        ''' Try, so a failure in one does not stop the other.
        ''' </summary>
        Public Sub Concatenate(ByVal s As String)
            SplitDC(s)
            Try

                If Me._ds <> "" Then
                    If Not _slds.Contains(Me._ds) Then
                        If Trim(Me._descriptions) = "" Then
                            Me._descriptions = Me._ds
                        Else
                            Me._descriptions += " - " & Me._ds
                        End If
                        Me._slds.Add(Me._ds, Me._slds.Count)
                    End If
                End If
            Catch ex As Exception
                System.Diagnostics.Debug.WriteLine(ex.Message)
            End Try

            Try
                If _cm <> "" Then
                    If Not _slcm.Contains(Me._cm) Then
                        If Trim(Me._comments) = "" Then
                            Me._comments = Me._cm
                        Else
                            Me._comments += " - " & Me._cm
                        End If
                        Me._slcm.Add(Me._cm, Me._slcm.Count)
                    End If
                End If
            Catch ex As Exception
                System.Diagnostics.Debug.WriteLine(ex.Message)
            End Try
        End Sub

        Public ReadOnly Property Comments() As String
            Get
                Return Trim(_comments)
            End Get
        End Property

        Public ReadOnly Property Descriptions() As String
            Get
                Return Trim(_descriptions)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Tracks a run of point names that share a prefix and have consecutive trailing numbers, so
    ''' many names can be written as one "CP10-12" style entry.
    ''' </summary>
    Public Class ChainRange
        Private _prefix As String = ""
        Private _lo As Integer = 0
        Private _hi As Integer

        Public Sub New()

        End Sub

        ''' <summary>
        ''' SplitPrefixNum takes p ByRef and cuts it down to the prefix, which is why Prefix is
        ''' assigned only after the call. For "CP10" this gives Lo = Hi = 10 and Prefix "CP".
        ''' </summary>
        Public Sub New(ByVal p As String)
            Lo = SplitPrefixNum(p)
            Hi = Lo
            Prefix = p
        End Sub

        Public Property Prefix() As String
            Get
                Return _prefix
            End Get
            Set(ByVal Value As String)
                _prefix = Value
            End Set
        End Property

        Public Property Lo() As Integer
            Get
                Return _lo
            End Get
            Set(ByVal value As Integer)
                _lo = value
            End Set
        End Property

        Public Property Hi() As Integer
            Get
                Return _hi
            End Get
            Set(ByVal Value As Integer)
                _hi = Value
            End Set
        End Property

        Private Function StartPoint() As String
            Return Prefix & Lo
        End Function

        Private Function EndPoint() As String
            Return Prefix & Hi
        End Function

        ''' <summary>
        ''' Gives "CP10-12" for a run, "CP10" for a single point, and an empty string when there
        ''' is neither a prefix nor a number. Leading zeros are not kept, so "CP007" shows as "CP7".
        ''' </summary>
        Public ReadOnly Property Range() As String
            Get

                If Prefix <> "" OrElse Lo >= 0 Then
                    ' Hi above Lo means Break has extended the run: Lo 10 and Hi 12 give
                    ' "CP10-12".
                    If Hi > Lo Then
                        Return Prefix & Lo.ToString & "-" & Hi.ToString
                    End If
                    Return Prefix & Lo.ToString
                End If
                Return ""
            End Get
        End Property

        ''' <summary>
        ''' Extends the run only when p has the same prefix and exactly the next number. With the
        ''' run CP10-12, "CP13" moves Hi to 13 and returns False. "CP12", "CP15" or "XY13" return
        ''' True and leave the range unchanged. The stripping changes only the local copy of p.
        ''' </summary>
        Public Function [Break](ByVal p As String) As Boolean
            Dim n As Integer = SplitPrefixNum(p)
            If p = Prefix Then
                If n = Hi + 1 Then
                    Me.Hi += 1
                    Return False
                End If
            End If

            Return True
        End Function

        ''' <summary>
        ''' Strips the trailing digits off s1 in place (ByRef) and returns them as a number, so
        ''' "CP105" leaves "CP" and returns 105. A name with no trailing digits, or with too
        ''' many digits for an Integer, throws inside and returns -1. An all-digit name leaves
        ''' s1 empty and returns its number; an empty name returns -1.
        ''' </summary>
        Private Function SplitPrefixNum(ByRef s1 As String) As Integer
            Dim s As String = s1
            Dim countnums As Integer = -1

            Try


                ' Scans from the end for the last non-digit. s1 is cut to the prefix before CInt
                ' runs, so a name like "CP" with no digits is still split (to "CP") when the -1
                ' comes back.
                For i As Integer = s.Length - 1 To 0 Step -1
                    If Not Char.IsDigit(s(i)) Then
                        s1 = s.Substring(0, i + 1)
                        Return CInt(s.Substring(i + 1))
                    End If

                Next
                s1 = ""
                Return CInt(s)

            Catch ex As Exception
                Return -1
            End Try
        End Function
    End Class

    ''' <summary>
    ''' One chain of points, written as a block of tagged lines. Points holds entries such as
    ''' ChainRange.Range strings, and Comments may be a SOLVETRANotes XML document.
    ''' </summary>
    Public Class SurveyChain
        Private _name As String = ""
        Private _sta As String = ""
        Private _zone As String = ""
        Private _attr As String = ""
        Private _code As String = ""
        Private _points As New List(Of String)
        Private _description As String = ""
        Private _comments As String = ""

        Public Sub New(ByVal ChainName As String)
            Me.Name = ChainName
        End Sub

        Public Property Attr() As String
            Get
                Return Me._attr
            End Get
            Set(ByVal Value As String)
                Me._attr = Value
            End Set
        End Property

        Public Property Code() As String
            Get
                Return Me._code
            End Get
            Set(ByVal Value As String)
                Me._code = Value
            End Set
        End Property

        Public Property Comments() As String
            Get
                Return Me._comments
            End Get
            Set(ByVal Value As String)
                Me._comments = Value
            End Set
        End Property

        Public Property Description() As String
            Get
                Return Me._description
            End Get
            Set(ByVal Value As String)
                Me._description = Value
            End Set
        End Property

        Public Property Name() As String
            Get
                Return Me._name
            End Get
            Set(ByVal Value As String)
                Me._name = Value
            End Set
        End Property

        Public Property Points() As List(Of String)
            Get
                Return Me._points
            End Get
            Set(ByVal Value As List(Of String))
                Me._points = Value
            End Set
        End Property

        Public Property Sta() As String
            Get
                Return Me._sta
            End Get
            Set(ByVal Value As String)
                Me._sta = Value
            End Set
        End Property

        Public Property Zone() As String
            Get
                Return Me._zone
            End Get
            Set(ByVal Value As String)
                Me._zone = Value
            End Set
        End Property

        ''' <summary>
        ''' Tags are written in a fixed order, and JN and AN are always written as 0. Before each
        ''' ",," separator, spaces and commas are trimmed from both ends of the list built so far.
        ''' So {"CP10-12", "CP15,"} gives "CP: CP10-12,,CP15", and leading empty entries vanish
        ''' ({"", "A"} gives "A"). An empty Points list writes "CP: ".
        ''' </summary>
        Public Sub Write(ByVal sw As IO.StreamWriter)
            sw.WriteLine("*** SURVEY CHAIN ***")
            sw.WriteLine("CN: " & Me.Name)
            sw.WriteLine("ST: " & Me.Sta)
            sw.WriteLine("ZN: " & Me.Zone)
            sw.WriteLine("JN: 0")
            sw.WriteLine("AT: " & Me.Attr)
            sw.WriteLine("FC: " & Me.Code)
            sw.WriteLine("AN: 0")

            Dim pointlist As String = ""
            Dim trimstring As String = " ,"
            For i As Integer = 0 To Points.Count - 1
                If i > 0 Then
                    If pointlist <> "" Then
                        pointlist = pointlist.Trim(trimstring.ToCharArray)
                    End If
                    pointlist += ",,"
                End If
                pointlist += Points.Item(i)
            Next
            If pointlist <> "" Then
                pointlist = pointlist.Trim(trimstring.ToCharArray)
            End If
            sw.WriteLine("CP: " & pointlist)
            If Me.Description <> "" Then
                ' CompareMethod.Text makes the test case-insensitive, so any description
                ' containing "See Comment" writes no DS line. InStr returns 0 when the text is
                ' absent.
                If InStr(Me.Description, "see comment", CompareMethod.Text) < 1 Then
                    sw.WriteLine("DS: " & Me.Description)
                End If
            End If
            If Me.Comments <> "" Then
                sw.WriteLine("CM: " & StripXML(Me.Comments))
            End If
        End Sub

        ''' <summary>
        ''' Returns the Comment of an SOLVETRANotes XML document (root element SOLVETRANotes, child
        ''' element Comment) when it is not blank. Plain text, malformed XML or a blank Comment
        ''' comes back unchanged.
        ''' </summary>
        Private Function StripXML(ByVal text As String) As String
            Dim s As String = text

            Try
                ' With no root attribute on SOLVETRANotes, the serializer expects the root element
                ' to be named after the type.
                Dim mySerializer As New Xml.Serialization.XmlSerializer(GetType(SOLVETRANotes))

                ' Read the XML document
                Dim myNotes As SOLVETRANotes
                Dim settings As New Xml.XmlReaderSettings()
                ' With DTDs prohibited and no resolver, any text carrying a DOCTYPE throws. The
                ' exception is caught, and the original text is returned unchanged.
                settings.DtdProcessing = Xml.DtdProcessing.Prohibit
                settings.XmlResolver = Nothing
                Using myReader As Xml.XmlReader = Xml.XmlReader.Create(New IO.StringReader(text), settings)
                    myNotes = CType(mySerializer.Deserialize(myReader), SOLVETRANotes)

                End Using
                ' Check whether the document contains notes
                If (myNotes IsNot Nothing) Then
                    If Trim(myNotes.Comment) <> "" Then
                        s = myNotes.Comment
                    End If
                End If
            Catch ex As Exception
                System.Diagnostics.Debug.WriteLine(ex.Message)
            End Try
            Return s
        End Function


        ''' <summary>
        ''' The serializer fills this through its public Comment property, which maps to a child
        ''' element named Comment. It relies on the implicit public parameterless constructor.
        ''' </summary>
        Public Class SOLVETRANotes
            Private newComment As String

            Public Property Comment() As String
                Get
                    Return newComment
                End Get
                Set(ByVal Value As String)
                    newComment = Value
                End Set
            End Property
        End Class
    End Class


End Class
