<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Form1
	Inherits System.Windows.Forms.Form

	Private components As System.ComponentModel.IContainer

	<System.Diagnostics.DebuggerStepThrough()>
	Private Sub InitializeComponent()
		Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
		Me.TSMI_Wczytaj = New System.Windows.Forms.ToolStripMenuItem()
		Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
		Me.TSL_Status = New System.Windows.Forms.ToolStripStatusLabel()
		Me.TS_ProgressBar = New System.Windows.Forms.ToolStripProgressBar()
		Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
		Me.DGV_Spis = New System.Windows.Forms.DataGridView()
		Me.DGV_Wiersze_v01 = New System.Windows.Forms.DataGridView()
		Me.DGV_Wiersze_v02 = New System.Windows.Forms.DataGridView()
		Me.SplitContainer1.Panel1.SuspendLayout()
		Me.SplitContainer1.Panel2.SuspendLayout()
		Me.SplitContainer1.SuspendLayout()
		Me.SuspendLayout()
		'
		'MenuStrip1
		'
		Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TSMI_Wczytaj})
		Me.MenuStrip1.Name = "MenuStrip1"
		'
		'TSMI_Wczytaj
		'
		Me.TSMI_Wczytaj.Name = "TSMI_Wczytaj"
		Me.TSMI_Wczytaj.Text = "Wczytaj plik JPK_PKPiR…"
		'
		'StatusStrip1
		'
		Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TSL_Status, Me.TS_ProgressBar})
		Me.StatusStrip1.Name = "StatusStrip1"
		'
		'TSL_Status
		'
		Me.TSL_Status.Name = "TSL_Status"
		Me.TSL_Status.Spring = True
		Me.TSL_Status.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'TS_ProgressBar
		'
		Me.TS_ProgressBar.Name = "TS_ProgressBar"
		Me.TS_ProgressBar.Style = System.Windows.Forms.ProgressBarStyle.Marquee
		Me.TS_ProgressBar.Visible = False
		'
		'SplitContainer1
		'
		Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
		Me.SplitContainer1.Name = "SplitContainer1"
		Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
		Me.SplitContainer1.Panel1.Controls.Add(Me.DGV_Spis)
		Me.SplitContainer1.Panel2.Controls.Add(Me.DGV_Wiersze_v01)
		Me.SplitContainer1.Panel2.Controls.Add(Me.DGV_Wiersze_v02)
		Me.SplitContainer1.Size = New System.Drawing.Size(900, 554)
		Me.SplitContainer1.SplitterDistance = 150
		'
		'DGV_Spis
		'
		Me.DGV_Spis.Dock = System.Windows.Forms.DockStyle.Fill
		Me.DGV_Spis.Name = "DGV_Spis"
		Me.DGV_Spis.ReadOnly = True
		'
		'DGV_Wiersze_v01 (on top of DGV_Wiersze_v02 while visible)
		'
		Me.DGV_Wiersze_v01.Dock = System.Windows.Forms.DockStyle.Fill
		Me.DGV_Wiersze_v01.Name = "DGV_Wiersze_v01"
		Me.DGV_Wiersze_v01.ReadOnly = True
		'
		'DGV_Wiersze_v02
		'
		Me.DGV_Wiersze_v02.Dock = System.Windows.Forms.DockStyle.Fill
		Me.DGV_Wiersze_v02.Name = "DGV_Wiersze_v02"
		Me.DGV_Wiersze_v02.ReadOnly = True
		'
		'Form1
		'
		Me.ClientSize = New System.Drawing.Size(900, 600)
		Me.Controls.Add(Me.SplitContainer1)
		Me.Controls.Add(Me.StatusStrip1)
		Me.Controls.Add(Me.MenuStrip1)
		Me.MainMenuStrip = Me.MenuStrip1
		Me.Name = "Form1"
		Me.Text = "Import JPK_PKPiR"
		Me.SplitContainer1.Panel1.ResumeLayout(False)
		Me.SplitContainer1.Panel2.ResumeLayout(False)
		Me.SplitContainer1.ResumeLayout(False)
		Me.ResumeLayout(False)
		Me.PerformLayout()
	End Sub

	Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
	Friend WithEvents TSMI_Wczytaj As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
	Friend WithEvents TSL_Status As System.Windows.Forms.ToolStripStatusLabel
	Friend WithEvents TS_ProgressBar As System.Windows.Forms.ToolStripProgressBar
	Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
	Friend WithEvents DGV_Spis As System.Windows.Forms.DataGridView
	Friend WithEvents DGV_Wiersze_v01 As System.Windows.Forms.DataGridView
	Friend WithEvents DGV_Wiersze_v02 As System.Windows.Forms.DataGridView

End Class
