<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FHelpdeskTool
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
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabSQL = New System.Windows.Forms.TabPage()
        Me.SqlControl1 = New ObtaRia.SqlControl()
        Me.TabBackup = New System.Windows.Forms.TabPage()
        Me.BackupRestore1 = New ObtaRia.BackupRestore()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.LStatusbalk = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TabControl1.SuspendLayout()
        Me.TabSQL.SuspendLayout()
        Me.TabBackup.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabSQL)
        Me.TabControl1.Controls.Add(Me.TabBackup)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(800, 505)
        Me.TabControl1.TabIndex = 0
        '
        'TabSQL
        '
        Me.TabSQL.Controls.Add(Me.SqlControl1)
        Me.TabSQL.Location = New System.Drawing.Point(4, 22)
        Me.TabSQL.Name = "TabSQL"
        Me.TabSQL.Size = New System.Drawing.Size(792, 479)
        Me.TabSQL.TabIndex = 0
        Me.TabSQL.Text = "SQL"
        Me.TabSQL.UseVisualStyleBackColor = True
        '
        'SqlControl1
        '
        Me.SqlControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SqlControl1.Location = New System.Drawing.Point(0, 0)
        Me.SqlControl1.Name = "SqlControl1"
        Me.SqlControl1.TabIndex = 0
        '
        'TabBackup
        '
        Me.TabBackup.Controls.Add(Me.BackupRestore1)
        Me.TabBackup.Location = New System.Drawing.Point(4, 22)
        Me.TabBackup.Name = "TabBackup"
        Me.TabBackup.Size = New System.Drawing.Size(792, 479)
        Me.TabBackup.TabIndex = 1
        Me.TabBackup.Text = "Backup"
        Me.TabBackup.UseVisualStyleBackColor = True
        '
        'BackupRestore1
        '
        Me.BackupRestore1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BackupRestore1.Location = New System.Drawing.Point(0, 0)
        Me.BackupRestore1.Name = "BackupRestore1"
        Me.BackupRestore1.TabIndex = 0
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LStatusbalk})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 505)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(800, 22)
        Me.StatusStrip1.TabIndex = 1
        '
        'LStatusbalk
        '
        Me.LStatusbalk.Name = "LStatusbalk"
        Me.LStatusbalk.Size = New System.Drawing.Size(0, 17)
        '
        'FHelpdeskTool
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 527)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Name = "FHelpdeskTool"
        Me.Text = "Helpdesk"
        Me.TabControl1.ResumeLayout(False)
        Me.TabSQL.ResumeLayout(False)
        Me.TabBackup.ResumeLayout(False)
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabSQL As System.Windows.Forms.TabPage
    Friend WithEvents SqlControl1 As ObtaRia.SqlControl
    Friend WithEvents TabBackup As System.Windows.Forms.TabPage
    Friend WithEvents BackupRestore1 As ObtaRia.BackupRestore
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents LStatusbalk As System.Windows.Forms.ToolStripStatusLabel
End Class
