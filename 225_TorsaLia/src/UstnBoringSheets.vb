' Registers a MicroStation add-in that keeps its loaded instance in a shared field and caches the
' host COM application, exposing both through shared accessors.
Imports Bentley.MicroStation
Imports Bentley.MicroStation.AddIn


<AddInAttribute(MdlTaskID:="UstnBoringSheets", KeyinTree:="UstnBoringSheets.keyins")>
Public Class UstnBoringSheets
    Inherits AddIn

    Private Shared s_App As UstnBoringSheets      ' AddIn singleton.

    Private m_AddIn As AddIn
    Private m_App As Bentley.Interop.MicroStationDGN.Application

    Public Sub New(ByVal mdlDesc As IntPtr)
        MyBase.New(mdlDesc)
        ' GetApp returns Nothing until the host constructs this add-in.
        s_App = Me
        Me.m_App = Bentley.MicroStation.InteropServices.Utilities.ComApp
    End Sub

#Region "    Public static Methods"
    Public Shared Function GetApp() As UstnBoringSheets
        Return UstnBoringSheets.s_App
    End Function

    ''' <summary>
    ''' Reads the host object on each call instead of the cached m_App field.
    ''' </summary>
    Public Shared Function GetComApp() As Bentley.Interop.MicroStationDGN.Application
        Return Bentley.MicroStation.InteropServices.Utilities.ComApp
    End Function
#End Region

    ''' <summary>
    ''' Ignores commandLine and returns zero.
    ''' </summary>
    Protected Overrides Function Run(ByVal commandLine() As String) As Integer
        Dim I As Integer = 0
        Return 0
    End Function
End Class
