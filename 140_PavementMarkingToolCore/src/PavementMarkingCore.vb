' Holds one shared AppSettings instance, named settings, for the whole assembly, taken from
' AppSettings.Instance.
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports System.Windows.Controls
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports TalvoVioCore
Imports System.Windows
Imports System.Runtime.CompilerServices
Imports PayItemDataBase

Module PavementMarkingCore

    Friend ReadOnly settings As AppSettings = AppSettings.Instance()

End Module
