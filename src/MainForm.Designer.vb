<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.tp_Meter = New System.Windows.Forms.TabPage
        Me.tp_Chart = New System.Windows.Forms.TabPage
        Me.tp_Report = New System.Windows.Forms.TabPage
        Me.tp_BP = New System.Windows.Forms.TabPage
        Me.tp_Export = New System.Windows.Forms.TabPage
        Me.btn_Download = New System.Windows.Forms.Button
        Me.btn_ClearMemory = New System.Windows.Forms.Button
        Me.btn_SetClock = New System.Windows.Forms.Button
        Me.btn_Export = New System.Windows.Forms.Button
        Me.TabControl1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.tp_Meter)
        Me.TabControl1.Controls.Add(Me.tp_Chart)
        Me.TabControl1.Controls.Add(Me.tp_Report)
        Me.TabControl1.Controls.Add(Me.tp_BP)
        Me.TabControl1.Controls.Add(Me.tp_Export)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Name = "TabControl1"
        '
        'tp_Meter
        '
        Me.tp_Meter.BackColor = System.Drawing.Color.SteelBlue
        Me.tp_Meter.Controls.Add(Me.btn_Download)
        Me.tp_Meter.Controls.Add(Me.btn_ClearMemory)
        Me.tp_Meter.Controls.Add(Me.btn_SetClock)
        Me.tp_Meter.Name = "tp_Meter"
        '
        'tp_Chart
        '
        Me.tp_Chart.BackColor = System.Drawing.Color.SteelBlue
        Me.tp_Chart.Name = "tp_Chart"
        '
        'tp_Report
        '
        Me.tp_Report.BackColor = System.Drawing.Color.SteelBlue
        Me.tp_Report.Name = "tp_Report"
        '
        'tp_BP
        '
        Me.tp_BP.BackColor = System.Drawing.Color.SteelBlue
        Me.tp_BP.Name = "tp_BP"
        '
        'tp_Export
        '
        Me.tp_Export.BackColor = System.Drawing.Color.SteelBlue
        Me.tp_Export.Controls.Add(Me.btn_Export)
        Me.tp_Export.Name = "tp_Export"
        '
        'btn_Download
        '
        Me.btn_Download.BackColor = System.Drawing.SystemColors.Control
        Me.btn_Download.Location = New System.Drawing.Point(420, 20)
        Me.btn_Download.Name = "btn_Download"
        Me.btn_Download.Size = New System.Drawing.Size(160, 40)
        '
        'btn_ClearMemory
        '
        Me.btn_ClearMemory.BackColor = System.Drawing.SystemColors.Control
        Me.btn_ClearMemory.Location = New System.Drawing.Point(420, 70)
        Me.btn_ClearMemory.Name = "btn_ClearMemory"
        Me.btn_ClearMemory.Size = New System.Drawing.Size(160, 40)
        '
        'btn_SetClock
        '
        Me.btn_SetClock.BackColor = System.Drawing.SystemColors.Control
        Me.btn_SetClock.Location = New System.Drawing.Point(420, 120)
        Me.btn_SetClock.Name = "btn_SetClock"
        Me.btn_SetClock.Size = New System.Drawing.Size(160, 40)
        '
        'btn_Export
        '
        Me.btn_Export.BackColor = System.Drawing.SystemColors.Control
        Me.btn_Export.Location = New System.Drawing.Point(20, 20)
        Me.btn_Export.Name = "btn_Export"
        Me.btn_Export.Size = New System.Drawing.Size(160, 40)
        '
        'MainForm
        '
        Me.ClientSize = New System.Drawing.Size(760, 660)
        Me.Controls.Add(Me.TabControl1)
        Me.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.Name = "MainForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.TabControl1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents tp_Meter As System.Windows.Forms.TabPage
    Friend WithEvents tp_Chart As System.Windows.Forms.TabPage
    Friend WithEvents tp_Report As System.Windows.Forms.TabPage
    Friend WithEvents tp_BP As System.Windows.Forms.TabPage
    Friend WithEvents tp_Export As System.Windows.Forms.TabPage
    Friend WithEvents btn_Download As System.Windows.Forms.Button
    Friend WithEvents btn_ClearMemory As System.Windows.Forms.Button
    Friend WithEvents btn_SetClock As System.Windows.Forms.Button
    Friend WithEvents btn_Export As System.Windows.Forms.Button
End Class
