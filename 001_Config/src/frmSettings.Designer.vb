<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSettings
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSettings))
        Me.gpbDirs = New System.Windows.Forms.GroupBox
        Me.lvwDirs = New System.Windows.Forms.ListView
        Me.cohAlias = New System.Windows.Forms.ColumnHeader
        Me.cohPath = New System.Windows.Forms.ColumnHeader
        Me.btnDirs_Remove = New System.Windows.Forms.Button
        Me.btnDirs_Add = New System.Windows.Forms.Button
        Me.fbdBrowse = New System.Windows.Forms.FolderBrowserDialog
        Me.lblBackupTarget_Desc = New System.Windows.Forms.Label
        Me.btnBackupTarget = New System.Windows.Forms.Button
        Me.lblBackupTarget = New System.Windows.Forms.Label
        Me.gpbSelected = New System.Windows.Forms.GroupBox
        Me.btnSearch = New System.Windows.Forms.Button
        Me.tbcSettings = New System.Windows.Forms.TabControl
        Me.tbpTab_Options = New System.Windows.Forms.TabPage
        Me.chkMD5 = New System.Windows.Forms.CheckBox
        Me.chkMethod_Size = New System.Windows.Forms.CheckBox
        Me.chkMethod_Date_Different = New System.Windows.Forms.CheckBox
        Me.chkMethod_Date_Newer = New System.Windows.Forms.CheckBox
        Me.chkMethod_Archive_Reset = New System.Windows.Forms.CheckBox
        Me.chkMethod_Archive_Keep = New System.Windows.Forms.CheckBox
        Me.chkBZip2 = New System.Windows.Forms.CheckBox
        Me.chkGZip = New System.Windows.Forms.CheckBox
        Me.chkHistory_Month = New System.Windows.Forms.CheckBox
        Me.chkHistory_Week = New System.Windows.Forms.CheckBox
        Me.lblAlias = New System.Windows.Forms.Label
        Me.txtAlias = New System.Windows.Forms.TextBox
        Me.chkMarkDeleted = New System.Windows.Forms.CheckBox
        Me.chkIncremental = New System.Windows.Forms.CheckBox
        Me.chkRecursive = New System.Windows.Forms.CheckBox
        Me.tbpTab_Include = New System.Windows.Forms.TabPage
        Me.lblInclude_Hint = New System.Windows.Forms.Label
        Me.txtInclude = New System.Windows.Forms.TextBox
        Me.lblIncludeList_Desc = New System.Windows.Forms.Label
        Me.lblInclude_Desc = New System.Windows.Forms.Label
        Me.tbpTab_Ignore = New System.Windows.Forms.TabPage
        Me.txtIgnore = New System.Windows.Forms.TextBox
        Me.lblIgnoreList_Desc = New System.Windows.Forms.Label
        Me.lblIgnore_Desc = New System.Windows.Forms.Label
        Me.chkNoHiddenFiles = New System.Windows.Forms.CheckBox
        Me.chkNoHiddenDirectories = New System.Windows.Forms.CheckBox
        Me.btnRestore = New System.Windows.Forms.Button
        Me.btnSave = New System.Windows.Forms.Button
        Me.gpbDirs.SuspendLayout()
        Me.gpbSelected.SuspendLayout()
        Me.tbcSettings.SuspendLayout()
        Me.tbpTab_Options.SuspendLayout()
        Me.tbpTab_Include.SuspendLayout()
        Me.tbpTab_Ignore.SuspendLayout()
        Me.SuspendLayout()
        '
        'gpbDirs
        '
        Me.gpbDirs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gpbDirs.Controls.Add(Me.lvwDirs)
        Me.gpbDirs.Controls.Add(Me.btnDirs_Remove)
        Me.gpbDirs.Controls.Add(Me.btnDirs_Add)
        Me.gpbDirs.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gpbDirs.Location = New System.Drawing.Point(12, 36)
        Me.gpbDirs.Margin = New System.Windows.Forms.Padding(3, 3, 3, 20)
        Me.gpbDirs.Name = "gpbDirs"
        Me.gpbDirs.Padding = New System.Windows.Forms.Padding(6)
        Me.gpbDirs.Size = New System.Drawing.Size(580, 136)
        Me.gpbDirs.TabIndex = 0
        Me.gpbDirs.TabStop = False
        Me.gpbDirs.Text = "Zu sichernde Verzeichnisse"
        '
        'lvwDirs
        '
        Me.lvwDirs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvwDirs.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.cohAlias, Me.cohPath})
        Me.lvwDirs.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwDirs.FullRowSelect = True
        Me.lvwDirs.GridLines = True
        Me.lvwDirs.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvwDirs.HideSelection = False
        Me.lvwDirs.Location = New System.Drawing.Point(9, 24)
        Me.lvwDirs.MultiSelect = False
        Me.lvwDirs.Name = "lvwDirs"
        Me.lvwDirs.Size = New System.Drawing.Size(528, 103)
        Me.lvwDirs.TabIndex = 3
        Me.lvwDirs.UseCompatibleStateImageBehavior = False
        Me.lvwDirs.View = System.Windows.Forms.View.Details
        '
        'cohAlias
        '
        Me.cohAlias.Text = "Name"
        Me.cohAlias.Width = 200
        '
        'cohPath
        '
        Me.cohPath.Text = "Verzeichnis"
        Me.cohPath.Width = 400
        '
        'btnDirs_Remove
        '
        Me.btnDirs_Remove.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDirs_Remove.Location = New System.Drawing.Point(543, 52)
        Me.btnDirs_Remove.Name = "btnDirs_Remove"
        Me.btnDirs_Remove.Size = New System.Drawing.Size(28, 27)
        Me.btnDirs_Remove.TabIndex = 2
        Me.btnDirs_Remove.Text = "-"
        Me.btnDirs_Remove.UseVisualStyleBackColor = True
        '
        'btnDirs_Add
        '
        Me.btnDirs_Add.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDirs_Add.Location = New System.Drawing.Point(543, 24)
        Me.btnDirs_Add.Name = "btnDirs_Add"
        Me.btnDirs_Add.Size = New System.Drawing.Size(28, 27)
        Me.btnDirs_Add.TabIndex = 1
        Me.btnDirs_Add.Text = "+"
        Me.btnDirs_Add.UseVisualStyleBackColor = True
        '
        'fbdBrowse
        '
        Me.fbdBrowse.RootFolder = System.Environment.SpecialFolder.MyComputer
        '
        'lblBackupTarget_Desc
        '
        Me.lblBackupTarget_Desc.AutoSize = True
        Me.lblBackupTarget_Desc.Location = New System.Drawing.Point(18, 9)
        Me.lblBackupTarget_Desc.Name = "lblBackupTarget_Desc"
        Me.lblBackupTarget_Desc.Size = New System.Drawing.Size(167, 14)
        Me.lblBackupTarget_Desc.TabIndex = 18
        Me.lblBackupTarget_Desc.Text = "Zielverzeichnis der Sicherung:"
        '
        'btnBackupTarget
        '
        Me.btnBackupTarget.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnBackupTarget.Location = New System.Drawing.Point(555, 3)
        Me.btnBackupTarget.Name = "btnBackupTarget"
        Me.btnBackupTarget.Size = New System.Drawing.Size(28, 27)
        Me.btnBackupTarget.TabIndex = 19
        Me.btnBackupTarget.Text = "..."
        Me.btnBackupTarget.UseVisualStyleBackColor = True
        '
        'lblBackupTarget
        '
        Me.lblBackupTarget.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBackupTarget.Location = New System.Drawing.Point(191, 9)
        Me.lblBackupTarget.Name = "lblBackupTarget"
        Me.lblBackupTarget.Size = New System.Drawing.Size(350, 28)
        Me.lblBackupTarget.TabIndex = 20
        '
        'gpbSelected
        '
        Me.gpbSelected.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gpbSelected.Controls.Add(Me.btnSearch)
        Me.gpbSelected.Controls.Add(Me.tbcSettings)
        Me.gpbSelected.Controls.Add(Me.btnRestore)
        Me.gpbSelected.Controls.Add(Me.btnSave)
        Me.gpbSelected.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gpbSelected.Location = New System.Drawing.Point(12, 190)
        Me.gpbSelected.Name = "gpbSelected"
        Me.gpbSelected.Size = New System.Drawing.Size(580, 438)
        Me.gpbSelected.TabIndex = 22
        Me.gpbSelected.TabStop = False
        Me.gpbSelected.Text = "GroupBox1"
        '
        'btnSearch
        '
        Me.btnSearch.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSearch.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnSearch.Location = New System.Drawing.Point(9, 406)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(229, 26)
        Me.btnSearch.TabIndex = 24
        Me.btnSearch.Text = "Alle Sicherungen durchsuchen"
        Me.btnSearch.UseVisualStyleBackColor = True
        '
        'tbcSettings
        '
        Me.tbcSettings.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbcSettings.Controls.Add(Me.tbpTab_Options)
        Me.tbcSettings.Controls.Add(Me.tbpTab_Include)
        Me.tbcSettings.Controls.Add(Me.tbpTab_Ignore)
        Me.tbcSettings.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbcSettings.Location = New System.Drawing.Point(9, 24)
        Me.tbcSettings.Name = "tbcSettings"
        Me.tbcSettings.SelectedIndex = 0
        Me.tbcSettings.Size = New System.Drawing.Size(565, 374)
        Me.tbcSettings.TabIndex = 23
        '
        'tbpTab_Options
        '
        Me.tbpTab_Options.Controls.Add(Me.chkMD5)
        Me.tbpTab_Options.Controls.Add(Me.chkMethod_Size)
        Me.tbpTab_Options.Controls.Add(Me.chkMethod_Date_Different)
        Me.tbpTab_Options.Controls.Add(Me.chkMethod_Date_Newer)
        Me.tbpTab_Options.Controls.Add(Me.chkMethod_Archive_Reset)
        Me.tbpTab_Options.Controls.Add(Me.chkMethod_Archive_Keep)
        Me.tbpTab_Options.Controls.Add(Me.chkBZip2)
        Me.tbpTab_Options.Controls.Add(Me.chkGZip)
        Me.tbpTab_Options.Controls.Add(Me.chkHistory_Month)
        Me.tbpTab_Options.Controls.Add(Me.chkHistory_Week)
        Me.tbpTab_Options.Controls.Add(Me.lblAlias)
        Me.tbpTab_Options.Controls.Add(Me.txtAlias)
        Me.tbpTab_Options.Controls.Add(Me.chkMarkDeleted)
        Me.tbpTab_Options.Controls.Add(Me.chkIncremental)
        Me.tbpTab_Options.Controls.Add(Me.chkRecursive)
        Me.tbpTab_Options.Location = New System.Drawing.Point(4, 23)
        Me.tbpTab_Options.Name = "tbpTab_Options"
        Me.tbpTab_Options.Padding = New System.Windows.Forms.Padding(3, 10, 3, 10)
        Me.tbpTab_Options.Size = New System.Drawing.Size(557, 347)
        Me.tbpTab_Options.TabIndex = 0
        Me.tbpTab_Options.Text = "Optionen"
        Me.tbpTab_Options.UseVisualStyleBackColor = True
        '
        'chkMD5
        '
        Me.chkMD5.AutoSize = True
        Me.chkMD5.Location = New System.Drawing.Point(9, 114)
        Me.chkMD5.Margin = New System.Windows.Forms.Padding(1)
        Me.chkMD5.Name = "chkMD5"
        Me.chkMD5.Size = New System.Drawing.Size(506, 18)
        Me.chkMD5.TabIndex = 32
        Me.chkMD5.Text = "Prüfsummen berechnen, damit die Integrität der Sicherung sichergestellt werden ka" & _
            "nn."
        Me.chkMD5.UseVisualStyleBackColor = True
        '
        'chkMethod_Size
        '
        Me.chkMethod_Size.AutoSize = True
        Me.chkMethod_Size.Location = New System.Drawing.Point(9, 309)
        Me.chkMethod_Size.Margin = New System.Windows.Forms.Padding(1)
        Me.chkMethod_Size.Name = "chkMethod_Size"
        Me.chkMethod_Size.Size = New System.Drawing.Size(289, 18)
        Me.chkMethod_Size.TabIndex = 31
        Me.chkMethod_Size.Text = "Sichern, wenn die Dateigröße sich geändert hat"
        Me.chkMethod_Size.UseVisualStyleBackColor = True
        '
        'chkMethod_Date_Different
        '
        Me.chkMethod_Date_Different.AutoSize = True
        Me.chkMethod_Date_Different.Location = New System.Drawing.Point(9, 289)
        Me.chkMethod_Date_Different.Margin = New System.Windows.Forms.Padding(1)
        Me.chkMethod_Date_Different.Name = "chkMethod_Date_Different"
        Me.chkMethod_Date_Different.Size = New System.Drawing.Size(496, 18)
        Me.chkMethod_Date_Different.TabIndex = 30
        Me.chkMethod_Date_Different.Text = "Sichern, wenn das Datum der Quelldatei sich von dem in der Sicherung unterscheide" & _
            "t"
        Me.chkMethod_Date_Different.UseVisualStyleBackColor = True
        '
        'chkMethod_Date_Newer
        '
        Me.chkMethod_Date_Newer.AutoSize = True
        Me.chkMethod_Date_Newer.Location = New System.Drawing.Point(9, 269)
        Me.chkMethod_Date_Newer.Margin = New System.Windows.Forms.Padding(1)
        Me.chkMethod_Date_Newer.Name = "chkMethod_Date_Newer"
        Me.chkMethod_Date_Newer.Size = New System.Drawing.Size(365, 18)
        Me.chkMethod_Date_Newer.TabIndex = 29
        Me.chkMethod_Date_Newer.Text = "Sichern, wenn die Quelldatei neuer ist als die in der Sicherung"
        Me.chkMethod_Date_Newer.UseVisualStyleBackColor = True
        '
        'chkMethod_Archive_Reset
        '
        Me.chkMethod_Archive_Reset.AutoSize = True
        Me.chkMethod_Archive_Reset.Location = New System.Drawing.Point(9, 249)
        Me.chkMethod_Archive_Reset.Margin = New System.Windows.Forms.Padding(1)
        Me.chkMethod_Archive_Reset.Name = "chkMethod_Archive_Reset"
        Me.chkMethod_Archive_Reset.Size = New System.Drawing.Size(411, 18)
        Me.chkMethod_Archive_Reset.TabIndex = 28
        Me.chkMethod_Archive_Reset.Text = "Sichern bei gesetztem Archiv-Attribut. (Attribut danach zurücksetzen)"
        Me.chkMethod_Archive_Reset.UseVisualStyleBackColor = True
        '
        'chkMethod_Archive_Keep
        '
        Me.chkMethod_Archive_Keep.AutoSize = True
        Me.chkMethod_Archive_Keep.Location = New System.Drawing.Point(9, 229)
        Me.chkMethod_Archive_Keep.Margin = New System.Windows.Forms.Padding(1)
        Me.chkMethod_Archive_Keep.Name = "chkMethod_Archive_Keep"
        Me.chkMethod_Archive_Keep.Size = New System.Drawing.Size(352, 18)
        Me.chkMethod_Archive_Keep.TabIndex = 27
        Me.chkMethod_Archive_Keep.Text = "Sichern bei gesetztem Archiv-Attribut. (nicht zurücksetzen)"
        Me.chkMethod_Archive_Keep.UseVisualStyleBackColor = True
        '
        'chkBZip2
        '
        Me.chkBZip2.AutoSize = True
        Me.chkBZip2.Location = New System.Drawing.Point(9, 204)
        Me.chkBZip2.Margin = New System.Windows.Forms.Padding(1)
        Me.chkBZip2.Name = "chkBZip2"
        Me.chkBZip2.Size = New System.Drawing.Size(528, 18)
        Me.chkBZip2.TabIndex = 26
        Me.chkBZip2.Text = "Komprimieren: Sicherungsdateien mit BZip2 komprimieren (langsamer aber kleinere D" & _
            "ateien)"
        Me.chkBZip2.UseVisualStyleBackColor = True
        '
        'chkGZip
        '
        Me.chkGZip.AutoSize = True
        Me.chkGZip.Location = New System.Drawing.Point(9, 184)
        Me.chkGZip.Margin = New System.Windows.Forms.Padding(1)
        Me.chkGZip.Name = "chkGZip"
        Me.chkGZip.Size = New System.Drawing.Size(384, 18)
        Me.chkGZip.TabIndex = 25
        Me.chkGZip.Text = "Komprimieren: Sicherungsdateien mit GZip komprimieren (schnell)"
        Me.chkGZip.UseVisualStyleBackColor = True
        '
        'chkHistory_Month
        '
        Me.chkHistory_Month.AutoSize = True
        Me.chkHistory_Month.Location = New System.Drawing.Point(9, 159)
        Me.chkHistory_Month.Margin = New System.Windows.Forms.Padding(1)
        Me.chkHistory_Month.Name = "chkHistory_Month"
        Me.chkHistory_Month.Size = New System.Drawing.Size(350, 18)
        Me.chkHistory_Month.TabIndex = 22
        Me.chkHistory_Month.Text = "Historie: Jeden Monat ein neues Backupverzeichnis anlegen"
        Me.chkHistory_Month.UseVisualStyleBackColor = True
        '
        'chkHistory_Week
        '
        Me.chkHistory_Week.AutoSize = True
        Me.chkHistory_Week.Location = New System.Drawing.Point(9, 139)
        Me.chkHistory_Week.Margin = New System.Windows.Forms.Padding(1)
        Me.chkHistory_Week.Name = "chkHistory_Week"
        Me.chkHistory_Week.Size = New System.Drawing.Size(393, 18)
        Me.chkHistory_Week.TabIndex = 21
        Me.chkHistory_Week.Text = "Historie: Jede Kalenderwoche ein neues Backupverzeichnis anlegen"
        Me.chkHistory_Week.UseVisualStyleBackColor = True
        '
        'lblAlias
        '
        Me.lblAlias.AutoSize = True
        Me.lblAlias.Location = New System.Drawing.Point(6, 21)
        Me.lblAlias.Name = "lblAlias"
        Me.lblAlias.Size = New System.Drawing.Size(118, 14)
        Me.lblAlias.TabIndex = 20
        Me.lblAlias.Text = "Name der Sicherung"
        '
        'txtAlias
        '
        Me.txtAlias.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtAlias.Location = New System.Drawing.Point(178, 18)
        Me.txtAlias.Name = "txtAlias"
        Me.txtAlias.Size = New System.Drawing.Size(346, 22)
        Me.txtAlias.TabIndex = 16
        '
        'chkMarkDeleted
        '
        Me.chkMarkDeleted.AutoSize = True
        Me.chkMarkDeleted.Location = New System.Drawing.Point(9, 94)
        Me.chkMarkDeleted.Margin = New System.Windows.Forms.Padding(1)
        Me.chkMarkDeleted.Name = "chkMarkDeleted"
        Me.chkMarkDeleted.Size = New System.Drawing.Size(490, 18)
        Me.chkMarkDeleted.TabIndex = 19
        Me.chkMarkDeleted.Text = "Im Quellverzeichnis gelöschte Dateien werden in der Sicherung als gelöscht marki" & _
            "ert."
        Me.chkMarkDeleted.UseVisualStyleBackColor = True
        '
        'chkIncremental
        '
        Me.chkIncremental.AutoSize = True
        Me.chkIncremental.Location = New System.Drawing.Point(9, 74)
        Me.chkIncremental.Margin = New System.Windows.Forms.Padding(1)
        Me.chkIncremental.Name = "chkIncremental"
        Me.chkIncremental.Size = New System.Drawing.Size(542, 18)
        Me.chkIncremental.TabIndex = 18
        Me.chkIncremental.Text = "Inkrementell: Ein Vollbackup erstellen und spätere Änderungen jeweils in eigene V" & _
            "erzeichnisse"
        Me.chkIncremental.UseVisualStyleBackColor = True
        '
        'chkRecursive
        '
        Me.chkRecursive.AutoSize = True
        Me.chkRecursive.Location = New System.Drawing.Point(9, 54)
        Me.chkRecursive.Margin = New System.Windows.Forms.Padding(1)
        Me.chkRecursive.Name = "chkRecursive"
        Me.chkRecursive.Size = New System.Drawing.Size(199, 18)
        Me.chkRecursive.TabIndex = 17
        Me.chkRecursive.Text = "Unterverzeichnisse auch sichern"
        Me.chkRecursive.UseVisualStyleBackColor = True
        '
        'tbpTab_Include
        '
        Me.tbpTab_Include.Controls.Add(Me.lblInclude_Hint)
        Me.tbpTab_Include.Controls.Add(Me.txtInclude)
        Me.tbpTab_Include.Controls.Add(Me.lblIncludeList_Desc)
        Me.tbpTab_Include.Controls.Add(Me.lblInclude_Desc)
        Me.tbpTab_Include.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tbpTab_Include.Location = New System.Drawing.Point(4, 23)
        Me.tbpTab_Include.Name = "tbpTab_Include"
        Me.tbpTab_Include.Padding = New System.Windows.Forms.Padding(6, 20, 6, 10)
        Me.tbpTab_Include.Size = New System.Drawing.Size(557, 347)
        Me.tbpTab_Include.TabIndex = 2
        Me.tbpTab_Include.Text = "Erwünschte Dateien"
        Me.tbpTab_Include.UseVisualStyleBackColor = True
        '
        'lblInclude_Hint
        '
        Me.lblInclude_Hint.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblInclude_Hint.AutoSize = True
        Me.lblInclude_Hint.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInclude_Hint.Location = New System.Drawing.Point(9, 69)
        Me.lblInclude_Hint.Name = "lblInclude_Hint"
        Me.lblInclude_Hint.Size = New System.Drawing.Size(194, 14)
        Me.lblInclude_Hint.TabIndex = 36
        Me.lblInclude_Hint.Text = "Alle Dateien werden gesichert."
        '
        'txtInclude
        '
        Me.txtInclude.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtInclude.Location = New System.Drawing.Point(9, 156)
        Me.txtInclude.Multiline = True
        Me.txtInclude.Name = "txtInclude"
        Me.txtInclude.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtInclude.Size = New System.Drawing.Size(539, 178)
        Me.txtInclude.TabIndex = 35
        '
        'lblIncludeList_Desc
        '
        Me.lblIncludeList_Desc.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblIncludeList_Desc.Location = New System.Drawing.Point(9, 104)
        Me.lblIncludeList_Desc.Name = "lblIncludeList_Desc"
        Me.lblIncludeList_Desc.Size = New System.Drawing.Size(539, 49)
        Me.lblIncludeList_Desc.TabIndex = 34
        Me.lblIncludeList_Desc.Text = "Wenn Sie alles sichern möchten, lassen Sie dieses Feld leer. Ansonsten werden nur" & _
            " Dateien gesichert, in deren Name mindestens eine Zeile der folgenden Liste vorko" & _
            "mmt."
        '
        'lblInclude_Desc
        '
        Me.lblInclude_Desc.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblInclude_Desc.Location = New System.Drawing.Point(9, 20)
        Me.lblInclude_Desc.Name = "lblInclude_Desc"
        Me.lblInclude_Desc.Size = New System.Drawing.Size(539, 35)
        Me.lblInclude_Desc.TabIndex = 33
        Me.lblInclude_Desc.Text = "Falls Sie nur bestimmte Dateien oder Verzeichnisse sichern möchten, können Sie di" & _
            "ese unten angeben."
        '
        'tbpTab_Ignore
        '
        Me.tbpTab_Ignore.Controls.Add(Me.txtIgnore)
        Me.tbpTab_Ignore.Controls.Add(Me.lblIgnoreList_Desc)
        Me.tbpTab_Ignore.Controls.Add(Me.lblIgnore_Desc)
        Me.tbpTab_Ignore.Controls.Add(Me.chkNoHiddenFiles)
        Me.tbpTab_Ignore.Controls.Add(Me.chkNoHiddenDirectories)
        Me.tbpTab_Ignore.Location = New System.Drawing.Point(4, 23)
        Me.tbpTab_Ignore.Name = "tbpTab_Ignore"
        Me.tbpTab_Ignore.Padding = New System.Windows.Forms.Padding(6, 20, 6, 10)
        Me.tbpTab_Ignore.Size = New System.Drawing.Size(557, 347)
        Me.tbpTab_Ignore.TabIndex = 1
        Me.tbpTab_Ignore.Text = "Ausnahmen"
        Me.tbpTab_Ignore.UseVisualStyleBackColor = True
        '
        'txtIgnore
        '
        Me.txtIgnore.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtIgnore.Location = New System.Drawing.Point(9, 156)
        Me.txtIgnore.Multiline = True
        Me.txtIgnore.Name = "txtIgnore"
        Me.txtIgnore.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtIgnore.Size = New System.Drawing.Size(539, 169)
        Me.txtIgnore.TabIndex = 32
        '
        'lblIgnoreList_Desc
        '
        Me.lblIgnoreList_Desc.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblIgnoreList_Desc.Location = New System.Drawing.Point(9, 104)
        Me.lblIgnoreList_Desc.Name = "lblIgnoreList_Desc"
        Me.lblIgnoreList_Desc.Size = New System.Drawing.Size(542, 49)
        Me.lblIgnoreList_Desc.TabIndex = 31
        Me.lblIgnoreList_Desc.Text = resources.GetString("lblIgnoreList_Desc.Text")
        '
        'lblIgnore_Desc
        '
        Me.lblIgnore_Desc.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblIgnore_Desc.AutoSize = True
        Me.lblIgnore_Desc.Location = New System.Drawing.Point(9, 20)
        Me.lblIgnore_Desc.Name = "lblIgnore_Desc"
        Me.lblIgnore_Desc.Size = New System.Drawing.Size(437, 14)
        Me.lblIgnore_Desc.TabIndex = 30
        Me.lblIgnore_Desc.Text = "Es können Ausnahmen angegeben werden, die nicht gesichert werden sollen."
        '
        'chkNoHiddenFiles
        '
        Me.chkNoHiddenFiles.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkNoHiddenFiles.AutoSize = True
        Me.chkNoHiddenFiles.Location = New System.Drawing.Point(12, 69)
        Me.chkNoHiddenFiles.Margin = New System.Windows.Forms.Padding(1)
        Me.chkNoHiddenFiles.Name = "chkNoHiddenFiles"
        Me.chkNoHiddenFiles.Size = New System.Drawing.Size(190, 18)
        Me.chkNoHiddenFiles.TabIndex = 26
        Me.chkNoHiddenFiles.Text = "Versteckte Dateien ignorieren"
        Me.chkNoHiddenFiles.UseVisualStyleBackColor = True
        '
        'chkNoHiddenDirectories
        '
        Me.chkNoHiddenDirectories.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkNoHiddenDirectories.AutoSize = True
        Me.chkNoHiddenDirectories.Location = New System.Drawing.Point(12, 49)
        Me.chkNoHiddenDirectories.Margin = New System.Windows.Forms.Padding(1)
        Me.chkNoHiddenDirectories.Name = "chkNoHiddenDirectories"
        Me.chkNoHiddenDirectories.Size = New System.Drawing.Size(186, 18)
        Me.chkNoHiddenDirectories.TabIndex = 25
        Me.chkNoHiddenDirectories.Text = "Versteckte Ordner ignorieren"
        Me.chkNoHiddenDirectories.UseVisualStyleBackColor = True
        '
        'btnRestore
        '
        Me.btnRestore.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRestore.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRestore.Location = New System.Drawing.Point(288, 406)
        Me.btnRestore.Name = "btnRestore"
        Me.btnRestore.Size = New System.Drawing.Size(140, 26)
        Me.btnRestore.TabIndex = 22
        Me.btnRestore.Text = "Wiederherstellen"
        Me.btnRestore.UseVisualStyleBackColor = True
        '
        'btnSave
        '
        Me.btnSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSave.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSave.Location = New System.Drawing.Point(434, 406)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(140, 26)
        Me.btnSave.TabIndex = 22
        Me.btnSave.Text = "Speichern"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'frmSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(604, 637)
        Me.Controls.Add(Me.gpbSelected)
        Me.Controls.Add(Me.lblBackupTarget)
        Me.Controls.Add(Me.btnBackupTarget)
        Me.Controls.Add(Me.lblBackupTarget_Desc)
        Me.Controls.Add(Me.gpbDirs)
        Me.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(620, 630)
        Me.Name = "frmSettings"
        Me.Text = "MiniBackup Konfiguration"
        Me.gpbDirs.ResumeLayout(False)
        Me.gpbSelected.ResumeLayout(False)
        Me.tbcSettings.ResumeLayout(False)
        Me.tbpTab_Options.ResumeLayout(False)
        Me.tbpTab_Options.PerformLayout()
        Me.tbpTab_Include.ResumeLayout(False)
        Me.tbpTab_Include.PerformLayout()
        Me.tbpTab_Ignore.ResumeLayout(False)
        Me.tbpTab_Ignore.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents gpbDirs As System.Windows.Forms.GroupBox
    Friend WithEvents btnDirs_Add As System.Windows.Forms.Button
    Friend WithEvents btnDirs_Remove As System.Windows.Forms.Button
    Private WithEvents fbdBrowse As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents lblBackupTarget_Desc As System.Windows.Forms.Label
    Friend WithEvents btnBackupTarget As System.Windows.Forms.Button
    Friend WithEvents lblBackupTarget As System.Windows.Forms.Label
    Friend WithEvents gpbSelected As System.Windows.Forms.GroupBox
    Friend WithEvents tbcSettings As System.Windows.Forms.TabControl
    Friend WithEvents tbpTab_Options As System.Windows.Forms.TabPage
    Friend WithEvents chkMethod_Size As System.Windows.Forms.CheckBox
    Friend WithEvents chkMethod_Date_Different As System.Windows.Forms.CheckBox
    Friend WithEvents chkMethod_Date_Newer As System.Windows.Forms.CheckBox
    Friend WithEvents chkMethod_Archive_Reset As System.Windows.Forms.CheckBox
    Friend WithEvents chkMethod_Archive_Keep As System.Windows.Forms.CheckBox
    Friend WithEvents chkBZip2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkGZip As System.Windows.Forms.CheckBox
    Friend WithEvents chkHistory_Month As System.Windows.Forms.CheckBox
    Friend WithEvents chkHistory_Week As System.Windows.Forms.CheckBox
    Friend WithEvents lblAlias As System.Windows.Forms.Label
    Friend WithEvents txtAlias As System.Windows.Forms.TextBox
    Friend WithEvents chkMarkDeleted As System.Windows.Forms.CheckBox
    Friend WithEvents chkIncremental As System.Windows.Forms.CheckBox
    Friend WithEvents chkRecursive As System.Windows.Forms.CheckBox
    Friend WithEvents tbpTab_Ignore As System.Windows.Forms.TabPage
    Friend WithEvents txtIgnore As System.Windows.Forms.TextBox
    Friend WithEvents lblIgnoreList_Desc As System.Windows.Forms.Label
    Friend WithEvents lblIgnore_Desc As System.Windows.Forms.Label
    Friend WithEvents chkNoHiddenFiles As System.Windows.Forms.CheckBox
    Friend WithEvents chkNoHiddenDirectories As System.Windows.Forms.CheckBox
    Friend WithEvents btnRestore As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents chkMD5 As System.Windows.Forms.CheckBox
    Friend WithEvents tbpTab_Include As System.Windows.Forms.TabPage
    Friend WithEvents txtInclude As System.Windows.Forms.TextBox
    Friend WithEvents lblIncludeList_Desc As System.Windows.Forms.Label
    Friend WithEvents lblInclude_Desc As System.Windows.Forms.Label
    Friend WithEvents lblInclude_Hint As System.Windows.Forms.Label
    Friend WithEvents lvwDirs As System.Windows.Forms.ListView
    Friend WithEvents cohAlias As System.Windows.Forms.ColumnHeader
    Friend WithEvents cohPath As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnSearch As System.Windows.Forms.Button

End Class
