<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BackupRestore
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
        Me.BtnBackup = New System.Windows.Forms.Button()
        Me.PanelBackup = New System.Windows.Forms.Panel()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.backuplocatie = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Statistieken = New System.Windows.Forms.Button()
        Me.GridBackups = New System.Windows.Forms.DataGridView()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.lwachten = New System.Windows.Forms.Label()
        Me.lherstel = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.lstatus = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.ldatabase = New System.Windows.Forms.Label()
        Me.ldbvrij = New System.Windows.Forms.Label()
        Me.llogvrij = New System.Windows.Forms.Label()
        Me.lloggebruik = New System.Windows.Forms.Label()
        Me.llogomvang = New System.Windows.Forms.Label()
        Me.lvrij = New System.Windows.Forms.Label()
        Me.lingebruik = New System.Windows.Forms.Label()
        Me.lbestandomvang = New System.Windows.Forms.Label()
        Me.ldbsize = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tBackupPassword = New System.Windows.Forms.TextBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.PanelBackup.SuspendLayout()
        CType(Me.GridBackups, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BtnBackup
        '
        Me.BtnBackup.Location = New System.Drawing.Point(488, 140)
        Me.BtnBackup.Name = "BtnBackup"
        Me.BtnBackup.Size = New System.Drawing.Size(216, 23)
        Me.BtnBackup.TabIndex = 0
        Me.BtnBackup.Text = "Maak Nieuwe Backup"
        Me.BtnBackup.UseVisualStyleBackColor = True
        '
        'PanelBackup
        '
        Me.PanelBackup.Controls.Add(Me.Button2)
        Me.PanelBackup.Controls.Add(Me.tBackupPassword)
        Me.PanelBackup.Controls.Add(Me.Label12)
        Me.PanelBackup.Controls.Add(Me.backuplocatie)
        Me.PanelBackup.Controls.Add(Me.Label11)
        Me.PanelBackup.Controls.Add(Me.Statistieken)
        Me.PanelBackup.Controls.Add(Me.GridBackups)
        Me.PanelBackup.Controls.Add(Me.Button1)
        Me.PanelBackup.Controls.Add(Me.lwachten)
        Me.PanelBackup.Controls.Add(Me.lherstel)
        Me.PanelBackup.Controls.Add(Me.Label22)
        Me.PanelBackup.Controls.Add(Me.lstatus)
        Me.PanelBackup.Controls.Add(Me.Label20)
        Me.PanelBackup.Controls.Add(Me.ldatabase)
        Me.PanelBackup.Controls.Add(Me.ldbvrij)
        Me.PanelBackup.Controls.Add(Me.llogvrij)
        Me.PanelBackup.Controls.Add(Me.lloggebruik)
        Me.PanelBackup.Controls.Add(Me.llogomvang)
        Me.PanelBackup.Controls.Add(Me.lvrij)
        Me.PanelBackup.Controls.Add(Me.lingebruik)
        Me.PanelBackup.Controls.Add(Me.lbestandomvang)
        Me.PanelBackup.Controls.Add(Me.ldbsize)
        Me.PanelBackup.Controls.Add(Me.Label10)
        Me.PanelBackup.Controls.Add(Me.Label9)
        Me.PanelBackup.Controls.Add(Me.Label8)
        Me.PanelBackup.Controls.Add(Me.Label7)
        Me.PanelBackup.Controls.Add(Me.Label6)
        Me.PanelBackup.Controls.Add(Me.Label5)
        Me.PanelBackup.Controls.Add(Me.Label4)
        Me.PanelBackup.Controls.Add(Me.Label3)
        Me.PanelBackup.Controls.Add(Me.Label2)
        Me.PanelBackup.Controls.Add(Me.Label1)
        Me.PanelBackup.Controls.Add(Me.BtnBackup)
        Me.PanelBackup.Location = New System.Drawing.Point(3, 3)
        Me.PanelBackup.Name = "PanelBackup"
        Me.PanelBackup.Size = New System.Drawing.Size(707, 473)
        Me.PanelBackup.TabIndex = 1
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(8, 112)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(108, 13)
        Me.Label12.TabIndex = 30
        Me.Label12.Text = "Backup Wachtwoord"
        '
        'backuplocatie
        '
        Me.backuplocatie.Location = New System.Drawing.Point(8, 173)
        Me.backuplocatie.Name = "backuplocatie"
        Me.backuplocatie.Size = New System.Drawing.Size(216, 20)
        Me.backuplocatie.TabIndex = 29
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(8, 157)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(190, 13)
        Me.Label11.TabIndex = 28
        Me.Label11.Text = "Backup Locatie (leeg is default locatie)"
        '
        'Statistieken
        '
        Me.Statistieken.Location = New System.Drawing.Point(488, 13)
        Me.Statistieken.Name = "Statistieken"
        Me.Statistieken.Size = New System.Drawing.Size(216, 23)
        Me.Statistieken.TabIndex = 27
        Me.Statistieken.Text = "Opvragen Statistieken"
        Me.Statistieken.UseVisualStyleBackColor = True
        '
        'GridBackups
        '
        Me.GridBackups.AllowUserToAddRows = False
        Me.GridBackups.AllowUserToDeleteRows = False
        Me.GridBackups.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GridBackups.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.GridBackups.Location = New System.Drawing.Point(8, 215)
        Me.GridBackups.MultiSelect = False
        Me.GridBackups.Name = "GridBackups"
        Me.GridBackups.ReadOnly = True
        Me.GridBackups.Size = New System.Drawing.Size(696, 255)
        Me.GridBackups.TabIndex = 26
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(488, 170)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(216, 23)
        Me.Button1.TabIndex = 25
        Me.Button1.Text = "Backup Overzicht"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'lwachten
        '
        Me.lwachten.AutoSize = True
        Me.lwachten.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lwachten.Location = New System.Drawing.Point(4, 4)
        Me.lwachten.Name = "lwachten"
        Me.lwachten.Size = New System.Drawing.Size(260, 24)
        Me.lwachten.TabIndex = 24
        Me.lwachten.Text = "Opvragen gegevens.........."
        Me.lwachten.Visible = False
        '
        'lherstel
        '
        Me.lherstel.AutoSize = True
        Me.lherstel.Location = New System.Drawing.Point(156, 70)
        Me.lherstel.Name = "lherstel"
        Me.lherstel.Size = New System.Drawing.Size(10, 13)
        Me.lherstel.TabIndex = 23
        Me.lherstel.Text = "."
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(71, 70)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(66, 13)
        Me.Label22.TabIndex = 22
        Me.Label22.Text = "Herstelmode"
        '
        'lstatus
        '
        Me.lstatus.AutoSize = True
        Me.lstatus.Location = New System.Drawing.Point(156, 50)
        Me.lstatus.Name = "lstatus"
        Me.lstatus.Size = New System.Drawing.Size(10, 13)
        Me.lstatus.TabIndex = 21
        Me.lstatus.Text = "."
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(71, 50)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(37, 13)
        Me.Label20.TabIndex = 20
        Me.Label20.Text = "Status"
        '
        'ldatabase
        '
        Me.ldatabase.AutoSize = True
        Me.ldatabase.Location = New System.Drawing.Point(156, 30)
        Me.ldatabase.Name = "ldatabase"
        Me.ldatabase.Size = New System.Drawing.Size(10, 13)
        Me.ldatabase.TabIndex = 19
        Me.ldatabase.Text = "."
        '
        'ldbvrij
        '
        Me.ldbvrij.AutoSize = True
        Me.ldbvrij.Location = New System.Drawing.Point(384, 170)
        Me.ldbvrij.Name = "ldbvrij"
        Me.ldbvrij.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ldbvrij.Size = New System.Drawing.Size(10, 13)
        Me.ldbvrij.TabIndex = 18
        Me.ldbvrij.Text = "."
        '
        'llogvrij
        '
        Me.llogvrij.AutoSize = True
        Me.llogvrij.Location = New System.Drawing.Point(384, 150)
        Me.llogvrij.Name = "llogvrij"
        Me.llogvrij.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.llogvrij.Size = New System.Drawing.Size(10, 13)
        Me.llogvrij.TabIndex = 17
        Me.llogvrij.Text = "."
        '
        'lloggebruik
        '
        Me.lloggebruik.AutoSize = True
        Me.lloggebruik.Location = New System.Drawing.Point(384, 130)
        Me.lloggebruik.Name = "lloggebruik"
        Me.lloggebruik.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.lloggebruik.Size = New System.Drawing.Size(10, 13)
        Me.lloggebruik.TabIndex = 16
        Me.lloggebruik.Text = "."
        '
        'llogomvang
        '
        Me.llogomvang.AutoSize = True
        Me.llogomvang.Location = New System.Drawing.Point(384, 110)
        Me.llogomvang.Name = "llogomvang"
        Me.llogomvang.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.llogomvang.Size = New System.Drawing.Size(10, 13)
        Me.llogomvang.TabIndex = 15
        Me.llogomvang.Text = "."
        '
        'lvrij
        '
        Me.lvrij.AutoSize = True
        Me.lvrij.Location = New System.Drawing.Point(384, 90)
        Me.lvrij.Name = "lvrij"
        Me.lvrij.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.lvrij.Size = New System.Drawing.Size(10, 13)
        Me.lvrij.TabIndex = 14
        Me.lvrij.Text = "."
        '
        'lingebruik
        '
        Me.lingebruik.AutoSize = True
        Me.lingebruik.Location = New System.Drawing.Point(384, 70)
        Me.lingebruik.Name = "lingebruik"
        Me.lingebruik.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.lingebruik.Size = New System.Drawing.Size(10, 13)
        Me.lingebruik.TabIndex = 13
        Me.lingebruik.Text = "."
        '
        'lbestandomvang
        '
        Me.lbestandomvang.AutoSize = True
        Me.lbestandomvang.Location = New System.Drawing.Point(384, 50)
        Me.lbestandomvang.Name = "lbestandomvang"
        Me.lbestandomvang.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.lbestandomvang.Size = New System.Drawing.Size(10, 13)
        Me.lbestandomvang.TabIndex = 12
        Me.lbestandomvang.Text = "."
        '
        'ldbsize
        '
        Me.ldbsize.AutoSize = True
        Me.ldbsize.Location = New System.Drawing.Point(384, 30)
        Me.ldbsize.Name = "ldbsize"
        Me.ldbsize.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ldbsize.Size = New System.Drawing.Size(10, 13)
        Me.ldbsize.TabIndex = 11
        Me.ldbsize.Text = "."
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(256, 170)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(79, 13)
        Me.Label10.TabIndex = 10
        Me.Label10.Text = "Vrij in database"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(256, 150)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(63, 13)
        Me.Label9.TabIndex = 9
        Me.Label9.Text = "Vrije Ruimte"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(256, 130)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(54, 13)
        Me.Label8.TabIndex = 8
        Me.Label8.Text = "In gebruik"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(256, 110)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(63, 13)
        Me.Label7.TabIndex = 7
        Me.Label7.Text = "Logomvang"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(256, 90)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(58, 13)
        Me.Label6.TabIndex = 6
        Me.Label6.Text = "Vrije ruimte"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(256, 70)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(54, 13)
        Me.Label5.TabIndex = 5
        Me.Label5.Text = "In gebruik"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(256, 50)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(87, 13)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "Bestand omvang"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(384, 13)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(25, 13)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "MB"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(256, 30)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(94, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Database omvang"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(71, 30)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(61, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Database"
        '
        'tBackupPassword
        '
        Me.tBackupPassword.Location = New System.Drawing.Point(118, 104)
        Me.tBackupPassword.Name = "tBackupPassword"
        Me.tBackupPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.tBackupPassword.Size = New System.Drawing.Size(106, 20)
        Me.tBackupPassword.TabIndex = 31
        Me.tBackupPassword.UseSystemPasswordChar = True
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(8, 128)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(216, 23)
        Me.Button2.TabIndex = 32
        Me.Button2.Text = "Vervang Backup Wachtwoord"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'BackupRestore
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.PanelBackup)
        Me.Name = "BackupRestore"
        Me.Size = New System.Drawing.Size(713, 479)
        Me.PanelBackup.ResumeLayout(False)
        Me.PanelBackup.PerformLayout()
        CType(Me.GridBackups, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents BtnBackup As System.Windows.Forms.Button
    Friend WithEvents PanelBackup As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents lherstel As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents lstatus As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents ldatabase As System.Windows.Forms.Label
    Friend WithEvents ldbvrij As System.Windows.Forms.Label
    Friend WithEvents llogvrij As System.Windows.Forms.Label
    Friend WithEvents lloggebruik As System.Windows.Forms.Label
    Friend WithEvents llogomvang As System.Windows.Forms.Label
    Friend WithEvents lvrij As System.Windows.Forms.Label
    Friend WithEvents lingebruik As System.Windows.Forms.Label
    Friend WithEvents lbestandomvang As System.Windows.Forms.Label
    Friend WithEvents ldbsize As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents lwachten As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents GridBackups As System.Windows.Forms.DataGridView
    Friend WithEvents Statistieken As System.Windows.Forms.Button
    Friend WithEvents backuplocatie As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents tBackupPassword As System.Windows.Forms.TextBox
End Class
