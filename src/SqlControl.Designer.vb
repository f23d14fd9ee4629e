<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SqlControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.SQLPanel = New System.Windows.Forms.Panel()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Lsqlstatus = New System.Windows.Forms.Label()
        Me.ProgressBarDownload = New System.Windows.Forms.ProgressBar()
        Me.tDBpath = New System.Windows.Forms.TextBox()
        Me.lblgendb = New System.Windows.Forms.Label()
        Me.AFB_Error = New System.Windows.Forms.PictureBox()
        Me.AFB_OK = New System.Windows.Forms.PictureBox()
        Me.Bgendb = New System.Windows.Forms.Button()
        Me.CBSQLcatalogs = New System.Windows.Forms.ComboBox()
        Me.TSQLResult = New System.Windows.Forms.TextBox()
        Me.TSQLpassword = New System.Windows.Forms.TextBox()
        Me.lSQLpassword = New System.Windows.Forms.Label()
        Me.LSQLuser = New System.Windows.Forms.Label()
        Me.TSQLuser = New System.Windows.Forms.TextBox()
        Me.CBSQLservers = New System.Windows.Forms.ComboBox()
        Me.Bzoekdb = New System.Windows.Forms.Button()
        Me.SQLPanel.SuspendLayout()
        CType(Me.AFB_Error, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AFB_OK, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SQLPanel
        '
        Me.SQLPanel.Controls.Add(Me.Button3)
        Me.SQLPanel.Controls.Add(Me.Button1)
        Me.SQLPanel.Controls.Add(Me.Lsqlstatus)
        Me.SQLPanel.Controls.Add(Me.ProgressBarDownload)
        Me.SQLPanel.Controls.Add(Me.tDBpath)
        Me.SQLPanel.Controls.Add(Me.lblgendb)
        Me.SQLPanel.Controls.Add(Me.AFB_Error)
        Me.SQLPanel.Controls.Add(Me.AFB_OK)
        Me.SQLPanel.Controls.Add(Me.Bgendb)
        Me.SQLPanel.Controls.Add(Me.CBSQLcatalogs)
        Me.SQLPanel.Controls.Add(Me.TSQLResult)
        Me.SQLPanel.Controls.Add(Me.TSQLpassword)
        Me.SQLPanel.Controls.Add(Me.lSQLpassword)
        Me.SQLPanel.Controls.Add(Me.LSQLuser)
        Me.SQLPanel.Controls.Add(Me.TSQLuser)
        Me.SQLPanel.Controls.Add(Me.CBSQLservers)
        Me.SQLPanel.Controls.Add(Me.Bzoekdb)
        Me.SQLPanel.Location = New System.Drawing.Point(15, 16)
        Me.SQLPanel.Name = "SQLPanel"
        Me.SQLPanel.Size = New System.Drawing.Size(765, 381)
        Me.SQLPanel.TabIndex = 4
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(579, 66)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(115, 23)
        Me.Button3.TabIndex = 39
        Me.Button3.Text = "Activeer Gateway"
        Me.Button3.UseVisualStyleBackColor = True
        Me.Button3.Visible = False
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(30, 144)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.TabIndex = 37
        Me.Button1.Text = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        Me.Button1.Visible = False
        '
        'Lsqlstatus
        '
        Me.Lsqlstatus.AutoSize = True
        Me.Lsqlstatus.Location = New System.Drawing.Point(15, 100)
        Me.Lsqlstatus.Name = "Lsqlstatus"
        Me.Lsqlstatus.Size = New System.Drawing.Size(79, 13)
        Me.Lsqlstatus.TabIndex = 36
        Me.Lsqlstatus.Text = "Download SQL"
        Me.Lsqlstatus.Visible = False
        '
        'ProgressBarDownload
        '
        Me.ProgressBarDownload.Location = New System.Drawing.Point(159, 95)
        Me.ProgressBarDownload.Name = "ProgressBarDownload"
        Me.ProgressBarDownload.Size = New System.Drawing.Size(283, 23)
        Me.ProgressBarDownload.TabIndex = 1
        Me.ProgressBarDownload.Visible = False
        '
        'tDBpath
        '
        Me.tDBpath.Location = New System.Drawing.Point(159, 69)
        Me.tDBpath.Name = "tDBpath"
        Me.tDBpath.Size = New System.Drawing.Size(283, 20)
        Me.tDBpath.TabIndex = 33
        Me.tDBpath.Visible = False
        Me.tDBpath.WordWrap = False
        '
        'lblgendb
        '
        Me.lblgendb.AutoSize = True
        Me.lblgendb.Location = New System.Drawing.Point(15, 77)
        Me.lblgendb.Name = "lblgendb"
        Me.lblgendb.Size = New System.Drawing.Size(99, 13)
        Me.lblgendb.TabIndex = 32
        Me.lblgendb.Text = "Geen db gevonden"
        Me.lblgendb.Visible = False
        '
        'AFB_Error
        '
        Me.AFB_Error.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AFB_Error.ErrorImage = Global.ObtaRia.My.Resources.Resources.fout
        Me.AFB_Error.ImageLocation = "resources"
        Me.AFB_Error.Location = New System.Drawing.Point(682, 309)
        Me.AFB_Error.Name = "AFB_Error"
        Me.AFB_Error.Size = New System.Drawing.Size(52, 53)
        Me.AFB_Error.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.AFB_Error.TabIndex = 31
        Me.AFB_Error.TabStop = False
        Me.AFB_Error.Visible = False
        '
        'AFB_OK
        '
        Me.AFB_OK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AFB_OK.Image = Global.ObtaRia.My.Resources.Resources.ok
        Me.AFB_OK.Location = New System.Drawing.Point(682, 309)
        Me.AFB_OK.Name = "AFB_OK"
        Me.AFB_OK.Size = New System.Drawing.Size(52, 53)
        Me.AFB_OK.TabIndex = 28
        Me.AFB_OK.TabStop = False
        Me.AFB_OK.Visible = False
        '
        'Bgendb
        '
        Me.Bgendb.Location = New System.Drawing.Point(458, 67)
        Me.Bgendb.Name = "Bgendb"
        Me.Bgendb.Size = New System.Drawing.Size(115, 23)
        Me.Bgendb.TabIndex = 9
        Me.Bgendb.Text = "Genereer Database"
        Me.Bgendb.UseVisualStyleBackColor = True
        Me.Bgendb.Visible = False
        '
        'CBSQLcatalogs
        '
        Me.CBSQLcatalogs.Enabled = False
        Me.CBSQLcatalogs.FormattingEnabled = True
        Me.CBSQLcatalogs.Location = New System.Drawing.Point(159, 42)
        Me.CBSQLcatalogs.Name = "CBSQLcatalogs"
        Me.CBSQLcatalogs.Size = New System.Drawing.Size(283, 21)
        Me.CBSQLcatalogs.TabIndex = 7
        '
        'TSQLResult
        '
        Me.TSQLResult.Location = New System.Drawing.Point(137, 194)
        Me.TSQLResult.Multiline = True
        Me.TSQLResult.Name = "TSQLResult"
        Me.TSQLResult.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TSQLResult.Size = New System.Drawing.Size(293, 158)
        Me.TSQLResult.TabIndex = 6
        '
        'TSQLpassword
        '
        Me.TSQLpassword.Location = New System.Drawing.Point(537, 41)
        Me.TSQLpassword.Name = "TSQLpassword"
        Me.TSQLpassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TSQLpassword.Size = New System.Drawing.Size(217, 20)
        Me.TSQLpassword.TabIndex = 5
        '
        'lSQLpassword
        '
        Me.lSQLpassword.AutoSize = True
        Me.lSQLpassword.Enabled = False
        Me.lSQLpassword.Location = New System.Drawing.Point(455, 48)
        Me.lSQLpassword.Name = "lSQLpassword"
        Me.lSQLpassword.Size = New System.Drawing.Size(77, 13)
        Me.lSQLpassword.TabIndex = 4
        Me.lSQLpassword.Text = "SQL Password"
        '
        'LSQLuser
        '
        Me.LSQLuser.AutoSize = True
        Me.LSQLuser.Enabled = False
        Me.LSQLuser.Location = New System.Drawing.Point(455, 22)
        Me.LSQLuser.Name = "LSQLuser"
        Me.LSQLuser.Size = New System.Drawing.Size(53, 13)
        Me.LSQLuser.TabIndex = 3
        Me.LSQLuser.Text = "SQL User"
        '
        'TSQLuser
        '
        Me.TSQLuser.Location = New System.Drawing.Point(537, 15)
        Me.TSQLuser.Name = "TSQLuser"
        Me.TSQLuser.Size = New System.Drawing.Size(217, 20)
        Me.TSQLuser.TabIndex = 2
        '
        'CBSQLservers
        '
        Me.CBSQLservers.Enabled = False
        Me.CBSQLservers.FormattingEnabled = True
        Me.CBSQLservers.Location = New System.Drawing.Point(159, 14)
        Me.CBSQLservers.Name = "CBSQLservers"
        Me.CBSQLservers.Size = New System.Drawing.Size(283, 21)
        Me.CBSQLservers.TabIndex = 1
        '
        'Bzoekdb
        '
        Me.Bzoekdb.Location = New System.Drawing.Point(18, 13)
        Me.Bzoekdb.Name = "Bzoekdb"
        Me.Bzoekdb.Size = New System.Drawing.Size(100, 23)
        Me.Bzoekdb.TabIndex = 0
        Me.Bzoekdb.Text = "Zoek SQL server"
        Me.Bzoekdb.UseVisualStyleBackColor = True
        '
        'SqlControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.SQLPanel)
        Me.Name = "SqlControl"
        Me.Size = New System.Drawing.Size(991, 499)
        Me.SQLPanel.ResumeLayout(False)
        Me.SQLPanel.PerformLayout()
        CType(Me.AFB_Error, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AFB_OK, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SQLPanel As System.Windows.Forms.Panel
    Friend WithEvents CBSQLcatalogs As System.Windows.Forms.ComboBox
    Friend WithEvents TSQLResult As System.Windows.Forms.TextBox
    Friend WithEvents TSQLpassword As System.Windows.Forms.TextBox
    Friend WithEvents lSQLpassword As System.Windows.Forms.Label
    Friend WithEvents LSQLuser As System.Windows.Forms.Label
    Friend WithEvents TSQLuser As System.Windows.Forms.TextBox
    Friend WithEvents CBSQLservers As System.Windows.Forms.ComboBox
    Friend WithEvents Bzoekdb As System.Windows.Forms.Button
    Friend WithEvents Bgendb As System.Windows.Forms.Button
    Friend WithEvents AFB_OK As System.Windows.Forms.PictureBox
    Friend WithEvents AFB_Error As System.Windows.Forms.PictureBox
    Friend WithEvents lblgendb As System.Windows.Forms.Label
    Friend WithEvents tDBpath As System.Windows.Forms.TextBox
    Friend WithEvents ProgressBarDownload As System.Windows.Forms.ProgressBar
    Friend WithEvents Lsqlstatus As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
End Class
