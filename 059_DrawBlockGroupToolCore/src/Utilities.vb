' Small helpers for the active AutoCAD document and the machine. Each database helper opens its
' own transaction on the active document and commits it in Finally. Each one wraps any
' CivilException, AutoCAD runtime exception or other exception in a System.Exception whose message
' names the step that failed. Is64Bit only probes the registry.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Microsoft.Win32

Public Class Utilities

    Public Shared Function GetDBObject(objectID As ObjectId) As DBObject

        Using tran As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction
            Try
                ' The object is opened read-only. An invalid or erased id raises an exception,
                ' which is rethrown with the prefix below.
                GetDBObject = tran.GetObject(objectID, OpenMode.ForRead)
            Catch ex1 As Autodesk.Civil.CivilException
                Throw New System.Exception("Error retrieving object by id: " + ex1.Message)
            Catch ex2 As Autodesk.AutoCAD.Runtime.Exception
                Throw New System.Exception("Error retrieving object by id: " + ex2.Message)
            Catch ex3 As System.Exception
                Throw New System.Exception("Error retrieving object by id: " + ex3.Message)
            Finally
                Call tran.Commit()
            End Try
        End Using

    End Function

    Public Shared Function GetObject(handle As Long) As DBObject

        Dim aHand As Handle = New Handle(handle)

        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using tran As Transaction = db.TransactionManager.StartTransaction
            Try
                ' False means no id is created for a handle that is not in the drawing, so an
                ' unknown handle throws and is reported as an error.
                Dim objectID As ObjectId = db.GetObjectId(False, aHand, 0)
                GetObject = tran.GetObject(objectID, OpenMode.ForRead)
            Catch ex1 As Autodesk.Civil.CivilException
                Throw New System.Exception("Error retrieving object by handle: " + ex1.Message)
            Catch ex2 As Autodesk.AutoCAD.Runtime.Exception
                Throw New System.Exception("Error retrieving object by handle: " + ex2.Message)
            Catch ex3 As System.Exception
                Throw New System.Exception("Error retrieving object by handle: " + ex3.Message)
            Finally
                Call tran.Commit()
            End Try
        End Using

    End Function

    Public Shared Function CreateLayer(layerName As String) As Boolean

        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using tr As Transaction = db.TransactionManager.StartTransaction
            Try
                Dim lyTable As LayerTable = tr.GetObject(db.LayerTableId, OpenMode.ForWrite)
                ' Returns True both when the layer is added and when a layer with that name
                ' already exists. For example, calling it twice with the same name adds only one
                ' record.
                If Not lyTable.Has(layerName) Then
                    ' The new record keeps the default layer properties, and only its name is set.
                    Dim lyRecord As New LayerTableRecord
                    lyRecord.Name = layerName
                    lyTable.Add(lyRecord)
                    tr.AddNewlyCreatedDBObject(lyRecord, True)
                End If
                Return True
            Catch ex1 As Autodesk.Civil.CivilException
                Throw New System.Exception("Error creating layer: " + ex1.Message)
            Catch ex2 As Autodesk.AutoCAD.Runtime.Exception
                Throw New System.Exception("Error creating layer: " + ex2.Message)
            Catch ex3 As System.Exception
                Throw New System.Exception("Error creating layer: " + ex3.Message)
            Finally
                Call tr.Commit()
            End Try
        End Using

    End Function

    Public Shared Function Is64Bit() As Boolean

        Dim blnIs64Bit As Boolean = False

        Dim regKey As RegistryKey
        ' The result is True only for a 64-bit process that can open HKLM\SOFTWARE\Wow6432Node. A
        ' 32-bit process always gets False.
        If Environment.Is64BitProcess = False Then
            regKey = Registry.LocalMachine.OpenSubKey("SOFTWARE")
        Else
            regKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Wow6432Node")
            blnIs64Bit = True
            If regKey Is Nothing Then
                regKey = Registry.LocalMachine.OpenSubKey("SOFTWARE")
                blnIs64Bit = False
            End If
        End If

        ' The key is opened only to test that it exists, so it is closed straight away.
        If regKey IsNot Nothing Then regKey.Close()

        Return blnIs64Bit

    End Function

End Class
