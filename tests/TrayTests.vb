Imports System.IO
Imports Tray

''' <summary>
''' Tray.exe: timed backups, their result, and the links to the settings and search windows. The
''' interval and window state it stores with SaveSetting are put back after each test.
''' </summary>
Public Class TrayTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so these two fields take the stored tray settings
    ''' before the test changes them; the empty default marks a setting that was never stored.
    ''' </summary>
    Private ReadOnly _strInterval As String = GetSetting("MiniBackup", "Tray", "Interval", "")
    Private ReadOnly _strWindowState As String = GetSetting("MiniBackup", "Tray", "WindowState", "")

    Public Sub Dispose() Implements IDisposable.Dispose
        ' An empty capture is written back as "10" and "0", not deleted, so after any test both
        ' settings exist in the registry store.
        SaveSetting("MiniBackup", "Tray", "Interval", If(_strInterval = "", "10", _strInterval))
        SaveSetting("MiniBackup", "Tray", "WindowState", If(_strWindowState = "", "0", _strWindowState))
    End Sub

    ''' <summary>
    ''' Lets the start timer fire at once and waits until the run has saved its log.
    ''' </summary>
    Private Shared Sub RunByTimer(frmTray As frmTray, strTemp As String)
        ' The old log is deleted first, so the wait below only ends when the new run has written
        ' its own protokoll.txt.
        Dim strLog As String = Path.Combine(strTemp, "target", "protokoll.txt")
        File.Delete(strLog)
        ' A 100 ms interval lets the start timer fire almost at once; WaitFor pumps the messages
        ' that deliver its Tick, and fails after 30 seconds.
        frmTray.tmrStart.Interval = 100
        WaitFor(Function() File.Exists(strLog))
    End Sub

    Private Shared Function FindNode(nodNodes As TreeNodeCollection, strText As String) As TreeNode
        ' Single throws on none or on several matches, so a missing or doubled group also fails
        ' the test.
        Return nodNodes.Cast(Of TreeNode).Single(Function(nodItem) nodItem.Text = strText)
    End Function

    Private Shared Function Texts(nodNode As TreeNode) As String()
        ' The texts keep the tree's order, so the array asserts also check the order of the
        ' groups.
        Return nodNode.Nodes.Cast(Of TreeNode).Select(Function(nodItem) nodItem.Text).ToArray()
    End Function

#Region " Interval and timer "

    <Fact>
    Public Sub Interval_CaptionSettingAndNextTime()
        NewTemp()
        ' The stored "1" is not taken; the assert below shows the slider starting at 10.
        SaveSetting("MiniBackup", "Tray", "Interval", "1")

        Using frmTray As New frmTray
            frmTray.Show()
            Assert.Equal(10, frmTray.tkbInterval.Value)
            ' 135 minutes give "2 Stunden und 15 Minuten", 60 minutes the bare word "Stunde", and
            ' 1 minute the singular "1 Minute".
            For Each tplCase As Tuple(Of Integer, String) In {Tuple.Create(135, "2 Stunden und 15 Minuten"), Tuple.Create(60, "Stunde"), Tuple.Create(1, "1 Minute")}
                frmTray.tkbInterval.Value = tplCase.Item1
                ' Setting TrackBar.Value in code raises no Scroll event, so the handler is called
                ' through reflection to refresh the caption.
                CallPrivate(frmTray, "tkbInterval_Scroll", frmTray.tkbInterval, EventArgs.Empty)
                Assert.Equal("Alle " & tplCase.Item2 & " automatisch sichern", frmTray.gpbInterval.Text)
            Next
            frmTray.tkbInterval.Value = 10

            ' The next run lies one interval after the last, but at least 3 minutes ahead.
            SetPrivate(frmTray, "_datLastBackup", Now.AddMinutes(-1))
            ' Last run 1 minute ago plus a 10 minute interval puts the next run 9 minutes ahead;
            ' the lower bound allows for time passing during the test.
            Assert.InRange(CDate(GetPrivate(frmTray, "NextBackupTime")), Now.AddMinutes(8.9), Now.AddMinutes(9))
            SetPrivate(frmTray, "_datLastBackup", Now.AddMinutes(-9))
            ' Last run 9 minutes ago would give 1 minute ahead, which is raised to the 3 minute
            ' minimum.
            Assert.InRange(CDate(GetPrivate(frmTray, "NextBackupTime")), Now.AddMinutes(2.9), Now.AddMinutes(3))
            CallPrivate(frmTray, "tkbInterval_Scroll", frmTray.tkbInterval, EventArgs.Empty)
            ' 3 minutes are 180000 ms; the 1 second margin covers time elapsed since the last run
            ' was set.
            Assert.InRange(frmTray.tmrStart.Interval, 179000, 180000)
        End Using

        ' A new form shows the 10 left on the first form's slider, and the stored setting holds it
        ' too.
        Using frmTray As New frmTray
            frmTray.Show()
            Assert.Equal(10, frmTray.tkbInterval.Value)
            Assert.Equal("10", GetSetting("MiniBackup", "Tray", "Interval"))
        End Using
    End Sub

    <Fact>
    Public Sub Interval_RetriesEvery15SecondsWhileTargetIsMissing()
        ' A folder that cannot be created; the tray text holds at most 63 characters.
        Dim strTarget As String = "/proc/ziel"
        NewTemp()
        ' This overwrites the backupdir.dat that NewTemp just wrote, so the order of these two
        ' lines matters.
        File.WriteAllText(Path.Combine(ProgramDir, "backupdir.dat"), strTarget)

        Using frmTray As New frmTray
            frmTray.Show()

            ' While the target folder is missing, the start timer retries every 15 seconds.
            Assert.Equal(15000, frmTray.tmrStart.Interval)
            Assert.Equal("MiniBackup (Warte auf " & strTarget & ")", frmTray.nicTrayIcon.Text)
        End Using
    End Sub

    <Fact>
    Public Sub StartButton_RunsAndCancels()
        Dim strTemp As String = NewTemp()
        ' The 3 MB file makes the copy last long enough for the cancel click to land while it is
        ' still running.
        WriteBigFile(strTemp)
        WriteConfig(strTemp, "r5" & vbTab & Path.Combine(strTemp, "src") & vbTab & "Quelle")

        Using frmTray As New frmTray
            frmTray.Show()
            frmTray.btnStart.PerformClick()
            ' The caption change shows the run has started; cancelling before that would not test
            ' a running copy.
            WaitFor(Function() frmTray.btnStart.Text = "Sicherung abbrechen")
            frmTray.btnStart.PerformClick()
            Assert.Equal("Sicherung wird abgebrochen...", frmTray.btnStart.Text)
            WaitFor(Function() frmTray.btnStart.Text = "Sicherung jetzt starten")

            Assert.EndsWith("(abgebrochen)", frmTray.gpbStatus.Text)
            ' A cancelled copy leaves no partial file in the target.
            Assert.False(File.Exists(Path.Combine(strTemp, "target", "Quelle", "groß.dat")))
        End Using
    End Sub

#End Region

#Region " Result "

    <Fact>
    Public Sub TimerRun_ShowsStatusTreeSummaryIconAndLog()
        Dim strTemp As String = NewTemp()
        Dim strSource As String = Path.Combine(strTemp, "src")
        WriteFile(strTemp, Path.Combine("src", "d.txt"), "D")
        WriteFile(strTemp, Path.Combine("ruhig", "r.txt"), "R")
        ' The fifth field of the first line ignores ".tmp"; "fehlt" is a folder that does not
        ' exist, and "usb" with the flags "rW" is absent as well.
        WriteConfig(strTemp, "rx" & vbTab & strSource & vbTab & "Quelle" & vbTab & vbTab & ".tmp",
                    "r" & vbTab & Path.Combine(strTemp, "fehlt") & vbTab & "Weg",
                    "rW" & vbTab & Path.Combine(strTemp, "usb") & vbTab & "Stick",
                    "r" & vbTab & Path.Combine(strTemp, "ruhig") & vbTab & "Ruhig")
        ' This first run records d.txt and r.txt, so after the changes below d.txt counts as
        ' deleted and "Ruhig" has nothing new.
        Call New Backup().Start()
        File.Delete(Path.Combine(strSource, "d.txt"))
        WriteFile(strTemp, Path.Combine("src", "a.txt"), "A")
        WriteFile(strTemp, Path.Combine("src", "c.tmp"), "C")

        Using frmTray As New frmTray
            frmTray.Show()
            RunByTimer(frmTray, strTemp)

            Dim nodQuelle As TreeNode = FindNode(frmTray.trvStatus.Nodes, "Quelle")
            Assert.Equal({"Gesichert", "Als gelöscht markiert", "Ignoriert"}, Texts(nodQuelle))
            ' File nodes carry the full source path in Tag.
            Assert.Equal(Path.Combine(strSource, "a.txt"), FindNode(nodQuelle.Nodes, "Gesichert").Nodes(0).Tag)
            Assert.Equal(Path.Combine(strSource, "d.txt"), FindNode(nodQuelle.Nodes, "Als gelöscht markiert").Nodes(0).Tag)
            Assert.StartsWith("Das Verzeichnis wurde nicht gefunden", FindNode(frmTray.trvStatus.Nodes, "Allgemeine Fehler").Nodes(0).Text)
            Assert.StartsWith("Der Wechseldatenträger wurde nicht gefunden", FindNode(frmTray.trvStatus.Nodes, "Allgemeine Warnung").Nodes(0).Text)
            Assert.Equal({"Keine Änderungen festgestellt."}, Texts(FindNode(frmTray.trvStatus.Nodes, "Ruhig")))
            ' Color.Empty has alpha 0, so 255 shows that the "no changes" node was given a real
            ' colour.
            Assert.Equal(255, FindNode(frmTray.trvStatus.Nodes, "Ruhig").Nodes(0).ForeColor.A)
            Assert.Equal({"1", "1", "1", "1", "1"}, {frmTray.lblSummary_Files.Text, frmTray.lblSummary_Files_Copied.Text, frmTray.lblSummary_Files_Deleted.Text, frmTray.lblSummary_Files_Ignored.Text, frmTray.lblSummary_Errors.Text})
            ' a.txt holds the single byte "A".
            Assert.Equal("1 Bytes", frmTray.lblSummary_Data_Copied.Text)
            Assert.Equal(Color.Red, frmTray.lblSummary_Errors.ForeColor)
            Assert.StartsWith("MiniBackup (Es gab Fehler! Nächste Sicherung: ", frmTray.nicTrayIcon.Text)
            Assert.Contains("Gesichert: Quelle: a.txt", File.ReadAllText(Path.Combine(strTemp, "target", "protokoll.txt")))
        End Using
    End Sub

    <Fact>
    Public Sub AddStatusListItems_GroupsListsAndCapsSkipped()
        NewTemp()
        ' 5000 skipped entries, far above the cap the tree applies.
        Dim lstSkipped As List(Of String) = Enumerable.Range(1, 5000).Select(Function(intItem) "s" & intItem).ToList()

        Using frmTray As New frmTray
            frmTray.Show()
            ' The groups appear in a fixed order that differs from the argument order; the second
            ' list becomes "Als gelöscht markiert".
            CallPrivate(frmTray, "AddStatusListItems", "X", New List(Of String) From {"c"}, New List(Of String) From {"d"}, New List(Of String) From {"e"}, lstSkipped, New List(Of String) From {"w"})
            ' Nothing and empty lists alike leave only the "Keine Änderungen festgestellt." node.
            CallPrivate(frmTray, "AddStatusListItems", "Y", Nothing, New List(Of String), Nothing, Nothing, Nothing)

            Dim nodX As TreeNode = FindNode(frmTray.trvStatus.Nodes, "X")
            Assert.Equal({"Fehler", "Warnungen", "Gesichert", "Als gelöscht markiert", "Ignoriert"}, Texts(nodX))
            ' The 5000 skipped entries are cut down to 1001 child nodes.
            Assert.Equal(1001, FindNode(nodX.Nodes, "Ignoriert").Nodes.Count)
            ' Error entries carry no Tag; only the deleted entry holds its text as Tag.
            Assert.Null(FindNode(nodX.Nodes, "Fehler").Nodes(0).Tag)
            Assert.Equal("d", FindNode(nodX.Nodes, "Als gelöscht markiert").Nodes(0).Tag)
            Assert.Equal({"Keine Änderungen festgestellt."}, Texts(FindNode(frmTray.trvStatus.Nodes, "Y")))
        End Using
    End Sub

#End Region

#Region " Skip rule "

    <Fact>
    Public Sub TimerRun_SkipsFolderUntilTheWatcherSeesAChange()
        Dim strTemp As String = NewTemp()
        Dim strSource As String = Path.Combine(strTemp, "src")
        WriteFile(strTemp, Path.Combine("src", "a.txt"), "A")
        WriteConfig(strTemp, "r" & vbTab & strSource & vbTab & "Quelle")

        Using frmTray As New frmTray
            frmTray.Show()
            Dim datFirst As Date = Now
            RunByTimer(frmTray, strTemp)
            ' A new watcher counts as changed until 10 seconds after the run that made it.
            WaitFor(Function() Now > datFirst.AddSeconds(11), 20)
            ' Run 2 is not skipped: the new watcher's change time, 10 seconds after run 1, lies
            ' after run 1's start, so the folder is scanned and nothing is found.
            RunByTimer(frmTray, strTemp)
            Assert.Equal({"Keine Änderungen festgestellt."}, Texts(FindNode(frmTray.trvStatus.Nodes, "Quelle")))

            ' Run 3 is skipped: the last change now lies before run 2's start, and the watcher has
            ' reported nothing since.
            RunByTimer(frmTray, strTemp)
            Assert.Equal({"Das Betriebssystem hat keine Änderungen in diesem Verzeichnis gemeldet."}, Texts(FindNode(frmTray.trvStatus.Nodes, "Quelle")))
            Assert.Equal("Es wurde nur ein Teil gesichert.", frmTray.lblSummary_Files_Desc.Text)

            Dim datChange As Date = Now
            WriteFile(strTemp, Path.Combine("src", "b.txt"), "B")
            ' The run waits until the watcher has written the new change time for the source
            ' folder, otherwise it could still be skipped.
            WaitFor(Function() CType(GetPrivate(frmTray, "_dicLastChanges"), Dictionary(Of String, Date))(strSource) >= datChange)
            RunByTimer(frmTray, strTemp)
            Assert.Equal({"Gesichert"}, Texts(FindNode(frmTray.trvStatus.Nodes, "Quelle")))
        End Using
    End Sub

    <Fact>
    Public Sub BeforeDirStart_SkipsOnlyRecentUnchangedFolders()
        NewTemp()
        Dim bdrDir As New BackupDir("r" & vbTab & "/quelle")

        Using frmTray As New frmTray
            Dim dicChanges As Dictionary(Of String, Date) = CType(GetPrivate(frmTray, "_dicLastChanges"), Dictionary(Of String, Date))
            ' MethodInfo.Invoke writes ByRef results back into the argument array, so objArgs(1)
            ' holds the skip decision after the call.
            Dim fnSkip = Function(objLastChange As Object) As Boolean
                             Dim objArgs() As Object = {bdrDir, False, ""}
                             dicChanges.Clear()
                             If objLastChange IsNot Nothing Then dicChanges(bdrDir.Path) = CDate(objLastChange)
                             CallPrivate(frmTray, "_bckBackup_BeforeDirStart", objArgs)
                             Return CBool(objArgs(1))
                         End Function
            ' The previous run started 30 minutes ago.
            SetPrivate(frmTray, "_datPrevBackupStart", Now.AddMinutes(-30))

            ' Changed 1 hour ago, before that start: skipped. Changed 5 hours ago: too old to
            ' trust, so scanned. Changed 10 minutes ago, after that start: scanned. No entry:
            ' scanned.
            Assert.True(fnSkip(Now.AddHours(-1)))
            Assert.False(fnSkip(Now.AddHours(-5)))
            Assert.False(fnSkip(Now.AddMinutes(-10)))
            Assert.False(fnSkip(Nothing))
        End Using
    End Sub

#End Region

#Region " Settings, search, closing "

    <Fact>
    Public Sub ConfigButton_OpensSettingsAndBlocksRunsWhileOpen()
        Dim strTemp As String = NewTemp()
        WriteConfig(strTemp, "r" & vbTab & Path.Combine(strTemp, "src") & vbTab & "Quelle")

        Using frmTray As New frmTray
            frmTray.Show()
            frmTray.btnConfig.PerformClick()
            ' Single also checks that exactly one settings window was opened.
            Dim frmSettings As Config.frmSettings = Application.OpenForms.OfType(Of Config.frmSettings).Single()

            frmTray.btnStart.PerformClick()
            ' While settings are open, a start only adds this error and writes no log.
            Assert.Equal({"Die Konfiguration muss erst beendet werden."}, Texts(FindNode(frmTray.trvStatus.Nodes, "Allgemeine Fehler")))
            Assert.False(File.Exists(Path.Combine(strTemp, "target", "protokoll.txt")))

            frmSettings.Close()
            frmTray.btnStart.PerformClick()
            WaitFor(Function() File.Exists(Path.Combine(strTemp, "target", "protokoll.txt")))
        End Using
    End Sub

    <Fact>
    Public Sub DoubleClick_OnACopiedFileOpensSearch()
        Dim strTemp As String = NewTemp()
        Dim strFile As String = WriteFile(strTemp, Path.Combine("src", "a.txt"), "A")
        WriteConfig(strTemp, "r" & vbTab & Path.Combine(strTemp, "src") & vbTab & "Quelle")

        Using frmTray As New frmTray
            frmTray.Show()
            RunByTimer(frmTray, strTemp)
            Dim nodFile As TreeNode = FindNode(FindNode(frmTray.trvStatus.Nodes, "Quelle").Nodes, "Gesichert").Nodes(0)

            ' The handler is called directly with a click count of 2, as a double click would
            ' raise it.
            CallPrivate(frmTray, "trvStatus_NodeMouseDoubleClick", frmTray.trvStatus, New TreeNodeMouseClickEventArgs(nodFile, MouseButtons.Left, 2, 0, 0))

            Using frmSearch As Search.frmSearch = Application.OpenForms.OfType(Of Search.frmSearch).Single()
                ' The search fills its tree in the background; the file path is the third level
                ' under the first result.
                WaitFor(Function() frmSearch.trvFound.Nodes.Count > 0 AndAlso frmSearch.trvFound.Nodes(0).Nodes(0).Nodes.Count > 0)
                Assert.Equal(strFile, frmSearch.trvFound.Nodes(0).Nodes(0).Nodes(0).Text)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Mono tracks no window state without a window manager, so the remembered minimized window
    ''' is not part of this test.
    ''' </summary>
    <Fact>
    Public Sub Closing_AsksFirstAndCancelsARunningBackup()
        Dim strTemp As String = NewTemp()
        WriteBigFile(strTemp)
        WriteConfig(strTemp, "r5" & vbTab & Path.Combine(strTemp, "src") & vbTab & "Quelle")

        Using frmTray As New frmTray
            frmTray.Show()
            ' "No" answers the confirmation, so the form must stay open.
            Using dlgAnswers As New DialogAnswers("No")
                frmTray.Close()

                ' Single also checks that exactly one message box was shown.
                Assert.StartsWith("Wenn Sie das Programm beenden, wird nicht mehr regelmäßig gesichert!", dlgAnswers.Messages.Single())
            End Using
            Assert.False(frmTray.IsDisposed)
            frmTray.btnStart.PerformClick()
            WaitFor(Function() frmTray.btnStart.Text = "Sicherung abbrechen")
            ' The backup object is taken now because the form is disposed by the next close.
            Dim bckBackup As Backup = CType(GetPrivate(frmTray, "_bckBackup"), Backup)
            ' "Yes" confirms closing while the copy is running; the asserts show the close cancels
            ' the run and waits until it has stopped.
            Using New DialogAnswers("Yes")
                frmTray.Close()
            End Using
            Assert.True(frmTray.IsDisposed)
            Assert.False(bckBackup.IsRunning)
            Assert.True(bckBackup.Cancelled)
            Assert.False(File.Exists(Path.Combine(strTemp, "target", "Quelle", "groß.dat")))
        End Using
    End Sub

#End Region

End Class
