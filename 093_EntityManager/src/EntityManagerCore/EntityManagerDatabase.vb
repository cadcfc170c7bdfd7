' Holds one shared pay-item category tree for the whole application and lets callers rebuild it,
' either from a string handed to its Read method or from a tree-view node collection.
Imports System
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.PlottingServices

Namespace EntityManagerCore
    Public Class EntityManagerDatabase
        Private Shared _root As PayitemCategory

        ''' <summary>
        ''' Creates the root on the first call only, so a call with no data keeps the existing tree
        ''' untouched.
        ''' </summary>
        Public Shared Sub Initialize(Optional data As Object = Nothing)
            If _root Is Nothing Then
                _root = New PayitemCategory
            End If
            If data IsNot Nothing Then
                ' Matching compares full type names, so only exact String or TreeNodeCollection
                ' instances are handled and any other type is silently ignored.
                Select Case data.GetType.ToString
                    Case GetType(String).ToString
                        _root.Categories = Nothing
                        _root.Favorites = Nothing
                        _root.Read(data)
                    Case GetType(TreeNodeCollection).ToString
                        _root.Categories = Nothing
                        _root.RecurseTreeNodes(data, _root)
                        _root.SaveSHA()
                End Select
            End If
        End Sub

        Public Shared Property Root As PayitemCategory
            Get
                Return _root
            End Get
            Set(value As PayitemCategory)
                _root = value
            End Set
        End Property
    End Class

End Namespace
