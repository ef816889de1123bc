<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRestore
    Inherits System.Windows.Forms.Form

    'Form esetén a Dispose felülbírálása a komponens-lista megtisztításához.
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

    'A Windows Form-tervező által szükségelt
    Private components As System.ComponentModel.IContainer

    'A Windows Form-tervezővel szerkeszthető.  
    'A kódszerkesztővel ne módosítsa.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmRestore))
        Me.lblBackupDir = New System.Windows.Forms.Label()
        Me.txtRestoreDir = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.fbdBrowse = New System.Windows.Forms.FolderBrowserDialog()
        Me.btnRestore_Browse = New System.Windows.Forms.Button()
        Me.lstVersion = New System.Windows.Forms.ListBox()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.btnRestore = New System.Windows.Forms.Button()
        Me.lblRestore_Current = New System.Windows.Forms.Label()
        Me.lstIncrementalPoints = New System.Windows.Forms.ListBox()
        Me.lblVersions = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.chkRestoreDeleted = New System.Windows.Forms.CheckBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblBackupDir
        '
        Me.lblBackupDir.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblBackupDir.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBackupDir.Location = New System.Drawing.Point(68, 5)
        Me.lblBackupDir.Name = "lblBackupDir"
        Me.lblBackupDir.Size = New System.Drawing.Size(554, 42)
        Me.lblBackupDir.TabIndex = 0
        Me.lblBackupDir.Text = "(Backupverzeichnis)"
        Me.lblBackupDir.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtRestoreDir
        '
        Me.txtRestoreDir.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtRestoreDir.Location = New System.Drawing.Point(212, 62)
        Me.txtRestoreDir.Name = "txtRestoreDir"
        Me.txtRestoreDir.Size = New System.Drawing.Size(373, 22)
        Me.txtRestoreDir.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(14, 65)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(129, 14)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Wiederherstellen nach"
        '
        'fbdBrowse
        '
        Me.fbdBrowse.RootFolder = System.Environment.SpecialFolder.MyComputer
        '
        'btnRestore_Browse
        '
        Me.btnRestore_Browse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRestore_Browse.Location = New System.Drawing.Point(591, 59)
        Me.btnRestore_Browse.Name = "btnRestore_Browse"
        Me.btnRestore_Browse.Size = New System.Drawing.Size(31, 26)
        Me.btnRestore_Browse.TabIndex = 3
        Me.btnRestore_Browse.Text = "..."
        Me.btnRestore_Browse.UseVisualStyleBackColor = True
        '
        'lstVersion
        '
        Me.lstVersion.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstVersion.FormattingEnabled = True
        Me.lstVersion.HorizontalScrollbar = True
        Me.lstVersion.ItemHeight = 14
        Me.lstVersion.Location = New System.Drawing.Point(212, 120)
        Me.lstVersion.Name = "lstVersion"
        Me.lstVersion.Size = New System.Drawing.Size(194, 172)
        Me.lstVersion.TabIndex = 4
        '
        'lblVersion
        '
        Me.lblVersion.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblVersion.Location = New System.Drawing.Point(14, 120)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(192, 172)
        Me.lblVersion.TabIndex = 5
        Me.lblVersion.Text = "Wählen Sie den Zeitpunkt, dessen Zustand wiederhergestellt werden soll."
        '
        'btnRestore
        '
        Me.btnRestore.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRestore.Location = New System.Drawing.Point(412, 334)
        Me.btnRestore.Name = "btnRestore"
        Me.btnRestore.Size = New System.Drawing.Size(210, 24)
        Me.btnRestore.TabIndex = 6
        Me.btnRestore.Text = "Wiederherstellung starten"
        Me.btnRestore.UseVisualStyleBackColor = True
        '
        'lblRestore_Current
        '
        Me.lblRestore_Current.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblRestore_Current.ForeColor = System.Drawing.Color.Green
        Me.lblRestore_Current.Location = New System.Drawing.Point(14, 334)
        Me.lblRestore_Current.Name = "lblRestore_Current"
        Me.lblRestore_Current.Size = New System.Drawing.Size(394, 48)
        Me.lblRestore_Current.TabIndex = 7
        '
        'lstIncrementalPoints
        '
        Me.lstIncrementalPoints.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstIncrementalPoints.FormattingEnabled = True
        Me.lstIncrementalPoints.HorizontalScrollbar = True
        Me.lstIncrementalPoints.ItemHeight = 14
        Me.lstIncrementalPoints.Location = New System.Drawing.Point(412, 120)
        Me.lstIncrementalPoints.Name = "lstIncrementalPoints"
        Me.lstIncrementalPoints.Size = New System.Drawing.Size(210, 172)
        Me.lstIncrementalPoints.TabIndex = 8
        '
        'lblVersions
        '
        Me.lblVersions.AutoSize = True
        Me.lblVersions.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVersions.Location = New System.Drawing.Point(209, 103)
        Me.lblVersions.Name = "lblVersions"
        Me.lblVersions.Size = New System.Drawing.Size(103, 14)
        Me.lblVersions.TabIndex = 9
        Me.lblVersions.Text = "Vollsicherungen"
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(409, 103)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(171, 14)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "Inkrementelle Sicherungen"
        '
        'chkRestoreDeleted
        '
        Me.chkRestoreDeleted.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkRestoreDeleted.Location = New System.Drawing.Point(15, 301)
        Me.chkRestoreDeleted.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.chkRestoreDeleted.Name = "chkRestoreDeleted"
        Me.chkRestoreDeleted.Size = New System.Drawing.Size(605, 18)
        Me.chkRestoreDeleted.TabIndex = 10
        Me.chkRestoreDeleted.Text = "Auch als gelöscht markierte Dateien wiederherstellen."
        Me.chkRestoreDeleted.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.Resources.HDD_Restore_48
        Me.PictureBox1.Location = New System.Drawing.Point(12, 5)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox1.TabIndex = 11
        Me.PictureBox1.TabStop = False
        '
        'frmRestore
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(634, 391)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.chkRestoreDeleted)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lblVersions)
        Me.Controls.Add(Me.lstIncrementalPoints)
        Me.Controls.Add(Me.lblRestore_Current)
        Me.Controls.Add(Me.btnRestore)
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(Me.lstVersion)
        Me.Controls.Add(Me.btnRestore_Browse)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtRestoreDir)
        Me.Controls.Add(Me.lblBackupDir)
        Me.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmRestore"
        Me.Text = "Sicherung wiederherstellen"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblBackupDir As System.Windows.Forms.Label
    Friend WithEvents txtRestoreDir As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Private WithEvents fbdBrowse As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents btnRestore_Browse As System.Windows.Forms.Button
    Friend WithEvents lstVersion As System.Windows.Forms.ListBox
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents btnRestore As System.Windows.Forms.Button
    Friend WithEvents lblRestore_Current As System.Windows.Forms.Label
    Friend WithEvents lstIncrementalPoints As System.Windows.Forms.ListBox
    Friend WithEvents lblVersions As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents chkRestoreDeleted As System.Windows.Forms.CheckBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
End Class
