' An about box that fills its labels from the assembly version and application info when it loads,
' closes when clicked, and on closing re-enables the information button of its owning
' DrawBlockGroupForm.
Imports Autodesk.AutoCAD.ApplicationServices


Public Class InformationForm

    Private Sub InformationForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try

            Dim appVer As String
            ' The version comes from the assembly that defines this form, not from the host
            ' application.
            appVer = Me.GetType.Assembly.GetName.Version.ToString

            LabelProduct.Text = String.Format("{0}", My.Application.Info.ProductName.ToString)
            LabelVersion.Text =String.Format("Version {0}", appVer)
            LabelDescription.Text = String.Format("{0}", My.Application.Info.Description.ToString)
            LabelCopyright.Text = String.Format("Copyright {0} All Rights Reserved", My.Application.Info.Copyright)
            LabelCompany.Text = String.Format("{0}", My.Application.Info.CompanyName)


        Catch ex As Exception

        End Try
    End Sub

    Private Sub InformationForm_Click(sender As Object, e As EventArgs) Handles MyBase.Click
        Me.Close()


    End Sub

    Private Sub InformationForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing


        Dim bl As DrawBlockGroupForm

        ' The owner must be a DrawBlockGroupForm. Any other owner makes CType throw, and with no
        ' owner the next line throws.
        bl = CType(Me.Owner, DrawBlockGroupForm)


        bl.ButtonInformation.Enabled = True

    End Sub

End Class
