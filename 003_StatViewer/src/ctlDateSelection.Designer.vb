<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlDateSelection
    Inherits System.Windows.Forms.UserControl

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents chkDate As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents lblFrom As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents txtFrom As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents lblTo As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents txtTo As Infragistics.Win.UltraWinEditors.UltraTextEditor

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.chkDate = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.lblFrom = New Infragistics.Win.Misc.UltraLabel()
        Me.txtFrom = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.lblTo = New Infragistics.Win.Misc.UltraLabel()
        Me.txtTo = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.SuspendLayout()
        Me.chkDate.Location = New System.Drawing.Point(3, 5)
        Me.chkDate.Name = "chkDate"
        Me.chkDate.Size = New System.Drawing.Size(110, 20)
        Me.chkDate.TabIndex = 0
        Me.chkDate.Text = "Date range"
        Me.lblFrom.Enabled = False
        Me.lblFrom.Location = New System.Drawing.Point(118, 8)
        Me.lblFrom.Name = "lblFrom"
        Me.lblFrom.Size = New System.Drawing.Size(35, 16)
        Me.lblFrom.Text = "From"
        Me.txtFrom.Enabled = False
        Me.txtFrom.Location = New System.Drawing.Point(155, 4)
        Me.txtFrom.Name = "txtFrom"
        Me.txtFrom.ReadOnly = True
        Me.txtFrom.Size = New System.Drawing.Size(100, 21)
        Me.txtFrom.TabIndex = 1
        Me.lblTo.Enabled = False
        Me.lblTo.Location = New System.Drawing.Point(262, 8)
        Me.lblTo.Name = "lblTo"
        Me.lblTo.Size = New System.Drawing.Size(25, 16)
        Me.lblTo.Text = "To"
        Me.txtTo.Enabled = False
        Me.txtTo.Location = New System.Drawing.Point(290, 4)
        Me.txtTo.Name = "txtTo"
        Me.txtTo.ReadOnly = True
        Me.txtTo.Size = New System.Drawing.Size(100, 21)
        Me.txtTo.TabIndex = 2
        Me.Controls.Add(Me.chkDate)
        Me.Controls.Add(Me.lblFrom)
        Me.Controls.Add(Me.txtFrom)
        Me.Controls.Add(Me.lblTo)
        Me.Controls.Add(Me.txtTo)
        Me.Name = "ctlDateSelection"
        Me.Size = New System.Drawing.Size(400, 30)
        Me.ResumeLayout(False)
    End Sub

End Class
