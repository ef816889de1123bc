Imports System.IO
Imports ICSharpCode.SharpZipLib.GZip

''' <summary>
''' MiniBackup.exe and the backup engine it starts.
''' </summary>
Public Class MiniBackupTests

#Region " Jobs "

    ''' <summary>
    ''' The help text must name the -hideskipped parameter and explain the configuration file. The
    ''' missing target-directory line shows that -help returns before any backup starts.
    ''' </summary>
    <Fact>
    Public Sub Help_PrintsParametersAndConfigHelp()
        NewTemp()

        Dim strOut As String = RunMiniBackup("-help")

        Assert.Contains("-hideskipped", strOut)
        Assert.Contains("Konfigurationsdatei", strOut)
        Assert.DoesNotContain("Die Sicherung wird erstellt in:", strOut)
    End Sub

    <Fact>
    Public Sub Run_CopiesFilesPrintsAndSavesLog()
        Dim strTemp As String = NewTemp()
        Dim strSource As String = Path.Combine(strTemp, "src")
        Dim strLog As String = Path.Combine(strTemp, "log.txt")
        WriteFile(strTemp, Path.Combine("src", "a.txt"), "Inhalt A")
        WriteFile(strTemp, Path.Combine("src", "sub", "b.txt"), "Inhalt B")
        ' Each config line is tab-separated: flags, source directory, then alias. With flag r,
        ' sub/b.txt is copied as well, which matches the "mit allen Unterverzeichnissen" line. The
        ' alias Quelle names the folder created under target.
        WriteConfig(strTemp, "r" & vbTab & strSource & vbTab & "Quelle")

        ' The log path is quoted so that a temp directory containing spaces stays one argument.
        ' The same "Gesichert" line must appear both on stdout and in the log file.
        Dim strOut As String = RunMiniBackup("-autoquit -log """ & strLog & """")

        Assert.Equal("Inhalt B", File.ReadAllText(Path.Combine(strTemp, "target", "Quelle", "sub", "b.txt")))
        Assert.Contains("Gesichert: Quelle: a.txt", strOut)
        Assert.Contains("Sichern von Quelle (" & strSource & ") mit allen Unterverzeichnissen.", strOut)
        Assert.Contains("Fertig!", strOut)
        Assert.Contains("Gesichert: Quelle: a.txt", File.ReadAllText(strLog))
    End Sub

    <Fact>
    Public Sub Run_QuietHideSkippedStderrAndDefaultLog()
        Dim strTemp As String = NewTemp()
        Dim strSource As String = Path.Combine(strTemp, "src")
        Dim strStdErr As String = Nothing
        WriteFile(strTemp, Path.Combine("src", "a.txt"), "A")
        WriteFile(strTemp, Path.Combine("src", "b.tmp"), "B")
        ' The fifth field of the first line excludes .tmp files. The second line points at a
        ' directory that does not exist, so every run with this config reports one error.
        WriteConfig(strTemp, "rx" & vbTab & strSource & vbTab & "Quelle" & vbTab & vbTab & ".tmp",
                    "r" & vbTab & Path.Combine(strTemp, "fehlt"))
        ' The first run stores a.txt. Deleting the original afterwards gives the second run a
        ' deletion to mark, and -quiet must suppress that message.
        RunMiniBackup("-autoquit")
        File.Delete(Path.Combine(strSource, "a.txt"))

        ' -hideskipped drops the "Übersprungen" lines and -stderr sends the error to the error
        ' stream. -log without a path writes protokoll.txt into the target directory, prefixed
        ' with FEHLER.
        Dim strOut As String = RunMiniBackup("-autoquit -quiet -hideskipped -stderr -log", strStdErr)

        Assert.DoesNotContain("Als gelöscht markiert: Quelle", strOut)
        Assert.DoesNotContain("Übersprungen:", strOut)
        Assert.Contains("Das Verzeichnis wurde nicht gefunden", strStdErr)
        Assert.Contains("FEHLER: Das Verzeichnis wurde nicht gefunden", File.ReadAllText(Path.Combine(strTemp, "target", "protokoll.txt")))
    End Sub

    <Fact>
    Public Sub Run_WithoutAutoquitWaitsForEnter()
        Dim strTemp As String = NewTemp()
        WriteConfig(strTemp, "r" & vbTab & Path.Combine(strTemp, "src"))
        ' Without -autoquit the program waits for Enter after finishing. Standard input is
        ' therefore redirected so the test can send that Enter.
        Dim psiStart As New ProcessStartInfo("mono", "MiniBackup.exe") With {
            .WorkingDirectory = ProgramDir, .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardInput = True}

        Using prcBackup As Process = Process.Start(psiStart)
            ' Output is read up to the "Fertig!" line. The process must still be running 1.5
            ' seconds later and must end within 10 seconds once an empty line arrives on stdin.
            Do Until prcBackup.StandardOutput.ReadLine().StartsWith("Fertig!")
            Loop
            Assert.False(prcBackup.WaitForExit(1500))
            prcBackup.StandardInput.WriteLine()
            Assert.True(prcBackup.WaitForExit(10000))
        End Using
    End Sub

#End Region

#Region " Summary, Status, ProgressStream "

    <Fact>
    Public Sub Start_CountsFilesBytesIgnoredAndDeleted()
        Dim strTemp As String = NewTemp()
        Dim strSource As String = Path.Combine(strTemp, "src")
        WriteFile(strTemp, Path.Combine("src", "a.txt"), "12345")
        WriteFile(strTemp, Path.Combine("src", "b.txt"), "1234567890")
        WriteFile(strTemp, Path.Combine("src", "c.tmp"), "x")
        ' a.txt holds 5 bytes and b.txt holds 10, and both are copied. c.tmp is excluded by the
        ' .tmp list and counted in Files_Ignored instead.
        WriteConfig(strTemp, "rx" & vbTab & strSource & vbTab & "Quelle" & vbTab & vbTab & ".tmp")

        Dim sumFirst As Summary = New Backup().Start()

        Assert.Equal(2, sumFirst.Files_Copied)
        ' 5 + 10 bytes give 15. Without a compression flag the uncompressed count matches the
        ' copied count and the saving is 0 percent.
        Assert.Equal(15, sumFirst.Bytes_Copied)
        Assert.Equal(15, sumFirst.Bytes_Copied_Uncompressed)
        Assert.Equal(0.0, sumFirst.Percent_SavedByCompression)
        Assert.Equal(1, sumFirst.Files_Ignored)
        Assert.Equal(0, sumFirst.Errors)
        Assert.False(sumFirst.TargetMissing)
        ' Date_Stop has moved away from its default value, so the run recorded its end.
        Assert.NotEqual(Date.MinValue, sumFirst.Date_Stop)

        ' After b.txt is deleted, the next run keeps its copy under the deletion suffix instead of
        ' removing it, and counts it in Files_Deleted.
        File.Delete(Path.Combine(strSource, "b.txt"))
        Dim sumSecond As Summary = New Backup().Start()

        Assert.Equal(0, sumSecond.Files_Copied)
        Assert.Equal(1, sumSecond.Files_Deleted)
        Assert.True(File.Exists(Path.Combine(strTemp, "target", "Quelle", "b.txt.Im_Quellverzeichnis_gelöscht")))

        ' b.txt is recreated with the same content and with the marker's write time. The next run
        ' then gives the marked copy its own name back, so nothing is copied yet b.txt exists in
        ' the target again.
        File.WriteAllText(Path.Combine(strSource, "b.txt"), "1234567890")
        File.SetLastWriteTimeUtc(Path.Combine(strSource, "b.txt"), File.GetLastWriteTimeUtc(Path.Combine(strTemp, "target", "Quelle", "b.txt.Im_Quellverzeichnis_gelöscht")))
        Assert.Equal(0, New Backup().Start().Files_Copied)
        Assert.True(File.Exists(Path.Combine(strTemp, "target", "Quelle", "b.txt")))
    End Sub

    <Fact>
    Public Sub Start_MissingSourceIsErrorRemovableOnlyWarning()
        Dim strTemp As String = NewTemp()
        ' A missing source with flag r is an error. A missing source with flag W is treated as a
        ' removable drive and gives only a warning, so Summary.Errors stays at 1.
        WriteConfig(strTemp, "r" & vbTab & Path.Combine(strTemp, "fehlt") & vbTab & "Weg", "W" & vbTab & Path.Combine(strTemp, "usb") & vbTab & "Stick")
        Dim bckBackup As New Backup
        Dim lstStatus As New List(Of Status)
        ' Both events feed one list, so the asserts also check that the error for the first config
        ' line arrives before the warning for the second.
        AddHandler bckBackup.Error, Sub(staStatus As Status) lstStatus.Add(staStatus)
        AddHandler bckBackup.Warning, Sub(staStatus As Status) lstStatus.Add(staStatus)

        Dim sumSummary As Summary = bckBackup.Start()

        Assert.Equal(1, sumSummary.Errors)
        Assert.True(bckBackup.HasError)
        Assert.True(lstStatus(0).IsError)
        Assert.Contains("Das Verzeichnis wurde nicht gefunden", lstStatus(0).Message)
        Assert.True(lstStatus(1).IsWarning)
        Assert.Contains("Der Wechseldatenträger wurde nicht gefunden", lstStatus(1).Message)
    End Sub

    <Fact>
    Public Sub Start_GZipWithMD5_StoresChecksumsAndReportsProgress()
        Dim strTemp As String = NewTemp()
        Dim strSource As String = Path.Combine(strTemp, "src")
        Dim bytData() As Byte = WriteBigFile(strTemp)
        Dim lstProgress As New List(Of Double)
        ' Flag z stores a gzip-compressed copy with a .gz suffix, and flag 5 records MD5 checksums
        ' in the target folder.
        WriteConfig(strTemp, "rz5" & vbTab & strSource & vbTab & "Quelle")
        Dim bckBackup As New Backup
        AddHandler bckBackup.FileProgress, Sub(strMessage As String, lngCopied As Long, lngTotal As Long, dblProgress As Double, dblBytesPerSecond As Double)
                                                ' Progress events for other files are dropped; the
                                                ' big file is recognised by its total length.
                                                If lngTotal = bytData.Length Then lstProgress.Add(dblProgress)
                                            End Sub

        Dim sumSummary As Summary = bckBackup.Start()

        Dim strStored As String = Path.Combine(strTemp, "target", "Quelle", "groß.dat.gz")
        ' The checksum list is keyed by file name. It holds the source's hash under the original
        ' name and the stored file's hash under the .gz name.
        Dim dicHashes As Dictionary(Of String, String) = Common.GetHashes(Path.GetDirectoryName(strStored))
        Using stmSource As New MemoryStream(bytData)
            Assert.Equal(Common.ComputeMD5(stmSource), dicHashes("groß.dat"))
        End Using
        Using stmStored As Stream = File.OpenRead(strStored)
            Assert.Equal(Common.ComputeMD5(stmStored), dicHashes("groß.dat.gz"))
        End Using
        ' Unpacking the stored copy must reproduce the source bytes exactly.
        Using stmUnpacked As New MemoryStream, stmZip As New GZipInputStream(File.OpenRead(strStored))
            stmZip.CopyTo(stmUnpacked)
            Assert.Equal(bytData, stmUnpacked.ToArray())
        End Using
        ' Bytes_Copied_Compressed equals the .gz file's size on disk. Progress must pass through
        ' at least one value strictly between 0 and 1 and end at exactly 1.
        Assert.Equal(New FileInfo(strStored).Length, sumSummary.Bytes_Copied_Compressed)
        Assert.True(sumSummary.Percent_SavedByCompression > 90)
        Assert.Contains(lstProgress, Function(dblProgress) dblProgress > 0 AndAlso dblProgress < 1)
        Assert.Equal(1.0, lstProgress.Last())
    End Sub

#End Region

#Region " Backup rules "

    <Fact>
    Public Sub Start_FlagsListsAndAliasDecideWhatGoesWhere()
        Dim strTemp As String = NewTemp()
        Dim strSource As String = Path.Combine(strTemp, "src")
        Dim strTarget As String = Path.Combine(strTemp, "target")
        For Each strFile As String In {"a.txt", "b.doc", ".h.txt", Path.Combine(".hd", "x.txt"), Path.Combine("sub", "c.txt"), Path.Combine("temp", "t.txt")}
            WriteFile(strTemp, Path.Combine("src", strFile), strFile)
        Next
        ' The first line (flags rV) writes to alias Mit/Alias and excludes the temp folder. The
        ' second line (flag v, empty alias, .txt in the fifth field) backs up the same source a
        ' second time.
        WriteConfig(strTemp, "rV" & vbTab & strSource & vbTab & "Mit/Alias" & vbTab & vbTab & "temp",
                    "v" & vbTab & strSource & vbTab & vbTab & ".txt")

        Call New Backup().Start()

        ' The slash is dropped from the alias. The dot-named .h.txt and .hd entries are left out,
        ' and so is temp/t.txt.
        Assert.Equal({"a.txt", "b.doc", Path.Combine("sub", "c.txt")}, ListFiles(Path.Combine(strTarget, "MitAlias")))
        ' Without an alias, the target folder is the source path minus its leading separator. Only
        ' the top-level a.txt is expected there, so sub/c.txt is not included.
        Assert.Equal({"a.txt"}, ListFiles(Path.Combine(strTarget, strSource.TrimStart(Path.DirectorySeparatorChar))))
    End Sub

    <Fact>
    Public Sub Check_MethodsCompareDateSizeAndArchiveBit()
        Dim strTemp As String = NewTemp()
        Dim strSource As String = WriteFile(strTemp, "quelle.txt", "12345")
        Dim strTarget As String = WriteFile(strTemp, "ziel.txt", "12345")
        Dim datBase As New Date(2020, 1, 1, 12, 0, 0, DateTimeKind.Utc)
        ' Check returns True when a copy is due. Each call moves the source's write time relative
        ' to the target, whose time stays at datBase.
        Dim fnCheck = Function(strFlags As String, intSourceSeconds As Integer) As Boolean
                          File.SetLastWriteTimeUtc(strSource, datBase.AddSeconds(intSourceSeconds))
                          Return New BackupDir(strFlags & vbTab & strTemp).Check(strSource, strTarget)
                      End Function
        File.SetLastWriteTimeUtc(strTarget, datBase)

        ' Flag r ignores a 2-second difference and an exact one-hour difference, but copies when
        ' the source is 10 seconds older. Flag d copies only a newer source, D also copies an
        ' older one, and s compares size alone.
        Assert.False(fnCheck("r", 2))
        Assert.True(fnCheck("r", -10))
        Assert.False(fnCheck("r", 3600))
        Assert.True(fnCheck("d", 10))
        Assert.False(fnCheck("d", -10))
        Assert.True(fnCheck("D", -10))
        Assert.False(fnCheck("s", 10))
        ' Mono keeps no archive bit, so an existing copy is never replaced by a or A.
        Assert.False(fnCheck("a", 10))
        Assert.False(fnCheck("A", 10))
        ' A target that does not exist is always due, even with flag a.
        Assert.True(New BackupDir("a" & vbTab & strTemp).Check(strSource, strTarget & ".fehlt"))
        File.WriteAllText(strTarget, "123")
        File.SetLastWriteTimeUtc(strTarget, datBase)
        ' After the target is cut to 3 bytes, s and r see the size change. rz does not, and D at
        ' equal times stays False.
        Assert.True(fnCheck("s", 0))
        Assert.True(fnCheck("r", 0))
        Assert.False(fnCheck("rz", 0))
        Assert.False(fnCheck("D", 0))
    End Sub

    <Fact>
    Public Sub Start_HistoryFlagsWriteWeekAndMonthRestorePoints()
        Dim strTemp As String = NewTemp()
        Dim strSource As String = Path.Combine(strTemp, "src")
        Dim strTarget As String = Path.Combine(strTemp, "target")
        WriteFile(strTemp, Path.Combine("src", "a.txt"), "A")
        ' Flag h keeps a weekly restore point and H a monthly one; the third line sets both flags.
        WriteConfig(strTemp, "h" & vbTab & strSource & vbTab & "Woche", "H" & vbTab & strSource & vbTab & "Monat", "hH" & vbTab & strSource & vbTab & "Beide")

        Call New Backup().Start()

        Dim lstWeek As List(Of BackupDir.RestorePoint) = New BackupDir("h" & vbTab & strSource & vbTab & "Woche").GetRestorePoints(strTarget)
        Dim lstMonth As List(Of BackupDir.RestorePoint) = New BackupDir("H" & vbTab & strSource & vbTab & "Monat").GetRestorePoints(strTarget)
        ' The week point is named as year plus calendar week and the month point as today's
        ' yyyy-MM. With both flags set, only the week folder appears.
        Assert.Matches("^\d{4} - KW \d{2}$", lstWeek.Single().Name)
        Assert.Equal(Now.ToString("yyyy-MM"), lstMonth.Single().Name)
        Assert.True(File.Exists(Path.Combine(lstMonth.Single().Path, "a.txt")))
        Assert.Equal({lstWeek.Single().Name}, Directory.GetDirectories(Path.Combine(strTarget, "Beide")).Select(Function(strDir) Path.GetFileName(strDir)))
    End Sub

    <Fact>
    Public Sub Start_IncrementalSetsMarkersAndArchive()
        Dim strTemp As String = NewTemp()
        Dim strSource As String = Path.Combine(strTemp, "src")
        Dim strBackup As String = Path.Combine(strTemp, "target", "Inkr")
        Dim strSets As String = Path.Combine(strBackup, ".Inkrementelle Sicherungen")
        WriteFile(strTemp, Path.Combine("src", "a.txt"), "1")
        WriteFile(strTemp, Path.Combine("src", "sub", "b.txt"), "1")
        WriteFile(strTemp, Path.Combine("src", "sub", "c.txt"), "1")
        ' Flag i makes the backup incremental. The first run writes a plain full copy and creates
        ' no set folder.
        WriteConfig(strTemp, "rix" & vbTab & strSource & vbTab & "Inkr")
        Call New Backup().Start()
        Assert.False(Directory.Exists(strSets))
        ' A planted older set holds sub/b.txt, so the test can see what happens to an earlier
        ' version when that file changes again.
        WriteFile(strBackup, Path.Combine(".Inkrementelle Sicherungen", "2000-01-01, 00-00", "sub", "b.txt"), "0")
        WriteFile(strTemp, Path.Combine("src", "sub", "b.txt"), "22")
        File.Delete(Path.Combine(strSource, "sub", "c.txt"))

        Dim sumSecond As Summary = New Backup().Start()

        ' The new set is named after Date_Start to the minute. It holds only the changed b.txt and
        ' a marker for the deleted c.txt.
        Dim strSet As String = Path.Combine(strSets, sumSecond.Date_Start.ToString("yyyy-MM-dd, HH-mm"))
        Assert.Equal({Path.Combine("sub", "b.txt"), Path.Combine("sub", "c.txt.Im_Quellverzeichnis_gelöscht")}, ListFiles(strSet))
        ' A deletion marker inside a set is a small file containing this fixed text instead of the
        ' file's content.
        Assert.Equal("Priterex MiniBackup Loeschmarker", File.ReadAllText(Path.Combine(strSet, "sub", "c.txt.Im_Quellverzeichnis_gelöscht")))
        ' The older set's copy of the same path is moved into .Archiv below the sets folder, under
        ' its own set name.
        Assert.True(File.Exists(Path.Combine(strSets, ".Archiv", "2000-01-01, 00-00", "sub", "b.txt")))
        ' GetLatestBackup resolves the relative path to the copy in the newest set. A third run
        ' with no changes copies nothing.
        Assert.Equal(Path.Combine(strSet, "sub", "b.txt"), New BackupDir("rix" & vbTab & strSource & vbTab & "Inkr").GetLatestBackup(Path.Combine(strTemp, "target"), Path.Combine("sub", "b.txt")))
        Assert.Equal(0, New Backup().Start().Files_Copied)
    End Sub

    <Fact>
    Public Sub Start_MD5MismatchIsReportedAndCopyDeleted()
        Dim strTemp As String = NewTemp()
        Dim strStored As String = Path.Combine(strTemp, "target", "Quelle", "groß.dat")
        Dim boolBroken As Boolean = False
        WriteBigFile(strTemp)
        WriteConfig(strTemp, "r5" & vbTab & Path.Combine(strTemp, "src") & vbTab & "Quelle")
        Dim bckBackup As New Backup
        ' Halfway through the copy another file takes the place of the one being written.
        AddHandler bckBackup.FileProgress, Sub(strMessage As String, lngCopied As Long, lngTotal As Long, dblProgress As Double, dblBytesPerSecond As Double)
                                                ' boolBroken limits the swap to the first mid-copy
                                                ' progress event.
                                                If Not boolBroken AndAlso dblProgress > 0 AndAlso dblProgress < 1 Then
                                                    boolBroken = True
                                                    ' mv keeps the backup's open handle writing to the
                                                    ' renamed file. The original path then holds
                                                    ' different content, and the MD5 check after the
                                                    ' copy fails.
                                                    Process.Start("sh", "-c ""mv '" & strStored & "' '" & strStored & ".alt' && echo kaputt > '" & strStored & "'""").WaitForExit()
                                                End If
                                            End Sub

        Dim sumSummary As Summary = bckBackup.Start()

        ' The mismatch is logged, the copy at the stored path is removed, and the file is not
        ' counted as copied.
        Assert.Contains("Die Sicherung entsprach nicht dem Original und wurde gelöscht", bckBackup.Log)
        Assert.False(File.Exists(strStored))
        Assert.Equal(0, sumSummary.Files_Copied)
    End Sub

    <Fact>
    Public Sub Start_BZip2CopiesAreRestorable()
        Dim strTemp As String = NewTemp()
        WriteFile(strTemp, Path.Combine("src", "bild.jpg"), New String("x"c, 50000))
        WriteFile(strTemp, Path.Combine("src", "a.txt"), "Text")
        ' Flag j stores every file bzip2-compressed with a .bz2 suffix, the .jpg as well as the
        ' .txt. Flag 5 adds checksums.
        WriteConfig(strTemp, "rj5" & vbTab & Path.Combine(strTemp, "src") & vbTab & "Quelle")

        Dim sumSummary As Summary = New Backup().Start()

        For Each strFile As String In {"bild.jpg", "a.txt"}
            Using stmUnpacked As New MemoryStream, stmZip As New ICSharpCode.SharpZipLib.BZip2.BZip2InputStream(File.OpenRead(Path.Combine(strTemp, "target", "Quelle", strFile & ".bz2")))
                stmZip.CopyTo(stmUnpacked)
                Assert.Equal(File.ReadAllBytes(Path.Combine(strTemp, "src", strFile)), stmUnpacked.ToArray())
            End Using
        Next
        Assert.Equal(2, sumSummary.Files_Copied)
        Assert.Equal(0, sumSummary.Errors)
    End Sub

    <Fact>
    Public Sub Start_CancelStopsAndRemovesPartialFile()
        ' Without and with MD5 verification.
        For Each strFlags As String In {"r", "r5"}
            Dim strTemp As String = NewTemp()
            WriteBigFile(strTemp)
            WriteConfig(strTemp, strFlags & vbTab & Path.Combine(strTemp, "src") & vbTab & "Quelle")
            Dim bckBackup As New Backup
            AddHandler bckBackup.FileProgress, Sub(strMessage As String, lngCopied As Long, lngTotal As Long, dblProgress As Double, dblBytesPerSecond As Double)
                                                    ' Cancel is called from inside the progress event,
                                                    ' so the run stops partway through the big file.
                                                    If dblProgress > 0 AndAlso dblProgress < 1 Then bckBackup.Cancel()
                                                End Sub

            Dim sumSummary As Summary = bckBackup.Start()

            Assert.True(bckBackup.Cancelled)
            ' The partial copy must be gone under either flag set. Cancelling is written to the
            ' log but not counted as an error.
            Assert.False(File.Exists(Path.Combine(strTemp, "target", "Quelle", "groß.dat")), strFlags)
            Assert.Contains("ABGEBROCHEN!", bckBackup.Log)
            Assert.Equal(0, sumSummary.Errors)
        Next
    End Sub

    <Fact>
    Public Sub Start_LockOfLiveProcessRefusesStaleLockIsIgnored()
        Dim strTemp As String = NewTemp()
        Dim strLock As String = Path.Combine(strTemp, "target", "lock.dat")
        Dim strCopy As String = Path.Combine(strTemp, "target", "Quelle", "a.txt")
        WriteFile(strTemp, Path.Combine("src", "a.txt"), "A")
        WriteConfig(strTemp, "r" & vbTab & Path.Combine(strTemp, "src") & vbTab & "Quelle")
        Dim bckLocked As New Backup

        ' A running sleep process supplies a live PID for lock.dat. The backup must then refuse to
        ' write to the locked target.
        Using prcLive As Process = Process.Start(New ProcessStartInfo("sleep", "30") With {.UseShellExecute = False})
            File.WriteAllText(strLock, prcLive.Id.ToString)
            bckLocked.Start()
            prcLive.Kill()
            prcLive.WaitForExit()
        End Using
        Assert.Contains("Das Sicherungsverzeichnis ist gesperrt", bckLocked.Log)
        Assert.False(File.Exists(strCopy))

        ' Once that process is killed its PID is stale. The next run ignores the lock, copies
        ' a.txt and removes lock.dat when done.
        Call New Backup().Start()

        Assert.True(File.Exists(strCopy))
        Assert.False(File.Exists(strLock))
    End Sub

    <Fact>
    Public Sub Start_ReportsConfigurationErrors()
        Dim strTemp As String = NewTemp()
        ' Each call runs a fresh Backup and returns its log, so every step sees the current
        ' configuration files.
        Dim fnLog = Function() As String
                        Dim bckBackup As New Backup
                        bckBackup.Start()
                        Return bckBackup.Log
                    End Function

        Assert.Contains("config.dat"" wurde nicht gefunden.", fnLog())
        ' Called without lines, this creates config.dat but leaves it empty.
        WriteConfig(strTemp)
        Assert.Contains("config.dat"" ist leer.", fnLog())
        ' backupdir.dat in the program directory names the target directory. /proc cannot be
        ' written to, so that error is reported.
        File.WriteAllText(Path.Combine(ProgramDir, "backupdir.dat"), "/proc")
        Assert.Contains("In das Zielverzeichnis kann nicht geschrieben werden", fnLog())
    End Sub

#End Region

    Private Shared Function ListFiles(strDir As String) As String()
        ' Paths are made relative to strDir and sorted ordinally, so the arrays compare
        ' independently of directory order. Checksum lists are left out.
        Return Directory.GetFiles(strDir, "*", SearchOption.AllDirectories).Where(Function(strFile) Not strFile.EndsWith("Prüfsummen.dat")).Select(Function(strFile) strFile.Substring(strDir.Length + 1)).OrderBy(Function(strFile) strFile, StringComparer.Ordinal).ToArray()
    End Function

End Class
