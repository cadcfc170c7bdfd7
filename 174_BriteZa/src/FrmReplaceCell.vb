' Drives cell replacement on sheet models by feeding key-ins and data points to the application's
' input queue. TextBox2 shows the platform's active cell name, read after the cell maintenance
' dialog is opened and whenever the form is activated. Button1 acts on the active model and
' Button3 on every sheet model; both run the same macro, start the replace-cells tool, send two
' fixed points and then a reset.
Imports Bentley.Interop.MicroStationDGN
Imports Bentley.MstnPlatformNET.InteropServices

Public Class FrmReplaceCell
    ''' <summary>
    ''' The dialog is modeless, so the name read here can still be the one active before the user
    ''' picks a cell.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Utilities.ComApp.CadInputQueue.SendCommand("dialog cellmaintenance on")
        TextBox2.Text = Bentley.MstnPlatformNET.Settings.CellName
        TextBox2.Refresh()

    End Sub

    Private Sub FrmReplaceCell_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' The cell maintenance dialog is modeless, so the chosen cell is read when the form regains focus.
        TextBox2.Text = Bentley.MstnPlatformNET.Settings.CellName
        TextBox2.Refresh()
    End Sub

    ''' <summary>
    ''' Each sheet model is activated before the key-in so the queued input acts on that sheet;
    ''' other model types are skipped.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Dim cfile As String = Utilities.ComApp.ActiveDesignFile.Name
        Dim ccell As String = TextBox2.Text

        Utilities.ComApp.CadInputQueue.SendCommand("VBA Run [SetForm] ModSetForm.BmrSetForm")
        TextBox2.Text = (Bentley.MstnPlatformNET.Settings.CellName)

        ' Point3d is a structure, so with no radio button checked Ipt1 stays at 0,0,0 and that
        ' point is sent.
        Dim Ipt1 As Point3d
        Dim Ipt2 As Point3d


        For Each mRef As ModelReference In Utilities.ComApp.ActiveDesignFile.Models
            If mRef.Type = MsdModelType.msdModelTypeSheet Then
                mRef.Activate()
                Utilities.ComApp.CadInputQueue.SendKeyin("replace cells extended")

                ' Each radio button picks a fixed location for the second data point; options 2
                ' and 3 share Y and differ only in X, 3.17197483 against 5.17197483.
                If RadioButton1.Checked = True Then
                    Ipt1.X = 0.52583119 : Ipt1.Y = 0.07083301 : Ipt1.Z = 0

                ElseIf RadioButton2.Checked = True Then
                    Ipt1.X = 3.17197483 : Ipt1.Y = 0.09164975 : Ipt1.Z = 0

                ElseIf RadioButton3.Checked = True Then
                    Ipt1.X = 5.17197483 : Ipt1.Y = 0.09164975 : Ipt1.Z = 0

                End If

                Dim Ipt3 As Point3d
                Ipt3.X = 0.6233308 : Ipt3.Y = 0.05916639 : Ipt3.Z = 0

                Ipt2.X = Ipt1.X
                Ipt2.Y = Ipt1.Y
                Ipt2.Z = Ipt1.Z

                ' The fixed Ipt3 point goes first and the chosen point second; the reset ends
                ' input to the tool before the default command is restored for the next sheet.
                Utilities.ComApp.CadInputQueue.SendDataPoint(Ipt3)
                Utilities.ComApp.CadInputQueue.SendDataPoint(Ipt2)
                Utilities.ComApp.CadInputQueue.SendReset()
                Utilities.ComApp.CommandState.StartDefaultCommand()

            End If

        Next


    End Sub

    ''' <summary>
    ''' Refuses with a message unless the active model is a sheet.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        Dim cfile As String = Utilities.ComApp.ActiveDesignFile.Name
        Dim ccell As String = TextBox2.Text

        ' TextBox2 is filled before the macro runs here, the reverse of Button3's order.
        TextBox2.Text = (Bentley.MstnPlatformNET.Settings.CellName)
        Utilities.ComApp.CadInputQueue.SendCommand("VBA Run [SetForm] ModSetForm.BmrSetForm")


        If Utilities.ComApp.ActiveModelReference.Type <> MsdModelType.msdModelTypeSheet Then
            MsgBox("You are not in a Sheet Model")
            Exit Sub
        Else
            Utilities.ComApp.CadInputQueue.SendKeyin("replace cells extended")

            Dim Ipt1 As Point3d

            If RadioButton1.Checked = True Then
                Ipt1.X = 0.52583119 : Ipt1.Y = 0.07083301 : Ipt1.Z = 0

            ElseIf RadioButton2.Checked = True Then
                Ipt1.X = 3.17197483 : Ipt1.Y = 0.09164975 : Ipt1.Z = 0

            ElseIf RadioButton3.Checked = True Then
                Ipt1.X = 5.17197483 : Ipt1.Y = 0.09164975 : Ipt1.Z = 0

            End If

            Dim Ipt2 As Point3d, Ipt3 As Point3d
            Ipt3.X = 0.6233308 : Ipt3.Y = 0.05916639 : Ipt3.Z = 0

            Ipt2.X = Ipt1.X
            Ipt2.Y = Ipt1.Y
            Ipt2.Z = Ipt1.Z
            ' Same order as in Button3: Ipt3, then the chosen point, then reset and default
            ' command.
            Utilities.ComApp.CadInputQueue.SendDataPoint(Ipt3)
            Utilities.ComApp.CadInputQueue.SendDataPoint(Ipt2)
            Utilities.ComApp.CadInputQueue.SendReset()
            Utilities.ComApp.CommandState.StartDefaultCommand()

        End If


    End Sub
End Class
