' Builds the main window: after the designer creates the controls, the form takes its title from
' the application info, and the three tab controls, cancel button and status-strip progress items
' start hidden.
Partial Public Class formMain
    Inherits System.Windows.Forms.Form

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Text = My.Application.Info.Title
        ' Each tab control is docked to fill the form, so any one that is shown later covers the
        ' whole client area.
        TabControlIRDITL.Visible = False
        TabControlIRDITL.Dock = DockStyle.Fill
        TabControlMISAVAN.Visible = False
        TabControlMISAVAN.Dock = DockStyle.Fill
        TabControlCreateITLList.Visible = False
        TabControlCreateITLList.Dock = DockStyle.Fill
        ' The button is enabled but hidden, so making it visible is enough to make it usable.
        ButtonCancelInputProcessing.Enabled = True
        ButtonCancelInputProcessing.Visible = False
        ToolStripProgressSections.Visible = False
        ToolStripStatusLabelTemplateOrTemplateDrop.Visible = False
        ToolStripProgressBarTemplateOrTemplateDrop.Visible = False
        ToolStripStatusLabelPartType.Visible = False
        ToolStripProgressBarParts.Visible = False

    End Sub

End Class
