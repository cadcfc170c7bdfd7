' Holds a plain copy of one alignment's object id, name and starting and ending stations, so
' alignments can be listed and sorted after the transaction that read them has closed.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.Civil.DatabaseServices

Namespace EntityManager
  Public Class AlignmentData
    Public Sub New()
      ' Name starts as an empty string rather than Nothing, while ObjectId and both stations keep
      ' their default values until they are set.
      Name = ""
    End Sub

    Private m_objectId As ObjectId
    Public Property ObjectId As ObjectId
      Get
        Return m_objectId
      End Get
      Set(value As ObjectId)
        m_objectId = value
      End Set
    End Property

    Private m_name As String
    Public Property Name As String
      Get
        Return m_name
      End Get
      Set(value As String)
        m_name = value
      End Set
    End Property

    Private m_startingStation As Double
    Public Property StartingStation As Double
      Get
        Return m_startingStation
      End Get

      Set(value As Double)
        m_startingStation = value
      End Set
    End Property

    Private m_endingStation As Double
    Public Property EndingStation As Double
      Get
        Return m_endingStation
      End Get

      Set(value As Double)
        m_endingStation = value
      End Set
    End Property
  End Class
End Namespace
