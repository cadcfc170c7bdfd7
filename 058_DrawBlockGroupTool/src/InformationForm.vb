Public Class InformationForm
    Private Sub InformationForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' These texts come from the assembly attributes read through My.Application.Info.
        Me.LabelProduct.Text = String.Format("{0}", My.Application.Info.ProductName.ToString())
        Me.LabelVersion.Text = String.Format("Version {0}", My.Application.Info.Version.ToString())
        Me.LabelDescription.Text = String.Format("{0}", My.Application.Info.Description.ToString())
        Me.LabelCopyright.Text = String.Format("Copyright {0} All Rights Reserved", My.Application.Info.Copyright)
        Me.LabelCompany.Text = String.Format("{0}", My.Application.Info.CompanyName)
    End Sub

    ''' <summary>
    ''' Clicking the form background closes it. Clicks on the labels do not.
    ''' </summary>
    Private Sub InformationForm_Click(sender As Object, e As EventArgs) Handles Me.Click
        Me.Close()
    End Sub

    Private Sub InformationForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Dim formOwner As DrawBlockGroupForm
        ' The form must be shown with a DrawBlockGroupForm as Owner. Closing re-enables that
        ' form's Information button.
        formOwner = CType(Me.Owner, DrawBlockGroupTool.DrawBlockGroupForm)
        With formOwner
            .ButtonInformation.Enabled = True
        End With

    End Sub
End Class
