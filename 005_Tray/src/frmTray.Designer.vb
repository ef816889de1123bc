<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTray
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTray))
        Me.btnConfig = New System.Windows.Forms.Button()
        Me.lblCaption = New System.Windows.Forms.Label()
        Me.btnStart = New System.Windows.Forms.Button()
        Me.gpbInterval = New System.Windows.Forms.GroupBox()
        Me.tkbInterval = New System.Windows.Forms.TrackBar()
        Me.lblNextBackup_Desc = New System.Windows.Forms.Label()
        Me.lblNextBackup = New System.Windows.Forms.Label()
        Me.gpbStatus = New System.Windows.Forms.GroupBox()
        Me.trvStatus = New System.Windows.Forms.TreeView()
        Me.pbxStatus = New System.Windows.Forms.PictureBox()
        Me.lblStatus_CurrentFile = New System.Windows.Forms.Label()
        Me.lblSummary_Duration = New System.Windows.Forms.Label()
        Me.lblSummary_Finished = New System.Windows.Forms.Label()
        Me.lblSummary_Started = New System.Windows.Forms.Label()
        Me.lblSummary_Errors = New System.Windows.Forms.Label()
        Me.lblSummary_Files_Ignored = New System.Windows.Forms.Label()
        Me.lblSummary_Files_Deleted = New System.Windows.Forms.Label()
        Me.lblSummary_Data_Copied = New System.Windows.Forms.Label()
        Me.lblSummary_Files_Copied = New System.Windows.Forms.Label()
        Me.lblSummary_Duration_Desc = New System.Windows.Forms.Label()
        Me.lblSummary_Finished_Desc = New System.Windows.Forms.Label()
        Me.lblSummary_Started_Desc = New System.Windows.Forms.Label()
        Me.lblSummary_Errors_Desc = New System.Windows.Forms.Label()
        Me.lblSummary_Files_Ignored_Desc = New System.Windows.Forms.Label()
        Me.lblSummary_Files_Deleted_Desc = New System.Windows.Forms.Label()
        Me.lblSummary_Data_Copied_Desc = New System.Windows.Forms.Label()
        Me.lblSummary_Files_Copied_Desc = New System.Windows.Forms.Label()
        Me.lblSummary_Files = New System.Windows.Forms.Label()
        Me.lblSummary_Files_Desc = New System.Windows.Forms.Label()
        Me.tmrStart = New System.Windows.Forms.Timer(Me.components)
        Me.nicTrayIcon = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.gpbFileProgress = New System.Windows.Forms.GroupBox()
        Me.lblFileProgress = New System.Windows.Forms.Label()
        Me.pgbFileProgress = New System.Windows.Forms.ProgressBar()
        Me.tmrSummaryUpdate = New System.Windows.Forms.Timer(Me.components)
        Me.gpbInterval.SuspendLayout()
        CType(Me.tkbInterval, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gpbStatus.SuspendLayout()
        CType(Me.pbxStatus, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gpbFileProgress.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnConfig
        '
        Me.btnConfig.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnConfig.Location = New System.Drawing.Point(538, 417)
        Me.btnConfig.Name = "btnConfig"
        Me.btnConfig.Size = New System.Drawing.Size(176, 46)
        Me.btnConfig.TabIndex = 0
        Me.btnConfig.Text = "Sicherung konfigurieren oder wiederherstellen"
        Me.btnConfig.UseVisualStyleBackColor = True
        '
        'lblCaption
        '
        Me.lblCaption.AutoSize = True
        Me.lblCaption.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCaption.Location = New System.Drawing.Point(21, 9)
        Me.lblCaption.Name = "lblCaption"
        Me.lblCaption.Size = New System.Drawing.Size(486, 14)
        Me.lblCaption.TabIndex = 1
        Me.lblCaption.Text = "Solange dieses Programm aktiv ist, wird die Sicherung regelmäßig ausgeführt."
        '
        'btnStart
        '
        Me.btnStart.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnStart.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnStart.Location = New System.Drawing.Point(355, 417)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(177, 46)
        Me.btnStart.TabIndex = 0
        Me.btnStart.Text = "Sicherung jetzt starten"
        Me.btnStart.UseVisualStyleBackColor = True
        '
        'gpbInterval
        '
        Me.gpbInterval.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gpbInterval.Controls.Add(Me.tkbInterval)
        Me.gpbInterval.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gpbInterval.Location = New System.Drawing.Point(12, 71)
        Me.gpbInterval.Name = "gpbInterval"
        Me.gpbInterval.Size = New System.Drawing.Size(708, 80)
        Me.gpbInterval.TabIndex = 2
        Me.gpbInterval.TabStop = False
        Me.gpbInterval.Text = "Sicherung alle x Minuten starten"
        '
        'tkbInterval
        '
        Me.tkbInterval.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tkbInterval.LargeChange = 30
        Me.tkbInterval.Location = New System.Drawing.Point(6, 21)
        Me.tkbInterval.Maximum = 720
        Me.tkbInterval.Minimum = 1
        Me.tkbInterval.Name = "tkbInterval"
        Me.tkbInterval.Size = New System.Drawing.Size(696, 45)
        Me.tkbInterval.TabIndex = 3
        Me.tkbInterval.TickFrequency = 30
        Me.tkbInterval.TickStyle = System.Windows.Forms.TickStyle.Both
        Me.tkbInterval.Value = 10
        '
        'lblNextBackup_Desc
        '
        Me.lblNextBackup_Desc.Location = New System.Drawing.Point(21, 39)
        Me.lblNextBackup_Desc.Name = "lblNextBackup_Desc"
        Me.lblNextBackup_Desc.Size = New System.Drawing.Size(129, 18)
        Me.lblNextBackup_Desc.TabIndex = 3
        Me.lblNextBackup_Desc.Text = "Nächste Sicherung:"
        '
        'lblNextBackup
        '
        Me.lblNextBackup.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNextBackup.Location = New System.Drawing.Point(153, 39)
        Me.lblNextBackup.Name = "lblNextBackup"
        Me.lblNextBackup.Size = New System.Drawing.Size(271, 18)
        Me.lblNextBackup.TabIndex = 3
        Me.lblNextBackup.Text = "00:00:00"
        '
        'gpbStatus
        '
        Me.gpbStatus.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gpbStatus.Controls.Add(Me.trvStatus)
        Me.gpbStatus.Controls.Add(Me.pbxStatus)
        Me.gpbStatus.Controls.Add(Me.lblStatus_CurrentFile)
        Me.gpbStatus.Controls.Add(Me.lblSummary_Duration)
        Me.gpbStatus.Controls.Add(Me.lblSummary_Finished)
        Me.gpbStatus.Controls.Add(Me.lblSummary_Started)
        Me.gpbStatus.Controls.Add(Me.lblSummary_Errors)
        Me.gpbStatus.Controls.Add(Me.lblSummary_Files_Ignored)
        Me.gpbStatus.Controls.Add(Me.lblSummary_Files_Deleted)
        Me.gpbStatus.Controls.Add(Me.lblSummary_Data_Copied)
        Me.gpbStatus.Controls.Add(Me.lblSummary_Files_Copied)
        Me.gpbStatus.Controls.Add(Me.lblSummary_Duration_Desc)
        Me.gpbStatus.Controls.Add(Me.lblSummary_Finished_Desc)
        Me.gpbStatus.Controls.Add(Me.lblSummary_Started_Desc)
        Me.gpbStatus.Controls.Add(Me.lblSummary_Errors_Desc)
        Me.gpbStatus.Controls.Add(Me.lblSummary_Files_Ignored_Desc)
        Me.gpbStatus.Controls.Add(Me.lblSummary_Files_Deleted_Desc)
        Me.gpbStatus.Controls.Add(Me.lblSummary_Data_Copied_Desc)
        Me.gpbStatus.Controls.Add(Me.lblSummary_Files_Copied_Desc)
        Me.gpbStatus.Controls.Add(Me.lblSummary_Files)
        Me.gpbStatus.Controls.Add(Me.lblSummary_Files_Desc)
        Me.gpbStatus.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gpbStatus.Location = New System.Drawing.Point(12, 168)
        Me.gpbStatus.Name = "gpbStatus"
        Me.gpbStatus.Size = New System.Drawing.Size(708, 230)
        Me.gpbStatus.TabIndex = 4
        Me.gpbStatus.TabStop = False
        Me.gpbStatus.Text = "Ergebnis der letzten Sicherung"
        '
        'trvStatus
        '
        Me.trvStatus.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.trvStatus.BackColor = System.Drawing.SystemColors.Control
        Me.trvStatus.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.trvStatus.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.trvStatus.Location = New System.Drawing.Point(329, 23)
        Me.trvStatus.Name = "trvStatus"
        Me.trvStatus.Size = New System.Drawing.Size(373, 148)
        Me.trvStatus.TabIndex = 8
        '
        'pbxStatus
        '
        Me.pbxStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.pbxStatus.Location = New System.Drawing.Point(12, 177)
        Me.pbxStatus.Name = "pbxStatus"
        Me.pbxStatus.Size = New System.Drawing.Size(48, 48)
        Me.pbxStatus.TabIndex = 6
        Me.pbxStatus.TabStop = False
        '
        'lblStatus_CurrentFile
        '
        Me.lblStatus_CurrentFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblStatus_CurrentFile.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStatus_CurrentFile.Location = New System.Drawing.Point(65, 184)
        Me.lblStatus_CurrentFile.Name = "lblStatus_CurrentFile"
        Me.lblStatus_CurrentFile.Size = New System.Drawing.Size(634, 40)
        Me.lblStatus_CurrentFile.TabIndex = 5
        Me.lblStatus_CurrentFile.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblSummary_Duration
        '
        Me.lblSummary_Duration.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSummary_Duration.ForeColor = System.Drawing.Color.Black
        Me.lblSummary_Duration.Location = New System.Drawing.Point(126, 157)
        Me.lblSummary_Duration.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.lblSummary_Duration.Name = "lblSummary_Duration"
        Me.lblSummary_Duration.Size = New System.Drawing.Size(197, 14)
        Me.lblSummary_Duration.TabIndex = 4
        Me.lblSummary_Duration.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblSummary_Finished
        '
        Me.lblSummary_Finished.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSummary_Finished.ForeColor = System.Drawing.Color.Black
        Me.lblSummary_Finished.Location = New System.Drawing.Point(126, 140)
        Me.lblSummary_Finished.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.lblSummary_Finished.Name = "lblSummary_Finished"
        Me.lblSummary_Finished.Size = New System.Drawing.Size(197, 14)
        Me.lblSummary_Finished.TabIndex = 4
        Me.lblSummary_Finished.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblSummary_Started
        '
        Me.lblSummary_Started.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSummary_Started.ForeColor = System.Drawing.Color.Black
        Me.lblSummary_Started.Location = New System.Drawing.Point(126, 123)
        Me.lblSummary_Started.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.lblSummary_Started.Name = "lblSummary_Started"
        Me.lblSummary_Started.Size = New System.Drawing.Size(197, 14)
        Me.lblSummary_Started.TabIndex = 4
        Me.lblSummary_Started.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblSummary_Errors
        '
        Me.lblSummary_Errors.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSummary_Errors.ForeColor = System.Drawing.Color.Red
        Me.lblSummary_Errors.Location = New System.Drawing.Point(126, 106)
        Me.lblSummary_Errors.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.lblSummary_Errors.Name = "lblSummary_Errors"
        Me.lblSummary_Errors.Size = New System.Drawing.Size(197, 14)
        Me.lblSummary_Errors.TabIndex = 4
        Me.lblSummary_Errors.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblSummary_Files_Ignored
        '
        Me.lblSummary_Files_Ignored.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSummary_Files_Ignored.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblSummary_Files_Ignored.Location = New System.Drawing.Point(126, 89)
        Me.lblSummary_Files_Ignored.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.lblSummary_Files_Ignored.Name = "lblSummary_Files_Ignored"
        Me.lblSummary_Files_Ignored.Size = New System.Drawing.Size(197, 14)
        Me.lblSummary_Files_Ignored.TabIndex = 4
        Me.lblSummary_Files_Ignored.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblSummary_Files_Deleted
        '
        Me.lblSummary_Files_Deleted.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSummary_Files_Deleted.ForeColor = System.Drawing.Color.DarkRed
        Me.lblSummary_Files_Deleted.Location = New System.Drawing.Point(197, 72)
        Me.lblSummary_Files_Deleted.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.lblSummary_Files_Deleted.Name = "lblSummary_Files_Deleted"
        Me.lblSummary_Files_Deleted.Size = New System.Drawing.Size(126, 14)
        Me.lblSummary_Files_Deleted.TabIndex = 4
        Me.lblSummary_Files_Deleted.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblSummary_Data_Copied
        '
        Me.lblSummary_Data_Copied.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSummary_Data_Copied.ForeColor = System.Drawing.Color.Green
        Me.lblSummary_Data_Copied.Location = New System.Drawing.Point(113, 38)
        Me.lblSummary_Data_Copied.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.lblSummary_Data_Copied.Name = "lblSummary_Data_Copied"
        Me.lblSummary_Data_Copied.Size = New System.Drawing.Size(210, 14)
        Me.lblSummary_Data_Copied.TabIndex = 4
        Me.lblSummary_Data_Copied.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblSummary_Files_Copied
        '
        Me.lblSummary_Files_Copied.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSummary_Files_Copied.ForeColor = System.Drawing.Color.Green
        Me.lblSummary_Files_Copied.Location = New System.Drawing.Point(126, 21)
        Me.lblSummary_Files_Copied.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.lblSummary_Files_Copied.Name = "lblSummary_Files_Copied"
        Me.lblSummary_Files_Copied.Size = New System.Drawing.Size(197, 14)
        Me.lblSummary_Files_Copied.TabIndex = 4
        Me.lblSummary_Files_Copied.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblSummary_Duration_Desc
        '
        Me.lblSummary_Duration_Desc.AutoSize = True
        Me.lblSummary_Duration_Desc.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSummary_Duration_Desc.ForeColor = System.Drawing.Color.Black
        Me.lblSummary_Duration_Desc.Location = New System.Drawing.Point(9, 157)
        Me.lblSummary_Duration_Desc.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.lblSummary_Duration_Desc.Name = "lblSummary_Duration_Desc"
        Me.lblSummary_Duration_Desc.Size = New System.Drawing.Size(43, 14)
        Me.lblSummary_Duration_Desc.TabIndex = 3
        Me.lblSummary_Duration_Desc.Text = "Dauer:"
        '
        'lblSummary_Finished_Desc
        '
        Me.lblSummary_Finished_Desc.AutoSize = True
        Me.lblSummary_Finished_Desc.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSummary_Finished_Desc.ForeColor = System.Drawing.Color.Black
        Me.lblSummary_Finished_Desc.Location = New System.Drawing.Point(9, 140)
        Me.lblSummary_Finished_Desc.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.lblSummary_Finished_Desc.Name = "lblSummary_Finished_Desc"
        Me.lblSummary_Finished_Desc.Size = New System.Drawing.Size(58, 14)
        Me.lblSummary_Finished_Desc.TabIndex = 3
        Me.lblSummary_Finished_Desc.Text = "Beendet:"
        '
        'lblSummary_Started_Desc
        '
        Me.lblSummary_Started_Desc.AutoSize = True
        Me.lblSummary_Started_Desc.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSummary_Started_Desc.ForeColor = System.Drawing.Color.Black
        Me.lblSummary_Started_Desc.Location = New System.Drawing.Point(9, 123)
        Me.lblSummary_Started_Desc.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.lblSummary_Started_Desc.Name = "lblSummary_Started_Desc"
        Me.lblSummary_Started_Desc.Size = New System.Drawing.Size(63, 14)
        Me.lblSummary_Started_Desc.TabIndex = 3
        Me.lblSummary_Started_Desc.Text = "Gestartet:"
        '
        'lblSummary_Errors_Desc
        '
        Me.lblSummary_Errors_Desc.AutoSize = True
        Me.lblSummary_Errors_Desc.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSummary_Errors_Desc.ForeColor = System.Drawing.Color.Black
        Me.lblSummary_Errors_Desc.Location = New System.Drawing.Point(9, 106)
        Me.lblSummary_Errors_Desc.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.lblSummary_Errors_Desc.Name = "lblSummary_Errors_Desc"
        Me.lblSummary_Errors_Desc.Size = New System.Drawing.Size(44, 14)
        Me.lblSummary_Errors_Desc.TabIndex = 3
        Me.lblSummary_Errors_Desc.Text = "Fehler:"
        '
        'lblSummary_Files_Ignored_Desc
        '
        Me.lblSummary_Files_Ignored_Desc.AutoSize = True
        Me.lblSummary_Files_Ignored_Desc.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSummary_Files_Ignored_Desc.ForeColor = System.Drawing.Color.Black
        Me.lblSummary_Files_Ignored_Desc.Location = New System.Drawing.Point(9, 89)
        Me.lblSummary_Files_Ignored_Desc.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.lblSummary_Files_Ignored_Desc.Name = "lblSummary_Files_Ignored_Desc"
        Me.lblSummary_Files_Ignored_Desc.Size = New System.Drawing.Size(58, 14)
        Me.lblSummary_Files_Ignored_Desc.TabIndex = 3
        Me.lblSummary_Files_Ignored_Desc.Text = "Ignoriert:"
        '
        'lblSummary_Files_Deleted_Desc
        '
        Me.lblSummary_Files_Deleted_Desc.AutoSize = True
        Me.lblSummary_Files_Deleted_Desc.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSummary_Files_Deleted_Desc.ForeColor = System.Drawing.Color.Black
        Me.lblSummary_Files_Deleted_Desc.Location = New System.Drawing.Point(9, 72)
        Me.lblSummary_Files_Deleted_Desc.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.lblSummary_Files_Deleted_Desc.Name = "lblSummary_Files_Deleted_Desc"
        Me.lblSummary_Files_Deleted_Desc.Size = New System.Drawing.Size(182, 14)
        Me.lblSummary_Files_Deleted_Desc.TabIndex = 3
        Me.lblSummary_Files_Deleted_Desc.Text = "Insgesamt als gelöscht markiert:"
        '
        'lblSummary_Data_Copied_Desc
        '
        Me.lblSummary_Data_Copied_Desc.AutoSize = True
        Me.lblSummary_Data_Copied_Desc.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSummary_Data_Copied_Desc.ForeColor = System.Drawing.Color.Black
        Me.lblSummary_Data_Copied_Desc.Location = New System.Drawing.Point(9, 38)
        Me.lblSummary_Data_Copied_Desc.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.lblSummary_Data_Copied_Desc.Name = "lblSummary_Data_Copied_Desc"
        Me.lblSummary_Data_Copied_Desc.Size = New System.Drawing.Size(98, 14)
        Me.lblSummary_Data_Copied_Desc.TabIndex = 3
        Me.lblSummary_Data_Copied_Desc.Text = "Daten gesichert:"
        '
        'lblSummary_Files_Copied_Desc
        '
        Me.lblSummary_Files_Copied_Desc.AutoSize = True
        Me.lblSummary_Files_Copied_Desc.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSummary_Files_Copied_Desc.ForeColor = System.Drawing.Color.Black
        Me.lblSummary_Files_Copied_Desc.Location = New System.Drawing.Point(9, 21)
        Me.lblSummary_Files_Copied_Desc.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.lblSummary_Files_Copied_Desc.Name = "lblSummary_Files_Copied_Desc"
        Me.lblSummary_Files_Copied_Desc.Size = New System.Drawing.Size(107, 14)
        Me.lblSummary_Files_Copied_Desc.TabIndex = 3
        Me.lblSummary_Files_Copied_Desc.Text = "Dateien gesichert:"
        '
        'lblSummary_Files
        '
        Me.lblSummary_Files.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSummary_Files.ForeColor = System.Drawing.Color.Black
        Me.lblSummary_Files.Location = New System.Drawing.Point(126, 55)
        Me.lblSummary_Files.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.lblSummary_Files.Name = "lblSummary_Files"
        Me.lblSummary_Files.Size = New System.Drawing.Size(197, 14)
        Me.lblSummary_Files.TabIndex = 2
        Me.lblSummary_Files.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblSummary_Files_Desc
        '
        Me.lblSummary_Files_Desc.AutoSize = True
        Me.lblSummary_Files_Desc.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSummary_Files_Desc.ForeColor = System.Drawing.Color.Black
        Me.lblSummary_Files_Desc.Location = New System.Drawing.Point(9, 55)
        Me.lblSummary_Files_Desc.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.lblSummary_Files_Desc.Name = "lblSummary_Files_Desc"
        Me.lblSummary_Files_Desc.Size = New System.Drawing.Size(111, 14)
        Me.lblSummary_Files_Desc.TabIndex = 1
        Me.lblSummary_Files_Desc.Text = "Dateien insgesamt:"
        '
        'nicTrayIcon
        '
        Me.nicTrayIcon.Icon = CType(resources.GetObject("nicTrayIcon.Icon"), System.Drawing.Icon)
        Me.nicTrayIcon.Text = "MiniBackup"
        '
        'gpbFileProgress
        '
        Me.gpbFileProgress.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gpbFileProgress.Controls.Add(Me.lblFileProgress)
        Me.gpbFileProgress.Controls.Add(Me.pgbFileProgress)
        Me.gpbFileProgress.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gpbFileProgress.Location = New System.Drawing.Point(12, 411)
        Me.gpbFileProgress.Name = "gpbFileProgress"
        Me.gpbFileProgress.Size = New System.Drawing.Size(337, 52)
        Me.gpbFileProgress.TabIndex = 5
        Me.gpbFileProgress.TabStop = False
        Me.gpbFileProgress.Visible = False
        '
        'lblFileProgress
        '
        Me.lblFileProgress.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblFileProgress.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFileProgress.Location = New System.Drawing.Point(294, 27)
        Me.lblFileProgress.Name = "lblFileProgress"
        Me.lblFileProgress.Size = New System.Drawing.Size(38, 14)
        Me.lblFileProgress.TabIndex = 1
        Me.lblFileProgress.Text = "00%"
        Me.lblFileProgress.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'pgbFileProgress
        '
        Me.pgbFileProgress.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pgbFileProgress.Location = New System.Drawing.Point(6, 24)
        Me.pgbFileProgress.Name = "pgbFileProgress"
        Me.pgbFileProgress.Size = New System.Drawing.Size(284, 20)
        Me.pgbFileProgress.TabIndex = 0
        '
        'tmrSummaryUpdate
        '
        Me.tmrSummaryUpdate.Enabled = True
        Me.tmrSummaryUpdate.Interval = 500
        '
        'frmTray
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(729, 473)
        Me.Controls.Add(Me.gpbFileProgress)
        Me.Controls.Add(Me.gpbStatus)
        Me.Controls.Add(Me.lblNextBackup)
        Me.Controls.Add(Me.lblNextBackup_Desc)
        Me.Controls.Add(Me.gpbInterval)
        Me.Controls.Add(Me.lblCaption)
        Me.Controls.Add(Me.btnStart)
        Me.Controls.Add(Me.btnConfig)
        Me.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimumSize = New System.Drawing.Size(560, 500)
        Me.Name = "frmTray"
        Me.Text = "MiniBackup"
        Me.gpbInterval.ResumeLayout(False)
        Me.gpbInterval.PerformLayout()
        CType(Me.tkbInterval, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gpbStatus.ResumeLayout(False)
        Me.gpbStatus.PerformLayout()
        CType(Me.pbxStatus, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gpbFileProgress.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnConfig As System.Windows.Forms.Button
    Friend WithEvents lblCaption As System.Windows.Forms.Label
    Friend WithEvents btnStart As System.Windows.Forms.Button
    Friend WithEvents gpbInterval As System.Windows.Forms.GroupBox
    Friend WithEvents tkbInterval As System.Windows.Forms.TrackBar
    Friend WithEvents lblNextBackup_Desc As System.Windows.Forms.Label
    Friend WithEvents lblNextBackup As System.Windows.Forms.Label
    Friend WithEvents gpbStatus As System.Windows.Forms.GroupBox
    Friend WithEvents tmrStart As System.Windows.Forms.Timer
    Friend WithEvents nicTrayIcon As System.Windows.Forms.NotifyIcon
    Friend WithEvents gpbFileProgress As System.Windows.Forms.GroupBox
    Friend WithEvents lblFileProgress As System.Windows.Forms.Label
    Friend WithEvents pgbFileProgress As System.Windows.Forms.ProgressBar
    Friend WithEvents lblSummary_Files_Copied As System.Windows.Forms.Label
    Friend WithEvents lblSummary_Files_Copied_Desc As System.Windows.Forms.Label
    Friend WithEvents lblSummary_Files_Desc As System.Windows.Forms.Label
    Friend WithEvents lblSummary_Finished As System.Windows.Forms.Label
    Friend WithEvents lblSummary_Started As System.Windows.Forms.Label
    Friend WithEvents lblSummary_Finished_Desc As System.Windows.Forms.Label
    Friend WithEvents lblSummary_Started_Desc As System.Windows.Forms.Label
    Friend WithEvents lblSummary_Files_Deleted As System.Windows.Forms.Label
    Friend WithEvents lblSummary_Files_Deleted_Desc As System.Windows.Forms.Label
    Friend WithEvents lblSummary_Files As System.Windows.Forms.Label
    Friend WithEvents lblSummary_Duration As System.Windows.Forms.Label
    Friend WithEvents lblSummary_Duration_Desc As System.Windows.Forms.Label
    Friend WithEvents lblSummary_Errors As System.Windows.Forms.Label
    Friend WithEvents lblSummary_Errors_Desc As System.Windows.Forms.Label
    Friend WithEvents lblSummary_Files_Ignored As System.Windows.Forms.Label
    Friend WithEvents lblSummary_Files_Ignored_Desc As System.Windows.Forms.Label
    Friend WithEvents tmrSummaryUpdate As System.Windows.Forms.Timer
    Friend WithEvents lblStatus_CurrentFile As System.Windows.Forms.Label
    Friend WithEvents lblSummary_Data_Copied As System.Windows.Forms.Label
    Friend WithEvents lblSummary_Data_Copied_Desc As System.Windows.Forms.Label
    Friend WithEvents pbxStatus As System.Windows.Forms.PictureBox
    Friend WithEvents trvStatus As System.Windows.Forms.TreeView

End Class
