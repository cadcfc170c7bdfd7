' Static helpers over the active document's database: they open objects for reading by ObjectId or
' by numeric handle, and they create a layer by name when it is absent. Each database helper
' starts its own transaction on the active document. Any failure is rethrown as a System.Exception
' whose message carries a short prefix plus the original message. A separate registry probe
' reports whether the process sees a 64-bit system.
Imports Autodesk.Civil
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Microsoft.Win32

Public Class Utilities

    Public Shared Function GetDBObject(objectID As Autodesk.AutoCAD.DatabaseServices.ObjectId) As DBObject

        Using TRANSACTION As Transaction = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction
            ' The Civil and AutoCAD exception types are caught ahead of System.Exception, and all
            ' three are rewrapped the same way.
            Try
                Dim dbobj As DBObject = TRANSACTION.GetObject(objectID, OpenMode.ForRead)
                Return dbobj
            Catch ex As Autodesk.Civil.CivilException
                Throw New System.Exception("Error retrieving object by id: " & ex.Message)
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Throw New System.Exception("Error retrieving object by id: " & ex.Message)
            Catch ex As System.Exception
                Throw New System.Exception("Error retrieving object by id: " & ex.Message)
            End Try

        End Using

    End Function

    Public Shared Function GetObject(handle As Long) As DBObject

        ' The Long becomes an AutoCAD Handle, the persistent per-drawing identifier that is turned
        ' into a session ObjectId below.
        Dim AutoCADhandle As Handle = New Handle(handle)
        Dim db As Autodesk.AutoCAD.DatabaseServices.Database = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database

        Using TRANSACTION As Transaction = db.TransactionManager.StartTransaction
            Try

                ' createIfNotFound is False, so a handle that is absent from the drawing raises an
                ' error, which surfaces as the "by handle" exception.
                Dim id As Autodesk.AutoCAD.DatabaseServices.ObjectId = db.GetObjectId(False, AutoCADhandle, 0)
                Dim doc As Autodesk.AutoCAD.DatabaseServices.DBObject = TRANSACTION.GetObject(id, OpenMode.ForRead)
                Return doc

            Catch ex As Autodesk.Civil.CivilException
                Throw New System.Exception("Error retrieving object by handle: " & ex.Message)
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Throw New System.Exception("Error retrieving object by handle: " & ex.Message)
            Catch ex As System.Exception
                Throw New System.Exception("Error retrieving object by handle: " & ex.Message)
            End Try

        End Using

    End Function

    Public Shared Function CreateLayer(layerName As String) As Boolean

        Dim db As Autodesk.AutoCAD.DatabaseServices.Database = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database
        Using TRANSACTION As Transaction = db.TransactionManager.StartTransaction
            Try

                Dim acLayerTbl As LayerTable = TRANSACTION.GetObject(db.LayerTableId, OpenMode.ForWrite)
                ' An existing layer returns True without a commit, and the untouched transaction
                ' is discarded on dispose. Both paths return True and failures throw instead, so
                ' the result is never False.
                If acLayerTbl.Has(layerName) = True Then
                    Return True
                End If

                ' The new layer keeps default properties; only its name is set.
                Dim acLayerTblRec As New LayerTableRecord
                acLayerTblRec.Name = layerName

                acLayerTbl.Add(acLayerTblRec)
                ' Registering the record with the transaction lets the commit make it part of the
                ' drawing.
                TRANSACTION.AddNewlyCreatedDBObject(acLayerTblRec, True)
                TRANSACTION.Commit()
                Return True

            Catch ex As Autodesk.Civil.CivilException
                Throw New System.Exception("Error creating layer: " & ex.Message)
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Throw New System.Exception("Error creating layer: " & ex.Message)
            Catch ex As System.Exception
                Throw New System.Exception("Error creating layer: " & ex.Message)
            End Try
        End Using

    End Function

    Public Shared Function Is64Bit() As Boolean

        ' A 32-bit process (pointer size 4) always reports False. A 64-bit process reports True
        ' when HKLM\SOFTWARE\Wow6432Node opens and False when it does not.
        Dim bBitSystem As Boolean = False
        Dim will32Bit As Boolean = (IntPtr.Size = 4)
        Dim software_key As RegistryKey = Nothing
        If will32Bit Then
            software_key = Registry.LocalMachine.OpenSubKey("SOFTWARE")
        Else
            software_key = Registry.LocalMachine.OpenSubKey("SOFTWARE\Wow6432Node")
            bBitSystem = True

            If software_key Is Nothing Then
                software_key = Registry.LocalMachine.OpenSubKey("SOFTWARE")
                bBitSystem = False

            End If

        End If
        ' The key is opened only to test whether it exists, so it is closed right away.
        If software_key IsNot Nothing Then
            software_key.Close()
        End If
        Return bBitSystem
    End Function

End Class
