' Runs backups on a worker thread on a timed schedule, shows their progress and results, and
' watches the source folders so that unchanged folders can be skipped. UpdateInterval works out
' the next run from _datLastBackup and rearms tmrStart, whose tick calls RunBackup_Async. The
' Backup object raises events from its thread; the handlers marshal to the UI with Invoke, collect
' per-folder file lists between DirStarted and DirFinished, and write them into the status tree.
' Started syncs FileSystemWatchers with the folder list, their events stamp _dicLastChanges, and
' BeforeDirStart compares those stamps with the previous start time. The interval and window state
' are kept with SaveSetting.
Imports MiniBackup
Imports System.IO
Imports System.Threading
Public Class frmTray

    'Const
    Private Const INTERVAL_CAPTION As String = "Alle {0} automatisch sichern"
    ''' <summary>
    ''' Stays Nothing until the first RunBackup_Async, so every use checks for Nothing first. Each
    ''' run assigns a new Backup, and WithEvents moves all the Handles clauses to the new instance.
    ''' </summary>
    Private WithEvents _bckBackup As Backup 'Offen lassen -> Wird [N]ICHT automatisch im CTOR belegt!!!
    Private WithEvents _frmSettings As Config.frmSettings

    ''' <summary>
    ''' Evaluated once when the form is constructed, so a Search.exe that appears later is not
    ''' noticed until the program restarts.
    ''' </summary>
    Private _boolCanSearch As Boolean = DelimonIO.File.Exists(Path_Search)
    ''' <summary>
    ''' _datLastBackup is the base for NextBackupTime. _datLastBackupStart is the start of the
    ''' current run; Finished copies it to _datPrevBackupStart, and BeforeDirStart compares against
    ''' that value in the next run. _datFileCopyStart times the current file copy for the progress
    ''' display.
    ''' </summary>
    Private _datLastBackup As Date, _datLastBackupStart As Date, _datPrevBackupStart As Date, _datFileCopyStart As Date
    Private _strLastFile As String = ""
    ''' <summary>
    ''' Keyed by BackupDir.Path, the same key used for _dicFSWatchers. Values are Now from watcher
    ''' events, Now+10s when a watcher is first enabled, and Now+1min when creating a watcher fails.
    ''' A manual start clears the dictionary, so that run skips no folder.
    ''' </summary>
    Private _dicLastChanges As New Dictionary(Of String, Date) 'Letzte Änderung aller überwachten Dateien/Ordner
    Private _dicFSWatchers As New Dictionary(Of String, FileSystemWatcher)
    Private _thrBackupThread As Thread

    'Dateilisten für die aktuelle Sicherung:
    Private _lstCopied As List(Of String)
    ''' <summary>
    ''' These lists, together with _lstCopied, exist only between DirStarted and DirFinished. At
    ''' other times they are Nothing, and Error and Warning then write straight into the tree.
    ''' </summary>
    Private _lstDeleted As List(Of String)
    Private _lstSkipped As List(Of String)
    Private _lstErrors As List(Of String)
    Private _lstWarnings As List(Of String)

#Region "Properties"

    ''' <summary>
    ''' Before the first backup, _datLastBackup is Date.MinValue, so the first run falls on the
    ''' 3-minute floor after start-up.
    ''' </summary>
    Private ReadOnly Property NextBackupTime As Date
        Get
            Dim datNext As Date = _datLastBackup.AddMinutes(tkbInterval.Value)
            ' Example with a 10-minute interval: last backup 12:00 and now 12:05 gives 12:10. Last
            ' backup 11:00 and now 12:05 gives 11:10, which is earlier than 12:08, so 12:08 is
            ' returned.
            If datNext < Now.AddMinutes(3) Then Return Now.AddMinutes(3) 'Min. 3 Minuten Abstand (für Backup-Abbruch etc.)
            Return datNext
        End Get
    End Property

    ''' <summary>
    ''' All three helper programs are looked up in the folder of the running executable.
    ''' </summary>
    Private ReadOnly Property Path_Search As String
        Get
            Return DelimonIO.Path.Combine(My.Application.Info.DirectoryPath, "Search.exe")
        End Get
    End Property
    Private ReadOnly Property Path_MiniBackup As String
        Get
            Return DelimonIO.Path.Combine(My.Application.Info.DirectoryPath, "MiniBackup.exe")
        End Get
    End Property
    Private ReadOnly Property Path_GUI As String
        Get
            Return DelimonIO.Path.Combine(My.Application.Info.DirectoryPath, "Config.exe")
        End Get
    End Property

#End Region

#Region "Form"

    ''' <summary>
    ''' Only a close by the user asks for confirmation. Shutdown and other close reasons go straight
    ''' through to cancelling a running backup and disposing the watchers.
    ''' </summary>
    Private Sub frmTray_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        'Fragen, ob wirklich beendet werden soll...
        If e.CloseReason = CloseReason.UserClosing Then
            Dim msgResult As MsgBoxResult = MsgBox("Wenn Sie das Programm beenden, wird nicht mehr regelmäßig gesichert!" & vbNewLine & vbNewLine & "Trotzdem beenden?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "MiniBackup")
            If msgResult = MsgBoxResult.No Then
                e.Cancel = True
            End If
        End If

        'FSWatcher vernichten, wenn wirklich geschlossen wird:
        If e.Cancel = False Then
            ' A running backup is cancelled and awaited, so that it removes its partial file and
            ' no longer reports to this window.
            If _thrBackupThread IsNot Nothing AndAlso _thrBackupThread.IsAlive Then
                ' Without Cancel, the loop below would wait for the whole backup to finish.
                _bckBackup.Cancel()
                Do While _thrBackupThread.IsAlive
                    ' The backup thread's handlers use Invoke, which blocks until the UI thread
                    ' processes the call. The loop therefore pumps messages; a plain wait could
                    ' leave the thread blocked for good.
                    Application.DoEvents()
                Loop
            End If

            ' The watchers are disposed but stay in the dictionary, because the form is closing
            ' anyway.
            For Each strQuellPfad As String In _dicFSWatchers.Keys
                _dicFSWatchers(strQuellPfad).Dispose()
            Next

            _dicLastChanges.Clear()
        End If
    End Sub

    Private Sub frmTray_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        'Interval laden:
        Const INTERVAL_DEFAULT As Integer = 10
        Dim staStatus As Status = Nothing
        ' staStatus is only an output of GetTargetRoot; it is not evaluated here.
        Dim strTargetRoot As String = Common.GetTargetRoot(staStatus)
        Dim intInterval As Integer, intWindowState As Integer = CInt(Me.WindowState)
        ' An empty target root does not count as missing, so the normal interval applies.
        Dim boolTargetMissing As Boolean = (strTargetRoot.Length > 0 AndAlso Not DelimonIO.Directory.Exists(strTargetRoot))
        ' A stored value that cannot be parsed falls back to 10 minutes.
        If Not Integer.TryParse(GetSetting("MiniBackup", "Tray", "Interval", INTERVAL_DEFAULT.ToString), intInterval) Then intInterval = INTERVAL_DEFAULT
        ' Values below 2 minutes are also replaced, so a stored "1" becomes 10.
        If intInterval < 2 Then intInterval = INTERVAL_DEFAULT
        tkbInterval.Value = intInterval
        ' Arms tmrStart. With a missing target it retries every 15 seconds instead of waiting a
        ' full interval.
        UpdateInterval(boolTargetMissing)

        'WindowState laden:
        If Not Integer.TryParse(GetSetting("MiniBackup", "Tray", "WindowState", intWindowState.ToString), intWindowState) Then intWindowState = CInt(FormWindowState.Normal)
        ' Only Normal to Maximized are valid FormWindowState values. Of these, only Minimized is restored.
        If intWindowState < FormWindowState.Normal OrElse intWindowState > FormWindowState.Maximized Then intWindowState = CInt(FormWindowState.Normal)
        ' Applied once the window is shown: Mono drops a state set on a window not yet mapped.
        If intWindowState = FormWindowState.Minimized Then Me.BeginInvoke(Sub() Me.WindowState = FormWindowState.Minimized)

        'Prüfen, ob die Programme überhaupt da sind:
        If Not DelimonIO.File.Exists(Path_MiniBackup) Then
            ' Only the manual button is disabled here. The timer is still armed by UpdateInterval
            ' above.
            btnStart.Enabled = False
            MsgBox("Es können keine Sicherungen durchgeführt werden, da das Backupprogramm """ & "MiniBackup.exe"" nicht in """ & My.Application.Info.DirectoryPath & """gefunden wurde.", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "MiniBackup")
        End If
        If Not DelimonIO.File.Exists(Path_GUI) Then btnConfig.Enabled = False

        'Priorität runtersetzen, weil dieses Programm eh kaum Last erzeugt:
        Process.GetCurrentProcess.PriorityClass = ProcessPriorityClass.Idle

    End Sub

#End Region

#Region "Interval"

    Private Sub tkbInterval_Scroll(sender As Object, e As System.EventArgs) Handles tkbInterval.Scroll
        UpdateInterval()
    End Sub

    ''' <summary>
    ''' Called after load, on scroll, after each finished run, when the settings window closes, on a
    ''' timer tick during a run, and when a start is refused. It rebuilds the caption, rearms the
    ''' timer, saves the interval and refreshes the tray icon.
    ''' </summary>
    Private Sub UpdateInterval(Optional boolTargetMissing As Boolean = False)

        'Allgemein:
        Dim strInterval As String = ""
        ' Math.Floor returns a Double, which is converted to Integer implicitly. Example: 135
        ' gives intHours = 2 and a remainder of 15, so the caption reads "2 Stunden und 15
        ' Minuten". 60 gives just "Stunde".
        Dim intInterval As Integer = tkbInterval.Value, intHours As Integer = Math.Floor(intInterval / 60)
        intInterval = intInterval Mod 60

        'Text:
        If intHours > 0 Then strInterval = If(intHours = 1, "Stunde", intHours & " Stunden")
        If intHours > 0 AndAlso intInterval > 0 Then strInterval &= " und "
        If intInterval > 0 Then strInterval &= intInterval & If(intInterval = 1, " Minute", " Minuten")
        gpbInterval.Text = String.Format(INTERVAL_CAPTION, strInterval)

        'Next Backup
        If _bckBackup Is Nothing OrElse Not _bckBackup.IsRunning Then lblNextBackup.Text = NextBackupTime.ToString("HH:mm:ss")
        ' Stopping before changing Interval makes the new wait count from now. NextBackupTime is
        ' at least 3 minutes ahead, so the interval here is at least 180000 ms.
        tmrStart.Stop()

        'Wenn die Ziellaufwerke nicht angeschlagen sind, dann wird das Backup erst alle 15 sekunden versucht zu starten!
        If boolTargetMissing Then
            tmrStart.Interval = 15000
        Else
            tmrStart.Interval = NextBackupTime.Subtract(Now).TotalMilliseconds
        End If
        tmrStart.Start()

        'Als Default merken:
        SaveSetting("MiniBackup", "Tray", "Interval", tkbInterval.Value.ToString)

        'Tray Icon aktualisieren:
        UpdateTrayIcon(boolTargetMissing)

    End Sub

    ''' <summary>
    ''' Order of precedence: running, then error from the last Backup, then waiting for the target,
    ''' then ready. Any exception skips the rest, including setting Visible.
    ''' </summary>
    Private Sub UpdateTrayIcon(Optional boolTargetMissing As Boolean = False)

        Try

            'Icon aktualisieren:
            If _bckBackup IsNot Nothing AndAlso _bckBackup.IsRunning Then 'Läuft...
                nicTrayIcon.Icon = My.Resources.HDD_Backup
                nicTrayIcon.Text = "MiniBackup (Sicherung läuft...)"
            ElseIf _bckBackup IsNot Nothing AndAlso _bckBackup.HasError Then 'Fehler
                nicTrayIcon.Icon = My.Resources.HDD_Error
                nicTrayIcon.Text = String.Format("MiniBackup (Es gab Fehler! Nächste Sicherung: {0})", NextBackupTime.ToString("HH:mm:ss"))
            ElseIf boolTargetMissing Then
                Dim staStatus As Status = Nothing
                Dim strTargetRoot As String = Common.GetTargetRoot(staStatus)
                nicTrayIcon.Icon = My.Resources.HDD
                nicTrayIcon.Text = String.Format("MiniBackup (Warte auf {0})", strTargetRoot)
            Else 'Bereit
                nicTrayIcon.Icon = My.Resources.HDD
                nicTrayIcon.Text = String.Format("MiniBackup (Nächste Sicherung: {0})", NextBackupTime.ToString("HH:mm:ss"))
            End If

            'Jetzt sichtbar machen, damit kein Fehler auftritt, wenn ein Fehler rausgehauen wird:
            nicTrayIcon.Visible = True

        Catch ex As Exception

        End Try

    End Sub

    Private Sub btnStart_Click(sender As System.Object, e As System.EventArgs) Handles btnStart.Click
        ' While a run is active, the same button cancels it. The text is reset in Finished.
        If _bckBackup Is Nothing OrElse Not _bckBackup.IsRunning Then
            'Starten
            _dicLastChanges.Clear()
            ' With the dictionary empty, BeforeDirStart finds no key and backs up every folder in
            ' this run.
            RunBackup_Async()
        Else
            'Abbrechen
            btnStart.Text = "Sicherung wird abgebrochen..."
            _bckBackup.Cancel()
        End If
    End Sub

    ''' <summary>
    ''' While the settings window is open, no run starts. The error is shown and UpdateInterval
    ''' rearms the timer. _datLastBackup is unchanged, so the next try is usually at the 3-minute
    ''' floor.
    ''' </summary>
    Private Sub RunBackup_Async(Optional ByVal boolCalledByTimer As Boolean = False)

        'Keine Sicherung, wenn der Config-Dialog offen ist:
        If _frmSettings Is Nothing Then

            _datLastBackupStart = Now
            trvStatus.Nodes.Clear()

            'Und dann asynchron starten:
            _bckBackup = New Backup
            ' Backup.Start runs on this worker thread, so its events arrive off the UI thread.
            ' That is why the handlers below check InvokeRequired.
            _thrBackupThread = New Thread(AddressOf _bckBackup.Start) With {
                .Priority = ThreadPriority.BelowNormal
            }
            _thrBackupThread.Start()

        Else

            trvStatus.Nodes.Clear()
            AddStatusError("", "", "Die Konfiguration muss erst beendet werden.")
            UpdateInterval()

        End If
    End Sub

#End Region

#Region "Status"

    ''' <summary>
    ''' Aktualisiert die Gesamtstatistik im Backupdialog
    ''' </summary>
    Private Sub UpdateSummary(ByVal sumSummary As Summary)

        ' The statistics are refreshed by tmrSummaryUpdate during a run and once more in Finished.
        Dim strData As String = "0"
        If sumSummary.Bytes_Copied > 0 Then
            If sumSummary.Bytes_Copied_Compressed > 0 Then
                ' Shows the copied size, the stored size (compressed plus uncompressed) and the
                ' percentage remaining. For example, Percent_SavedByCompression = 40 gives "…:
                ' 60.0%". The decimal separator follows the current culture.
                strData = (Summary.FormatBytes(sumSummary.Bytes_Copied) & " in " & Summary.FormatBytes(sumSummary.Bytes_Copied_Compressed + sumSummary.Bytes_Copied_Uncompressed) & ": " & (100 - sumSummary.Percent_SavedByCompression).ToString("0.0") & "%")
            Else
                strData = Summary.FormatBytes(sumSummary.Bytes_Copied)
            End If
        End If
        lblSummary_Files.Text = sumSummary.Files.ToString("#,##0")
        lblSummary_Files_Copied.Text = sumSummary.Files_Copied.ToString("#,##0")
        lblSummary_Data_Copied.Text = strData
        lblSummary_Files_Deleted.Text = sumSummary.Files_Deleted.ToString("#,##0")
        lblSummary_Files_Ignored.Text = sumSummary.Files_Ignored.ToString("#,##0")
        lblSummary_Errors.Text = sumSummary.Errors.ToString("#,##0")
        lblSummary_Started.Text = sumSummary.Date_Start.ToString("g")
        lblSummary_Duration.Text = sumSummary.Duration_Text
        If sumSummary.Errors > 0 Then
            lblSummary_Errors.ForeColor = Color.Red
            lblSummary_Errors_Desc.ForeColor = Color.Red
        Else
            lblSummary_Errors.ForeColor = Color.Black
            lblSummary_Errors_Desc.ForeColor = Color.Black
        End If

        ' Date_Stop stays Date.MinValue while the run is still going.
        If sumSummary.Date_Stop <> Date.MinValue Then
            lblSummary_Finished.Text = sumSummary.Date_Stop.ToString("g")
        Else
            lblSummary_Finished.Text = "(läuft noch)"
        End If

        'Skipped? - Der Backuperfolg ist dann ein anderer!
        If sumSummary.BackupDirsSkipped Then
            ' When folders were skipped, the totals cover only part of the sources. The
            ' total-files and deleted counts are hidden so that they are not read as complete.
            lblSummary_Files_Desc.Text = "Es wurde nur ein Teil gesichert."
        Else
            lblSummary_Files_Desc.Text = "Dateien insgesamt:"
        End If
        lblSummary_Files.Visible = Not sumSummary.BackupDirsSkipped
        lblSummary_Files_Deleted.Visible = Not sumSummary.BackupDirsSkipped
        lblSummary_Files_Deleted_Desc.Visible = Not sumSummary.BackupDirsSkipped

        'Status-Report:
        lblStatus_CurrentFile.Text = _strLastFile

    End Sub

    ''' <summary>
    ''' Finds or creates a top-level node whose key and text are strNode, then optionally a child
    ''' keyed strSubNode. Find searches only one level. If keys repeat, the first match wins. Only
    ''' newly created child nodes get the regular font.
    ''' </summary>
    Private Function GetStatusNode(ByVal strNode As String, Optional strSubNode As String = "") As TreeNode

        Dim tndResult As TreeNode = Nothing, tndSubNode As TreeNode = Nothing, nodFind() As TreeNode
        nodFind = trvStatus.Nodes.Find(strNode, False)
        If nodFind.Length > 0 Then tndResult = nodFind(0)
        If tndResult Is Nothing Then
            tndResult = trvStatus.Nodes.Add(strNode, strNode)
        End If
        GetStatusNode = tndResult

        If strSubNode.Length > 0 Then
            nodFind = tndResult.Nodes.Find(strSubNode, False)
            If nodFind.Length > 0 Then tndSubNode = nodFind(0)
            If tndSubNode Is Nothing Then
                tndSubNode = tndResult.Nodes.Add(strSubNode, strSubNode)
                tndSubNode.NodeFont = New Font(trvStatus.Font, FontStyle.Regular)
            End If
            GetStatusNode = tndSubNode
        End If

    End Function

    ''' <summary>
    ''' An empty strNode files the error under a shared general node. The parent turns red even when
    ''' the error sits under a sub node.
    ''' </summary>
    Private Sub AddStatusError(ByVal strNode As String, ByVal strSubNode As String, ByVal strError As String)

        'Parent und Eltern holen/anlegen:
        Dim tndParent As TreeNode = GetStatusNode(If(strNode.Length = 0, "Allgemeine Fehler", strNode), strSubNode)

        'Fehler anlegen und rot einfärben:
        Dim tndStatus As TreeNode = tndParent.Nodes.Add(strError)
        tndParent.ForeColor = Color.Red
        tndStatus.ForeColor = Color.Red
        tndStatus.NodeFont = New Font(trvStatus.Font, FontStyle.Regular)

        'Expand:
        tndParent.Expand()
        tndStatus.Expand()

    End Sub

    ''' <summary>
    ''' Same as AddStatusError, but in orange and with its own general node for empty names.
    ''' </summary>
    Private Sub AddStatusWarning(ByVal strNode As String, ByVal strSubNode As String, ByVal strWarning As String)

        'Parent und Eltern holen/anlegen:
        Dim tndParent As TreeNode = GetStatusNode(If(strNode.Length = 0, "Allgemeine Warnung", strNode), strSubNode)

        'Fehler anlegen und Orange einfärben:
        Dim tndStatus As TreeNode = tndParent.Nodes.Add(strWarning)
        tndParent.ForeColor = Color.DarkOrange
        tndStatus.ForeColor = Color.DarkOrange
        tndStatus.NodeFont = New Font(trvStatus.Font, FontStyle.Regular)

        'Expand:
        tndParent.Expand()
        tndStatus.Expand()

    End Sub

    ''' <summary>
    ''' Messages are dark grey and are not expanded themselves; only the parent is expanded.
    ''' </summary>
    Private Sub AddStatusMessage(ByVal strNode As String, ByVal strSubNode As String, ByVal strMessage As String)

        'Parent und Eltern holen/anlegen:
        Dim tndParent As TreeNode = GetStatusNode(strNode, strSubNode)

        'Status anlegen und dezent anzeigen:
        Dim tndStatus As TreeNode = tndParent.Nodes.Add(strMessage)
        tndStatus.NodeFont = New Font(trvStatus.Font, FontStyle.Regular)
        tndStatus.ForeColor = Color.FromArgb(40, 40, 40)

        'Expand:
        tndParent.Expand()

    End Sub

    ''' <summary>
    ''' Adds one folder's result groups in the order errors, warnings, copied, deleted, ignored.
    ''' Each group node is created only if its list has entries. Child nodes copy the group's colour
    ''' and regular font.
    ''' </summary>
    Private Sub AddStatusListItems(ByVal strNode As String, ByVal lstCopied As List(Of String), lstDeleted As List(Of String), lstErrors As List(Of String), lstSkipped As List(Of String), ByVal lstWarnings As List(Of String))

        'Parent und Eltern holen/anlegen:
        Dim tndParent As TreeNode = GetStatusNode(strNode, ""), tndSub As TreeNode

        'Fehler:
        If lstErrors IsNot Nothing AndAlso lstErrors.Count > 0 Then
            tndSub = GetStatusNode(strNode, "Fehler")
            tndSub.ForeColor = Color.Red
            For Each strFehler As String In lstErrors
                With tndSub.Nodes.Add(strFehler)
                    .NodeFont = tndSub.NodeFont
                    .ForeColor = tndSub.ForeColor
                End With
            Next
        End If

        'Warnungen:
        If lstWarnings IsNot Nothing AndAlso lstWarnings.Count > 0 Then
            tndSub = GetStatusNode(strNode, "Warnungen")
            tndSub.ForeColor = Color.DarkOrange
            For Each strWarnung As String In lstWarnings
                With tndSub.Nodes.Add(strWarnung)
                    .NodeFont = tndSub.NodeFont
                    .ForeColor = tndSub.ForeColor
                End With
            Next
        End If

        'Kopierte Dateien!
        If lstCopied IsNot Nothing AndAlso lstCopied.Count > 0 Then
            tndSub = GetStatusNode(strNode, "Gesichert")
            tndSub.ForeColor = Color.ForestGreen
            For Each strCopied As String In lstCopied
                With tndSub.Nodes.Add(strCopied)
                    .ForeColor = tndSub.ForeColor
                    .NodeFont = tndSub.NodeFont
                    ' The Tag holds the full path. Double-click and hover use it, so only copied
                    ' and deleted entries can launch a search.
                    .Tag = strCopied
                End With
            Next
        End If

        'Markierte löschen!
        If lstDeleted IsNot Nothing AndAlso lstDeleted.Count > 0 Then
            tndSub = GetStatusNode(strNode, "Als gelöscht markiert")
            tndSub.ForeColor = Color.DarkRed
            For Each strDeleted As String In lstDeleted
                With tndSub.Nodes.Add(strDeleted)
                    .ForeColor = tndSub.ForeColor
                    .NodeFont = tndSub.NodeFont
                    .Tag = strDeleted
                End With
            Next
        End If

        'Ignorierte Dateien:
        If lstSkipped IsNot Nothing AndAlso lstSkipped.Count > 0 Then
            tndSub = GetStatusNode(strNode, "Ignoriert")
            tndSub.ForeColor = Color.FromArgb(40, 40, 40)
            ' Caps the display. The loop runs from 0 to Min(1000, Count-1), so 5000 ignored files
            ' show indexes 0 to 1000, which is 1001 nodes.
            For i As Integer = 0 To Math.Min(1000, lstSkipped.Count - 1)
                With tndSub.Nodes.Add(lstSkipped(i))
                    .ForeColor = tndSub.ForeColor
                    .NodeFont = tndSub.NodeFont
                End With
            Next
        End If

        'Wenn keine Daten vorhanden sind, dann klug einen Hinweis anzeigen:
        If tndParent.Nodes.Count = 0 Then AddStatusMessage(strNode, "", "Keine Änderungen festgestellt.")

        'Expand:
        tndParent.Expand()

    End Sub

#End Region

#Region "Bedienelemente"

    Private Sub btnConfig_Click(sender As Object, e As System.EventArgs) Handles btnConfig.Click
        ' Allows only one settings window. _frmSettings is reset in its FormClosed handler, and
        ' while it is set RunBackup_Async refuses to start.
        If _frmSettings Is Nothing Then
            _frmSettings = New Config.frmSettings
            _frmSettings.Show()
        Else
            _frmSettings.WindowState = FormWindowState.Normal
            _frmSettings.Activate()
        End If
    End Sub

    Private Sub tmrStart_Tick(sender As Object, e As System.EventArgs) Handles tmrStart.Tick

        'Starten, wenn das Backup aktuell nicht läuft:
        If _bckBackup Is Nothing OrElse Not _bckBackup.IsRunning Then
            ' The timer stays stopped during the run. Finished rearms it through UpdateInterval,
            ' or RunBackup_Async does when it refuses to start.
            tmrStart.Stop()
            RunBackup_Async(True)
        Else
            ' A tick during a run moves the base to now, so the next attempt is one interval later
            ' rather than right after the run.
            _datLastBackup = Now
            UpdateInterval()
        End If

    End Sub

    Private Sub nicTrayIcon_Click(sender As Object, e As EventArgs) Handles nicTrayIcon.Click
        Me.Show()
        Me.WindowState = FormWindowState.Normal
        Me.Activate()
    End Sub

    Private Sub frmTray_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
        ' Saved only while the form is visible, so hidden-state changes do not overwrite the
        ' stored value. Load restores only Minimized.
        If Me.Visible Then SaveSetting("MiniBackup", "Tray", "WindowState", CInt(Me.WindowState).ToString)
        ' A minimized window lives only in the tray. Clicking the icon restores it.
        ShowInTaskbar = (Not WindowState = FormWindowState.Minimized)
    End Sub

#End Region

#Region "Backupevents"

    Private Sub _bckBackup_BeforeDirStart(bdrDirectory As BackupDir, ByRef boolSkip As Boolean, ByRef strSkipMessage As String) Handles _bckBackup.BeforeDirStart

        ' Folders with no entry, such as removable drives or any folder after a manual start, are
        ' always backed up.
        If _dicLastChanges.ContainsKey(bdrDirectory.Path) Then
            'Prüfen, ob auch seit der letzten Sicherung keine Veränderungen vorgenommen wurden (Pfad im Bestinfos-Dictionary)
            If _dicLastChanges(bdrDirectory.Path) < _datPrevBackupStart Then
                'Der letzte geänderte Zeitstempel liegt bereits vor dem letzten Start -> Nicht die ganze Zeit sichern, unter der folgenden Bedingung:
                If Now.Subtract(_dicLastChanges(bdrDirectory.Path)).TotalHours < 4 Then

                    'Skip setzen... 
                    boolSkip = True
                    ' Skip only if the last recorded change is older than the previous run's start
                    ' and less than 4 hours old. Example: previous start 10:00, last change 9:50,
                    ' now 10:20 gives 0.33 h, so the folder is skipped. At 14:00 it is 4.17 h, so
                    ' the folder is backed up anyway.
                    strSkipMessage = "Das Betriebssystem hat keine Änderungen in diesem Verzeichnis gemeldet."

                End If
            End If
        End If

    End Sub

    Private Sub _bckBackup_DirFinished(ByVal bdrDirectory As BackupDir) Handles _bckBackup.DirFinished

        ' Invoke runs this same method again on the UI thread and waits for it. The Else branch is
        ' the real work.
        If trvStatus.InvokeRequired Then
            'Invoke Control
            Invoke(New Backup.DlgDirEvent(AddressOf _bckBackup_DirFinished), bdrDirectory)
        Else
            'Liste hinzufügen:
            AddStatusListItems(bdrDirectory.AliasOrPath, _lstCopied, _lstDeleted, _lstErrors, _lstSkipped, _lstWarnings)
            ' Resetting to Nothing sends later errors and warnings, outside any folder, straight
            ' to the general tree nodes.
            _lstCopied = Nothing
            _lstDeleted = Nothing
            _lstErrors = Nothing
            _lstSkipped = Nothing
            _lstWarnings = Nothing
        End If

    End Sub

    Private Sub _bckBackup_DirSkipped(ByVal bdrDirectory As BackupDir, ByVal strSkipMessage As String) Handles _bckBackup.DirSkipped

        If trvStatus.InvokeRequired Then
            'Invoke Control
            Invoke(New Backup.DlgDirSkippedEvent(AddressOf _bckBackup_DirSkipped), bdrDirectory, strSkipMessage)
        Else
            'Skip-Message anzeigen:
            AddStatusMessage(bdrDirectory.AliasOrPath, "", strSkipMessage)
        End If

    End Sub

    Private Sub _bckBackup_DirStarted(ByVal bdrDirectory As BackupDir) Handles _bckBackup.DirStarted

        ' On the worker thread: first the UI part runs through Invoke, then there is an optional
        ' pause, then the lists are created. The file handlers append without Invoke, so the lists
        ' must exist before Backup continues with the folder's files.
        If trvStatus.InvokeRequired Then
            'Invoke Control
            Invoke(New Backup.DlgDirEvent(AddressOf _bckBackup_DirStarted), bdrDirectory)
            ' The pause is skipped once the run is cancelled, so cancelling is not delayed.
            If _bckBackup.Cancelled = False Then Threading.Thread.Sleep(500)

            'Dateilisten neu aufrichten:
            _lstCopied = New List(Of String)
            _lstDeleted = New List(Of String)
            _lstErrors = New List(Of String)
            _lstSkipped = New List(Of String)
            _lstWarnings = New List(Of String)

        Else
            gpbStatus.Text = "Sicherung wird ausgeführt... " & bdrDirectory.AliasOrPath
            ' Clears the file name shown by UpdateSummary until the first file of this folder is
            ' reported.
            _strLastFile = ""
        End If

    End Sub

    Private Sub _bckBackup_Error(ByVal staStatus As Status) Handles _bckBackup.Error

        If trvStatus.InvokeRequired Then
            'Invoke Control
            Invoke(New Backup.DlgErrorEvent(AddressOf _bckBackup_Error), staStatus)
        Else

            'Status markieren...
            pbxStatus.Image = My.Resources.HDD_Error_48

            'Fehler sammeln...
            If _lstErrors IsNot Nothing Then
                ' Inside a folder, errors are collected and shown with that folder in DirFinished.
                ' Outside a folder they go straight to the tree.
                _lstErrors.Add(staStatus.Message)
            Else
                AddStatusError("", "", staStatus.Message)
            End If

        End If

    End Sub

    Private Sub _bckBackup_Warning(ByVal staStatus As Status) Handles _bckBackup.Warning

        ' Warnings reuse DlgErrorEvent, since the signature is the same Status parameter.
        If trvStatus.InvokeRequired Then
            'Invoke Control
            Invoke(New Backup.DlgErrorEvent(AddressOf _bckBackup_Warning), staStatus)
        Else

            'Fehler sammeln...
            If _lstWarnings IsNot Nothing Then
                _lstWarnings.Add(staStatus.Message)
            Else
                AddStatusWarning("", "", staStatus.Message)
            End If

        End If

    End Sub

    Private Sub _bckBackup_FileCopied(ByVal strFile As String, strRelativePath As String, ByVal strFullPath As String) Handles _bckBackup.FileCopied
        ' Runs on the raising thread without Invoke. _strLastFile is only read later on the UI
        ' thread by UpdateSummary.
        _strLastFile = strFile
        _lstCopied.Add(strFullPath)
    End Sub

    Private Sub _bckBackup_FileDeleted(ByVal strFile As String, strRelativePath As String, ByVal strFullPath As String) Handles _bckBackup.FileDeleted
        _strLastFile = strFile
        _lstDeleted.Add(strFullPath)
    End Sub

    Private Sub _bckBackup_FileProgress(ByVal strMessage As String, ByVal lngCopied As Long, ByVal lngTotal As Long, ByVal dblProgress As Double, ByVal dblBytesPerSecond As Double) Handles _bckBackup.FileProgress

        If trvStatus.InvokeRequired Then
            'Invoke Control
            Invoke(New Backup.DlgFileProgressEvent(AddressOf _bckBackup_FileProgress), strMessage, lngCopied, lngTotal, dblProgress, dblBytesPerSecond)
        Else
            ' Progress 0 starts the timing, 1 hides and resets the display, and values in between
            ' update it.
            If dblProgress = 0 Then

                'Kopiervorgang startet:
                _datFileCopyStart = Now

            ElseIf dblProgress = 1 Then

                'Kopiervorgang fertig...
                gpbFileProgress.Visible = False
                pgbFileProgress.Value = 0
                lblFileProgress.Text = "0%"
                _datFileCopyStart = Now

            Else

                'Kopiervorgang in Arbeit... -> Progress anzeigen:
                Dim intProgress As Integer = CInt(dblProgress * 100)
                pgbFileProgress.Value = intProgress
                lblFileProgress.Text = intProgress.ToString & "%"
                gpbFileProgress.Text = strMessage

                'Nur dann anzeigen, wenn es eine bestimmte Zeit braucht:
                If Not pgbFileProgress.Visible AndAlso Now.Subtract(_datFileCopyStart).TotalSeconds >= 2 AndAlso dblProgress < 0.5 Then gpbFileProgress.Visible = True

            End If

        End If

    End Sub

    Private Sub _bckBackup_FileSkipped(ByVal strFile As String, strRelativePath As String, ByVal strFullPath As String) Handles _bckBackup.FileSkipped
        _lstSkipped.Add(strFullPath)
    End Sub

    Private Sub _bckBackup_Finished(ByVal sumSummary As Summary) Handles _bckBackup.Finished

        If trvStatus.InvokeRequired Then
            'Invoke Control
            Invoke(New Backup.DlgSummaryEvent(AddressOf _bckBackup_Finished), sumSummary)
        Else

            ' Re-enables the settings button disabled in Started, but only if Config.exe is still
            ' there.
            btnConfig.Enabled = DelimonIO.File.Exists(Path_GUI)
            btnStart.Text = "Sicherung jetzt starten"
            gpbStatus.Text = "Ergebnis der letzten Sicherung"
            gpbFileProgress.Visible = False
            _strLastFile = ""
            ' This becomes the reference for BeforeDirStart in the next run.
            _datPrevBackupStart = _datLastBackupStart
            ' Stays MinValue only if no run has set a start time.
            If _datLastBackupStart <> Date.MinValue Then gpbStatus.Text &= " von " & _datLastBackupStart.ToShortTimeString

            'Status:
            If _bckBackup IsNot Nothing AndAlso _bckBackup.Cancelled Then
                'War Abbruch...
                gpbStatus.ForeColor = Color.Red
                gpbStatus.Text &= " (abgebrochen)"
            Else
                'Normal
                gpbStatus.ForeColor = Color.Black
            End If

            'Zusammenfassung anzeigen:
            If _bckBackup.Cancelled OrElse _bckBackup.HasError Then
                'Fehler anzeigen...
                pbxStatus.Image = My.Resources.HDD_Error_48
            Else
                pbxStatus.Image = Nothing
            End If

            'Log speichern:
            _bckBackup.SaveLog("") 'Default-Logpfad verwenden.

            'UI aktualisieren:
            UpdateSummary(sumSummary)
            ' _datLastBackup was set in Started, so the next run falls one interval after this
            ' run's start. With TargetMissing it retries every 15 seconds.
            UpdateInterval(sumSummary.TargetMissing)

            'Ersten Knoten markieren:
            If trvStatus.Nodes.Count > 0 Then trvStatus.Nodes(0).EnsureVisible()

        End If

    End Sub

    Private Sub _bckBackup_Started(ByVal strBackupRoot As String, ByVal lstDirectories As System.Collections.Generic.List(Of BackupDir)) Handles _bckBackup.Started

        If trvStatus.InvokeRequired Then
            'Invoke Control
            Invoke(New Backup.DlgStartedEvent(AddressOf _bckBackup_Started), strBackupRoot, lstDirectories)
        Else

            Dim lstWatchersToRemove As New List(Of String)
            ' The settings window cannot be opened during a run. Finished re-enables the button.
            btnConfig.Enabled = False
            gpbStatus.Text = "Sicherung wird ausgeführt..."
            gpbStatus.ForeColor = Color.Green
            lblNextBackup.Text = String.Format("läuft seit {0}...", Now.ToShortTimeString)
            btnStart.Text = "Sicherung abbrechen"
            ' The schedule counts from the run's start, not from its end.
            _datLastBackup = Now
            _datLastBackupStart = Now
            lblSummary_Started.Text = Now.ToString("g")

            'Status:
            pbxStatus.Image = My.Resources.HDD_Backup_48

            'Tray Icon aktualisieren:
            UpdateTrayIcon()

            'Summary aktualisieren:
            tmrSummaryUpdate.Start()

            'Für alle geänderten Pfade anpassen, bzw. dier entfernen:
            For Each strQuellPfad As String In _dicFSWatchers.Keys
                ' String.Equals is case-sensitive and ordinal, so a path that differs only in case
                ' counts as gone. Its watcher is disposed and a new one is created below.
                If Not lstDirectories.Exists(Function(bdrDir As BackupDir) bdrDir.Path.Equals(strQuellPfad)) Then
                    _dicFSWatchers(strQuellPfad).Dispose()
                    lstWatchersToRemove.Add(strQuellPfad)
                End If
            Next
            ' Removal happens in a second loop because a Dictionary cannot be changed while its
            ' Keys are being enumerated.
            For Each strQuellPfad As String In lstWatchersToRemove
                _dicFSWatchers.Remove(strQuellPfad)
            Next

            For Each bdrDir As BackupDir In lstDirectories

                Dim strQuellPfad As String = bdrDir.Path
                ' Removable drives get no watcher and so no stamp, which means BeforeDirStart
                ' never skips them.
                If Not bdrDir.RemovableDrive AndAlso Not _dicFSWatchers.ContainsKey(strQuellPfad) Then
                    'Monitor für Änderungen anlegen:
                    Try
                        If DelimonIO.Directory.Exists(strQuellPfad) Then

                            ' SynchronizingObject = Me raises the watcher events on the UI thread.
                            ' A new watcher starts with EnableRaisingEvents off until the block
                            ' below.
                            _dicFSWatchers(strQuellPfad) = New FileSystemWatcher(strQuellPfad) With {
                                .IncludeSubdirectories = bdrDir.Recursive,
                                .SynchronizingObject = Me
                            }
                            AddHandler _dicFSWatchers(strQuellPfad).Changed, AddressOf EVENT_FSW_Change
                            AddHandler _dicFSWatchers(strQuellPfad).Created, AddressOf EVENT_FSW_Change
                            AddHandler _dicFSWatchers(strQuellPfad).Deleted, AddressOf EVENT_FSW_Change
                            AddHandler _dicFSWatchers(strQuellPfad).Renamed, AddressOf EVENT_FSW_Renamed

                        End If
                    Catch ex As Exception
                        ' Creation is retried in every Started, so a failing folder gets a stamp
                        ' after each run's start. It is never older than the previous start and is
                        ' never skipped.
                        _dicLastChanges(strQuellPfad) = Now.AddMinutes(1) 'Wird nie erreicht -> Immer kopieren, wenn Watcher deaktiviert wird!
                    End Try
                End If

                'Änderungen wieder aktivieren:
                If _dicFSWatchers.ContainsKey(strQuellPfad) Then

                    'wichtig: So früh wie möglich! am besten bevor der Thread startet!
                    _dicFSWatchers(strQuellPfad).EnableRaisingEvents = True
                    ' Only the first enable writes a stamp. Later runs keep the older stamp, so a
                    ' folder can be skipped from its second watched run on.
                    If Not _dicLastChanges.ContainsKey(strQuellPfad) Then _dicLastChanges(strQuellPfad) = Now.AddSeconds(10)

                End If

            Next

        End If

    End Sub

    ''' <summary>
    ''' Keeps refreshing the statistics while a run is active, and stops once the latest Backup has
    ''' finished.
    ''' </summary>
    Private Sub tmrSummaryUpdate_Tick(sender As Object, e As EventArgs) Handles tmrSummaryUpdate.Tick
        If _bckBackup IsNot Nothing AndAlso _bckBackup.IsRunning Then
            UpdateSummary(_bckBackup.Summary)
        Else
            If _bckBackup IsNot Nothing Then tmrSummaryUpdate.Stop()
        End If
    End Sub

#End Region

#Region "Änderungen in Watcher eintragen"

    ''' <summary>
    ''' Only the watcher's Path is used for the stamp; e.FullPath does not affect the key.
    ''' </summary>
    Private Sub EVENT_FSW_Change(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs)
        UpdateLastChangeDate(TryCast(sender, FileSystemWatcher), e.FullPath)
    End Sub

    Private Sub EVENT_FSW_Renamed(ByVal sender As Object, ByVal e As System.IO.RenamedEventArgs)
        UpdateLastChangeDate(TryCast(sender, FileSystemWatcher), e.FullPath)
    End Sub

    Private Sub UpdateLastChangeDate(ByVal fswWatcher As FileSystemWatcher, ByVal strFile As String)

        If fswWatcher IsNot Nothing Then

            ' Keyed by the watcher's Path, which equals the source path used as dictionary key. The
            ' form is the SynchronizingObject, so this runs on the UI thread.
            _dicLastChanges(fswWatcher.Path) = Now

            'Watcher nur solange haben, wie die Startzeit - damit auch nach einer Anpassung abgeschlossen werden kann.
            If Now > _datLastBackupStart.AddSeconds(10) Then fswWatcher.EnableRaisingEvents = False

        End If

    End Sub

#End Region

#Region "Search- und Highlight-Funktionen"

    Private Sub trvStatus_NodeMouseDoubleClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles trvStatus.NodeMouseDoubleClick
        ' Only copied and deleted entries carry a Tag. Other nodes give Nothing and do nothing.
        Dim strSearchText As String = CStr(e.Node.Tag)
        If strSearchText Is Nothing Then strSearchText = ""
        If strSearchText.Length > 0 AndAlso _boolCanSearch Then
            Dim frmSearch As New Search.frmSearch
            ' Each double-click opens a new search window with the stored full path.
            frmSearch.Show()
            frmSearch.StartSearch(strSearchText, False)
        End If
    End Sub

    Private Sub trvStatus_NodeMouseHover(sender As Object, e As TreeNodeMouseHoverEventArgs) Handles trvStatus.NodeMouseHover

        Dim strSearchText As String = CStr(e.Node.Tag)
        If strSearchText Is Nothing Then strSearchText = ""
        Dim boolCanClick As Boolean = (strSearchText.Length > 0)
        ' The hand cursor shows only where a double-click would start a search.
        Dim curResult As Cursor = If(_boolCanSearch AndAlso boolCanClick, Cursors.Hand, Cursors.Default)
        If trvStatus.Cursor <> curResult Then trvStatus.Cursor = curResult

    End Sub

#End Region

    Private Sub _frmSettings_FormClosed(sender As Object, e As FormClosedEventArgs) Handles _frmSettings.FormClosed
        ' Clearing the field allows backups and a new settings window again. UpdateInterval then
        ' rearms the timer.
        _frmSettings = Nothing
        UpdateInterval()
    End Sub

    Private Delegate Sub Delegate_Sub()
    Private Delegate Sub Delegate_Sub_String(ByVal strParam As String)

End Class
