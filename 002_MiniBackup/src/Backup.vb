' Backs up a configured list of source directories into a target root, file by file. Each file can
' be compressed with GZip or BZip2 and verified by MD5, and the backup can keep incremental
' snapshots and mark files that vanished from the source. Start loads the directories, guards the
' target root with a lock file holding a process id, and calls the recursive RunBackup for each
' directory. RunBackup copies through CopyStream, and MarkDeleted runs afterwards. Problems travel
' as Status values turned into Error or Warning events. Start, RunBackup, CopyStream and
' MarkDeleted all poll one cancel flag.
Imports Delimon.Win32.IO, DelimonIO = Delimon.Win32.IO, io = System.IO
Imports ICSharpCode.SharpZipLib, ICSharpCode.SharpZipLib.GZip, ICSharpCode.SharpZipLib.BZip2
Imports System.Security.Cryptography

Public Class Backup

    ''' <summary>
    ''' File name SaveLog places in the target root when it is called without a path.
    ''' </summary>
    Public Const DEFAULT_LOG_FILE As String = "protokoll.txt"

#Region " Members "

    ''' <summary>
    ''' Holds the readable protocol written by Start and the internal event handlers. Start never
    ''' clears it, so repeated runs on one instance append to the same text, which Log and SaveLog
    ''' expose.
    ''' </summary>
    Private _stbLog As New System.Text.StringBuilder

    ''' <summary>
    ''' Replaced by a fresh Summary at every Start and filled by RunBackup, MarkDeleted and the
    ''' internal handlers. It is Nothing until the first Start.
    ''' </summary>
    Private _sumSummary As Summary
    ''' <summary>
    ''' Read once from the command line when the instance is created. MarkDeleted uses it to
    ''' suppress the FileDeleted event for newly marked files.
    ''' </summary>
    Private _boolQuiet As Boolean = modMain.CommandLine_Quiet()
    ''' <summary>
    ''' Also read at construction. EVENT_FileSkipped then leaves out the log line but still counts
    ''' the skip in the summary.
    ''' </summary>
    Private _boolHideSkipped As Boolean = modMain.CommandLine_HideSkipped()
    ''' <summary>
    ''' True only while Start is running. Cancel ignores requests while it is False.
    ''' </summary>
    Private _boolRunning As Boolean = False
    ''' <summary>
    ''' Polled by the directory loop in Start, the file loops in RunBackup and MarkDeleted, and the
    ''' copy loop in CopyStream. Start clears it, so a cancel requested before a run has no effect.
    ''' </summary>
    Private _boolCancel As Boolean = False
    ''' <summary>
    ''' Set by EVENT_Error and not reset anywhere in this class, so HasError stays True for later
    ''' runs once any error was raised.
    ''' </summary>
    Private _boolError As Boolean = False

#End Region

#Region " Events "

    Public Event Started As DlgStartedEvent
    Public Event DirsLoaded As DlgDirsLoadedEvent
    ''' <summary>
    ''' Raised before each valid directory. Handlers may set the ByRef skip flag and message to
    ''' leave that directory out, and DirSkipped is raised instead.
    ''' </summary>
    Public Event BeforeDirStart As DlgBeforeDirStartEvent
    Public Event DirStarted As DlgDirEvent
    Public Event DirFinished As DlgDirEvent
    Public Event DirSkipped As DlgDirSkippedEvent
    Public Event FileProgress As DlgFileProgressEvent
    Public Event FileCopied As DlgFileEvent
    Public Event FileDeleted As DlgFileEvent
    Public Event FileSkipped As DlgFileEvent
    Public Event Finished As DlgSummaryEvent
    ''' <summary>
    ''' Carries the live summary after each copy, deletion mark, error and warning, and once per
    ''' scanned folder, so observers can refresh counters during the run.
    ''' </summary>
    Public Event Progress As DlgSummaryEvent
    Public Event [Error] As DlgErrorEvent
    Public Event Warning As DlgErrorEvent

#End Region

#Region " Properties "

    Public ReadOnly Property Quiet() As Boolean
        Get
            Return _boolQuiet
        End Get
    End Property

    Public ReadOnly Property HideSkipped() As Boolean
        Get
            Return _boolHideSkipped
        End Get
    End Property

    Public ReadOnly Property IsRunning() As Boolean
        Get
            Return _boolRunning
        End Get
    End Property

    Public ReadOnly Property Cancelled() As Boolean
        Get
            Return _boolCancel
        End Get
    End Property

    Public ReadOnly Property HasError() As Boolean
        Get
            Return _boolError
        End Get
    End Property

    ''' <summary>
    ''' Builds the whole protocol so far as one string on each call.
    ''' </summary>
    Public ReadOnly Property Log() As String
        Get
            Return _stbLog.ToString
        End Get
    End Property

    Public ReadOnly Property Summary() As Summary
        Get
            Return _sumSummary
        End Get
    End Property

#End Region

#Region " Constructor "

    ''' <summary>
    ''' These handlers are attached before any caller can subscribe, so the internal logging and
    ''' counting run ahead of external handlers for these events. BeforeDirStart, DirFinished,
    ''' FileProgress, Progress and Finished have no internal handler.
    ''' </summary>
    Public Sub New()
        AddHandler DirsLoaded, AddressOf EVENT_DirsLoaded
        AddHandler DirSkipped, AddressOf EVENT_DirSkipped
        AddHandler DirStarted, AddressOf EVENT_DirStarted
        AddHandler [Error], AddressOf EVENT_Error
        AddHandler FileCopied, AddressOf EVENT_FileCopied
        AddHandler FileDeleted, AddressOf EVENT_FileDeleted
        AddHandler FileSkipped, AddressOf EVENT_FileSkipped
        AddHandler Started, AddressOf EVENT_Started
        AddHandler Warning, AddressOf EVENT_Warning
    End Sub

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Runs one complete backup synchronously and returns the same summary that Finished receives.
    ''' staStatus is one scratch status: helpers write into it by reference, and each ProcessStatus
    ''' call reports it and replaces it. A problem therefore surfaces once, at the next
    ''' ProcessStatus.
    ''' </summary>
    Public Function Start() As Summary
        Dim staStatus As New Status
        ' Widths handed to Summary.ToText when the summary is appended to the log at the end of
        ' the run.
        Dim intDescription As Integer = 25
        Dim intAliasPath As Integer = 20
        ' Stays False in this method, so GetDirectoryList and Summary.Stop both get a non-preview
        ' request.
        Dim boolPreview As Boolean = False

        _boolCancel = False
        _boolRunning = True
        _sumSummary = New Summary

        ' staStatus is handed to GetDirectoryList and reported before DirsLoaded. The internal
        ' DirsLoaded handler then writes each directory's options into the log.
        Dim lstDirectories As List(Of BackupDir) = Common.GetDirectoryList(staStatus, Nothing, boolPreview)

        ProcessStatus(staStatus)

        RaiseEvent DirsLoaded(lstDirectories)

        ' With an empty list nothing is locked or copied. The code after this If still stops the
        ' summary and raises Finished.
        If lstDirectories.Count > 0 Then

            Dim strTargetRoot As String = Common.GetTargetRoot(staStatus)
            ' The lock is checked before Started is raised, so the log names the target root even
            ' when the run is then refused because another process holds it.
            Dim boolLocked As Boolean = IsLocked(strTargetRoot, staStatus)

            RaiseEvent Started(strTargetRoot, lstDirectories)

            ' ProcessStatus is evaluated first whatever the lock state, so errors from
            ' GetTargetRoot or IsLocked are always reported. Copying starts only when it returned
            ' True and no other process holds the lock.
            If ProcessStatus(staStatus) AndAlso Not boolLocked Then

                ' Writes this process id into the lock file. A failure is only stored in
                ' staStatus, surfaces at the next ProcessStatus, and does not stop the backup.
                SetLock(strTargetRoot, staStatus)

                For Each dirSource As BackupDir In lstDirectories

                    If dirSource.IsValid Then

                        Dim boolSkip As Boolean = False
                        Dim strSkipMessage As String = ""

                        ' boolSkip and strSkipMessage are passed by reference, so they carry a
                        ' subscriber's decision back. Without subscribers every valid directory is
                        ' processed.
                        RaiseEvent BeforeDirStart(dirSource, boolSkip, strSkipMessage)

                        If boolSkip Then

                            RaiseEvent DirSkipped(dirSource, strSkipMessage)

                        Else

                            RaiseEvent DirStarted(dirSource)

                            If dirSource.Incremental Then

                                'Wurzelverzeichnis für den Archivstatus anlegen
                                dirSource.GetBackupDir(strTargetRoot, False, False)

                            End If

                            ' The tree is copied first so that MarkDeleted afterwards sees the
                            ' freshly written backup files next to the older ones.
                            RunBackup(dirSource, dirSource.GetDirectoryInfo, strTargetRoot, dirSource.Recursive, staStatus)

                            ' After a cancel no deletion marks are written, so a partly copied
                            ' directory is never compared against its source.
                            If dirSource.MarkDeleted AndAlso Not _boolCancel Then

                                ' Cleared here and again after each directory, so the deletion
                                ' pass does not reuse the list state left by RunBackup.
                                dirSource.ResetIncrementalFileList()

                                'Auch für eine Voll- oder Spiegelsicherung das Hauptarchiv prüfen.
                                MarkDeleted(dirSource, dirSource.GetBackupDir(strTargetRoot, False, False), dirSource.Path, strTargetRoot, staStatus, False)

                                'Folgende inkrementelle Sicherungen auf gelöschte Dateien prüfen.
                                If dirSource.Incremental Then

                                    Dim strIncrementalRoot As String = dirSource.GetIncrementalRoot(strTargetRoot)

                                    If DelimonIO.Directory.Exists(strIncrementalRoot) Then

                                        ' Each increment folder below the incremental root is
                                        ' checked too, in the order Array.Sort gives their full
                                        ' paths. The folder whose name ends in
                                        ' UNUSED_INCREMENTAL_DIR_NAME is left out.
                                        Dim strDirs() As String = DelimonIO.Directory.GetDirectories(strIncrementalRoot)
                                        Array.Sort(strDirs)

                                        For Each strDir As String In strDirs

                                            If Not strDir.EndsWith(BackupDir.UNUSED_INCREMENTAL_DIR_NAME, StringComparison.OrdinalIgnoreCase) Then
                                                MarkDeleted(dirSource, strDir, dirSource.Path, strTargetRoot, staStatus, False)
                                            End If

                                        Next

                                    End If

                                End If

                            End If

                            ' Runs for every processed directory, also after a cancel, and its
                            ' status is reported right after.
                            dirSource.MoveUnusedIncrementals(strTargetRoot, staStatus)

                            ProcessStatus(staStatus)

                        End If

                        RaiseEvent DirFinished(dirSource)

                    ElseIf dirSource.DirectoryNotFound Then

                        ' An invalid directory is reported only when it was not found. A missing
                        ' removable drive counts as a warning, any other missing path as an error,
                        ' and other invalid entries pass silently.
                        If dirSource.RemovableDrive Then
                            staStatus.Status = Status.StatusEnum.Warning
                            staStatus.Message = "Der Wechseldatenträger wurde nicht gefunden: " & vbNewLine & dirSource.AliasAndPath
                        Else
                            staStatus.Status = Status.StatusEnum.Error
                            staStatus.Message = "Das Verzeichnis wurde nicht gefunden: " & vbNewLine & dirSource.AliasAndPath
                        End If

                    End If

                    ' Reports whatever the directory left in staStatus, including the not-found
                    ' message just set, before the next directory.
                    ProcessStatus(staStatus)

                    'Inkrementalliste zurücksetzen
                    dirSource.ResetIncrementalFileList()

                    ' Checked after the per-directory cleanup, so the incremental list is reset
                    ' even for the directory that was cancelled.
                    If _boolCancel Then

                        Exit For

                    End If

                Next

                ' Cleared before Stop and RemoveLock, so Cancel calls during teardown are ignored.
                _boolRunning = False

                _sumSummary.Stop(boolPreview)

                ' The lock is removed only on this path. When the run was refused because another
                ' process held the lock, that lock file is left as it is.
                RemoveLock(strTargetRoot, staStatus)
                ProcessStatus(staStatus)

                _stbLog.AppendLine()
                ' The summary table follows the per-file lines, and a final line tells whether the
                ' run was cancelled.
                _stbLog.AppendLine(_sumSummary.ToText(intAliasPath, intDescription))

                If Cancelled Then

                    _stbLog.AppendLine("ABGEBROCHEN!")

                Else

                    _stbLog.AppendLine("Fertig!")

                End If

            ElseIf boolLocked AndAlso staStatus.Message.Length <= 0 Then

                ' Raised directly instead of through staStatus, because the ProcessStatus call in
                ' the If condition has already replaced staStatus.
                RaiseEvent [Error](New Status(Status.StatusEnum.Error, "Das Sicherungsverzeichnis ist gesperrt, weil gerade von einem anderen Prozess gesichert wird."))

            End If

        End If

        ' Also reached on the empty-list and locked paths, where the flag would otherwise stay
        ' True. The Date_Stop test below then stops the summary when the main path did not, so
        ' Finished always gets a stopped summary.
        _boolRunning = False

        'Wenn das Sicherungsverzeichnis gesperrt ist, wurde das Stoppen übersprungen.
        If _sumSummary.Date_Stop = Nothing Then

            'Evtl. ist ein Fehler beim Ermitteln der Verzeichnisliste aufgetreten
            _sumSummary.Stop(boolPreview)

        End If

        RaiseEvent Finished(_sumSummary)

        Return _sumSummary

    End Function

    ''' <summary>
    ''' Only requests cancellation. The flag is honoured at the next poll, so the current buffer,
    ''' file or directory step finishes first, and Start still returns normally with Cancelled True.
    ''' </summary>
    Public Sub Cancel()

        If _boolRunning Then
            _boolCancel = True
        End If

    End Sub

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Wertet einen Status aus und meldet ggf. Warnungen oder Fehler.
    ''' </summary>
    ''' <param name="staReturn_Status">Status</param>
    ''' <returns>Boolean => Fehler nein/ja</returns>
    Private Function ProcessStatus(ByRef staReturn_Status As Status) As Boolean

        ' The error flag is captured before the caller's status is replaced at the end. A warning
        ' alone still returns True, so only errors keep Start from locking and copying.
        Dim boolError As Boolean = staReturn_Status.IsError

        If staReturn_Status.IsError Then
            RaiseEvent [Error](staReturn_Status)
        End If

        If staReturn_Status.IsWarning Then
            RaiseEvent Warning(staReturn_Status)
        End If

        ' The parameter is ByRef, so this resets the caller's variable and the same message is not
        ' reported twice.
        staReturn_Status = New Status

        Return Not boolError

    End Function

    ''' <summary>
    ''' Backs up one source folder into the matching folder of the backup, subfolders first and
    ''' depth-first, then its own files. bdrDir supplies all options and the source root used to
    ''' build relative paths, and driSource is the folder being visited. Errors are raised as events
    ''' at once and also left in staStatus.
    ''' </summary>
    Private Function RunBackup(ByVal bdrDir As BackupDir, ByVal driSource As DelimonIO.DirectoryInfo, ByVal strTargetRoot As String, ByVal boolRecursive As Boolean, Optional ByRef staStatus As Status = Nothing) As Boolean

        Dim lstInclude As List(Of String) = bdrDir.Include
        Dim lstIgnore As List(Of String) = bdrDir.Ignore
        Dim boolQuiet As Boolean = Quiet

        'Unterverzeichnisse
        If boolRecursive AndAlso Not _boolCancel Then

            Try

                ' Each subfolder is either skipped as a whole or recursed into. An exception while
                ' listing or recursing ends the subfolder loop for this folder, but the folder's
                ' own files are still processed below.
                For Each dirSource As DelimonIO.DirectoryInfo In driSource.GetDirectories

                    Dim strFullPath As String = dirSource.FullName

                    ' The trailing backslash lets an ignore pattern such as \cache\ match the
                    ' directory itself, not only paths beneath it.
                    If Not strFullPath.EndsWith("\") Then
                        strFullPath &= "\"
                    End If

                    ' Ignore patterns are plain case-insensitive substrings of the full path, so
                    ' the pattern temp also skips C:\Data\Templates\. Include patterns are not
                    ' applied to directories.
                    If (bdrDir.NoHiddenDirectories AndAlso (dirSource.Attributes And DelimonIO.FileAttributes.Hidden) = DelimonIO.FileAttributes.Hidden) OrElse _
                       (lstIgnore.Count > 0 AndAlso lstIgnore.Exists(Function(strIgnore As String) strFullPath.IndexOf(strIgnore, StringComparison.OrdinalIgnoreCase) > -1)) Then

                        ' A skipped directory is reported through FileSkipped with the same path
                        ' in the first and third arguments, and it counts as one ignored item.
                        RaiseEvent FileSkipped(strFullPath, "", strFullPath)

                    Else

                        RunBackup(bdrDir, dirSource, strTargetRoot, boolRecursive, staStatus)

                    End If

                Next


            Catch ex As Exception

                Dim strMessage As String = String.Format("Fehler beim Durchsuchen von {0}:{1}{2}", driSource.FullName, vbNewLine, ex.Message)
                staStatus = New Status(Status.StatusEnum.Error, strMessage)

                RaiseEvent [Error](staStatus)

            End Try

        End If

        ' Raised once per visited folder, before its files, so progress also moves while only
        ' folders are being walked.
        RaiseEvent Progress(_sumSummary)

        'Dateien
        Dim aryFiles() As DelimonIO.FileInfo = driSource.GetFiles

        ' The folder is still listed after a cancel, but then none of its files is processed.
        If aryFiles IsNot Nothing AndAlso aryFiles.Length > 0 AndAlso Not _boolCancel Then

            ' Stays Nothing unless MD5 checking is on. It is only read or written in the MD5
            ' branches.
            Dim dicHash As Dictionary(Of String, String) = Nothing
            ' Lower-cased full paths of the files already in the target folder. It lets deletion
            ' markers be found case-insensitively without a disk check per file.
            Dim dicExist As New Dictionary(Of String, Byte)

            Dim strBackupSourceDir As String = bdrDir.Path

            ' The options are copied once per folder, so the file loop does not read the BackupDir
            ' properties again for each file.
            Dim boolCompress As Boolean = bdrDir.GZip OrElse bdrDir.BZip2
            Dim boolMD5 As Boolean = bdrDir.MD5
            Dim boolGZip As Boolean = bdrDir.GZip
            Dim boolBZip2 As Boolean = bdrDir.BZip2
            Dim boolNoHiddenFiles As Boolean = bdrDir.NoHiddenFiles
            Dim boolIncremental As Boolean = bdrDir.Incremental
            Dim boolHashChanged As Boolean = False
            Dim strRelativeFolder As String

            ' Path of this folder relative to the source root. For root C:\Data and folder
            ' C:\Data\Docs\Old the substring is \Docs\Old, trimmed to Docs\Old below. For the root
            ' itself it is empty, so files land directly in the backup folder.
            strRelativeFolder = driSource.FullName.Substring(bdrDir.Path.Length)

            If strRelativeFolder.StartsWith("\") OrElse strRelativeFolder.StartsWith("/") Then

                strRelativeFolder = strRelativeFolder.Substring(1)

            End If

            'Welcher Ordner soll durchsucht werden?
            Dim strBackupDir As String

            ' Incremental runs write into the folder GetIncrementalDir derives from the summary's
            ' start time, so every file of one run shares one increment. Other modes write into
            ' the main backup folder.
            If boolIncremental Then

                strBackupDir = bdrDir.GetIncrementalDir(strTargetRoot, _sumSummary.Date_Start)

            Else

                strBackupDir = bdrDir.GetBackupDir(strTargetRoot, False, False)

            End If

            Dim strTargetDir As String = DelimonIO.Path.Combine(strBackupDir, strRelativeFolder)

            'Dateien einlesen (Existenz)

            If DelimonIO.Directory.Exists(strTargetDir) Then

                ' Every file in the target folder is recorded, including hash files and deletion
                ' markers.
                Dim strFiles() As String = DelimonIO.Directory.GetFiles(strTargetDir)

                For Each strFile As String In strFiles

                    dicExist.Add(strFile.ToLower, 1)

                Next

            End If

            'Hashliste
            If boolMD5 Then

                ' The folder's existing hashes are loaded, so entries for files not copied in this
                ' run stay in the file when the dictionary is saved at the end.
                dicHash = Common.GetHashes(strTargetDir)

            End If

            ' Files are filtered first by the hidden flag and the ignore list, then by the include
            ' list. A file matching both an ignore pattern and an include pattern is ignored.
            For Each filSource As DelimonIO.FileInfo In aryFiles

                Dim strFullPath As String = ""
                Dim strCheck_FullPath As String = filSource.FullName
                Dim boolIgnore As Boolean = False

                Dim filTarget As DelimonIO.FileInfo = Nothing
                Dim filRealTarget As DelimonIO.FileInfo = Nothing
                Dim strFullPath_Source As String = filSource.FullName

                'Ausschliessen?
                If (boolNoHiddenFiles AndAlso (filSource.Attributes And DelimonIO.FileAttributes.Hidden) = DelimonIO.FileAttributes.Hidden) OrElse _
                   (lstIgnore.Count > 0 AndAlso lstIgnore.Exists(Function(strIgnore As String) strCheck_FullPath.IndexOf(strIgnore, StringComparison.OrdinalIgnoreCase) > -1)) Then

                    boolIgnore = True

                End If

                If Not boolIgnore Then

                    ' An empty include list admits every file. Otherwise the full path must
                    ' contain at least one include pattern, compared case-insensitively.
                    boolIgnore = (lstInclude.Count > 0) AndAlso Not lstInclude.Exists(Function(strInclude As String) strCheck_FullPath.IndexOf(strInclude, StringComparison.OrdinalIgnoreCase) > -1)

                End If

                If Not boolIgnore Then

                    'Zieldatei ermitteln
                    Dim strTargetFile As String = DelimonIO.Path.Combine(strRelativeFolder, DelimonIO.Path.GetFileName(strCheck_FullPath))

                    'Soll das Quellverzeichnis im Anzeigenamen durch den Alias ersetzt werden?
                    If bdrDir.Alias.Length > 0 Then
                        ' Only the name shown in events and the log changes. With alias Docs and
                        ' relative path Sub\a.txt the file appears as Docs: Sub\a.txt, while
                        ' copying still uses the real paths.
                        strFullPath_Source = bdrDir.Alias & ": " & strTargetFile
                    End If

                    ' The compression suffix becomes part of the relative target name, so
                    ' GetLatestBackup and the marker lookup see the stored name, for example
                    ' Sub\a.txt.gz.
                    If boolGZip Then

                        strTargetFile &= ".gz"

                    End If

                    If boolBZip2 Then

                        strTargetFile &= ".bz2"

                    End If

                    ' strFullPath is where this run writes. For incremental backups it lies in the
                    ' current increment folder.
                    strFullPath = DelimonIO.Path.Combine(strBackupDir, strTargetFile)

                    filTarget = New DelimonIO.FileInfo(strFullPath)

                    If boolIncremental Then

                        'Letzte aktuelle Sicherung ermitteln
                        Dim strLatestBackup As String = bdrDir.GetLatestBackup(strTargetRoot, strTargetFile)

                        ' In incremental mode the file is compared with the newest stored copy
                        ' across increments. A new copy, if one is needed, still goes to filTarget
                        ' in the current increment.
                        filRealTarget = New DelimonIO.FileInfo(strLatestBackup)

                    Else

                        filRealTarget = filTarget

                    End If

                    Try

                        If filRealTarget IsNot Nothing Then

                            Dim boolSkip As Boolean = False
                            Dim boolTargetCreated As Boolean = False
                            Dim lngZip As Long = 0

                            'Wenn die Datei als gelöscht markiert wurde, die Markierung beseitigen
                            If Not boolIncremental AndAlso _
                                dicExist.ContainsKey((filTarget.FullName & BackupDir.DELETED_SUFFIX).ToLower) Then

                                Try

                                    ' Only non-incremental backups keep a renamed marker next to
                                    ' the backup file. Renaming it back restores the old copy
                                    ' under its normal name before Check compares it. A failed
                                    ' rename is reported, and the file is still processed.
                                    DelimonIO.File.Move(filTarget.FullName & BackupDir.DELETED_SUFFIX, filTarget.FullName)

                                Catch ex As Exception

                                    Dim strMessage As String = String.Format("Fehler beim Umbenennen von {0}:{1}{2}", filTarget.FullName, vbNewLine, ex.Message)
                                    staStatus = New Status(Status.StatusEnum.Error, strMessage)

                                    RaiseEvent [Error](staStatus)

                                End Try

                            End If

                            ' Check decides from the source file and the comparison target whether
                            ' this file is copied. When it returns False, the file is neither
                            ' copied nor counted in the summary.
                            If bdrDir.Check(filSource, filRealTarget) Then

                                'Ziel-Unterverzeichnis ggf. anlegen
                                If Not filTarget.Directory.Exists Then

                                    Try
                                        DelimonIO.Directory.CreateDirectory(filTarget.Directory.FullName)
                                    Catch ex As Exception

                                        staStatus = New Status(Status.StatusEnum.Error, String.Format("Fehler beim Erstellen des Zielverzeichnisses {0}:{1}{2}", filTarget.Directory.FullName, vbNewLine, ex.Message))

                                        ' A failed folder creation is stored in staStatus without
                                        ' an Error event here. The file counts as skipped, and the
                                        ' message surfaces at a later ProcessStatus unless another
                                        ' error overwrites staStatus first.
                                        boolSkip = True

                                    End Try

                                End If

                                'Prüfen, ob genug Speicher auf dem Zielmedium vorhanden ist
                                If Not boolSkip AndAlso Not Common.CheckFreeSpace(filTarget.FullName, filSource.Length) Then

                                    ' The free-space check uses the uncompressed source length,
                                    ' even when the copy will be compressed.
                                    staStatus = New Status(Status.StatusEnum.Error, String.Format("Nicht genug Speicher auf dem Ziellaufwerk! Nicht gesichert: {0}", filTarget.Directory.FullName))

                                    RaiseEvent [Error](staStatus)

                                    boolSkip = True

                                End If

                                If Not boolSkip Then

                                    'Kopieren
                                    Dim pgsSource As ProgressStream = Nothing
                                    Dim strmTarget As io.Stream = Nothing

                                    Try


                                        ' Wrapping the source in a ProgressStream provides
                                        ' BytesRead, which is compared with the file length later,
                                        ' and the progress reports forwarded to FileProgress.
                                        pgsSource = New ProgressStream(filSource.OpenRead, "")
                                        strmTarget = filTarget.Open(FileMode.Create, FileAccess.Write, FileShare.Write)
                                        Dim boolFailed As Boolean = False
                                        ' Files whose extension marks them as already compressed
                                        ' pass this flag to CopyStream as the fast-compression
                                        ' option. They get GZip level 2, or BZip2 block size 4
                                        ' instead of 9.
                                        Dim boolIsCompressedFile As Boolean = IsCompressedFile(DelimonIO.Path.GetExtension(filSource.Name))
                                        Dim strMD5_Source As String = ""

                                        ' FileCopied is raised before any bytes are written, so
                                        ' its log line appears even if the copy later fails or is
                                        ' deleted after a cancel.
                                        RaiseEvent FileCopied(strFullPath_Source, strTargetFile, filSource.FullName)
                                        RaiseEvent FileProgress("", 0, pgsSource.BytesToRead, 0, 0)

                                        ' The handler is attached only after the zero-progress
                                        ' report above. EVENT_StreamProgress drops the values 0
                                        ' and 1, so the start and end reports come only from this
                                        ' method.
                                        AddHandler pgsSource.Progress, AddressOf EVENT_StreamProgress

                                        If Not boolGZip AndAlso Not boolBZip2 AndAlso filSource.Length > 0 Then

                                            ' Uncompressed output will have exactly the source
                                            ' length, so the file is sized up front. Compressed
                                            ' output has an unknown size and grows as it is
                                            ' written.
                                            strmTarget.SetLength(filSource.Length)

                                        End If

                                        ' Copies with a 1 MiB buffer (2^20 = 1,048,576 bytes) and
                                        ' hashes only the source side. The returned count is
                                        ' source bytes read, not bytes written.
                                        Dim lngCopied As Long = CopyStream(pgsSource, strmTarget, 2 ^ 20, boolGZip, boolBZip2, boolIsCompressedFile, boolMD5, False, strMD5_Source)

                                        ' strmTarget was passed ByRef and now holds the outermost
                                        ' wrapper, so this closes the compressor when compression
                                        ' is on, before the file is reopened for checking.
                                        strmTarget.Close()

                                        ' A short count means the source was not read completely.
                                        ' After a cancel the count is expected to be short, so no
                                        ' error is raised, and the partial file is removed below.
                                        If lngCopied <> filSource.Length AndAlso Not _boolCancel Then

                                            Dim strMessage As String = String.Format("Fehler beim Sichern der Datei: {0}{1}", vbNewLine, filSource.FullName)

                                            staStatus = New Status(Status.StatusEnum.Error, strMessage)
                                            RaiseEvent [Error](staStatus)

                                            boolSkip = True
                                            boolFailed = True

                                        Else

                                            ' The check reads the written file back from disk, so
                                            ' the compared hash reflects what was actually stored.
                                            If boolMD5 AndAlso Not _boolCancel Then

                                                'MD5-Prüfsumme erstellen

                                                Dim strMD5 As String = strMD5_Source
                                                Dim strMD5_Target_Compressed As String = ""
                                                ' The target is reopened only after strmTarget was
                                                ' closed above, so the stored data is complete when
                                                ' it is read.
                                                Dim pgsTarget As New ProgressStream(filTarget.OpenRead, "Prüfsumme: Sicherung")

                                                AddHandler pgsTarget.Progress, AddressOf EVENT_StreamProgress

                                                strMD5_Target_Compressed = Common.ComputeMD5(pgsTarget)

                                                ' The source hash is stored under the plain source
                                                ' file name, whether or not the comparison below
                                                ' succeeds.
                                                dicHash(filSource.Name) = strMD5

                                                If boolCompress AndAlso Not _boolCancel Then

                                                    'Prüfsumme der Zieldatei (komprimiert)

                                                    Dim strcInput As io.Stream = Nothing

                                                    ' For compressed backups the hash of the stored .gz
                                                    ' or .bz2 bytes is also kept, under the target file
                                                    ' name. This happens before strMD5_Target_Compressed
                                                    ' is reused for the decompressed hash.
                                                    dicHash(filTarget.Name) = strMD5_Target_Compressed

                                                    ' The same ProgressStream is reset and then read
                                                    ' through a decompressor, so the value compared with
                                                    ' the source hash is the hash of the decompressed
                                                    ' content.
                                                    pgsTarget.Reset(Nothing, "Prüfsumme: Komprimiert")

                                                    If boolBZip2 Then

                                                        strcInput = New ICSharpCode.SharpZipLib.BZip2.BZip2InputStream(pgsTarget)

                                                    ElseIf boolGZip Then

                                                        strcInput = New GZipInputStream(pgsTarget)

                                                    End If

                                                    If strcInput IsNot Nothing Then

                                                        strMD5_Target_Compressed = Common.ComputeMD5(strcInput)
                                                        strcInput.Dispose()

                                                    End If

                                                End If

                                                pgsTarget.Close()

                                                ' Plain copies compare source bytes with stored
                                                ' bytes, and compressed copies compare source bytes
                                                ' with decompressed bytes. A mismatch marks the copy
                                                ' as failed, and it is deleted below.
                                                If Not strMD5.Equals(strMD5_Target_Compressed) Then

                                                    Dim strMessage As String = String.Format("Die Sicherung entsprach nicht dem Original und wurde gelöscht:{0}{1}", vbNewLine, filSource.FullName)

                                                    staStatus = New Status(Status.StatusEnum.Error, strMessage)
                                                    RaiseEvent [Error](staStatus)

                                                    boolSkip = True
                                                    boolFailed = True

                                                End If

                                                ' Set after any completed MD5 pass, including a
                                                ' failed one, so this folder's hash file is
                                                ' rewritten at the end.
                                                boolHashChanged = True

                                            End If

                                        End If

                                        pgsSource.Close()

                                        ' Timestamps and attributes are applied before the failure
                                        ' check, so they are also set on a copy that is deleted
                                        ' just below.
                                        filTarget.CreationTimeUtc = filSource.CreationTimeUtc
                                        filTarget.LastAccessTimeUtc = filSource.LastAccessTimeUtc
                                        filTarget.LastWriteTimeUtc = filSource.LastWriteTimeUtc
                                        filTarget.Attributes = filSource.Attributes

                                        ' The archive bit is cleared only on source files that are
                                        ' not read-only, and only when the copy is kept.
                                        If bdrDir.ResetArchiveBit AndAlso filSource.IsReadOnly = False AndAlso Not boolFailed AndAlso Not _boolCancel Then

                                            'Archiv-Attribut löschen
                                            filSource.Attributes = filSource.Attributes And (Not DelimonIO.FileAttributes.Archive)
                                            ' Reloads the FileInfo data after the archive bit was
                                            ' changed.
                                            filSource.Refresh()


                                        End If

                                        filTarget.Refresh()

                                        ' A cancelled or failed copy does not stay in the backup.
                                        ' In the failed case boolSkip is already set, so the
                                        ' summary counts the file as skipped.
                                        If _boolCancel OrElse boolFailed Then
                                            'Fehler beim Kopieren, Datei löschen!
                                            DelimonIO.File.Delete(filTarget.FullName)
                                        End If

                                        ' The final report carries progress 1 and the measured
                                        ' throughput. EVENT_StreamProgress never forwards that
                                        ' value itself.
                                        RaiseEvent FileProgress(pgsSource.Message, pgsSource.BytesRead, pgsSource.BytesToRead, 1, pgsSource.BytesPerSecond)

                                        ' Only a kept copy counts as created in the summary.
                                        boolTargetCreated = (Not boolFailed AndAlso Not _boolCancel)

                                    Catch ex As Exception

                                        Dim strMessage As String = String.Format("Fehler beim Sichern von {0}:{1}{2}", filSource.FullName, vbNewLine, ex.Message)

                                        staStatus = New Status(Status.StatusEnum.Error, strMessage)
                                        RaiseEvent [Error](staStatus)

                                        ' An exception here counts the file as skipped. The
                                        ' partial target is removed only if the target stream had
                                        ' been opened, and errors during this cleanup are ignored.
                                        boolSkip = True

                                        ' The streams are closed so that the partial target can be removed.
                                        Try
                                            If pgsSource IsNot Nothing Then pgsSource.Close()
                                            If strmTarget IsNot Nothing Then
                                                strmTarget.Close()
                                                DelimonIO.File.Delete(filTarget.FullName)
                                            End If
                                        Catch
                                        End Try

                                    End Try

                                End If

                                If boolCompress Then

                                    ' For compressed backups the stored size goes into the
                                    ' summary. It is the new file's size if it exists, otherwise
                                    ' the comparison target's, such as an earlier increment's copy
                                    ' after a failed write.
                                    lngZip = If(filTarget.Exists, filTarget.Length, filRealTarget.Length)

                                End If
                                _sumSummary.AddFile(boolTargetCreated, boolSkip, filSource.Length, lngZip)

                            Else

                                'Nicht Kopieren

                            End If

                        Else

                            ' This status is not raised as an event here. It reaches the log only
                            ' through a later ProcessStatus.
                            staStatus = New Status(Status.StatusEnum.Error, "Die Zieldatei konnte nicht bestimmt werden. " & vbNewLine & strCheck_FullPath)

                        End If

                    Catch ex As Exception

                        Dim strMessage As String = String.Format("Fehler beim Sichern von {0}:{1}{2}", filSource.FullName, vbNewLine, ex.Message)

                        staStatus = New Status(Status.StatusEnum.Error, strMessage)
                        RaiseEvent [Error](staStatus)

                        ' An unexpected exception counts the file as not created and skipped, with
                        ' no compressed size.
                        _sumSummary.AddFile(False, True, filSource.Length, 0)

                    End Try


                Else

                    'Ignorieren
                    RaiseEvent FileSkipped(strFullPath_Source, "", filSource.FullName)

                End If

                If _boolCancel Then

                    Exit For

                End If

            Next

            ' The hash file is written once per folder, after all its files, and only when at
            ' least one file was hashed in this run.
            If boolHashChanged Then

                'Prüfsummen speichern.

                Common.SetHashes(strTargetDir, dicHash, staStatus)
                ' Reported at once, so a save error is not overwritten when later folders write
                ' staStatus.
                ProcessStatus(staStatus)

            End If

        End If

    End Function

    ''' <summary>
    ''' Copy from one stream to another
    ''' </summary>
    ''' <param name="pgsSource">Source stream</param>
    ''' <param name="stmTarget">Target stream</param>
    ''' <param name="intBufferSize">Buffer size, defaults to 1kB</param>
    ''' <param name="boolGZip">Compress the target with GZip, defaults to False</param>
    ''' <returns>Number of bytes read from the source</returns>
    Private Function CopyStream(ByVal pgsSource As ProgressStream, ByRef stmTarget As io.Stream, _
                                Optional ByVal intBufferSize As Integer = 2 ^ 10, _
                                Optional ByVal boolGZip As Boolean = False, _
                                Optional ByVal boolBZip As Boolean = False, _
                                Optional ByVal boolFastCompression As Boolean = False, _
                                Optional ByVal boolMD5_Source As Boolean = False, _
                                Optional ByVal boolMD5_Target As Boolean = False, _
                                Optional ByRef strReturn_MD5_Source As String = Nothing, _
                                Optional ByRef strReturn_MD5_Target As String = Nothing) As Long

        ' Both streams must exist and be usable, otherwise nothing is copied and the source's
        ' current BytesRead is returned. The source is read through a read-mode MD5 wrapper, and
        ' the target is written through the compressor and then a write-mode MD5 wrapper. So a
        ' source hash covers the original bytes, and a target hash covers the compressed bytes.
        If pgsSource IsNot Nothing AndAlso stmTarget IsNot Nothing AndAlso pgsSource.CanRead AndAlso stmTarget.CanWrite Then

            Dim strMessage As String = "Kopiere..."
            Dim stmSource As io.Stream = pgsSource
            Dim csrTarget As CryptoStream = Nothing
            Dim md5Source As MD5 = Nothing
            Dim md5Target As MD5 = Nothing

            ' Two buffers allow double buffering: the next read fills aryBufferRead asynchronously
            ' while the previous chunk, copied into aryBufferWrite, is written.
            Dim aryBufferRead(intBufferSize - 1) As Byte
            Dim aryBufferWrite(intBufferSize - 1) As Byte
            Dim lngNumberOf_Read_Bytes As Integer = 0
            Dim boolCompressed As Boolean = False
            Dim dtmStart As Date = Now

            If boolBZip OrElse boolGZip Then

                boolCompressed = True

            End If

            If boolMD5_Source Then

                md5Source = MD5.Create
                ' In read mode the hash is finalized only when the source read returns 0.
                ' strReturn_MD5_Source is therefore read only if the loop was not cancelled,
                ' and after a cancel the caller skips the MD5 check.
                stmSource = New CryptoStream(stmSource, md5Source, CryptoStreamMode.Read)

            End If

            If boolMD5_Target Then

                md5Target = MD5.Create
                csrTarget = New CryptoStream(stmTarget, md5Target, CryptoStreamMode.Write)
                ' The ByRef target is replaced by the hashing wrapper here and by the compressor
                ' below, so the caller ends up holding and closing the outermost stream.
                stmTarget = csrTarget

            End If

            If boolGZip Then

                ' GZip is used whenever its flag is set, so BZip2 applies only when GZip is off.
                stmTarget = New GZipOutputStream(stmTarget)

                strMessage = "Komprimiere..."

                If boolFastCompression Then

                    CType(stmTarget, GZipOutputStream).SetLevel(2)

                End If

            ElseIf boolBZip Then

                Dim intCompression As Integer = If(boolFastCompression, 4, 9)

                stmTarget = New ICSharpCode.SharpZipLib.BZip2.BZip2OutputStream(stmTarget, intCompression)
                strMessage = "Komprimiere..."

            End If

            ' The message travels with the ProgressStream's progress reports, so observers can
            ' tell copying from compressing.
            pgsSource.Message = strMessage

            Do

                ' Only the first pass reads synchronously. Once data has been read the position is
                ' no longer 0, and each later chunk comes from the asynchronous read started in
                ' the previous pass. An empty file reads 0 bytes and the loop ends at once.
                If pgsSource.Position = 0 Then

                    lngNumberOf_Read_Bytes = stmSource.Read(aryBufferRead, 0, intBufferSize)

                End If

                If lngNumberOf_Read_Bytes > 0 Then

                    Dim iasyncResult As IAsyncResult = Nothing

                    Array.Copy(aryBufferRead, aryBufferWrite, lngNumberOf_Read_Bytes)
                    ' The next read starts before the write, so reading and writing overlap. For
                    ' 2,621,440 bytes with a 1 MiB buffer the reads return 1,048,576, 1,048,576,
                    ' 524,288 and then 0, giving three writes before the loop ends.
                    iasyncResult = stmSource.BeginRead(aryBufferRead, 0, intBufferSize, Nothing, pgsSource.Position)

                    stmTarget.Write(aryBufferWrite, 0, lngNumberOf_Read_Bytes)

                    ' EndRead waits for the read started above. Its count becomes the length of
                    ' the next write, or ends the loop when it is 0.
                    lngNumberOf_Read_Bytes = stmSource.EndRead(iasyncResult)

                End If

            Loop While lngNumberOf_Read_Bytes > 0 AndAlso Not _boolCancel

            ' After a cancel the loop exits early, but the data written so far is still flushed
            ' and finished, and the caller then deletes that partial file.
            stmTarget.Flush()

            ' Finish writes the GZip trailer without closing the file. BZip2 output is completed
            ' when the caller closes the stream.
            If boolGZip AndAlso TypeOf stmTarget Is GZipOutputStream Then

                CType(stmTarget, GZipOutputStream).Finish()

            End If

            'MD5-Prüfsumme
            If md5Source IsNot Nothing AndAlso Not _boolCancel Then

                strReturn_MD5_Source = Common.BytesToHex(md5Source.Hash)
                md5Source.Clear()

            End If
            If md5Target IsNot Nothing Then

                strReturn_MD5_Target = Common.BytesToHex(md5Target.Hash)
                md5Target.Clear()
            End If

        End If

        ' The caller compares this with the file length to detect short copies.
        Return pgsSource.BytesRead

    End Function

    ''' <summary>
    ''' Walks a backup folder and marks each stored file whose source counterpart no longer exists.
    ''' Non-incremental backups rename the file with DELETED_SUFFIX, and incremental ones write a
    ''' marker file into the current increment. strBackupDir is the backup-side folder and
    ''' strTargetDir the matching source-side folder, which is why Start passes dirSource.Path.
    ''' boolAllDeleted is set once a whole source subfolder has disappeared.
    ''' </summary>
    Private Function MarkDeleted(ByVal bdrDir As BackupDir, _
                                 ByVal strBackupDir As String, _
                                 ByVal strTargetDir As String, _
                                 ByVal strTargetRoot As String, _
                                 Optional ByRef staStatus As Status = Nothing, _
                                 Optional ByVal boolAllDeleted As Boolean = False) As Boolean

        If DelimonIO.Directory.Exists(strBackupDir) AndAlso Not _boolCancel Then

            ' Source root used to turn rebuilt source paths into relative paths.
            Dim strUsedPath As String = bdrDir.Path
            Dim strFiles() As String = Nothing
            Dim boolQuiet As Boolean = Quiet

            'Unterverzeichnisse ausser dem Ordner für die inkrementellen Sicherungen prüfen.
            If bdrDir.Recursive Then

                Try

                    For Each strDir As String In DelimonIO.Directory.GetDirectories(strBackupDir)

                        ' The incremental folder is excluded, so increment contents are never
                        ' compared as if they were ordinary backup subfolders.
                        If Not DelimonIO.Path.GetFileName(strDir).Equals(BackupDir.INCREMENTAL_DIR_NAME, StringComparison.OrdinalIgnoreCase) Then

                            Dim strTargetSubdir As String = DelimonIO.Path.Combine(strTargetDir, DelimonIO.Path.GetFileName(strDir))
                            ' Once a source folder is missing, every folder below it inherits
                            ' AllDeleted, so its files are marked without testing each source
                            ' path.
                            Dim boolSub_AllDeleted As Boolean = (boolAllDeleted OrElse Not DelimonIO.Directory.Exists(strTargetSubdir))

                            MarkDeleted(bdrDir, strDir, strTargetSubdir, strTargetRoot, staStatus, boolSub_AllDeleted)

                        End If

                    Next

                Catch ex As Exception

                    Dim strMessage As String = String.Format("Fehler beim Durchsuchen von {0}:{1}{2}", strBackupDir, vbNewLine, ex.Message)
                    staStatus = New Status(Status.StatusEnum.Error, strMessage)

                    RaiseEvent [Error](staStatus)

                End Try

            End If

            'Dateien prüfen
            Try

                ' A listing failure leaves strFiles as Nothing, so the file pass is skipped for
                ' this folder, while its subfolders were already handled above.
                strFiles = DelimonIO.Directory.GetFiles(strBackupDir)

            Catch ex As Exception

                Dim strMessage As String = String.Format("Fehler beim Durchsuchen von {0}:{1}{2}", strBackupDir, vbNewLine, ex.Message)
                staStatus = New Status(Status.StatusEnum.Error, strMessage)

                RaiseEvent [Error](staStatus)

            End Try

            If strFiles IsNot Nothing AndAlso strFiles.Length > 0 AndAlso Not _boolCancel Then

                Dim boolGZip As Boolean = bdrDir.GZip
                Dim boolBZip2 As Boolean = bdrDir.BZip2
                Dim boolMD5 As Boolean = bdrDir.MD5

                For Each strFile As String In strFiles

                    Try

                        Dim strFullPath As String = ""

                        ' The hash file has no source counterpart and is never marked. Files that
                        ' already carry the deletion suffix are only counted again.
                        If boolMD5 AndAlso strFile.EndsWith(BackupDir.HASH_FILE_NAME, StringComparison.OrdinalIgnoreCase) Then

                            'Prüfsummendatei

                        ElseIf strFile.EndsWith(BackupDir.DELETED_SUFFIX, StringComparison.OrdinalIgnoreCase) Then

                            'Bereits gelöscht
                            _sumSummary.AddDeleted()

                        Else

                            ' The source path is rebuilt from the backup file's name. Backup file
                            ' Docs\a.txt.gz with source root C:\Data gives C:\Data\Docs\a.txt.gz
                            ' and relative path Docs\a.txt.gz. Stripping the compression extension
                            ' then gives C:\Data\Docs\a.txt and Docs\a.txt.
                            strFullPath = DelimonIO.Path.Combine(strTargetDir, DelimonIO.Path.GetFileName(strFile))

                            Dim strFullRelativePath As String = strFullPath.Substring(strUsedPath.Length)

                            If strFullRelativePath.StartsWith("\") OrElse strFullRelativePath.StartsWith("/") Then

                                strFullRelativePath = strFullRelativePath.Substring(1)

                            End If

                            Dim strFullRelativePath_Source As String = strFullRelativePath

                            ' Only the extension of an active compression option is stripped, so a
                            ' stored x.gz in a BZip2 backup is looked up in the source under its
                            ' own name.
                            If (boolBZip2 AndAlso strFile.EndsWith(".bz2", StringComparison.OrdinalIgnoreCase)) OrElse _
                               (boolGZip AndAlso strFile.EndsWith(".gz", StringComparison.OrdinalIgnoreCase)) Then

                                'Komprimierte Datei
                                strFullPath = DelimonIO.Path.Combine(strTargetDir, DelimonIO.Path.GetFileNameWithoutExtension(strFile))
                                strFullRelativePath_Source = strFullRelativePath.Substring(0, strFullRelativePath.Length - DelimonIO.Path.GetExtension(strFullRelativePath).Length)

                            End If

                            ' A file counts as deleted when its whole source folder is gone or the
                            ' rebuilt source path does not exist.
                            If boolAllDeleted OrElse Not DelimonIO.File.Exists(strFullPath) Then
                                Dim boolDeleted As Boolean = False

                                If bdrDir.Incremental Then

                                    Dim strLatestBackup As String = bdrDir.GetLatestBackup(strTargetRoot, strFullRelativePath)

                                    ' If the newest stored version is already a deletion marker,
                                    ' nothing new is written, so a long-deleted file does not get
                                    ' a fresh marker in every increment. It is still counted as
                                    ' deleted.
                                    If Not strLatestBackup.EndsWith(BackupDir.DELETED_SUFFIX, StringComparison.OrdinalIgnoreCase) Then

                                        ' The marker goes into this run's increment at the
                                        ' uncompressed relative path, and its parent folder is
                                        ' created when needed.
                                        Dim strIncrementalDeleteMarker As String = DelimonIO.Path.Combine(bdrDir.GetIncrementalDir(strTargetRoot, _sumSummary.Date_Start), strFullRelativePath_Source)
                                        Dim strIncrementalDeleteMarkerDir As String = DelimonIO.Path.GetDirectoryName(strIncrementalDeleteMarker)
                                        Dim strIncrementalDeleteMarkerFile As String = strIncrementalDeleteMarker & BackupDir.DELETED_SUFFIX

                                        If Not DelimonIO.Directory.Exists(strIncrementalDeleteMarkerDir) Then
                                            DelimonIO.Directory.CreateDirectory(strIncrementalDeleteMarkerDir)
                                        End If

                                        DelimonIO.File.WriteAllText(strIncrementalDeleteMarkerFile, BackupDir.DELETED_MARKER_CONTENT, System.Text.Encoding.ASCII)
                                        boolDeleted = True

                                    End If

                                Else

                                    ' Non-incremental backups keep the data and only rename it.
                                    ' RunBackup renames it back if the file appears in the source
                                    ' again.
                                    DelimonIO.File.Move(strFile, strFile & BackupDir.DELETED_SUFFIX)
                                    boolDeleted = True

                                End If

                                'Datei als gelöscht markieren
                                _sumSummary.AddDeleted()

                                ' The FileDeleted event, and with it the log line, is raised only
                                ' for a newly written mark and not in quiet mode.
                                If Not boolQuiet AndAlso boolDeleted Then
                                    Dim strFullPath_Source As String = strFullRelativePath

                                    'Soll das Quellverzeichnis im Anzeigenamen durch den Alias ersetzt werden?
                                    If bdrDir.Alias.Length > 0 Then
                                        strFullPath_Source = bdrDir.Alias & ": " & strFullPath_Source
                                    End If

                                    ' The arguments are the display name, the relative path and
                                    ' the source path that no longer exists.
                                    RaiseEvent FileDeleted(strFullPath_Source, strFullRelativePath, strFullPath)
                                End If

                            End If

                        End If

                    Catch ex As Exception

                        Dim strMessage As String = String.Format("Fehler beim Prüfen von {0}:{1}{2}", strFile, vbNewLine, ex.Message)
                        staStatus = New Status(Status.StatusEnum.Error, strMessage)

                        RaiseEvent [Error](staStatus)

                    End Try

                    If _boolCancel Then

                        Exit For

                    End If

                Next

            End If

        End If

        Return staStatus.IsOK

    End Function

    ''' <summary>
    ''' Writes the whole protocol as UTF-8. Without a path it uses the default file in the target
    ''' root. Failures are raised as Error and return False.
    ''' </summary>
    Public Function SaveLog(Optional ByVal strFile As String = "") As Boolean

        Dim boolOK As Boolean = True

        'Ohne Dateiangabe wird das Standard-Logfile im Hauptsicherungsverzeichnis verwendet.
        If strFile.Length = 0 Then

            strFile = DelimonIO.Path.Combine(Common.GetTargetRoot(Nothing), DEFAULT_LOG_FILE)

        End If

        Try

            DelimonIO.File.WriteAllText(strFile, _stbLog.ToString, System.Text.Encoding.UTF8)

        Catch ex As Exception

            RaiseEvent [Error](New Status(Status.StatusEnum.Error, "Fehler beim Speichern der Logdatei: " & ex.Message))
            boolOK = False

        End Try

        Return boolOK

    End Function

    ''' <summary>
    ''' Tells whether an extension belongs to content that is already compressed. RunBackup uses it
    ''' only to choose lighter compression settings.
    ''' </summary>
    Private Shared Function IsCompressedFile(ByVal strExtension As String) As Boolean

        Dim strCompressedTypes As String = ".jpg;.zip;.7z;.bz2;.gz;.lzma;.rar;.tc;.tib;.ppmd;.mkv;.mp2;.mp3;.mp4;.mpg;.mpeg;.mov;" & _
                                           ".m2ts;.ts;.tgz;.tbz;.tlz;.jar;" & _
                                           ".ods;.odt;.odg;" & _
                                           ".kmz"

        ' The extension, including its leading dot, is searched case-insensitively in the
        ' semicolon-joined list, so .JPG matches. An empty or Nothing extension returns False.
        Return (strExtension IsNot Nothing AndAlso strExtension.Length > 0 AndAlso strCompressedTypes.IndexOf(strExtension, StringComparison.OrdinalIgnoreCase) > -1)

    End Function

#End Region

#Region " Events "

    ''' <summary>
    ''' Records the target root in the log once the run has passed the directory check.
    ''' </summary>
    Private Sub EVENT_Started(ByVal strBackupRoot As String, ByVal lstDirectories As System.Collections.Generic.List(Of MiniBackup.BackupDir))

        _stbLog.AppendLine()
        _stbLog.AppendLine("Die Sicherung wird erstellt in:")
        _stbLog.AppendLine(strBackupRoot)

    End Sub

    ''' <summary>
    ''' Logs one line per configured directory with its enabled options, or a note when no directory
    ''' is configured.
    ''' </summary>
    Private Sub EVENT_DirsLoaded(ByVal lstDirectories As List(Of BackupDir))

        If lstDirectories.Count = 0 Then

            _stbLog.AppendLine("Es wurden noch keine Verzeichnisse zum Sichern angegeben.")

        Else

            For Each bdrDir As BackupDir In lstDirectories

                _stbLog.AppendLine()
                _stbLog.Append("Sichern von ")
                _stbLog.Append(bdrDir.AliasAndPath)
                If bdrDir.Incremental Then
                    _stbLog.Append(" inkrementell")
                End If
                If bdrDir.Recursive Then
                    _stbLog.Append(" mit allen Unterverzeichnissen")
                End If
                If bdrDir.GZip Then
                    _stbLog.Append(", Dateien einzeln GZip-komprimieren")
                End If
                If bdrDir.BZip2 Then
                    _stbLog.Append(", Dateien einzeln BZip2-komprimieren")
                End If
                If bdrDir.NoHiddenDirectories Then
                    _stbLog.Append(", Versteckte Verzeichnisse ignorieren")
                End If
                If bdrDir.NoHiddenFiles Then
                    _stbLog.Append(", Versteckte Dateien ignorieren")
                End If
                If bdrDir.MarkDeleted Then
                    _stbLog.Append(", gelöschte Dateien markieren")
                End If
                _stbLog.AppendLine(".")

            Next

        End If

    End Sub

    ''' <summary>
    ''' Separates directories in the log with an 80-character rule and names the one starting.
    ''' </summary>
    Private Sub EVENT_DirStarted(ByVal bdrDirectory As BackupDir)

        _stbLog.AppendLine()
        _stbLog.AppendLine(New String("-"c, 80))
        _stbLog.Append("Sicherung gestartet: ")
        _stbLog.AppendLine(bdrDirectory.AliasAndPath)

    End Sub

    ''' <summary>
    ''' Logs the skip and the optional reason, and counts the directory as skipped in the summary.
    ''' </summary>
    Private Sub EVENT_DirSkipped(ByVal bdrDirectory As BackupDir, ByVal strSkipMessage As String)

        _stbLog.AppendLine()
        _stbLog.AppendLine(New String("-"c, 80))
        _stbLog.Append("Nicht gesichert: ")
        _stbLog.AppendLine(bdrDirectory.AliasAndPath)
        If strSkipMessage.Length > 0 Then
            _stbLog.AppendLine(strSkipMessage)
        End If

        _sumSummary.BackupDirSkipped()

    End Sub

    ''' <summary>
    ''' Each copied file adds one log line under its display name and raises a Progress event.
    ''' </summary>
    Private Sub EVENT_FileCopied(ByVal strFile As String, ByVal strRelativePath As String, ByVal strFullPath As String)
        _stbLog.AppendLine("Gesichert: " & strFile)
        RaiseEvent Progress(_sumSummary)
    End Sub

    Private Sub EVENT_FileSkipped(ByVal strFile As String, ByVal strRelativePath As String, ByVal strFullPath As String)

        ' Every ignored file or directory is counted, even when HideSkipped suppresses the log
        ' line.
        _sumSummary.AddIgnored()

        If Not HideSkipped Then

            _stbLog.AppendLine("Übersprungen: " & strFile)

        End If

    End Sub

    Private Sub EVENT_FileDeleted(ByVal strFile As String, ByVal strRelativePath As String, ByVal strFullPath As String)

        _stbLog.AppendLine("Als gelöscht markiert: " & strFile)
        RaiseEvent Progress(_sumSummary)

    End Sub

    ''' <summary>
    ''' Every Error event, from ProcessStatus or raised directly, sets HasError and adds to the
    ''' error count. The blank lines set errors apart in the log.
    ''' </summary>
    Private Sub EVENT_Error(ByVal staStatus As Status)

        _stbLog.AppendLine()
        _stbLog.AppendLine("FEHLER: " & staStatus.Message)
        _stbLog.AppendLine()

        _boolError = True

        _sumSummary.AddError()
        RaiseEvent Progress(_sumSummary)

    End Sub

    ''' <summary>
    ''' Warnings are logged and counted, but unlike errors they do not set HasError.
    ''' </summary>
    Private Sub EVENT_Warning(ByVal staStatus As Status)

        _stbLog.AppendLine()
        _stbLog.AppendLine("WARNUNG: " & staStatus.Message)
        _stbLog.AppendLine()

        _sumSummary.AddWarning()
        RaiseEvent Progress(_sumSummary)

    End Sub

    Private Sub EVENT_StreamProgress(ByVal strMessage As String, ByVal lngCopied As Long, ByVal lngTotal As Long, ByVal dblProgress As Double, ByVal dblBytesPerSecond As Double)

        ' Nothing as a Double compares as 0, so this drops exactly the values 0 and 1, because
        ' RunBackup raises the start and end reports itself.
        If dblProgress <> Nothing AndAlso dblProgress <> 1 Then
            RaiseEvent FileProgress(strMessage, lngCopied, lngTotal, dblProgress, dblBytesPerSecond)
        End If

    End Sub

#End Region

#Region " Sperre "

    ''' <summary>
    ''' Writes the current process id as ASCII text into the lock file. A failure is stored in
    ''' staStatus and not raised.
    ''' </summary>
    Private Function SetLock(ByVal strTargetRoot As String, ByRef staStatus As Status) As Boolean

        Try

            DelimonIO.File.WriteAllText(Common.GetLockFile(strTargetRoot, Nothing), Process.GetCurrentProcess.Id.ToString, System.Text.Encoding.ASCII)

        Catch ex As Exception

            Dim strMessage As String = String.Format("Das Sicherungsverzeichnis konnte nicht gesperrt werden:{0}{1}", vbNewLine, ex.Message)
            staStatus = New Status(Status.StatusEnum.Error, strMessage)

        End Try

        Return True

    End Function

    ''' <summary>
    ''' Deletes the lock file if it exists. Failures are stored in staStatus, which Start reports
    ''' right after.
    ''' </summary>
    Private Sub RemoveLock(ByVal strTargetRoot As String, ByRef staStatus As Status)

        Try

            Dim strLockFile As String = Common.GetLockFile(strTargetRoot, Nothing)

            If DelimonIO.File.Exists(strLockFile) Then
                DelimonIO.File.Delete(strLockFile)
            End If

        Catch ex As Exception

            Dim strMessage As String = String.Format("Die Sperre des Sicherungsverzeichnisses konnte nicht aufgehoben werden:{0}{1}", vbNewLine, ex.Message)
            staStatus = New Status(Status.StatusEnum.Error, strMessage)

        End Try

    End Sub

    ''' <summary>
    ''' The root counts as locked only when the lock file holds the id of another process that is
    ''' still running. A missing, unreadable or non-numeric file, this process's own id, or an id
    ''' with no running process all count as unlocked. So a lock left by a run that ended without
    ''' RemoveLock does not block later runs.
    ''' </summary>
    Private Function IsLocked(ByVal strTargetRoot As String, ByRef staStatus As Status) As Boolean

        Dim boolLocked As Boolean = False

        Try

            Dim strLockFile As String = Common.GetLockFile(strTargetRoot, Nothing)

            If DelimonIO.File.Exists(strLockFile) Then

                Dim intProcessId As Integer = 0

                If Integer.TryParse(io.File.ReadAllText(strLockFile, System.Text.Encoding.ASCII), intProcessId) AndAlso intProcessId <> Process.GetCurrentProcess.Id Then

                    Try
                        ' GetProcessById throws when no process has that id, and the empty Catch
                        ' turns this into unlocked.
                        boolLocked = Not Process.GetProcessById(intProcessId).HasExited
                    Catch ex As Exception
                        'Der sperrende Prozess läuft nicht mehr
                    End Try

                End If

            End If

        Catch ex As Exception
            'Sperrdatei nicht lesbar
        End Try

        Return boolLocked

    End Function

#End Region

#Region " Klassen "

    ''' <summary>
    ''' The ByRef parameters let a BeforeDirStart handler veto a directory and give a reason.
    ''' </summary>
    Public Delegate Sub DlgBeforeDirStartEvent(ByVal bdrDirectory As BackupDir, ByRef boolSkip As Boolean, ByRef strSkipMessage As String)
    Public Delegate Sub DlgDirEvent(ByVal bdrDirectory As BackupDir)
    Public Delegate Sub DlgDirSkippedEvent(ByVal bdrDirectory As BackupDir, ByVal strSkipMessage As String)
    Public Delegate Sub DlgDirsLoadedEvent(ByVal lstDirectories As List(Of BackupDir))
    Public Delegate Sub DlgErrorEvent(ByVal staStatus As Status)
    ''' <summary>
    ''' Used for copied, skipped and deleted files: a display name (in alias form if an alias is
    ''' set), a relative path and a full path.
    ''' </summary>
    Public Delegate Sub DlgFileEvent(ByVal strFile As String, ByVal strRelativePath As String, ByVal strFullPath As String)
    ''' <summary>
    ''' RunBackup reports progress 0 when a file starts and 1 when it ends, with throughput in bytes
    ''' per second.
    ''' </summary>
    Public Delegate Sub DlgFileProgressEvent(ByVal strMessage As String, ByVal lngCopied As Long, ByVal lngTotal As Long, ByVal dblProgress As Double, ByVal dblBytesPerSecond As Double)
    Public Delegate Sub DlgStartedEvent(ByVal strBackupRoot As String, ByVal lstDirectories As List(Of BackupDir))
    Public Delegate Sub DlgSummaryEvent(ByVal sumSummary As Summary)

#End Region

End Class
