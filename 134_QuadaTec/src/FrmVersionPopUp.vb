' Shows the installed versions of several desktop applications in a pop-up form. On load,
' GetVersion reads a "Version" value from each product's key under HKEY_LOCAL_MACHINE. It then
' writes either a formatted version line or a "Not Installed" message into the matching label. A
' release version is read the same way but shown without a missing-value check. Two buttons either
' end the application or open a page listing current versions.
Imports Microsoft.Win32

Public Class FrmVersionPopUp

    Private Sub FrmVersionPopUp_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Labels are filled once, when the form first loads, and are not refreshed while it stays
        ' open.
        GetVersion()
    End Sub

    Private Function GetVersion()

        Dim ORDversion As String


        ' GetValue returns the Nothing default when either the key or the value is absent. VB
        ' string comparison treats Nothing as equal to "", so a missing entry takes the "Not
        ' Installed" branch.
        ORDversion = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Bentley\OpenRoadsDesigner\{C74F3DF2-8660-3472-8A61-ADB2D696C8DF}", "Version", Nothing)
        If ORDversion = "" Then
            ORDversion = "ORD Not Installed"
            Label15.Text = ORDversion
        Else
            Label15.Text = "ORD Version      =    " & ORDversion
        End If


        ' Each remaining product block repeats the same read, compare and label pattern with its
        ' own key and label.
        Dim OBMversion As String

        OBMversion = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Bentley\OpenBridgeModeler\{E92D7992-7970-31A8-B535-E0DC8697F2FC}", "Version", Nothing)
        If OBMversion = "" Then
            OBMversion = "MELTARA Not Installed"
            Label3.Text = OBMversion
        Else
            Label3.Text = "MELTARA Version      =    " & OBMversion
        End If

        Dim OBDversion As String

        OBDversion = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Bentley\OpenBridgeDesigner\{2CF050DB-64B2-341E-9D5D-F439E0127950}", "Version", Nothing)
        If OBDversion = "" Then
            OBDversion = "OBD Not Installed"
            Label14.Text = OBDversion
        Else
            Label14.Text = "OBD  Version      =    " & OBDversion
        End If

        Dim MSversion As String

        MSversion = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Bentley\MicroStation\{B7DEF9B8-26A3-3844-908C-1B245F257B09}", "Version", Nothing)
        If MSversion = "" Then
            MSversion = "MicroStation Not Installed"
            Label16.Text = MSversion
        Else
            Label16.Text = "MS Version         =    " & MSversion
        End If

        Dim PROversion As String

        PROversion = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Bentley\ProStructures\{E4E19DEB-7A34-4BAC-960F-D80DB7F8B6B3}", "Version", Nothing)
        If PROversion = "" Then
            PROversion = "ProStructures Not Installed"
            Label1.Text = PROversion
        Else
            Label1.Text = "ProStructures      =    " & PROversion
        End If

        Dim CCversion As String

        CCversion = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Bentley\CONNECTIONClient\{FA95DCB2-7F5F-4B5C-AD0B-5E8B7E87A557}", "Version", Nothing)
        If CCversion = "" Then
            CCversion = "Connection Client Not Installed"
            Label2.Text = CCversion
        Else
            Label2.Text = "ConnectionClient   =   " & CCversion
        End If

        Dim ReleaseVersion As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\PELTELIN\PELTELIN_CONNECT_2024\", "RELEASE_VERSION", Nothing)
        ' With no empty check here, a missing value leaves only the prefix text in the label.
        Label18.Text = "PELTELIN Version   =    " & ReleaseVersion

    End Function

    ''' <summary>
    ''' End stops the whole application at once, not only this pop-up.
    ''' </summary>
    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click
        End
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim url As String
        url = "https://www.roads.example/cadd/main/version/currentversions.shtm"
        ' Process.Start hands the address to the shell, which opens it with the default handler
        ' for web addresses.
        System.Diagnostics.Process.Start(url)

    End Sub

End Class
