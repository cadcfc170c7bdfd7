' Keeps one shared list of pay items, each with a code, description, category and optional adhoc
' attributes, and saves it to or loads it from an XML file. Callers reach the list through
' Instance; Read swaps that shared object for a newly deserialized one, and Write serializes the
' shared object. Add and AddAdhocs grow their arrays by one slot per call. Option Compare Text
' makes the = and <> string comparisons in this file ignore case.
Option Compare Text

Imports System.IO
Imports System.Xml.Serialization
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports PayitemNormalize

Imports Autodesk.AutoCAD.Internal
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Colors
Imports System.Reflection

Namespace EntityManager
  <XmlRoot("IntellAssemblyTargets")> _
  Public NotInheritable Class IntellAssemblyTargets
    ''' <summary>
    ''' Read assigns this field directly, outside syncRoot, so a reference taken from Instance
    ''' earlier keeps pointing at the replaced object.
    ''' </summary>
    Private Shared m_instance As IntellAssemblyTargets
    ' Uses a syncRoot instance to lock on, rather than locking on the type itself, to avoid deadlocks.
    Private Shared syncRoot As New Object()

    Private Sub New()
    End Sub

    Public Shared ReadOnly Property Instance() As IntellAssemblyTargets
      Get
        ' m_instance is checked a second time inside the lock to see if another thread has already created an instance of the
        ' singleton while this thread was waiting for the lock.
        If m_instance Is Nothing Then
          SyncLock syncRoot
            If m_instance Is Nothing Then
              m_instance = New IntellAssemblyTargets()
            End If
          End SyncLock
        End If
        Return m_instance
      End Get
    End Property

    Private _description As String
    Public Property Description() As String
      Get
        Return Me._description
      End Get
      Set(ByVal value As String)
        Me._description = value
      End Set
    End Property

    Private _items As Payitem()

    ''' <summary>
    ''' Each pay item is written as a repeated Payitem element directly under the root. Nothing
    ''' stands for no items, which Count and Clear rely on.
    ''' </summary>
    <XmlElement("Payitem")>
    Public Property Items() As Payitem()
      Get
        Return Me._items
      End Get
      Set(ByVal value As Payitem())
        Me._items = value
      End Set
    End Property

    ''' <summary>
    ''' Treats a Nothing array as zero items, so the first Add can grow the list from empty.
    ''' </summary>
    Private Function Count() As Integer
      Dim result As Integer

      If Me.Items Is Nothing Then
        result = 0
      Else
        result = Me.Items.Length
      End If

      Return result
    End Function

    Public Sub Clear()
      Me.Items = Nothing
    End Sub

    Public Sub Add(code As String)
      ' The shorter overloads fill the missing description and category with empty strings.
      Me.Add(New Payitem(code, "", ""))
    End Sub

    Public Sub Add(code As String, description As String)
      Me.Add(New Payitem(code, description, ""))
    End Sub

    Public Sub Add(code As String, description As String, category As String)
      Me.Add(New Payitem(code, description, category))
    End Sub

    Public Function Add(payitem As Payitem) As Integer
      ' ReDim to upper bound Count() adds exactly one slot. With two items the array becomes
      ' indices 0 to 2, Count() then returns 3, and the new item goes to index 2, which is also
      ' the position returned.
      ReDim Preserve _items(Count())
      Items(Count() - 1) = payitem
      Return Count() - 1
    End Function

    Public Function Contains(PayitemId As String)
      Dim result As Boolean = False
      ' An empty id returns False without searching. If nothing has been added yet, _items is
      ' Nothing, the loop throws, and the catch logs it and leaves the result False.
      If PayitemId <> "" Then
        Try
          For Each i As Payitem In _items
            ' Code is normalized by its getter but PayitemId is not. CompareTo is a
            ' culture-sensitive, case-sensitive comparison that Option Compare Text does not
            ' affect.
            If (i.Code.CompareTo(PayitemId) = 0) Then
              result = True
              Exit For
            End If
          Next
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
          Log.[Error]("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
          Log.[Error]("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
      End If
      Return result
    End Function


    Public Function Write(OutputName As String) As Boolean
      Try
        ' False as the second argument overwrites any existing file instead of appending to it.
        Using sw As New StreamWriter(OutputName, False)
          Try
            ' Serialize this instance of the Business object.
            Dim ser As New XmlSerializer(GetType(IntellAssemblyTargets))
            ' Serializes the shared instance, not Me, so the file reflects whatever Instance
            ' currently returns.
            ser.Serialize(sw, m_instance)
            ' Data is saved!
            Return True
          Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.[Error]("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
          Catch ex As System.Exception
            Log.[Error]("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
          End Try
          ' Reached only after a serialization error has been logged; the Using block still closes
          ' the writer.
          Return False
        End Using
      Catch ex As UnauthorizedAccessException
        Log.[Error]("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
      Catch ex As Autodesk.AutoCAD.Runtime.Exception
        Log.[Error]("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
      Catch ex As System.Exception
        Log.[Error]("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
      End Try
      Return False
    End Function

    Public Sub Read(InputName As String)
      Try
        Log.Info("Reading IntellAssembly targets from " & Chr(34) & InputName & Chr(34) & ".")

        Using tr As New FileStream(InputName, FileMode.Open, FileAccess.Read)
          Dim ser As New XmlSerializer(GetType(IntellAssemblyTargets))
          ' On success the shared instance is replaced as a whole; on any failure the error is
          ' logged and the previous instance stays.
          m_instance = DirectCast(ser.Deserialize(tr), IntellAssemblyTargets)
        End Using
      Catch ex As FileNotFoundException
        Log.[Error]("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
      Catch ex As Autodesk.AutoCAD.Runtime.Exception
        Log.[Error]("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
      Catch ex As System.Exception
        Log.[Error]("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
      End Try
    End Sub

    Public Class Payitem
      Public Sub New()
      End Sub

      Public Sub New(ByVal code As String, ByVal description As String, ByVal category As String)
        Me.Code = code
        Me.Description = description
        Me.Category = category
      End Sub

      Private _code As String
      Public Property Code() As String
        Get
          ' The code is stored raw but read back normalized, so XmlSerializer, which reads through
          ' this getter, writes normalized codes to the file.
          Return NormalizePayItem.Normalize(_code)
        End Get
        Set(ByVal value As String)
          _code = value
        End Set
      End Property

      Private _category As String
      Public Property Category() As String
        Get
          Return Me._category
        End Get
        Set(ByVal value As String)
          Me._category = value
        End Set
      End Property

      Private _description As String
      Public Property Description() As String
        Get
          Return Me._description
        End Get
        Set(ByVal value As String)
          Me._description = value
        End Set
      End Property

      Private _adhocs As EntityAttributes.Adhoc()
      Private Function Count() As Integer
        Dim result As Integer

        If Me._adhocs Is Nothing Then
          result = 0
        Else
          result = Me._adhocs.Count
        End If

        Return result
      End Function

      Public Sub AddAdhocs(value As EntityAttributes.Adhoc)
        ' Grows the adhoc array by one slot the same way Add does, starting from Nothing when a
        ' Payitem has no adhocs yet.
        ReDim Preserve _adhocs(Count())
        _adhocs(Count() - 1) = value
      End Sub

      Public Property Adhocs() As EntityAttributes.Adhoc()
        Get
          Return Me._adhocs
        End Get
        Set(ByVal value As EntityAttributes.Adhoc())
          Me._adhocs = value
        End Set
      End Property
    End Class
  End Class
End Namespace
