<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CreateAnnotationScaleForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.CreateAnnotationScaleControl = New DrawBlockToolUserControls.CreateAnnotationScaleControl()
        Me.SuspendLayout()
        '
        'CreateAnnotationScaleControl
        '
        Me.CreateAnnotationScaleControl.Location = New System.Drawing.Point(-2, 0)
        Me.CreateAnnotationScaleControl.Name = "CreateAnnotationScaleControl"
        Me.CreateAnnotationScaleControl.Result = Nothing
        Me.CreateAnnotationScaleControl.Size = New System.Drawing.Size(289, 207)
        Me.CreateAnnotationScaleControl.TabIndex = 0
        '
        'CreateAnnotationScaleForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(284, 211)
        Me.Controls.Add(Me.CreateAnnotationScaleControl)
        Me.MaximumSize = New System.Drawing.Size(300, 249)
        Me.MinimumSize = New System.Drawing.Size(300, 249)
        Me.Name = "CreateAnnotationScaleForm"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Create Annotation Scale"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CreateAnnotationScaleControl As DrawBlockToolUserControls.CreateAnnotationScaleControl
End Class
