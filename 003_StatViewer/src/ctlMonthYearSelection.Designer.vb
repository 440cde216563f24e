Partial Class ctlMonthYearSelection
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents txtFrom As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents txtTo As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents chkFrom As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkTo As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents lblFrom As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents lblTo As Infragistics.Win.Misc.UltraLabel

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
    Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(ctlMonthYearSelection))
    Me.txtFrom = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
    Me.chkFrom = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
    Me.txtTo = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
    Me.chkTo = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
    Me.lblFrom = New Infragistics.Win.Misc.UltraLabel()
    Me.lblTo = New Infragistics.Win.Misc.UltraLabel()
    CType(Me.txtFrom, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtTo, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'txtFrom
    '
    Me.txtFrom.AccessibleDescription = resources.GetString("txtFrom.AccessibleDescription")
    Me.txtFrom.AccessibleName = resources.GetString("txtFrom.AccessibleName")
    Me.txtFrom.Anchor = CType(resources.GetObject("txtFrom.Anchor"), System.Windows.Forms.AnchorStyles)
    Me.txtFrom.BackgroundImage = CType(resources.GetObject("txtFrom.BackgroundImage"), System.Drawing.Image)
    Me.txtFrom.Dock = CType(resources.GetObject("txtFrom.Dock"), System.Windows.Forms.DockStyle)
    Me.txtFrom.Enabled = CType(resources.GetObject("txtFrom.Enabled"), Boolean)
    Me.txtFrom.Font = CType(resources.GetObject("txtFrom.Font"), System.Drawing.Font)
    Me.txtFrom.ImeMode = CType(resources.GetObject("txtFrom.ImeMode"), System.Windows.Forms.ImeMode)
    Me.txtFrom.Location = CType(resources.GetObject("txtFrom.Location"), System.Drawing.Point)
    Me.txtFrom.Name = "txtFrom"
    Me.txtFrom.ReadOnly = True
    Me.txtFrom.RightToLeft = CType(resources.GetObject("txtFrom.RightToLeft"), System.Windows.Forms.RightToLeft)
    Me.txtFrom.Size = CType(resources.GetObject("txtFrom.Size"), System.Drawing.Size)
    Me.txtFrom.TabIndex = CType(resources.GetObject("txtFrom.TabIndex"), Integer)
    Me.txtFrom.Text = resources.GetString("txtFrom.Text")
    Me.txtFrom.Visible = CType(resources.GetObject("txtFrom.Visible"), Boolean)
    '
    'chkFrom
    '
    Me.chkFrom.AccessibleDescription = resources.GetString("chkFrom.AccessibleDescription")
    Me.chkFrom.AccessibleName = resources.GetString("chkFrom.AccessibleName")
    Me.chkFrom.Anchor = CType(resources.GetObject("chkFrom.Anchor"), System.Windows.Forms.AnchorStyles)
    Me.chkFrom.BackgroundImage = CType(resources.GetObject("chkFrom.BackgroundImage"), System.Drawing.Image)
    Me.chkFrom.Dock = CType(resources.GetObject("chkFrom.Dock"), System.Windows.Forms.DockStyle)
    Me.chkFrom.Enabled = CType(resources.GetObject("chkFrom.Enabled"), Boolean)
    Me.chkFrom.Font = CType(resources.GetObject("chkFrom.Font"), System.Drawing.Font)
    Me.chkFrom.ImeMode = CType(resources.GetObject("chkFrom.ImeMode"), System.Windows.Forms.ImeMode)
    Me.chkFrom.Location = CType(resources.GetObject("chkFrom.Location"), System.Drawing.Point)
    Me.chkFrom.Name = "chkFrom"
    Me.chkFrom.RightToLeft = CType(resources.GetObject("chkFrom.RightToLeft"), System.Windows.Forms.RightToLeft)
    Me.chkFrom.Size = CType(resources.GetObject("chkFrom.Size"), System.Drawing.Size)
    Me.chkFrom.TabIndex = CType(resources.GetObject("chkFrom.TabIndex"), Integer)
    Me.chkFrom.Text = resources.GetString("chkFrom.Text")
    Me.chkFrom.Visible = CType(resources.GetObject("chkFrom.Visible"), Boolean)
    '
    'txtTo
    '
    Me.txtTo.AccessibleDescription = resources.GetString("txtTo.AccessibleDescription")
    Me.txtTo.AccessibleName = resources.GetString("txtTo.AccessibleName")
    Me.txtTo.Anchor = CType(resources.GetObject("txtTo.Anchor"), System.Windows.Forms.AnchorStyles)
    Me.txtTo.BackgroundImage = CType(resources.GetObject("txtTo.BackgroundImage"), System.Drawing.Image)
    Me.txtTo.Dock = CType(resources.GetObject("txtTo.Dock"), System.Windows.Forms.DockStyle)
    Me.txtTo.Enabled = CType(resources.GetObject("txtTo.Enabled"), Boolean)
    Me.txtTo.Font = CType(resources.GetObject("txtTo.Font"), System.Drawing.Font)
    Me.txtTo.ImeMode = CType(resources.GetObject("txtTo.ImeMode"), System.Windows.Forms.ImeMode)
    Me.txtTo.Location = CType(resources.GetObject("txtTo.Location"), System.Drawing.Point)
    Me.txtTo.Name = "txtTo"
    Me.txtTo.ReadOnly = True
    Me.txtTo.RightToLeft = CType(resources.GetObject("txtTo.RightToLeft"), System.Windows.Forms.RightToLeft)
    Me.txtTo.Size = CType(resources.GetObject("txtTo.Size"), System.Drawing.Size)
    Me.txtTo.TabIndex = CType(resources.GetObject("txtTo.TabIndex"), Integer)
    Me.txtTo.Text = resources.GetString("txtTo.Text")
    Me.txtTo.Visible = CType(resources.GetObject("txtTo.Visible"), Boolean)
    '
    'chkTo
    '
    Me.chkTo.AccessibleDescription = resources.GetString("chkTo.AccessibleDescription")
    Me.chkTo.AccessibleName = resources.GetString("chkTo.AccessibleName")
    Me.chkTo.Anchor = CType(resources.GetObject("chkTo.Anchor"), System.Windows.Forms.AnchorStyles)
    Me.chkTo.BackgroundImage = CType(resources.GetObject("chkTo.BackgroundImage"), System.Drawing.Image)
    Me.chkTo.Dock = CType(resources.GetObject("chkTo.Dock"), System.Windows.Forms.DockStyle)
    Me.chkTo.Enabled = CType(resources.GetObject("chkTo.Enabled"), Boolean)
    Me.chkTo.Font = CType(resources.GetObject("chkTo.Font"), System.Drawing.Font)
    Me.chkTo.ImeMode = CType(resources.GetObject("chkTo.ImeMode"), System.Windows.Forms.ImeMode)
    Me.chkTo.Location = CType(resources.GetObject("chkTo.Location"), System.Drawing.Point)
    Me.chkTo.Name = "chkTo"
    Me.chkTo.RightToLeft = CType(resources.GetObject("chkTo.RightToLeft"), System.Windows.Forms.RightToLeft)
    Me.chkTo.Size = CType(resources.GetObject("chkTo.Size"), System.Drawing.Size)
    Me.chkTo.TabIndex = CType(resources.GetObject("chkTo.TabIndex"), Integer)
    Me.chkTo.Text = resources.GetString("chkTo.Text")
    Me.chkTo.Visible = CType(resources.GetObject("chkTo.Visible"), Boolean)
    '
    'lblFrom
    '
    Me.lblFrom.AccessibleDescription = resources.GetString("lblFrom.AccessibleDescription")
    Me.lblFrom.AccessibleName = resources.GetString("lblFrom.AccessibleName")
    Me.lblFrom.Anchor = CType(resources.GetObject("lblFrom.Anchor"), System.Windows.Forms.AnchorStyles)
    Me.lblFrom.AutoSize = CType(resources.GetObject("lblFrom.AutoSize"), Boolean)
    Me.lblFrom.BackgroundImage = CType(resources.GetObject("lblFrom.BackgroundImage"), System.Drawing.Image)
    Me.lblFrom.Dock = CType(resources.GetObject("lblFrom.Dock"), System.Windows.Forms.DockStyle)
    Me.lblFrom.Enabled = CType(resources.GetObject("lblFrom.Enabled"), Boolean)
    Me.lblFrom.Font = CType(resources.GetObject("lblFrom.Font"), System.Drawing.Font)
    Me.lblFrom.ImeMode = CType(resources.GetObject("lblFrom.ImeMode"), System.Windows.Forms.ImeMode)
    Me.lblFrom.Location = CType(resources.GetObject("lblFrom.Location"), System.Drawing.Point)
    Me.lblFrom.Name = "lblFrom"
    Me.lblFrom.RightToLeft = CType(resources.GetObject("lblFrom.RightToLeft"), System.Windows.Forms.RightToLeft)
    Me.lblFrom.Size = CType(resources.GetObject("lblFrom.Size"), System.Drawing.Size)
    Me.lblFrom.TabIndex = CType(resources.GetObject("lblFrom.TabIndex"), Integer)
    Me.lblFrom.Text = resources.GetString("lblFrom.Text")
    Me.lblFrom.Visible = CType(resources.GetObject("lblFrom.Visible"), Boolean)
    '
    'lblTo
    '
    Me.lblTo.AccessibleDescription = resources.GetString("lblTo.AccessibleDescription")
    Me.lblTo.AccessibleName = resources.GetString("lblTo.AccessibleName")
    Me.lblTo.Anchor = CType(resources.GetObject("lblTo.Anchor"), System.Windows.Forms.AnchorStyles)
    Me.lblTo.AutoSize = CType(resources.GetObject("lblTo.AutoSize"), Boolean)
    Me.lblTo.BackgroundImage = CType(resources.GetObject("lblTo.BackgroundImage"), System.Drawing.Image)
    Me.lblTo.Dock = CType(resources.GetObject("lblTo.Dock"), System.Windows.Forms.DockStyle)
    Me.lblTo.Enabled = CType(resources.GetObject("lblTo.Enabled"), Boolean)
    Me.lblTo.Font = CType(resources.GetObject("lblTo.Font"), System.Drawing.Font)
    Me.lblTo.ImeMode = CType(resources.GetObject("lblTo.ImeMode"), System.Windows.Forms.ImeMode)
    Me.lblTo.Location = CType(resources.GetObject("lblTo.Location"), System.Drawing.Point)
    Me.lblTo.Name = "lblTo"
    Me.lblTo.RightToLeft = CType(resources.GetObject("lblTo.RightToLeft"), System.Windows.Forms.RightToLeft)
    Me.lblTo.Size = CType(resources.GetObject("lblTo.Size"), System.Drawing.Size)
    Me.lblTo.TabIndex = CType(resources.GetObject("lblTo.TabIndex"), Integer)
    Me.lblTo.Text = resources.GetString("lblTo.Text")
    Me.lblTo.Visible = CType(resources.GetObject("lblTo.Visible"), Boolean)
    '
    'ctlMonthYearSelection
    '
    Me.AccessibleDescription = resources.GetString("$this.AccessibleDescription")
    Me.AccessibleName = resources.GetString("$this.AccessibleName")
    Me.AutoScroll = CType(resources.GetObject("$this.AutoScroll"), Boolean)
    Me.AutoScrollMargin = CType(resources.GetObject("$this.AutoScrollMargin"), System.Drawing.Size)
    Me.AutoScrollMinSize = CType(resources.GetObject("$this.AutoScrollMinSize"), System.Drawing.Size)
    Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
    Me.Controls.Add(Me.txtTo)
    Me.Controls.Add(Me.txtFrom)
    Me.Controls.Add(Me.lblFrom)
    Me.Controls.Add(Me.chkFrom)
    Me.Controls.Add(Me.chkTo)
    Me.Controls.Add(Me.lblTo)
    Me.Enabled = CType(resources.GetObject("$this.Enabled"), Boolean)
    Me.Font = CType(resources.GetObject("$this.Font"), System.Drawing.Font)
    Me.ImeMode = CType(resources.GetObject("$this.ImeMode"), System.Windows.Forms.ImeMode)
    Me.Location = CType(resources.GetObject("$this.Location"), System.Drawing.Point)
    Me.Name = "ctlMonthYearSelection"
    Me.RightToLeft = CType(resources.GetObject("$this.RightToLeft"), System.Windows.Forms.RightToLeft)
    Me.Size = CType(resources.GetObject("$this.Size"), System.Drawing.Size)
    CType(Me.txtFrom, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtTo, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)

  End Sub

End Class
