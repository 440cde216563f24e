<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlReportRecoAccuracyGrouped
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents lblHeader As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents CrystalReportViewer1 As CrystalDecisions.Windows.Forms.CrystalReportViewer
    Friend WithEvents CrystalReportViewer1_Panel As System.Windows.Forms.Panel
    Friend WithEvents CtlMonthYearSelection1 As StatViewer.ctlMonthYearSelection

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(ctlReportRecoAccuracyGrouped))
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Me.lblHeader = New Infragistics.Win.Misc.UltraLabel
        Me.CrystalReportViewer1_Panel = New System.Windows.Forms.Panel
        Me.CrystalReportViewer1 = New CrystalDecisions.Windows.Forms.CrystalReportViewer
        Me.CtlMonthYearSelection1 = New StatViewer.ctlMonthYearSelection
        Me.CrystalReportViewer1_Panel.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblHeader
        '
        Me.lblHeader.AccessibleDescription = resources.GetString("lblHeader.AccessibleDescription")
        Me.lblHeader.AccessibleName = resources.GetString("lblHeader.AccessibleName")
        Me.lblHeader.Anchor = CType(resources.GetObject("lblHeader.Anchor"), System.Windows.Forms.AnchorStyles)
        Appearance1.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Appearance1.BackColor2 = System.Drawing.Color.Blue
        Appearance1.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Appearance1.TextVAlign = Infragistics.Win.VAlign.Middle
        Me.lblHeader.Appearance = Appearance1
        Me.lblHeader.AutoSize = CType(resources.GetObject("lblHeader.AutoSize"), Boolean)
        Me.lblHeader.BackColor = System.Drawing.Color.FromArgb(CType(CType(196, Byte), Integer), CType(CType(218, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.lblHeader.BackgroundImage = CType(resources.GetObject("lblHeader.BackgroundImage"), System.Drawing.Image)
        Me.lblHeader.Dock = CType(resources.GetObject("lblHeader.Dock"), System.Windows.Forms.DockStyle)
        Me.lblHeader.Enabled = CType(resources.GetObject("lblHeader.Enabled"), Boolean)
        Me.lblHeader.Font = CType(resources.GetObject("lblHeader.Font"), System.Drawing.Font)
        Me.lblHeader.ForeColor = System.Drawing.Color.White
        Me.lblHeader.ImeMode = CType(resources.GetObject("lblHeader.ImeMode"), System.Windows.Forms.ImeMode)
        Me.lblHeader.Location = CType(resources.GetObject("lblHeader.Location"), System.Drawing.Point)
        Me.lblHeader.Name = "lblHeader"
        Me.lblHeader.RightToLeft = CType(resources.GetObject("lblHeader.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.lblHeader.Size = CType(resources.GetObject("lblHeader.Size"), System.Drawing.Size)
        Me.lblHeader.TabIndex = CType(resources.GetObject("lblHeader.TabIndex"), Integer)
        Me.lblHeader.Text = resources.GetString("lblHeader.Text")
        Me.lblHeader.Visible = CType(resources.GetObject("lblHeader.Visible"), Boolean)
        '
        'CrystalReportViewer1_Panel
        '
        Me.CrystalReportViewer1_Panel.AccessibleDescription = resources.GetString("CrystalReportViewer1_Panel.AccessibleDescription")
        Me.CrystalReportViewer1_Panel.AccessibleName = resources.GetString("CrystalReportViewer1_Panel.AccessibleName")
        Me.CrystalReportViewer1_Panel.Anchor = CType(resources.GetObject("CrystalReportViewer1_Panel.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.CrystalReportViewer1_Panel.AutoScroll = CType(resources.GetObject("CrystalReportViewer1_Panel.AutoScroll"), Boolean)
        Me.CrystalReportViewer1_Panel.AutoScrollMargin = CType(resources.GetObject("CrystalReportViewer1_Panel.AutoScrollMargin"), System.Drawing.Size)
        Me.CrystalReportViewer1_Panel.AutoScrollMinSize = CType(resources.GetObject("CrystalReportViewer1_Panel.AutoScrollMinSize"), System.Drawing.Size)
        Me.CrystalReportViewer1_Panel.BackgroundImage = CType(resources.GetObject("CrystalReportViewer1_Panel.BackgroundImage"), System.Drawing.Image)
        Me.CrystalReportViewer1_Panel.Controls.Add(Me.CrystalReportViewer1)
        Me.CrystalReportViewer1_Panel.Dock = CType(resources.GetObject("CrystalReportViewer1_Panel.Dock"), System.Windows.Forms.DockStyle)
        Me.CrystalReportViewer1_Panel.Enabled = CType(resources.GetObject("CrystalReportViewer1_Panel.Enabled"), Boolean)
        Me.CrystalReportViewer1_Panel.Font = CType(resources.GetObject("CrystalReportViewer1_Panel.Font"), System.Drawing.Font)
        Me.CrystalReportViewer1_Panel.ImeMode = CType(resources.GetObject("CrystalReportViewer1_Panel.ImeMode"), System.Windows.Forms.ImeMode)
        Me.CrystalReportViewer1_Panel.Location = CType(resources.GetObject("CrystalReportViewer1_Panel.Location"), System.Drawing.Point)
        Me.CrystalReportViewer1_Panel.Name = "CrystalReportViewer1_Panel"
        Me.CrystalReportViewer1_Panel.RightToLeft = CType(resources.GetObject("CrystalReportViewer1_Panel.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.CrystalReportViewer1_Panel.Size = CType(resources.GetObject("CrystalReportViewer1_Panel.Size"), System.Drawing.Size)
        Me.CrystalReportViewer1_Panel.TabIndex = CType(resources.GetObject("CrystalReportViewer1_Panel.TabIndex"), Integer)
        Me.CrystalReportViewer1_Panel.Text = resources.GetString("CrystalReportViewer1_Panel.Text")
        Me.CrystalReportViewer1_Panel.Visible = CType(resources.GetObject("CrystalReportViewer1_Panel.Visible"), Boolean)
        '
        'CrystalReportViewer1
        '
        Me.CrystalReportViewer1.AccessibleDescription = resources.GetString("CrystalReportViewer1.AccessibleDescription")
        Me.CrystalReportViewer1.AccessibleName = resources.GetString("CrystalReportViewer1.AccessibleName")
        Me.CrystalReportViewer1.ActiveViewIndex = -1
        Me.CrystalReportViewer1.Anchor = CType(resources.GetObject("CrystalReportViewer1.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.CrystalReportViewer1.AutoScroll = CType(resources.GetObject("CrystalReportViewer1.AutoScroll"), Boolean)
        Me.CrystalReportViewer1.AutoScrollMargin = CType(resources.GetObject("CrystalReportViewer1.AutoScrollMargin"), System.Drawing.Size)
        Me.CrystalReportViewer1.AutoScrollMinSize = CType(resources.GetObject("CrystalReportViewer1.AutoScrollMinSize"), System.Drawing.Size)
        Me.CrystalReportViewer1.BackgroundImage = CType(resources.GetObject("CrystalReportViewer1.BackgroundImage"), System.Drawing.Image)
        Me.CrystalReportViewer1.DisplayBackgroundEdge = CType(resources.GetObject("CrystalReportViewer1.DisplayBackgroundEdge"), Boolean)
        Me.CrystalReportViewer1.DisplayGroupTree = CType(resources.GetObject("CrystalReportViewer1.DisplayGroupTree"), Boolean)
        Me.CrystalReportViewer1.DisplayToolbar = CType(resources.GetObject("CrystalReportViewer1.DisplayToolbar"), Boolean)
        Me.CrystalReportViewer1.Dock = CType(resources.GetObject("CrystalReportViewer1.Dock"), System.Windows.Forms.DockStyle)
        Me.CrystalReportViewer1.Enabled = CType(resources.GetObject("CrystalReportViewer1.Enabled"), Boolean)
        Me.CrystalReportViewer1.EnableDrillDown = CType(resources.GetObject("CrystalReportViewer1.EnableDrillDown"), Boolean)
        Me.CrystalReportViewer1.Font = CType(resources.GetObject("CrystalReportViewer1.Font"), System.Drawing.Font)
        Me.CrystalReportViewer1.ImeMode = CType(resources.GetObject("CrystalReportViewer1.ImeMode"), System.Windows.Forms.ImeMode)
        Me.CrystalReportViewer1.Location = CType(resources.GetObject("CrystalReportViewer1.Location"), System.Drawing.Point)
        Me.CrystalReportViewer1.Name = "CrystalReportViewer1"
        Me.CrystalReportViewer1.ReportSource = Nothing
        Me.CrystalReportViewer1.RightToLeft = CType(resources.GetObject("CrystalReportViewer1.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.CrystalReportViewer1.ShowCloseButton = CType(resources.GetObject("CrystalReportViewer1.ShowCloseButton"), Boolean)
        Me.CrystalReportViewer1.ShowExportButton = CType(resources.GetObject("CrystalReportViewer1.ShowExportButton"), Boolean)
        Me.CrystalReportViewer1.ShowGotoPageButton = CType(resources.GetObject("CrystalReportViewer1.ShowGotoPageButton"), Boolean)
        Me.CrystalReportViewer1.ShowGroupTreeButton = CType(resources.GetObject("CrystalReportViewer1.ShowGroupTreeButton"), Boolean)
        Me.CrystalReportViewer1.ShowPageNavigateButtons = CType(resources.GetObject("CrystalReportViewer1.ShowPageNavigateButtons"), Boolean)
        Me.CrystalReportViewer1.ShowPrintButton = CType(resources.GetObject("CrystalReportViewer1.ShowPrintButton"), Boolean)
        Me.CrystalReportViewer1.ShowRefreshButton = CType(resources.GetObject("CrystalReportViewer1.ShowRefreshButton"), Boolean)
        Me.CrystalReportViewer1.ShowTextSearchButton = CType(resources.GetObject("CrystalReportViewer1.ShowTextSearchButton"), Boolean)
        Me.CrystalReportViewer1.ShowZoomButton = CType(resources.GetObject("CrystalReportViewer1.ShowZoomButton"), Boolean)
        Me.CrystalReportViewer1.Size = CType(resources.GetObject("CrystalReportViewer1.Size"), System.Drawing.Size)
        Me.CrystalReportViewer1.TabIndex = CType(resources.GetObject("CrystalReportViewer1.TabIndex"), Integer)
        Me.CrystalReportViewer1.Visible = CType(resources.GetObject("CrystalReportViewer1.Visible"), Boolean)
        '
        'CtlMonthYearSelection1
        '
        Me.CtlMonthYearSelection1.AccessibleDescription = resources.GetString("CtlMonthYearSelection1.AccessibleDescription")
        Me.CtlMonthYearSelection1.AccessibleName = resources.GetString("CtlMonthYearSelection1.AccessibleName")
        Me.CtlMonthYearSelection1.Anchor = CType(resources.GetObject("CtlMonthYearSelection1.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.CtlMonthYearSelection1.AutoScroll = CType(resources.GetObject("CtlMonthYearSelection1.AutoScroll"), Boolean)
        Me.CtlMonthYearSelection1.AutoScrollMargin = CType(resources.GetObject("CtlMonthYearSelection1.AutoScrollMargin"), System.Drawing.Size)
        Me.CtlMonthYearSelection1.AutoScrollMinSize = CType(resources.GetObject("CtlMonthYearSelection1.AutoScrollMinSize"), System.Drawing.Size)
        Me.CtlMonthYearSelection1.BackgroundImage = CType(resources.GetObject("CtlMonthYearSelection1.BackgroundImage"), System.Drawing.Image)
        Me.CtlMonthYearSelection1.Dock = CType(resources.GetObject("CtlMonthYearSelection1.Dock"), System.Windows.Forms.DockStyle)
        Me.CtlMonthYearSelection1.Enabled = CType(resources.GetObject("CtlMonthYearSelection1.Enabled"), Boolean)
        Me.CtlMonthYearSelection1.Font = CType(resources.GetObject("CtlMonthYearSelection1.Font"), System.Drawing.Font)
        Me.CtlMonthYearSelection1.FromMonth = 6
        Me.CtlMonthYearSelection1.FromYear = 2006
        Me.CtlMonthYearSelection1.ImeMode = CType(resources.GetObject("CtlMonthYearSelection1.ImeMode"), System.Windows.Forms.ImeMode)
        Me.CtlMonthYearSelection1.Location = CType(resources.GetObject("CtlMonthYearSelection1.Location"), System.Drawing.Point)
        Me.CtlMonthYearSelection1.Name = "CtlMonthYearSelection1"
        Me.CtlMonthYearSelection1.RightToLeft = CType(resources.GetObject("CtlMonthYearSelection1.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.CtlMonthYearSelection1.Size = CType(resources.GetObject("CtlMonthYearSelection1.Size"), System.Drawing.Size)
        Me.CtlMonthYearSelection1.TabIndex = CType(resources.GetObject("CtlMonthYearSelection1.TabIndex"), Integer)
        Me.CtlMonthYearSelection1.ToMonth = 6
        Me.CtlMonthYearSelection1.ToYear = 2006
        Me.CtlMonthYearSelection1.Visible = CType(resources.GetObject("CtlMonthYearSelection1.Visible"), Boolean)
        '
        'ctlReportRecoAccuracyGrouped
        '
        Me.AccessibleDescription = resources.GetString("$this.AccessibleDescription")
        Me.AccessibleName = resources.GetString("$this.AccessibleName")
        Me.AutoScroll = CType(resources.GetObject("$this.AutoScroll"), Boolean)
        Me.AutoScrollMargin = CType(resources.GetObject("$this.AutoScrollMargin"), System.Drawing.Size)
        Me.AutoScrollMinSize = CType(resources.GetObject("$this.AutoScrollMinSize"), System.Drawing.Size)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.Controls.Add(Me.CtlMonthYearSelection1)
        Me.Controls.Add(Me.CrystalReportViewer1_Panel)
        Me.Controls.Add(Me.lblHeader)
        Me.Enabled = CType(resources.GetObject("$this.Enabled"), Boolean)
        Me.Font = CType(resources.GetObject("$this.Font"), System.Drawing.Font)
        Me.ImeMode = CType(resources.GetObject("$this.ImeMode"), System.Windows.Forms.ImeMode)
        Me.Location = CType(resources.GetObject("$this.Location"), System.Drawing.Point)
        Me.Name = "ctlReportRecoAccuracyGrouped"
        Me.RightToLeft = CType(resources.GetObject("$this.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.Size = CType(resources.GetObject("$this.Size"), System.Drawing.Size)
        Me.CrystalReportViewer1_Panel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
