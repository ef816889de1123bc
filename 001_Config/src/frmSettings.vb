' Lets the user maintain the list of directories to back up, edit each one's options, move the
' backup target root, and open the restore and search tools. LoadDirs reads the list through
' GetDirectoryList, shows one row per directory with the path in Tag, restores the selection by
' path, and hands it to LoadDir, which copies a BackupDir into the controls. Saving goes the other
' way: SaveDir re-reads the list, finds or creates the entry with FindDir, copies the controls
' into it and writes the whole list back with SetDirectoryList. No list is cached between calls;
' each handler re-reads the configuration, and paths are matched case-insensitively. When writing
' is denied, the user is offered a relaunch with administrator rights.
Imports System.ComponentModel
Imports System.Text

Imports MiniBackup.Common
Imports Delimon.Win32.IO
Imports System.Diagnostics

Public Class frmSettings
    ''' <summary>
    ''' Kept WithEvents so that _frmRestore_FormClosed can re-enable this form when the restore
    ''' window closes.
    ''' </summary>
    Private WithEvents _frmRestore As frmRestore

    ''' <summary>
    ''' Returns the index of the first selected row, or -1 when none is selected. The setter clears
    ''' the current selection first, then selects the given index, which must be a valid row.
    ''' </summary>
    Private Property SelectedIndex() As Integer
        Get
            Dim ToReturn As Integer = -1

            If lvwDirs.SelectedItems.Count > 0 Then
                ToReturn = lvwDirs.SelectedIndices(0)
            End If

            Return ToReturn
        End Get
        Set(ByVal value As Integer)
            If Me.SelectedIndex <> -1 Then
                lvwDirs.Items(Me.SelectedIndex).Selected = False
            End If
            lvwDirs.Items(value).Selected = True
        End Set
    End Property

    ''' <summary>
    ''' The key is the row's Tag (the full path), not its displayed text. The getter returns an
    ''' empty string when nothing is selected. The setter selects every row whose Tag matches
    ''' case-insensitively and deselects all others, so a path that matches no row leaves nothing
    ''' selected.
    ''' </summary>
    Private Property SelectedItem() As String
        Get
            Dim ToReturn As String = ""

            If lvwDirs.SelectedItems.Count > 0 Then
                ToReturn = lvwDirs.SelectedItems(0).Tag
            End If

            Return ToReturn
        End Get
        Set(ByVal value As String)
            For Each ThisItem As ListViewItem In lvwDirs.Items
                ' The If() guard turns a missing Tag into an empty string, so the comparison never
                ' runs on Nothing.
                ThisItem.Selected = If(CStr(ThisItem.Tag), "").Equals(value, StringComparison.OrdinalIgnoreCase)
            Next
        End Set
    End Property

    Private Sub frmSettings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadDirs()

        Me.lblBackupTarget.Text = GetTargetRoot(Nothing)
    End Sub


    ''' <summary>
    ''' Rebuilds the list view from the stored configuration while keeping the current selection.
    ''' The selected path is remembered before Clear, because Clear drops the selection; it is then
    ''' re-applied by path, so it survives reordering. If that path is gone, the first row is
    ''' selected, and an empty list shows a blank BackupDir.
    ''' </summary>
    Private Sub LoadDirs()
        Dim SelectedItem As String
        Dim lstDirs As List(Of BackupDir) = GetDirectoryList(Nothing, Nothing, False)

        SelectedItem = Me.SelectedItem

        Me.lvwDirs.Items.Clear()
        For Each ThisDir As BackupDir In lstDirs
            Me.lvwDirs.Items.Add(New ListViewItem(New String() {ThisDir.Alias, ThisDir.Path}) With {.Tag = ThisDir.Path})
        Next

        ' Changing Selected raises lvwDirs.SelectedIndexChanged, which may already call LoadDir
        ' before the explicit calls below.
        Me.SelectedItem = SelectedItem

        If SelectedIndex > -1 Then
            LoadDir(Me.SelectedItem)
        ElseIf SelectedIndex = -1 AndAlso lvwDirs.Items.Count > 0 Then
            ' The current index is -1 here, so the setter skips the deselect step and only selects
            ' row 0.
            SelectedIndex = 0
            LoadDir(Me.SelectedItem)
        ElseIf lvwDirs.Items.Count = 0 Then
            LoadDir(New BackupDir(""))
        End If

        ' The remove, restore and save buttons and the options group are enabled only while a row
        ' is selected.
        btnDirs_Remove.Enabled = SelectedIndex > -1
        btnRestore.Enabled = btnDirs_Remove.Enabled
        btnSave.Enabled = btnDirs_Remove.Enabled
        gpbSelected.Enabled = btnDirs_Remove.Enabled
    End Sub

    ''' <summary>
    ''' Looks up the path in a freshly read list. For a path not yet saved, FindDir adds a default
    ''' entry to that throwaway list, and those defaults are what the form shows until Save is
    ''' clicked.
    ''' </summary>
    Private Sub LoadDir(ByVal strPath As String)
        LoadDir(FindDir(GetDirectoryList(Nothing, Nothing, False), strPath))
    End Sub

    ''' <summary>
    ''' Copies every option of bdrDir into the controls. The CheckedChanged handlers run while the
    ''' boxes are set, so the exclusivity rules apply during loading. For example, BZip2 is set
    ''' after Size and unchecks it, and GZip, set after BZip2, unchecks BZip2 if both were stored.
    ''' </summary>
    Private Sub LoadDir(ByVal bdrDir As BackupDir)
        Dim HasBackup As Boolean = bdrDir.HasBackup(GetTargetRoot(Nothing))

        Me.txtAlias.Text = bdrDir.Alias

        Me.chkHistory_Month.Checked = bdrDir.History_Month
        Me.chkHistory_Week.Checked = bdrDir.History_Week

        Me.chkIncremental.Checked = bdrDir.Incremental

        Me.chkMarkDeleted.Checked = bdrDir.MarkDeleted

        ' Each method checkbox reflects whether its enum value is present in the Methods
        ' collection.
        Me.chkMethod_Archive_Keep.Checked = bdrDir.Methods.Contains(BackupDir.MethodEnum.ArchiveBit_Keep)
        Me.chkMethod_Archive_Reset.Checked = bdrDir.Methods.Contains(BackupDir.MethodEnum.ArchiveBit_Reset)
        Me.chkMethod_Date_Different.Checked = bdrDir.Methods.Contains(BackupDir.MethodEnum.Date_NotEqual)
        Me.chkMethod_Date_Newer.Checked = bdrDir.Methods.Contains(BackupDir.MethodEnum.Date_Newer)
        Me.chkMethod_Size.Checked = bdrDir.Methods.Contains(BackupDir.MethodEnum.Size_NotEqual)

        Me.chkBZip2.Checked = bdrDir.BZip2
        Me.chkGZip.Checked = bdrDir.GZip

        Me.chkNoHiddenDirectories.Checked = bdrDir.NoHiddenDirectories
        Me.chkNoHiddenFiles.Checked = bdrDir.NoHiddenFiles

        Me.chkRecursive.Checked = bdrDir.Recursive

        Me.chkMD5.Checked = bdrDir.MD5

        ' Once a backup exists under the current target root, the alias, compression, MD5 and
        ' incremental settings are locked.
        Me.txtAlias.Enabled = Not HasBackup
        Me.chkBZip2.Enabled = Not HasBackup
        Me.chkGZip.Enabled = Not HasBackup
        Me.chkMD5.Enabled = Not HasBackup
        Me.chkIncremental.Enabled = Not HasBackup
        ' The size method stays editable unless a backup exists and compression is on. For
        ' example, with HasBackup True and GZip True it is disabled.
        Me.chkMethod_Size.Enabled = Not HasBackup OrElse Not (bdrDir.BZip2 OrElse bdrDir.GZip)

        ' Include and ignore patterns are shown one per line, matching how SaveDir splits them
        ' back.
        Me.txtInclude.Text = String.Join(vbNewLine, bdrDir.Include.ToArray)

        Me.txtIgnore.Text = String.Join(vbNewLine, bdrDir.Ignore.ToArray)

        Me.gpbSelected.Text = bdrDir.AliasAndPath

        Me.btnRestore.Enabled = HasBackup
    End Sub

    ''' <summary>
    ''' Writes the form's values into the entry for strPath and saves the whole list. A path that is
    ''' not yet stored gets a default entry from FindDir, which is then overwritten by the control
    ''' values, so a newly added directory is persisted here.
    ''' </summary>
    Private Sub SaveDir(ByVal strPath As String)
        Dim lstDirs As List(Of BackupDir) = GetDirectoryList(Nothing, Nothing, False)
        Dim bdrDir As BackupDir = FindDir(lstDirs, strPath)

        bdrDir.Alias = Me.txtAlias.Text
        bdrDir.BZip2 = Me.chkBZip2.Checked
        bdrDir.GZip = Me.chkGZip.Checked
        bdrDir.History_Month = Me.chkHistory_Month.Checked
        bdrDir.History_Week = Me.chkHistory_Week.Checked
        bdrDir.Incremental = Me.chkIncremental.Checked
        bdrDir.MarkDeleted = Me.chkMarkDeleted.Checked
        bdrDir.NoHiddenDirectories = Me.chkNoHiddenDirectories.Checked
        bdrDir.NoHiddenFiles = Me.chkNoHiddenFiles.Checked
        bdrDir.Recursive = Me.chkRecursive.Checked
        bdrDir.MD5 = Me.chkMD5.Checked

        ' Methods is rebuilt from scratch, so methods that were unchecked are dropped rather than
        ' kept from before.
        bdrDir.Methods.Clear()
        If Me.chkMethod_Archive_Keep.Checked Then
            bdrDir.Methods.Add(BackupDir.MethodEnum.ArchiveBit_Keep)
        End If
        If Me.chkMethod_Archive_Reset.Checked Then
            bdrDir.Methods.Add(BackupDir.MethodEnum.ArchiveBit_Reset)
        End If
        If Me.chkMethod_Date_Different.Checked Then
            bdrDir.Methods.Add(BackupDir.MethodEnum.Date_NotEqual)
        End If
        If Me.chkMethod_Date_Newer.Checked Then
            bdrDir.Methods.Add(BackupDir.MethodEnum.Date_Newer)
        End If
        If Me.chkMethod_Size.Checked Then
            bdrDir.Methods.Add(BackupDir.MethodEnum.Size_NotEqual)
        End If

        bdrDir.Include.Clear()
        ' Carriage returns are removed first and the text is split on line feeds, so both CRLF and
        ' LF line endings work. For example, "a" CR LF "b" becomes the entries "a" and "b". Blank
        ' lines are kept as empty entries.
        bdrDir.Include.AddRange(Me.txtInclude.Text.Replace(vbCr, "").Split(vbLf))

        bdrDir.Ignore.Clear()
        bdrDir.Ignore.AddRange(Me.txtIgnore.Text.Replace(vbCr, "").Split(vbLf))

        Try
            ' Drive type is only checked for existing paths of the form "X:\". For other paths,
            ' such as UNC shares, RemovableDrive keeps its previous value. Any type other than
            ' Fixed or Unknown counts as removable, and failures are ignored so saving still
            ' proceeds.
            If bdrDir.Path.Length >= 3 AndAlso bdrDir.Path.Substring(1, 2) = ":\" AndAlso Directory.Exists(bdrDir.Path) Then
                ' DriveInfo is built from the drive letter alone, for example "D" for "D:\Data".
                Dim drvSource As New System.IO.DriveInfo(bdrDir.Path.Substring(0, 1))

                bdrDir.RemovableDrive = drvSource.DriveType <> System.IO.DriveType.Fixed AndAlso drvSource.DriveType <> System.IO.DriveType.Unknown
            End If
        Catch
        End Try

        ' On access denied, the user may relaunch this program elevated through "runas". The
        ' window is hidden while the elevated copy runs, and this process ends once that copy
        ' exits. If the copy cannot be started, the window is shown again.
        Try
            ' The entry changed above is an element of lstDirs, so writing lstDirs persists the
            ' edits.
            SetDirectoryList(lstDirs, Nothing)
        Catch e As UnauthorizedAccessException
            If MsgBox("Die Einstellungen konnten nicht geändert werden, weil der Zugriff auf die Konfigurationsdatei verweigert wurde." & vbNewLine & vbNewLine & "Soll das Programm mit Administratorrechten neu gestartet werden?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                Dim strExePath As String = Path.Combine(My.Application.Info.DirectoryPath, My.Application.Info.AssemblyName & ".exe")

                Me.Visible = False

                Try
                    ' The elevated copy starts without arguments, so the change has to be made
                    ' again there. WaitForExit blocks this window's thread until that copy closes.
                    Process.Start(New ProcessStartInfo(strExePath) With {.UseShellExecute = True, .Verb = "runas"}).WaitForExit()
                    End
                Catch ee As Exception
                    MsgBox("Konnte keine Administratorrechte erhalten." & vbNewLine & ee.Message, MsgBoxStyle.Critical, "Sicherungsverzeichnis ändern")
                    Me.Visible = True
                End Try
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Adds the chosen folder as a row with an empty alias; the configuration is written only when
    ''' Save is clicked. LoadDirs is not run here, so the buttons are enabled by hand.
    ''' </summary>
    Private Sub btnDirs_Add_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDirs_Add.Click
        Dim strNewPath As String

        fbdBrowse.Description = "Wählen Sie das Verzeichnis, das gesichert werden soll."
        If fbdBrowse.ShowDialog = DialogResult.OK Then
            strNewPath = fbdBrowse.SelectedPath

            If Directory.Exists(strNewPath) Then
                Me.lvwDirs.Items.Add(New ListViewItem(New String() {"", strNewPath}) With {.Tag = strNewPath})

                ' Selecting the new row raises SelectedIndexChanged. LoadDir then shows the
                ' defaults from FindDir, because the path is not stored yet.
                Me.SelectedItem = strNewPath

                btnSave.Enabled = True
                btnDirs_Remove.Enabled = True
                gpbSelected.Enabled = True

                LoadDir(strNewPath)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Removes the selected directory from the configuration after confirmation; existing backups
    ''' on disk are not touched.
    ''' </summary>
    Private Sub btnDirs_Remove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDirs_Remove.Click
        If MsgBox("Soll das Verzeichnis wirklich entfernt werden?" & vbCrLf & "Eventuell vorhandene Sicherungen werden nicht gelöscht.", MsgBoxStyle.YesNo, "Ordner entfernen") = MsgBoxResult.Yes Then
            Dim SelectedItem As String = Me.SelectedItem
            Dim lstDirs As List(Of BackupDir)
            Dim bdrToDelete As BackupDir

            If Not SelectedItem Is Nothing AndAlso SelectedItem.Length > 0 Then
                lstDirs = GetDirectoryList(Nothing, Nothing, False)
                ' If the selected row was added but never saved, FindDir appends a default entry
                ' and Remove takes that same object out again, so the stored list is unchanged.
                bdrToDelete = FindDir(lstDirs, SelectedItem)

                lstDirs.Remove(bdrToDelete)

                ' Access denied gets the same offer as in SaveDir.
                Try
                    SetDirectoryList(lstDirs, Nothing)
                Catch ex As UnauthorizedAccessException
                    If MsgBox("Die Einstellungen konnten nicht geändert werden, weil der Zugriff auf die Konfigurationsdatei verweigert wurde." & vbNewLine & vbNewLine & "Soll das Programm mit Administratorrechten neu gestartet werden?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                        Me.Visible = False
                        Try
                            Process.Start(New ProcessStartInfo(Path.Combine(My.Application.Info.DirectoryPath, My.Application.Info.AssemblyName & ".exe")) With {.UseShellExecute = True, .Verb = "runas"}).WaitForExit()
                            End
                        Catch ee As Exception
                            MsgBox("Konnte keine Administratorrechte erhalten." & vbNewLine & ee.Message, MsgBoxStyle.Critical, "Ordner entfernen")
                            Me.Visible = True
                        End Try
                    End If
                End Try

                ' The reload drops the removed row, or an unsaved one, and falls back to selecting
                ' the first row.
                LoadDirs()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Finds the entry whose path matches case-insensitively. On a miss, it creates an entry with
    ''' Recursive, MarkDeleted, Incremental, MD5 and BZip2 turned on and appends it to the caller's
    ''' list. Callers that write the list therefore save the new entry, while callers that only read
    ''' it discard it.
    ''' </summary>
    Private Function FindDir(ByVal lstDirs As List(Of BackupDir), ByVal strPath As String) As BackupDir
        Dim ToReturn As BackupDir = lstDirs.Find(Function(Item As BackupDir) As Boolean
                                                     Return Item.Path.Equals(strPath, System.StringComparison.OrdinalIgnoreCase)
                                                 End Function)

        If ToReturn Is Nothing Then
            ToReturn = New BackupDir(strPath)

            lstDirs.Add(ToReturn)

            ToReturn.Recursive = True
            ToReturn.MarkDeleted = True
            ToReturn.Incremental = True
            ToReturn.MD5 = True
            ToReturn.BZip2 = True
        End If

        Return ToReturn
    End Function

    ''' <summary>
    ''' Monthly and weekly history exclude each other. Checking one clears the other, while
    ''' unchecking one never checks the other.
    ''' </summary>
    Private Sub chkHistory_Month_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkHistory_Month.CheckedChanged
        If chkHistory_Month.Checked Then
            chkHistory_Week.Checked = False
        End If
    End Sub

    Private Sub chkHistory_Week_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkHistory_Week.CheckedChanged
        If chkHistory_Week.Checked Then
            chkHistory_Month.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' BZip2 and GZip exclude each other, and either one also clears the size comparison method.
    ''' </summary>
    Private Sub chkBZip2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkBZip2.CheckedChanged
        If chkBZip2.Checked Then
            chkGZip.Checked = False
            chkMethod_Size.Checked = False
        End If
    End Sub

    Private Sub chkGZip_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkGZip.CheckedChanged
        If chkGZip.Checked Then
            chkBZip2.Checked = False
            chkMethod_Size.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Keeping and resetting the archive bit exclude each other.
    ''' </summary>
    Private Sub chkMethod_Archive_Reset_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMethod_Archive_Reset.CheckedChanged
        If chkMethod_Archive_Reset.Checked Then
            chkMethod_Archive_Keep.Checked = False
        End If
    End Sub

    Private Sub chkMethod_Archive_Keep_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMethod_Archive_Keep.CheckedChanged
        If chkMethod_Archive_Keep.Checked Then
            chkMethod_Archive_Reset.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' The "newer" and "different" date methods exclude each other.
    ''' </summary>
    Private Sub chkMethod_Date_Newer_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMethod_Date_Newer.CheckedChanged
        If chkMethod_Date_Newer.Checked Then
            chkMethod_Date_Different.Checked = False
        End If
    End Sub

    Private Sub chkMethod_Date_Different_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMethod_Date_Different.CheckedChanged
        If chkMethod_Date_Different.Checked Then
            chkMethod_Date_Newer.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' The size method clears both compression options, mirroring the BZip2 and GZip handlers.
    ''' </summary>
    Private Sub chkMethod_Size_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMethod_Size.CheckedChanged
        If chkMethod_Size.Checked Then
            chkGZip.Checked = False
            chkBZip2.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Deselection also raises this event. SelectedItem is then empty and the loading is skipped.
    ''' </summary>
    Private Sub lvwDirs_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvwDirs.SelectedIndexChanged
        If SelectedItem.Length > 0 Then
            LoadDir(SelectedItem)
        End If
    End Sub

    ''' <summary>
    ''' Saves the selected directory, then reloads so the alias column shows the new value and the
    ''' selection is re-applied.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Dim SelectedItem As String = Me.SelectedItem

        SaveDir(SelectedItem)

        LoadDirs()
    End Sub

    ''' <summary>
    ''' Moves the backup target root. It writes the new root into the redirector file, re-reads the
    ''' directory list, merges in the old entries, saves the result and optionally moves the
    ''' existing backups. Choosing the current root again does nothing.
    ''' </summary>
    Private Sub btnBackupTarget_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBackupTarget.Click
        Dim _
            strNewPath As String, _
            strOldPath As String, _
            lstDirs As List(Of BackupDir), _
            lstNewDirs As List(Of BackupDir), _
            bDeclineRelocate As Boolean

        fbdBrowse.Description = "Wählen Sie das Verzeichnis, in dem die Sicherungen erstellt werden sollen."
        If fbdBrowse.ShowDialog() = DialogResult.OK Then
            strNewPath = fbdBrowse.SelectedPath

            If Directory.Exists(strNewPath) Then
                strOldPath = GetTargetRoot(Nothing)
                lstDirs = GetDirectoryList(Nothing, Nothing, False)

                bDeclineRelocate = False
                If Not strOldPath.Equals(strNewPath, System.StringComparison.OrdinalIgnoreCase) Then
                    Try
                        Dim strBackupTargetRedirectorFile As String = GetTargetRedirectorFile()
                        Dim strTargetRedirectorDir As String = Path.GetDirectoryName(strBackupTargetRedirectorFile)

                        If Not Directory.Exists(strTargetRedirectorDir) Then
                            Directory.CreateDirectory(strTargetRedirectorDir)
                        End If

                        ' Once the new root is written, the GetDirectoryList call below is read
                        ' again, so it may already contain entries stored under the new root.
                        System.IO.File.WriteAllText(strBackupTargetRedirectorFile, strNewPath, Encoding.UTF8)

                        lstNewDirs = GetDirectoryList(Nothing, Nothing, False)

                        ' The merge keeps every entry already in the re-read list and adds only
                        ' old entries whose path is missing. For example, old {C:\A, C:\B} and new
                        ' {c:\a} give {c:\a, C:\B}, so for A the version from the new list is
                        ' kept.
                        For Each bdrDir As BackupDir In lstDirs
                            If Not lstNewDirs.Exists(Function(Item As BackupDir) Item.Path.Equals(bdrDir.Path, StringComparison.OrdinalIgnoreCase)) Then
                                lstNewDirs.Add(bdrDir)
                            End If
                        Next

                        SetDirectoryList(lstNewDirs, Nothing)
                    Catch ex As UnauthorizedAccessException
                        If MsgBox("Das Sicherungsverzeichnis konnte nicht umgestellt werden, weil der Zugriff auf die Konfigurationsdatei verweigert wurde." & vbNewLine & vbNewLine & "Soll das Programm mit Administratorrechten neu gestartet werden?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Sicherungsverzeichnis ändern") = MsgBoxResult.Yes Then
                            Dim strExePath As String = Path.Combine(My.Application.Info.DirectoryPath, My.Application.Info.AssemblyName & ".exe")

                            Me.Visible = False

                            Try
                                Process.Start(New ProcessStartInfo(strExePath) With {.UseShellExecute = True, .Verb = "runas"}).WaitForExit()
                                End
                            Catch ee As Exception
                                MsgBox("Konnte keine Administratorrechte erhalten." & vbNewLine & ee.Message, MsgBoxStyle.Critical, "Sicherungsverzeichnis ändern")
                                Me.Visible = True
                            End Try
                        End If

                        ' Any access-denied failure skips the offer to move backups. If the
                        ' elevated copy was started successfully, End has already ended this
                        ' process.
                        bDeclineRelocate = True
                    End Try

                    ' Moving is offered only when the old root still exists and HasFile reports
                    ' content in it.
                    If Not bDeclineRelocate AndAlso Directory.Exists(strOldPath) AndAlso HasFile(strOldPath) Then
                        If MsgBox("Sollen die Sicherungen ins neue Verzeichnis verschoben werden?" & vbNewLine & "Ansonsten wird dort ganz neu angefangen und die bisherigen Sicherungen bleiben unverändert.", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Sicherungsverzeichnis geändert") = MsgBoxResult.Yes Then
                            Try
                                ' Only top-level entries of the old root are moved. The first
                                ' failure stops the loop, and entries moved before it stay at the
                                ' new location.
                                For Each strOldFile As String In Directory.GetFilesystemEntries(strOldPath)
                                    Dim strItemName As String = Path.GetFileName(strOldFile)
                                    Dim strNewFile As String = Path.Combine(strNewPath, strItemName)

                                    ' The new target already holds the merged config.dat written above.
                                    If Not strNewFile.Equals(GetConfigFile(strNewPath)) Then
                                        Directory.Move(strOldFile, strNewFile)
                                    End If
                                Next

                                MsgBox("Die Sicherungen wurden verschoben.", MsgBoxStyle.Information, "Sicherungsverzeichnis geändert")
                            Catch ex As Exception
                                MsgBox("Die Sicherungen konnten nicht verschoben werden." & vbNewLine & ex.Message, MsgBoxStyle.Critical, "Sicherungsverzeichnis geändert")
                            End Try
                        End If
                    End If

                    ' The label and the list are refreshed from the stored configuration, so they
                    ' show the new root and the merged list.
                    Me.lblBackupTarget.Text = GetTargetRoot(Nothing)

                    LoadDirs()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the restore window for the selected directory, then minimizes and disables this form
    ''' until _frmRestore_FormClosed restores it.
    ''' </summary>
    Private Sub btnRestore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRestore.Click
        Dim strSelectedDir As String = Me.SelectedItem

        If Not strSelectedDir Is Nothing Then
            ' The list is re-read, so restore uses the stored options rather than unsaved edits in
            ' the form.
            Dim bdrDir As BackupDir = FindDir(GetDirectoryList(Nothing, Nothing, False), strSelectedDir)

            If bdrDir.HasBackup(GetTargetRoot(Nothing)) Then
                Me._frmRestore = New frmRestore(bdrDir)
                Me._frmRestore.Show()

                Me.WindowState = FormWindowState.Minimized
                Me.Enabled = False
            Else
                MsgBox("Es gibt noch keine Sicherungen, die wiederhergestellt werden könnten.", MsgBoxStyle.Information)
            End If
        End If
    End Sub

    Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        Dim _
            strSearchPath As String

        ' Search.exe is expected in the same directory as this program; if it is not there, the
        ' click does nothing.
        strSearchPath = Path.Combine(My.Application.Info.DirectoryPath, "Search.exe")
        If File.Exists(strSearchPath) Then
            Process.Start(strSearchPath)
        End If
    End Sub

    Private Sub txtIgnore_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtIgnore.TextChanged
        ' Tab and pipe characters are removed as the user types; for example, "a|b" becomes "ab".
        Me.txtIgnore.Text = Me.txtIgnore.Text.Replace(vbTab, "")
        Me.txtIgnore.Text = Me.txtIgnore.Text.Replace("|", "")
    End Sub

    Private Sub txtInclude_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtInclude.TextChanged
        Me.txtInclude.Text = Me.txtInclude.Text.Replace(vbTab, "")
        Me.txtInclude.Text = Me.txtInclude.Text.Replace("|", "")

        ' The hint reports that all files are backed up when the include box is empty or holds
        ' only whitespace.
        Me.lblInclude_Hint.Text = If(Me.txtInclude.Text.Trim.Length = 0, "Alle Dateien werden gesichert.", "Nur bestimmte Dateien werden gesichert.")
    End Sub

    ''' <summary>
    ''' Reverses what btnRestore_Click did when it opened the restore window: re-enables this form,
    ''' restores its window and brings it to the front.
    ''' </summary>
    Private Sub _frmRestore_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles _frmRestore.FormClosed
        Me.Enabled = True
        Me.WindowState = FormWindowState.Normal
        Me.Activate()
    End Sub
End Class
