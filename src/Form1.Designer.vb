<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub InitializeComponent()
        Me.statusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.lblStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.cboVsName = New System.Windows.Forms.ComboBox()
        Me.btnRepair = New System.Windows.Forms.Button()
        Me.btnRemove = New System.Windows.Forms.Button()
        Me.statusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'statusStrip1
        '
        Me.statusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblStatus})
        Me.statusStrip1.AutoSize = False
        Me.statusStrip1.Name = "statusStrip1"
        Me.statusStrip1.Size = New System.Drawing.Size(384, 22)
        Me.statusStrip1.SizingGrip = False
        '
        'lblStatus
        '
        Me.lblStatus.Name = "lblStatus"
        '
        'cboVsName
        '
        Me.cboVsName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboVsName.Items.AddRange(New Object() {"Visual Studio 2010"})
        Me.cboVsName.Location = New System.Drawing.Point(12, 12)
        Me.cboVsName.Name = "cboVsName"
        Me.cboVsName.Size = New System.Drawing.Size(360, 21)
        '
        'btnRepair
        '
        Me.btnRepair.Location = New System.Drawing.Point(216, 45)
        Me.btnRepair.Name = "btnRepair"
        Me.btnRepair.Size = New System.Drawing.Size(75, 23)
        Me.btnRepair.Text = "Repair"
        '
        'btnRemove
        '
        Me.btnRemove.Location = New System.Drawing.Point(297, 45)
        Me.btnRemove.Name = "btnRemove"
        Me.btnRemove.Size = New System.Drawing.Size(75, 23)
        Me.btnRemove.Text = "Remove"
        '
        'Form1
        '
        Me.ClientSize = New System.Drawing.Size(384, 102)
        Me.Controls.Add(Me.statusStrip1)
        Me.Controls.Add(Me.cboVsName)
        Me.Controls.Add(Me.btnRepair)
        Me.Controls.Add(Me.btnRemove)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Command Assist"
        Me.statusStrip1.ResumeLayout(False)
        Me.statusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents statusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents lblStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents cboVsName As System.Windows.Forms.ComboBox
    Friend WithEvents btnRepair As System.Windows.Forms.Button
    Friend WithEvents btnRemove As System.Windows.Forms.Button
End Class
