''' <summary>
''' Restores one backup directory into an empty target folder, either a full restore point alone or
''' that point followed by its incremental points up to a chosen one. On load the form lists the
''' restore points, and selecting one lists its incremental points. Clicking the button copies the
''' choices into fields and starts a low-priority worker thread running Restore. The worker copies
''' each point's files recursively, decompressing .gz and .bz2 files and checking MD5 sums when the
''' backup directory uses them. It reports progress and the final result back to the UI thread
''' through Invoke, and the shared _boolCancelRestore flag, set by a second click, lets it stop
''' between steps.
''' </summary>
Public Class frmRestore
#Region "Deklarationen"
    Private _bdrDir As MiniBackup.BackupDir
    ''' <summary>
    ''' Filled once in Load and searched by name both when a version is selected and in the worker,
    ''' so with duplicate names only the first match is used.
    ''' </summary>
    Private _lstPoints As List(Of MiniBackup.BackupDir.RestorePoint)
    Private _thdRestore As Threading.Thread
    ''' <summary>
    ''' Written by the UI thread and only read by the worker.
    ''' </summary>
    Private _boolCancelRestore As Boolean = False
    ''' <summary>
    ''' These fields hold the control values as they were at start, so the worker never reads
    ''' controls itself.
    ''' </summary>
    Private _boolRestoreDeleted As Boolean = False
    Private _strSelectedPoint As String
    Private _strSelectedIncrementalPoint As String
    Private _strRestoreDir As String
#End Region
#Region "Public Sub New"
    Public Sub New(ByVal bdrDir As MiniBackup.BackupDir)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        _bdrDir = bdrDir
        If _bdrDir Is Nothing Then Close()

        ' With an alias the label shows the alias followed by the path in parentheses, otherwise
        ' the path alone.
        If _bdrDir.Alias.Length > 0 Then
            lblBackupDir.Text = _bdrDir.Alias & " (" & _bdrDir.Path & ")"
        Else
            lblBackupDir.Text = _bdrDir.Path
        End If
        ' The option to restore deleted files is only offered when the backup directory marks
        ' deleted files.
        If bdrDir.MarkDeleted = False Then chkRestoreDeleted.Enabled = False
    End Sub
#End Region
#Region "Form Load"
    Private Sub frmRestore_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Item texts are the point names, which later serve as lookup keys into _lstPoints.
        _lstPoints = _bdrDir.GetRestorePoints(MiniBackup.Common.GetTargetRoot, True)
        For Each rpPoint As MiniBackup.BackupDir.RestorePoint In _lstPoints
            lstVersion.Items.Add(rpPoint.Name)
        Next
    End Sub
#End Region
#Region "Browse Button"
    Private Sub btnRestore_Browse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRestore_Browse.Click
        fbdBrowse.Description = "Geben Sie ein leeres Verzeichnis an, in das die Sicherung wiederhergestellt werden soll."
        If fbdBrowse.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtRestoreDir.Text = fbdBrowse.SelectedPath
        End If
    End Sub
#End Region
#Region "Begin Restore"
    Private Sub btnRestore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRestore.Click
        ' The same button cancels. While the worker runs, a click only sets the flag, which is
        ' checked between chunks, files, directories and restore points.
        If _thdRestore Is Nothing OrElse _thdRestore.IsAlive = False Then
            ' With no selection the field becomes an empty string, which Restore rejects with a
            ' message instead of failing on Nothing.
            _strSelectedPoint = If(CStr(lstVersion.SelectedItem), "")
            _strSelectedIncrementalPoint = If(CStr(lstIncrementalPoints.SelectedItem), "")
            _boolRestoreDeleted = chkRestoreDeleted.Checked
            _strRestoreDir = txtRestoreDir.Text
            _boolCancelRestore = False
            btnRestore.Text = "Wiederherstellung abbrechen"
            _thdRestore = New Threading.Thread(AddressOf Restore)
            _thdRestore.Priority = Threading.ThreadPriority.Lowest
            _thdRestore.Start()
        Else
            _boolCancelRestore = True
        End If
    End Sub
#End Region
#Region "Restore"
    Private Sub Restore()
        Dim lstFailed As New List(Of String)
        Dim strTarget As String = _strRestoreDir
        Dim boolFailed As Boolean = False

        ' Checks run in order: the target path is given and exists, it holds no file, a version is
        ' selected, and that version is found. Each failed check shows its own message.
        If strTarget.Length > 0 AndAlso Delimon.Win32.IO.Directory.Exists(strTarget) Then
            If MiniBackup.Common.HasFile(strTarget) = False Then
                If _strSelectedPoint.Length > 0 Then
                    Dim restorepoint As MiniBackup.BackupDir.RestorePoint = _lstPoints.Find(Function(ByVal Item As MiniBackup.BackupDir.RestorePoint) Item.Name.Equals(_strSelectedPoint))
                    ' The point counts as not found when its Name is Nothing or empty.
                    If If(restorepoint.Name, "").Length > 0 Then
                        Dim incrementalPointName As String = If(_strSelectedIncrementalPoint, "")
                        Dim restoredPointName As String = restorepoint.Name
                        Dim boolResult As Boolean = False

                        ' The full point is written first, and each incremental point is then
                        ' written over it in the same target.
                        boolResult = Restore(restorepoint.Path, strTarget, _bdrDir.GZip, _bdrDir.BZip2, _bdrDir.MD5, restorepoint.Name, lstFailed)
                        If incrementalPointName.Length > 0 Then
                            ' Incremental points are applied in list order up to and including the
                            ' selected one. Example: points A, B, C with B selected restores A and
                            ' B and skips C, and restoredPointName ends as B for the success
                            ' message.
                            For Each point As MiniBackup.BackupDir.RestorePoint In restorepoint.IncrementalPoints
                                If _boolCancelRestore Then Exit For
                                restoredPointName = point.Name
                                ' And rather than AndAlso, so each later point is still restored
                                ' after an earlier one failed.
                                boolResult = boolResult And Restore(point.Path, strTarget, _bdrDir.GZip, _bdrDir.BZip2, _bdrDir.MD5, point.Name, lstFailed)
                                If point.Name.Equals(incrementalPointName) Then Exit For
                                ' The one-second pause only falls between points, because the loop
                                ' exits before it once the selected point is done.
                                Threading.Thread.Sleep(1000)
                            Next
                        End If
                        If _boolCancelRestore Then
                            MsgBox("Die Wiederherstellung wurde abgebrochen.", MsgBoxStyle.Exclamation)
                        Else
                            ' Checksum problems only land in lstFailed and do not make Restore
                            ' return False, so both conditions are needed for success.
                            If boolResult AndAlso lstFailed.Count = 0 Then
                                MsgBox("Die Sicherung wurde erfolgreich wiederhergestellt." & vbNewLine & "Stand: " & restoredPointName, MsgBoxStyle.Information)
                            Else
                                MsgBox("Beim Wiederherstellen gab es Fehler, das Protokoll wird angezeigt.", MsgBoxStyle.Exclamation)
                            End If
                        End If
                    Else
                        MsgBox("Der Wiederherstellungspunkt wurde nicht gefunden.", MsgBoxStyle.Exclamation)
                    End If
                Else
                    MsgBox("Es ist kein gültiger Sicherungsstand ausgewählt.", MsgBoxStyle.Exclamation)
                End If
            Else
                MsgBox("Zur Sicherheit wird nur in ein leeres Verzeichnis wiederhergestellt, damit nicht ausversehen etwas überschrieben wird.", MsgBoxStyle.Exclamation)
            End If
        Else
            MsgBox("Bitte geben Sie ein gültiges Zielverzeichnis an.", MsgBoxStyle.Exclamation)
        End If
        ' Runs on every path, including the validation messages, so the button text is always
        ' reset. Invoke blocks the worker until RestoreFinished has run on the UI thread.
        Invoke(New Delegate_Finished(AddressOf RestoreFinished), boolFailed, lstFailed)
    End Sub
    ''' <summary>
    ''' Restores one directory level of one point into strTarget and recurses into its
    ''' subdirectories. Returns False when the target cannot be created, a file write throws or a
    ''' subdirectory fails, and a missing backup directory returns True without doing anything.
    ''' </summary>
    Private Function Restore(ByVal strBackup As String, ByVal strTarget As String, ByVal boolUnGZip As Boolean, ByVal boolUnBZip2 As Boolean, ByVal boolMD5 As Boolean, ByVal strPointName As String, ByVal lstFailed As List(Of String)) As Boolean
        Dim boolFailed As Boolean = False

        If Delimon.Win32.IO.Directory.Exists(strBackup) Then
            If Delimon.Win32.IO.Directory.Exists(strTarget) = False Then
                Try
                    Delimon.Win32.IO.Directory.CreateDirectory(strTarget)
                Catch ex As Exception
                    boolFailed = True
                    MsgBox("Das Zielverzeichnis konnte nicht erstellt werden:" & vbNewLine & _
                           strTarget & _
                           vbNewLine & vbNewLine & _
                           ex.Message, _
                           MsgBoxStyle.Critical)
                End Try
            End If
            If boolFailed = False Then
                Dim dlgCurrent As New Delegate_Sub_StringParameter(AddressOf ShowCurrentFile)
                Dim dictHashes As Dictionary(Of String, String) = Nothing 'MD5

                ' Hashes are loaded per directory and looked up by file name.
                If boolMD5 Then dictHashes = MiniBackup.Common.GetHashes(strBackup)
                For Each file As String In Delimon.Win32.IO.Directory.GetFiles(strBackup)
                    If _boolCancelRestore Then Exit For
                    Dim strFileNeu As String = Delimon.Win32.IO.Path.Combine(strTarget, Delimon.Win32.IO.Path.GetFileName(file))
                    Dim strFileAlt As String = file
                    Dim fileold As New Delimon.Win32.IO.FileInfo(file)
                    Dim boolReadFile As Boolean = True

                    'Löschmarker
                    If file.EndsWith(BackupDir.DELETED_SUFFIX, StringComparison.OrdinalIgnoreCase) Then
                        If _boolRestoreDeleted Then
                            strFileNeu = strFileNeu.Substring(0, strFileNeu.Length - BackupDir.DELETED_SUFFIX.Length)
                            strFileAlt = strFileAlt.Substring(0, strFileAlt.Length - BackupDir.DELETED_SUFFIX.Length)
                            If MiniBackup.Common.IsDeletedMarker(fileold.FullName) Then boolReadFile = False
                        Else
                            boolReadFile = False
                            If MiniBackup.Common.IsDeletedMarker(fileold.FullName) Then
                                ' strFileNeu still carries the suffix in this branch, so it is
                                ' stripped here to reach the file written earlier.
                                Dim strTempOld As String = strFileNeu.Substring(0, strFileNeu.Length - BackupDir.DELETED_SUFFIX.Length)
                                If Delimon.Win32.IO.File.Exists(strTempOld) Then
                                    With New Delimon.Win32.IO.FileInfo(strTempOld)
                                        ' Resetting the attributes to Normal lets a read-only file
                                        ' written earlier be deleted.
                                        .Attributes = IO.FileAttributes.Normal
                                    End With
                                    Delimon.Win32.IO.File.Delete(strTempOld)
                                End If
                            End If
                        End If
                        'Hash-Datei
                    ElseIf boolMD5 AndAlso file.EndsWith(BackupDir.HASH_FILE_NAME, StringComparison.OrdinalIgnoreCase) Then
                        boolReadFile = False
                    End If

                    If boolReadFile Then
                        Dim stmStream As IO.Stream = Delimon.Win32.IO.File.OpenRead(file)
                        Dim fileWrite As IO.Stream = Nothing
                        Dim fileinfo As Delimon.Win32.IO.FileInfo = Nothing
                        ' Looked up under the stored name with any deleted suffix removed but the
                        ' compression extension kept, so this check covers the file as stored.
                        Dim strhashcheck As String = Delimon.Win32.IO.Path.GetFileName(strFileAlt)

                        'MD5
                        If boolMD5 AndAlso dictHashes.ContainsKey(strhashcheck) Then
                            If MiniBackup.Common.ComputeMD5(stmStream).Equals(dictHashes(strhashcheck)) = False Then
                                boolReadFile = False
                                lstFailed.Add("Falsche Prüfsumme: " & file)
                            End If
                            ' Rewinds the stream after hashing so the copy starts at the first
                            ' byte.
                            stmStream.Position = 0
                        ElseIf boolMD5 Then
                            lstFailed.Add("Die Prüfsumme wurde nicht gefunden: " & file)
                        End If

                        If boolReadFile Then
                            'GZip
                            If boolUnGZip Then
                                ' Example: a stored file named a.txt.gz plus the deleted suffix
                                ' already has that suffix stripped from strFileNeu, which then
                                ' goes from a.txt.gz to a.txt.
                                If file.EndsWith(".gz", StringComparison.OrdinalIgnoreCase) OrElse file.EndsWith(".gz" & BackupDir.DELETED_SUFFIX, StringComparison.OrdinalIgnoreCase) Then
                                    stmStream = New ICSharpCode.SharpZipLib.GZip.GZipInputStream(stmStream)
                                    strFileNeu = strFileNeu.Substring(0, strFileNeu.Length - ".gz".Length)
                                    ' Jumping past the BZip2 check means a file is decompressed at
                                    ' most once.
                                    GoTo Write
                                End If
                            End If
                            'BZip2
                            If boolUnBZip2 Then
                                If file.EndsWith(".bz2", StringComparison.OrdinalIgnoreCase) OrElse file.EndsWith(".bz2" & BackupDir.DELETED_SUFFIX, StringComparison.OrdinalIgnoreCase) Then
                                    stmStream = New ICSharpCode.SharpZipLib.BZip2.BZip2InputStream(stmStream)
                                    strFileNeu = strFileNeu.Substring(0, strFileNeu.Length - ".bz2".Length)
                                End If
                            End If
Write:
                            Invoke(dlgCurrent, strPointName & ":" & vbNewLine & strFileNeu)
                            Try
                                Dim intChunkBig As Integer = 1024 * 1024 '1 MiB
                                Dim intRead As Integer = 0
                                Dim bytBuffer(intChunkBig - 1) As Byte

                                fileinfo = New Delimon.Win32.IO.FileInfo(strFileNeu)
                                ' A file already written by an earlier point is deleted before the
                                ' new content is created.
                                If fileinfo.Exists Then Delimon.Win32.IO.File.Delete(strFileNeu)
                                fileWrite = Delimon.Win32.IO.File.Open(strFileNeu, IO.FileMode.Create, IO.FileAccess.Write)
                                Do
                                    intRead = stmStream.Read(bytBuffer, 0, bytBuffer.Length)
                                    If intRead > 0 Then fileWrite.Write(bytBuffer, 0, intRead)
                                Loop While intRead > 0 AndAlso _boolCancelRestore = False
                                fileWrite.Flush()
                            Catch ex As Exception
                                boolFailed = True
                                lstFailed.Add("Fehler beim Wiederherstellen von " & file & ":" & vbNewLine & ex.Message)
                            End Try
                            ' Only a target that could be opened gets times, attributes and the check.
                            If fileWrite IsNot Nothing Then
                                fileWrite.Close()

                                'Eigenschaften --> Könnten auch gleich beim Write-Block gesetzt werden. Bei .Net4 gibt es aber Ntfs-Funktionen, die diese Zuweisung beim Schreiben überflüssig machen. Deshalb hier komplett
                                fileinfo.CreationTimeUtc = fileold.CreationTimeUtc
                                fileinfo.LastAccessTimeUtc = fileold.LastAccessTimeUtc
                                fileinfo.LastWriteTimeUtc = fileold.LastWriteTimeUtc
                                fileinfo.Attributes = fileold.Attributes

                                'MD5
                                If boolMD5 Then
                                    ' The second check uses the decompressed target name, which is
                                    ' how uncompressed content is matched against its hash entry.
                                    ' For uncompressed files both checks use the same name.
                                    strhashcheck = Delimon.Win32.IO.Path.GetFileName(strFileNeu)
                                    fileWrite = Delimon.Win32.IO.File.OpenRead(strFileNeu)
                                    If dictHashes.ContainsKey(strhashcheck) Then
                                        If MiniBackup.Common.ComputeMD5(fileWrite).Equals(dictHashes(strhashcheck)) = False Then
                                            boolReadFile = False
                                            lstFailed.Add("Falsche Prüfsumme: " & strFileNeu)
                                        End If
                                    Else
                                        lstFailed.Add("Die Prüfsumme wurde nicht gefunden: " & file)
                                    End If
                                    fileWrite.Close()
                                End If
                            End If
                        End If

                        If stmStream IsNot Nothing Then stmStream.Close()
                    End If
                Next

                ' Subdirectories are only processed when no file write at this level failed and no
                ' cancel was requested.
                If boolFailed = False AndAlso _boolCancelRestore = False Then
                    For Each directory As String In Delimon.Win32.IO.Directory.GetDirectories(strBackup)
                        ' The incremental directory is skipped because incremental points are
                        ' restored separately through IncrementalPoints.
                        If (Delimon.Win32.IO.Path.GetFileName(directory).Equals(BackupDir.INCREMENTAL_DIR_NAME, StringComparison.OrdinalIgnoreCase)) = False Then
                            Dim strNeu As String = Delimon.Win32.IO.Path.Combine(strTarget, Delimon.Win32.IO.Path.GetFileName(directory))
                            ' Or keeps a failure once it has been set.
                            boolFailed = boolFailed Or (Restore(directory, strNeu, boolUnGZip, boolUnBZip2, boolMD5, strPointName, lstFailed) = False)
                            If _boolCancelRestore Then Exit For
                        End If
                    Next
                End If
            End If
        End If
        Return Not boolFailed
    End Function
#End Region
#Region "Show current File"
    Private Sub ShowCurrentFile(ByVal strFile As String)
        lblRestore_Current.Text = strFile
    End Sub
#End Region
#Region "Restore Finished"
    Private Sub RestoreFinished(ByVal boolRestored As Boolean, ByVal lstFailed As List(Of String))
        ' The log lies next to the application and is overwritten each run. It is written even
        ' when empty, so a clean run clears an old log.
        Dim strFileName As String = Delimon.Win32.IO.Path.Combine(My.Application.Info.DirectoryPath, "wiederherstellungsfehler.txt")

        btnRestore.Text = "Wiederherstellung starten"
        ShowCurrentFile("")
        Delimon.Win32.IO.File.WriteAllLines(strFileName, lstFailed.ToArray, System.Text.Encoding.UTF8)
        ' Where no program can be started for a text file (Mono), the log stays in strFileName.
        Try
            ' The log is only opened when there were errors.
            If lstFailed.Count > 0 Then Process.Start(strFileName)
        Catch ex As Exception
        End Try
    End Sub
#End Region
#Region "Select"
    Private Sub lstVersion_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstVersion.SelectedIndexChanged
        Dim strSelection As String = lstVersion.SelectedItem
        Dim lstIncremental As List(Of MiniBackup.BackupDir.RestorePoint) = Nothing

        ' Each selection change rebuilds the incremental list from scratch.
        If strSelection IsNot Nothing Then lstIncremental = _lstPoints.Find(Function(ByVal Item As MiniBackup.BackupDir.RestorePoint) Item.Name.Equals(strSelection)).IncrementalPoints

        lstIncrementalPoints.Items.Clear()
        If lstIncremental IsNot Nothing AndAlso lstIncremental.Count > 0 Then
            For Each rpPoint As MiniBackup.BackupDir.RestorePoint In lstIncremental
                lstIncrementalPoints.Items.Add(rpPoint.Name)
            Next
        End If
    End Sub
#End Region
    ''' <summary>
    ''' Lets the worker update the progress label on the UI thread through Invoke.
    ''' </summary>
    Private Delegate Sub Delegate_Sub_StringParameter(ByVal strParam As String)
    Private Delegate Sub Delegate_Finished(ByVal boolRestored As Boolean, ByVal lstFailed As List(Of String))
End Class
