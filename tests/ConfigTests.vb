Imports System.IO
Imports Config

''' <summary>
''' Config.exe: the settings window and the restore window.
''' </summary>
Public Class ConfigTests

#Region " Settings "

    <Fact>
    Public Sub Settings_ListsFoldersAndShowsOptionsAndTarget()
        Dim strTemp As String = NewTemp()
        Dim strSource As String = Path.Combine(strTemp, "src")
        WriteConfig(strTemp, "rx" & vbTab & strSource & vbTab & "Eins", "W" & vbTab & Path.Combine(strTemp, "zwei"))

        Using frmSettings As New frmSettings
            frmSettings.Show()

            ' The first column of a row holds the alias and the second holds the folder path.
            Assert.Equal({"Eins", strSource}, frmSettings.lvwDirs.Items(0).SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(lsiItem) lsiItem.Text))
            Assert.Equal(Path.Combine(strTemp, "target"), frmSettings.lblBackupTarget.Text)
            Assert.Equal("Eins (" & strSource & ")", frmSettings.gpbSelected.Text)
            Assert.True(frmSettings.chkRecursive.Checked AndAlso frmSettings.chkMarkDeleted.Checked)
            Assert.False(frmSettings.chkIncremental.Checked)

            ' Selecting another row reloads every option box from that row's entry.
            frmSettings.lvwDirs.Items(1).Selected = True

            Assert.False(frmSettings.chkRecursive.Checked)
            Assert.Equal(Path.Combine(strTemp, "zwei"), frmSettings.gpbSelected.Text)
        End Using
    End Sub

    <Fact>
    Public Sub Settings_AddFolderSetOptionsAndListsThenSave()
        Dim strTemp As String = NewTemp()
        Dim strNew As String = Path.Combine(strTemp, "neu")
        Directory.CreateDirectory(strNew)
        WriteConfig(strTemp, "r" & vbTab & Path.Combine(strTemp, "src") & vbTab & "Eins")

        Using frmSettings As New frmSettings
            frmSettings.Show()
            Using New DialogAnswers(FolderDialog(frmSettings, strNew))
                frmSettings.btnDirs_Add.PerformClick()
            End Using

            ' A new folder starts with the defaults of FindDir.
            Assert.Equal(strNew, frmSettings.gpbSelected.Text)
            Assert.True(frmSettings.chkRecursive.Checked AndAlso frmSettings.chkIncremental.Checked AndAlso frmSettings.chkMarkDeleted.Checked AndAlso
                        frmSettings.chkMD5.Checked AndAlso frmSettings.chkBZip2.Checked AndAlso frmSettings.chkMethod_Date_Different.Checked)
            Assert.False(frmSettings.chkMethod_Size.Checked)
            frmSettings.txtAlias.Text = "Neu"
            ' Checking GZip clears BZip2, which was on by default. This follows from the pairing
            ' checked in the next test, which is why BZip2 is not saved.
            frmSettings.chkGZip.Checked = True
            frmSettings.chkHistory_Week.Checked = True
            ' The saved line at 938 shows what happens to this text. The line break and the typed
            ' "|" become a single separator, and the tab, which separates fields in config.dat, is
            ' dropped.
            frmSettings.txtInclude.Text = ".txt" & vbCrLf & "|.doc" & vbTab
            ' The trailing line break is kept as an empty entry.
            frmSettings.txtIgnore.Text = "temp" & vbCrLf & "cache" & vbCrLf
            Assert.Equal("Nur bestimmte Dateien werden gesichert.", frmSettings.lblInclude_Hint.Text)

            frmSettings.btnSave.PerformClick()
        End Using

        ' This reads index 1 because the existing folder stays on the first line. The fields are
        ' letters, path, alias, include list and ignore list. The exact letter string fails if the
        ' order or set of option letters changes.
        Assert.Equal("rhizx5D" & vbTab & strNew & vbTab & "Neu" & vbTab & ".txt|.doc" & vbTab & "temp|cache|",
                     File.ReadAllLines(Path.Combine(strTemp, "target", "config.dat"))(1))
    End Sub

    <Fact>
    Public Sub Settings_PairedBoxesExcludeEachOther()
        Dim strTemp As String = NewTemp()
        WriteConfig(strTemp, "r" & vbTab & Path.Combine(strTemp, "src"))

        Using frmSettings As New frmSettings
            frmSettings.Show()
            ' For each pair, checking the second box must clear the first. The last two pairs tie
            ' Size to both compression boxes.
            For Each chkPair As CheckBox() In New CheckBox()() {
                New CheckBox() {frmSettings.chkHistory_Week, frmSettings.chkHistory_Month},
                New CheckBox() {frmSettings.chkGZip, frmSettings.chkBZip2},
                New CheckBox() {frmSettings.chkMethod_Archive_Keep, frmSettings.chkMethod_Archive_Reset},
                New CheckBox() {frmSettings.chkMethod_Date_Newer, frmSettings.chkMethod_Date_Different},
                New CheckBox() {frmSettings.chkMethod_Size, frmSettings.chkGZip},
                New CheckBox() {frmSettings.chkBZip2, frmSettings.chkMethod_Size}}
                chkPair(0).Checked = True
                chkPair(1).Checked = True
                Assert.False(chkPair(0).Checked, chkPair(0).Name & " / " & chkPair(1).Name)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub Settings_LocksOptionsOnceABackupExists()
        Dim strTemp As String = NewTemp()
        WriteFile(strTemp, Path.Combine("src", "a.txt"), "A")
        Directory.CreateDirectory(Path.Combine(strTemp, "leer"))
        ' Both entries carry the same letters. Only the first folder contains a file, and the
        ' backup at the next line stores that file.
        WriteConfig(strTemp, "rz5" & vbTab & Path.Combine(strTemp, "src") & vbTab & "Gesichert", "rz5" & vbTab & Path.Combine(strTemp, "leer") & vbTab & "Neu")
        Call New Backup().Start()

        Using frmSettings As New frmSettings
            frmSettings.Show()
            Dim ctlLocked() As Control = {frmSettings.txtAlias, frmSettings.chkGZip, frmSettings.chkBZip2, frmSettings.chkMD5, frmSettings.chkIncremental, frmSettings.chkMethod_Size}

            ' Once the folder has a backup, the alias, compression, checksum, incremental and size
            ' options are disabled, while Recursive stays editable.
            Assert.All(ctlLocked, Sub(ctlItem) Assert.False(ctlItem.Enabled, ctlItem.Name))
            Assert.True(frmSettings.chkRecursive.Enabled)
            ' The empty second folder has nothing backed up, so every locked control must be
            ' enabled again.
            frmSettings.lvwDirs.Items(1).Selected = True
            Assert.All(ctlLocked, Sub(ctlItem) Assert.True(ctlItem.Enabled, ctlItem.Name))
        End Using
    End Sub

    <Fact>
    Public Sub Settings_RemoveFolderKeepsItsBackups()
        Dim strTemp As String = NewTemp()
        WriteFile(strTemp, Path.Combine("src", "a.txt"), "A")
        WriteConfig(strTemp, "r" & vbTab & Path.Combine(strTemp, "src") & vbTab & "Eins", "r" & vbTab & Path.Combine(strTemp, "zwei") & vbTab & "Zwei")
        Call New Backup().Start()

        ' "Yes" confirms removing the row that is selected, which is the first one, as the first
        ' test shows.
        Using frmSettings As New frmSettings, dlgAnswers As New DialogAnswers("Yes")
            frmSettings.Show()
            frmSettings.btnDirs_Remove.PerformClick()

            Assert.Equal(1, frmSettings.lvwDirs.Items.Count)
        End Using

        ' Only the second folder's line remains, written back in the saved form. Its letter field
        ' changes from "r" to "rDs" and two empty list fields are appended.
        Assert.Equal({"rDs" & vbTab & Path.Combine(strTemp, "zwei") & vbTab & "Zwei" & vbTab & vbTab}, File.ReadAllLines(Path.Combine(strTemp, "target", "config.dat")))
        ' Removing a folder from the list must not delete the files already backed up for it.
        Assert.True(File.Exists(Path.Combine(strTemp, "target", "Eins", "a.txt")))
    End Sub

    <Fact>
    Public Sub Settings_ChangeTargetKeepsListAndMovesBackups()
        Dim strTemp As String = NewTemp()
        Dim strNew As String = Path.Combine(strTemp, "neu")
        Directory.CreateDirectory(strNew)
        WriteFile(strTemp, Path.Combine("src", "a.txt"), "A")
        WriteConfig(strTemp, "r" & vbTab & Path.Combine(strTemp, "src") & vbTab & "Eins")
        Call New Backup().Start()

        Using frmSettings As New frmSettings
            frmSettings.Show()
            ' The answers go in order: strNew for the folder dialog, "Yes" to move the backups,
            ' and "OK" for the closing message, whose text is checked next.
            Using dlgAnswers As New DialogAnswers(FolderDialog(frmSettings, strNew), "Yes", "OK")
                frmSettings.btnBackupTarget.PerformClick()

                Assert.Equal("Die Sicherungen wurden verschoben.", dlgAnswers.Messages.Last())
            End Using
            Assert.Equal(strNew, frmSettings.lblBackupTarget.Text)
        End Using

        ' backupdir.dat in the program folder records the new target. Trim strips a byte order
        ' mark in case one is left in the text.
        Assert.Equal(strNew, File.ReadAllText(Path.Combine(ProgramDir, "backupdir.dat")).Trim(ChrW(&HFEFF)))
        ' config.dat moves with the target, and its single line is rewritten in the saved form.
        Assert.StartsWith("rDs" & vbTab & Path.Combine(strTemp, "src"), File.ReadAllLines(Path.Combine(strNew, "config.dat")).Single())
        Assert.True(File.Exists(Path.Combine(strNew, "Eins", "a.txt")))
        ' The old folder's backup must be gone from the old target after the move.
        Assert.False(Directory.Exists(Path.Combine(strTemp, "target", "Eins")))
    End Sub

    <Fact>
    Public Sub Settings_AccessDeniedOffersRestartAndKeepsWindow()
        Dim strTemp As String = NewTemp()
        Dim strNew As String = Path.Combine(strTemp, "neu")
        Dim strConfigFile As String = Path.Combine(strTemp, "target", "config.dat")
        Dim strConfig As String = Path.Combine(ProgramDir, "Config.exe")
        ' Once the window is open, a folder in place of config.dat refuses the write like a file
        ' without rights.
        Dim fnShow As Func(Of frmSettings) = Function()
                                                 ' Each round starts by rebuilding a real config.dat,
                                                 ' because the previous round left a folder in its
                                                 ' place. Directory.Delete without recursion works
                                                 ' here only because that folder is empty.
                                                 If Directory.Exists(strConfigFile) Then Directory.Delete(strConfigFile)
                                                 WriteConfig(strTemp, "r" & vbTab & Path.Combine(strTemp, "src") & vbTab & "Eins")
                                                 Dim frmShown As New frmSettings
                                                 frmShown.Show()
                                                 ' The swap happens after Show, so the form has
                                                 ' already loaded its settings and only the later
                                                 ' write fails.
                                                 File.Delete(strConfigFile)
                                                 Directory.CreateDirectory(strConfigFile)
                                                 Return frmShown
                                             End Function
        ' A folder also sits where config.dat would go at the new target, so the third round's
        ' write there is refused too.
        Directory.CreateDirectory(Path.Combine(strNew, "config.dat"))
        ' Without Config.exe beside the tests the restart fails as if the elevation were declined.
        File.Move(strConfig, strConfig & ".weg")
        Try
            ' "Yes" accepts the offer to restart with administrator rights, and "OK" closes the
            ' failure message. The window must stay open.
            Using frmSettings As frmSettings = fnShow(), dlgAnswers As New DialogAnswers("Yes", "OK")
                frmSettings.btnSave.PerformClick()
                Assert.StartsWith("Konnte keine Administratorrechte erhalten.", dlgAnswers.Messages.Last())
                Assert.True(frmSettings.Visible)
            End Using
            ' Here "No" declines the restart after a removal that could not be saved. The last
            ' message must say that the settings were not changed.
            Using frmSettings As frmSettings = fnShow(), dlgAnswers As New DialogAnswers("Yes", "No")
                frmSettings.btnDirs_Remove.PerformClick()
                Assert.StartsWith("Die Einstellungen konnten nicht geändert werden", dlgAnswers.Messages.Last())
            End Using
            Using frmSettings As frmSettings = fnShow()
                Using dlgAnswers As New DialogAnswers(FolderDialog(frmSettings, strNew), "Yes", "OK")
                    frmSettings.btnBackupTarget.PerformClick()
                    Assert.StartsWith("Konnte keine Administratorrechte erhalten.", dlgAnswers.Messages.Last())
                End Using
                Assert.True(frmSettings.Visible)
            End Using
        Finally
            ' Config.exe is moved back in Finally so that it returns even when an assertion fails,
            ' and later runs still find it.
            File.Move(strConfig & ".weg", strConfig)
        End Try
    End Sub

    <Fact>
    Public Sub Settings_SearchButtonStartsSearch()
        Dim strTemp As String = NewTemp()
        WriteConfig(strTemp, "r" & vbTab & Path.Combine(strTemp, "src"))

        Using frmSettings As New frmSettings
            frmSettings.Show()
            ' The search runs as a separate Search.exe process, so the test can only check it by
            ' polling the process list afterwards.
            frmSettings.btnSearch.PerformClick()
        End Using

        Dim lstSearch As List(Of Process) = Nothing
        WaitFor(Function()
                    lstSearch = FindProcesses(Path.Combine(ProgramDir, "Search.exe"))
                    Return lstSearch.Count > 0
                End Function)
        ' Every Search.exe started here is killed so that no process outlives the test.
        lstSearch.ForEach(Sub(prcSearch) prcSearch.Kill())
    End Sub

#End Region

#Region " Restore "

    ''' <summary>
    ''' Clicks the restore button with the given points and target, answers the closing message
    ''' and returns its text once the restore has finished.
    ''' </summary>
    Private Shared Function RunRestore(frmRestore As frmRestore, strTarget As String, intIncremental As Integer, Optional boolDeleted As Boolean = False) As String
        ' Index 0 is the only version, the last full backup. An incremental index of -1 selects no
        ' point, so only the full backup is restored.
        frmRestore.lstVersion.SelectedIndex = 0
        frmRestore.lstIncrementalPoints.SelectedIndex = intIncremental
        frmRestore.txtRestoreDir.Text = strTarget
        frmRestore.chkRestoreDeleted.Checked = boolDeleted
        Using dlgAnswers As New DialogAnswers("OK")
            frmRestore.btnRestore.PerformClick()
            ' Both conditions are awaited, because the closing message and the button label
            ' returning to its start text do not necessarily come at the same moment.
            WaitFor(Function() dlgAnswers.Done AndAlso frmRestore.btnRestore.Text = "Wiederherstellung starten")
            ' Single fails if the restore showed more than one message.
            Return dlgAnswers.Messages.Single()
        End Using
    End Function

    <Fact>
    Public Sub Restore_FullBackupPlusIncrementalPoints()
        Dim strTemp As String = NewTemp()
        Dim strTarget As String = Path.Combine(strTemp, "ziel")
        Dim strTargetDeleted As String = Path.Combine(strTemp, "ziel2")
        Directory.CreateDirectory(strTarget)
        Directory.CreateDirectory(strTargetDeleted)
        ' BackupWithIncrementalSet prepares the backup. The asserts after the window closes show
        ' the expected result: one incremental point, in which a.txt becomes "neu" and sub\b.txt
        ' is deleted.
        Dim bdrDir As BackupDir = BackupWithIncrementalSet(strTemp)

        Using frmRestore As New frmRestore(bdrDir)
            frmRestore.Show()
            frmRestore.lstVersion.SelectedIndex = 0

            Assert.Equal({"Letzte Vollsicherung"}, frmRestore.lstVersion.Items.Cast(Of String))
            Assert.Equal(1, frmRestore.lstIncrementalPoints.Items.Count)
            Assert.StartsWith("Die Sicherung wurde erfolgreich wiederhergestellt.", RunRestore(frmRestore, strTarget, 0))
            ' The second run restores deleted files as well, so sub\b.txt must appear in ziel2
            ' even though it is missing from ziel.
            RunRestore(frmRestore, strTargetDeleted, 0, True)
        End Using

        Assert.Equal("neu", File.ReadAllText(Path.Combine(strTarget, "a.txt")))
        Assert.False(File.Exists(Path.Combine(strTarget, "sub", "b.txt")))
        Assert.Equal("B", File.ReadAllText(Path.Combine(strTargetDeleted, "sub", "b.txt")))
        Assert.Equal(0, New FileInfo(Path.Combine(ProgramDir, "wiederherstellungsfehler.txt")).Length - 3)
    End Sub

    <Fact>
    Public Sub Restore_RefusesTargetsReportsChecksumsAndCancels()
        Dim strTemp As String = NewTemp()
        Dim strTarget As String = Path.Combine(strTemp, "ziel")
        Dim bdrDir As BackupDir = BackupWithIncrementalSet(strTemp)
        Dim strSets As String = Path.Combine(strTemp, "target", "Quelle", ".Inkrementelle Sicherungen")
        Dim strHashes As String = Path.Combine(strTemp, "target", "Quelle", ".Priterex_MiniBackup_Prüfsummen.dat")
        ' An older set before the one of the second run, so that the restore waits between two sets.
        WriteFile(strSets, Path.Combine("2000-01-01, 00-00", "früher.txt"), "F")
        File.WriteAllLines(strHashes, File.ReadAllLines(strHashes).Select(Function(strLine) If(strLine.EndsWith(" a.txt.gz"), New String("0"c, 32) & " a.txt.gz", strLine)))

        Using frmRestore As New frmRestore(bdrDir)
            frmRestore.Show()

            ' ziel does not exist yet, so the first restore is refused.
            Assert.StartsWith("Bitte geben Sie ein gültiges Zielverzeichnis an.", RunRestore(frmRestore, strTarget, -1))
            Directory.CreateDirectory(strTarget)
            ' The second restore runs but fails on the forged checksum.
            Assert.StartsWith("Beim Wiederherstellen gab es Fehler", RunRestore(frmRestore, strTarget, -1))
            Assert.Contains("Falsche Prüfsumme: " & Path.Combine(strTemp, "target", "Quelle", "a.txt.gz"), File.ReadAllText(Path.Combine(ProgramDir, "wiederherstellungsfehler.txt")))
            ' The third restore is refused because the second one already wrote files into ziel.
            Assert.StartsWith("Zur Sicherheit wird nur in ein leeres Verzeichnis wiederhergestellt", RunRestore(frmRestore, strTarget, -1))

            Directory.Delete(strTarget, True)
            Directory.CreateDirectory(strTarget)
            frmRestore.lstVersion.SelectedIndex = 0
            ' Index 1 is the point added for the older set. Restoring it goes through two sets,
            ' which leaves time to cancel between them.
            frmRestore.lstIncrementalPoints.SelectedIndex = 1
            Using dlgAnswers As New DialogAnswers("OK")
                frmRestore.btnRestore.PerformClick()
                WaitFor(Function() File.Exists(Path.Combine(strTarget, "früher.txt")))
                ' A second click while the restore is running cancels it. The wait before it
                ' ensures that at least the first set has been written.
                frmRestore.btnRestore.PerformClick()
                WaitFor(Function() dlgAnswers.Done)
                Assert.Equal("Die Wiederherstellung wurde abgebrochen.", dlgAnswers.Messages.Single())
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub Restore_LogsUnwritableFileAndCancelStopsFilesAndPoints()
        Dim strTemp As String = NewTemp()
        Dim strTarget As String = Path.Combine(strTemp, "ziel")
        Dim strCancelled As String = Path.Combine(strTemp, "ziel2")
        ' Thirty files give the restore enough work to continue past the failed file and to still
        ' have files left when it is cancelled.
        For intFile As Integer = 1 To 30
            WriteFile(strTemp, Path.Combine("src", "datei" & intFile & ".txt"), "D")
        Next
        Dim bdrDir As BackupDir = BackupWithIncrementalSet(strTemp)
        ' A folder where datei1.txt is to be written refuses it like a file without rights.
        Directory.CreateDirectory(Path.Combine(strTarget, "datei1.txt"))
        Directory.CreateDirectory(strCancelled)

        Using frmRestore As New frmRestore(bdrDir)
            frmRestore.Show()

            Assert.StartsWith("Beim Wiederherstellen gab es Fehler", RunRestore(frmRestore, strTarget, -1))
            Assert.Contains("Fehler beim Wiederherstellen von " & Path.Combine(strTemp, "target", "Quelle", "datei1.txt.gz"), File.ReadAllText(Path.Combine(ProgramDir, "wiederherstellungsfehler.txt")))
            ' The last file is still restored, so one unwritable file does not stop the run.
            Assert.Equal("D", File.ReadAllText(Path.Combine(strTarget, "datei30.txt")))

            ' Cancelled as the first file of the full backup is shown: no further file, and not the
            ' incremental point.
            Dim boolCancelled As Boolean = False
            ' The handler clicks only on the first change of the current-file label. A later click
            ' would find the restore stopped and start a new one.
            AddHandler frmRestore.lblRestore_Current.TextChanged, Sub()
                                                                      If Not boolCancelled Then frmRestore.btnRestore.PerformClick()
                                                                      boolCancelled = True
                                                                  End Sub
            frmRestore.lstIncrementalPoints.SelectedIndex = 0
            frmRestore.txtRestoreDir.Text = strCancelled
            Using dlgAnswers As New DialogAnswers("OK")
                frmRestore.btnRestore.PerformClick()
                WaitFor(Function() dlgAnswers.Done AndAlso frmRestore.btnRestore.Text = "Wiederherstellung starten")
                Assert.Equal("Die Wiederherstellung wurde abgebrochen.", dlgAnswers.Messages.Single())
            End Using
        End Using

        ' Exactly one file may exist in ziel2: the one being restored when the cancel came.
        Assert.Single(Directory.GetFiles(strCancelled))
        ' a.txt must not hold "neu", which shows that the incremental point was never applied
        ' after the cancel.
        Assert.False(File.Exists(Path.Combine(strCancelled, "a.txt")) AndAlso File.ReadAllText(Path.Combine(strCancelled, "a.txt")) = "neu")
    End Sub

#End Region

End Class
