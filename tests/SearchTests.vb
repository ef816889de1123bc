Imports System.IO
Imports Search

''' <summary>
''' Search.exe (the search window and the text preview) and OpenFile.exe.
''' </summary>
Public Class SearchTests

    ''' <summary>
    ''' The search window once shown; Load searches for the test host's first argument, so its
    ''' result is waited for first.
    ''' </summary>
    Private Shared Function ShowSearch() As frmSearch
        Dim frmSearch As New frmSearch
        frmSearch.Show()
        ' The search button becomes enabled again once a search has finished; RunSearch waits on
        ' the same signal.
        WaitFor(Function() frmSearch.btnSearchPart.Enabled)
        Return frmSearch
    End Function

    ''' <summary>
    ''' Runs a search through the form and waits until its result is shown.
    ''' </summary>
    Private Shared Sub RunSearch(frmSearch As frmSearch, strSearch As String, boolPart As Boolean)
        frmSearch.StartSearch(strSearch, boolPart)
        WaitFor(Function() frmSearch.btnSearchPart.Enabled)
    End Sub

    ''' <summary>
    ''' Collects the childless nodes below nodNode depth-first, in tree order. nodNode itself is
    ''' never returned, even when it has no children.
    ''' </summary>
    Private Shared Function Leaves(nodNode As TreeNode) As List(Of TreeNode)
        Dim lstLeaves As New List(Of TreeNode)
        For Each nodChild As TreeNode In nodNode.Nodes
            If nodChild.Nodes.Count = 0 Then lstLeaves.Add(nodChild) Else lstLeaves.AddRange(Leaves(nodChild))
        Next
        Return lstLeaves
    End Function

#Region " Search "

    <Fact>
    Public Sub Search_ExactFileListsEveryVersion()
        Dim strTemp As String = NewTemp()
        Dim strOriginal As String = Path.Combine(strTemp, "src", "a.txt")
        BackupWithIncrementalSet(strTemp)

        Using frmSearch As frmSearch = ShowSearch()
            ' The open-file dialog is answered with the original path, so the button starts an
            ' exact search for every stored version of that file.
            Using New DialogAnswers(Tuple.Create(Of FileDialog, String)(frmSearch.ofdFile, strOriginal))
                frmSearch.btnSearchFile.PerformClick()
                WaitFor(Function() frmSearch.trvFound.Nodes.Count > 0)
            End Using

            ' The tree runs alias, backup chain, version, file. Under "Letzte Vollsicherung" the
            ' incremental set, named by date and time, comes first and the full backup second.
            Dim nodFull As TreeNode = frmSearch.trvFound.Nodes(0).Nodes(0)
            Assert.Equal("Quelle", frmSearch.trvFound.Nodes(0).Text)
            Assert.Equal("Letzte Vollsicherung", nodFull.Text)
            Assert.Equal("Vollsicherung", nodFull.Nodes(1).Text)
            Assert.Matches("^\d{4}-\d{2}-\d{2}, \d{2}-\d{2}$", nodFull.Nodes(0).Text)
            ' Each leaf shows the original path. Its Tag holds the stored copy, here the .gz
            ' inside the set.
            Assert.Equal({strOriginal, strOriginal}, Leaves(nodFull).Select(Function(nodLeaf) nodLeaf.Text))
            Assert.Equal(Path.Combine(strTemp, "target", "Quelle", ".Inkrementelle Sicherungen", nodFull.Nodes(0).Text, "a.txt.gz"), nodFull.Nodes(0).Nodes(0).Tag)
            Assert.Equal(String.Format("Ergebnisse für ""{0}""", strOriginal), frmSearch.lblSearching.Text)
        End Using
    End Sub

    <Fact>
    Public Sub Search_TermCapsResultsAndRejectsEmptyTerm()
        Dim strTemp As String = NewTemp()
        ' 501 files is one more than the 500 results the search shows.
        For intFile As Integer = 1 To 501
            WriteFile(strTemp, Path.Combine("src", "f" & intFile & ".txt"), "x")
        Next
        WriteConfig(strTemp, "r" & vbTab & Path.Combine(strTemp, "src") & vbTab & "Viele")
        Call New Backup().Start()

        Using frmSearch As frmSearch = ShowSearch()
            ' The search box is empty at this point, so the click is rejected as too short and the
            ' label turns red.
            frmSearch.btnSearchPart.PerformClick()
            WaitFor(Function() frmSearch.btnSearchPart.Enabled)
            Assert.Equal("Der Suchtext ist zu kurz.", frmSearch.lblSearching.Text)
            Assert.Equal(Color.Red, frmSearch.lblSearching.ForeColor)

            frmSearch.txtSearchPart.Text = "f"
            frmSearch.btnSearchPart.PerformClick()
            WaitFor(Function() frmSearch.btnSearchPart.Enabled)

            ' All 501 files match "f", but only 500 leaves appear and the label says that only the
            ' first 500 are shown.
            Assert.Equal(500, Leaves(frmSearch.trvFound.Nodes(0)).Count)
            Assert.Equal("Die ersten 500 Ergebnisse für ""f""", frmSearch.lblSearching.Text)
        End Using
    End Sub

    <Fact>
    Public Sub FindBackups_ExactAndTermModesStripSuffixesAndSkipMarkers()
        Dim strTemp As String = NewTemp()
        Dim strSource As String = Path.Combine(strTemp, "src")
        Dim strB As String = Path.Combine(strSource, "sub", "b.txt")
        Dim staStatus As Status = Nothing
        BackupWithIncrementalSet(strTemp)

        ' b.txt is a .gz copy in the full backup and a marker in the set.
        Dim lstExact As List(Of Common.FileBackup) = Common.FindBackups(strB, False, 500, staStatus)
        ' False searches for one exact original path and True for a term within file names. 500
        ' caps the results, and staStatus receives the outcome.
        Dim lstTerm As List(Of Common.FileBackup) = Common.FindBackups("b.tx", True, 500, staStatus)

        ' Replacing target/Quelle with src maps the stored path back onto the source. The single
        ' exact hit is therefore b.txt's .gz copy, and the set's marker is skipped.
        Assert.Equal(strB & ".gz", lstExact.Single().Path.Replace(Path.Combine("target", "Quelle"), "src"))
        Assert.Equal(strB, lstTerm.Single().OriginalPath)
        Assert.False(lstTerm.Single().IsIncremental)
        ' a.txt has one copy in the full backup and one in the set. A cap of 1 stops the term
        ' search at one hit.
        Assert.Equal(2, Common.FindBackups(Path.Combine(strSource, "a.txt"), False, 500, staStatus).Count)
        Assert.Equal(1, Common.FindBackups("txt", True, 1, staStatus).Count)

        ' An empty term and a term containing a NUL character are both refused through staStatus
        ' rather than searched.
        Common.FindBackups("", True, 500, staStatus)
        Assert.Equal("Der Suchtext ist zu kurz.", staStatus.Message)
        Common.FindBackups("a" & ChrW(0), True, 500, staStatus)
        Assert.StartsWith("Der Suchtext enthält Zeichen, die in Dateinamen nicht erlaubt sind", staStatus.Message)
    End Sub

    <Fact>
    Public Sub FindBackups_ExactFindsARenamedDeletedCopy()
        Dim strTemp As String = NewTemp()
        Dim strOriginal As String = WriteFile(strTemp, Path.Combine("src", "a.txt"), "A")
        WriteConfig(strTemp, "rx" & vbTab & Path.Combine(strTemp, "src") & vbTab & "Voll")
        Call New Backup().Start()
        File.Delete(strOriginal)
        Call New Backup().Start()

        ' The copy renamed with the deletion suffix still counts as a backup of the original path.
        Dim fbkFound As Common.FileBackup = Common.FindBackups(strOriginal, False).Single()

        Assert.Equal(Path.Combine(strTemp, "target", "Voll", "a.txt.Im_Quellverzeichnis_gelöscht"), fbkFound.Path)
        Assert.True(File.Exists(fbkFound.Path))
    End Sub

#End Region

#Region " Restore "

    <Fact>
    Public Sub Restore_OneFileAndSeveralOfOneVersion()
        Dim strTemp As String = NewTemp()
        Dim strSaveAs As String = Path.Combine(strTemp, "einzeln.txt")
        Dim strDir As String = Path.Combine(strTemp, "mehrere")
        BackupWithIncrementalSet(strTemp)

        Using frmSearch As frmSearch = ShowSearch()
            RunSearch(frmSearch, "txt", True)
            ' Nodes(0).Nodes(0).Nodes(1) is the full-backup version under "Letzte Vollsicherung".
            Dim nodFull As TreeNode = frmSearch.trvFound.Nodes(0).Nodes(0).Nodes(1)

            ' With a file node selected, the button restores one file through the save dialog.
            ' With a version node selected, it restores all of that version's files into a chosen
            ' folder, keeping subfolders.
            frmSearch.trvFound.SelectedNode = nodFull.Nodes(0)
            Assert.Equal("Datei wiederherstellen", frmSearch.btnRestore.Text)
            Using dlgAnswers As New DialogAnswers(Tuple.Create(Of FileDialog, String)(frmSearch.sfdRestore, strSaveAs), "OK")
                frmSearch.btnRestore.PerformClick()
                Assert.Equal("Die Wiederherstellung war erfolgreich.", dlgAnswers.Messages.Single())
            End Using

            frmSearch.trvFound.SelectedNode = nodFull
            Assert.Equal("Dateien wiederherstellen", frmSearch.btnRestore.Text)
            frmSearch.fbdDir.SelectedPath = strDir
            Using New DialogAnswers(frmSearch.fbdDir, "OK")
                frmSearch.btnRestore.PerformClick()
            End Using
        End Using

        ' The single restored file gets the backup's content and its stored last write time back.
        Assert.Equal("alt", File.ReadAllText(strSaveAs))
        Assert.Equal(New Date(2020, 1, 1), File.GetLastWriteTime(strSaveAs))
        Assert.Equal("alt", File.ReadAllText(Path.Combine(strDir, "a.txt")))
        Assert.Equal("B", File.ReadAllText(Path.Combine(strDir, "sub", "b.txt")))
    End Sub

    <Fact>
    Public Sub Restore_UnpacksOnlyAddedSuffixAndReportsWrongChecksum()
        Dim strTemp As String = NewTemp()
        Dim strSource As String = Path.Combine(strTemp, "src")
        Dim strTarget As String = Path.Combine(strTemp, "target", "Quelle")
        ' A source file already ends in .gz and has fixed bytes. Restoring must return exactly
        ' these bytes, because only the suffix that the backup itself added is stripped.
        Dim bytPacked() As Byte = {31, 139, 8, 0, 0, 0, 0, 0}
        File.WriteAllBytes(Path.Combine(strSource, "archiv.gz"), bytPacked)
        WriteFile(strTemp, Path.Combine("src", "c.txt"), "C")
        WriteConfig(strTemp, "rz5" & vbTab & strSource & vbTab & "Quelle")
        Call New Backup().Start()
        ' Each checksum line ends in a space and the file name. Only c.txt's recorded hash is
        ' replaced, so that its restore check fails.
        File.WriteAllLines(Path.Combine(strTarget, ".Priterex_MiniBackup_Prüfsummen.dat"), File.ReadAllLines(Path.Combine(strTarget, ".Priterex_MiniBackup_Prüfsummen.dat")).Select(Function(strLine) If(strLine.EndsWith(" c.txt"), New String("0"c, 32) & " c.txt", strLine)))

        Using frmSearch As frmSearch = ShowSearch()
            ' The source folder is searched as a term. Nodes(0).Nodes(0) is then a version node,
            ' which is restored into the folder zurück.
            RunSearch(frmSearch, strSource, True)
            frmSearch.fbdDir.SelectedPath = Path.Combine(strTemp, "zurück")
            frmSearch.trvFound.SelectedNode = frmSearch.trvFound.Nodes(0).Nodes(0)
            Using dlgAnswers As New DialogAnswers(frmSearch.fbdDir, "OK")
                frmSearch.btnRestore.PerformClick()

                Assert.StartsWith("Die Datei wurde wiederhergestellt, aber die Prüfsumme ist falsch", dlgAnswers.Messages.Single())
            End Using
        End Using

        ' Despite the wrong checksum, both files are written: the archive byte for byte and c.txt
        ' unpacked.
        Assert.Equal(bytPacked, File.ReadAllBytes(Path.Combine(strTemp, "zurück", "archiv.gz")))
        Assert.Equal("C", File.ReadAllText(Path.Combine(strTemp, "zurück", "c.txt")))
    End Sub

    ''' <summary>
    ''' Mono raises no ItemClicked for PerformClick on a closed context menu, so the form's handler
    ''' gets the click as the menu would hand it on.
    ''' </summary>
    Private Shared Sub ClickMenu(frmSearch As frmSearch, tmiItem As ToolStripItem)
        CallPrivate(frmSearch, "cmsOpen_ItemClicked", frmSearch.cmsOpen, New ToolStripItemClickedEventArgs(tmiItem))
    End Sub

    <Fact>
    Public Sub ContextMenu_OpensTextAndRestoresOverOriginal()
        Dim strTemp As String = NewTemp()
        Dim strOriginal As String = Path.Combine(strTemp, "src", "a.txt")
        Dim strShown As String = Nothing
        BackupWithIncrementalSet(strTemp)

        Using frmSearch As frmSearch = ShowSearch()
            RunSearch(frmSearch, strOriginal, False)
            frmSearch.trvFound.SelectedNode = frmSearch.trvFound.Nodes(0).Nodes(0).Nodes(1).Nodes(0)

            ' The callback sees each form that opens. It keeps the text of a text preview and
            ' returns True only for that form.
            Using New DialogAnswers(New Func(Of Form, Boolean)(Function(frmOpen)
                                                                  strShown = If(TypeOf frmOpen Is frmTextPreview, CType(frmOpen, frmTextPreview).txtText.Text, Nothing)
                                                                  Return strShown IsNot Nothing
                                                              End Function))
                ClickMenu(frmSearch, frmSearch.tmiOpenText)
            End Using
            Using dlgAnswers As New DialogAnswers("OK", "OK")
                ' Saving over the original first asks for confirmation and then reports success,
                ' so both dialogs are answered OK.
                ClickMenu(frmSearch, frmSearch.tmiSaveOriginal)

                Assert.Equal({"Möchten Sie die aktuelle Version wirklich überschreiben?", "Die Datei wurde wiederhergestellt."}, dlgAnswers.Messages)
            End Using

            ' A damaged copy that cannot be unpacked leaves the original alone.
            File.WriteAllText(Path.Combine(strTemp, "target", "Quelle", "a.txt.gz"), "kaputt")
            ' Exactly one message is expected here, and it must be the restore error.
            Using dlgAnswers As New DialogAnswers("OK")
                ClickMenu(frmSearch, frmSearch.tmiSaveOriginal)

                Assert.StartsWith("Fehler beim Wiederherstellen von", dlgAnswers.Messages.Single())
            End Using
        End Using

        ' The preview shows the file's text followed by a line break after the last line.
        Assert.Equal("alt" & Environment.NewLine, strShown)
        Assert.Equal("alt", File.ReadAllText(strOriginal))
    End Sub

#End Region

#Region " Text preview "

    Private Shared Sub PressEnterInSearch(frmText As frmTextPreview)
        ' The handler is called directly with Enter, as the key release in the search box would
        ' trigger it.
        CallPrivate(frmText, "txtSearch_KeyUp", frmText.txtSearch, New KeyEventArgs(Keys.Enter))
    End Sub

    <Fact>
    Public Sub TextPreview_PagesSearchesAndWraps()
        Dim strTemp As String = NewTemp()
        Dim strFile As String = Path.Combine(strTemp, "lang.txt")
        ' 25000 lines exceed the 10000 shown per page, so the range label and the page scroll bar
        ' appear.
        File.WriteAllLines(strFile, Enumerable.Range(1, 25000).Select(Function(intLine) "Zeile " & intLine))

        Using frmText As New frmTextPreview
            frmText.Init(strFile, "lang.txt")
            frmText.Show()

            Assert.Equal("Angezeigt wird Zeile 1 bis 10000 von insgesamt 25000.", frmText.lblRange.Text)
            Assert.True(frmText.vscRegion.Visible)
            frmText.txtSearch.Text = "Zeile 99\d\d$"
            PressEnterInSearch(frmText)
            Assert.Equal("Zeile 9900", frmText.txtText.SelectedText)
            PressEnterInSearch(frmText)
            Assert.Equal("Zeile 9901", frmText.txtText.SelectedText)

            frmText.vscRegion.Value = 10000

            Assert.Equal("Angezeigt wird Zeile 10001 bis 20000 von insgesamt 25000.", frmText.lblRange.Text)
            Assert.StartsWith("Zeile 10001" & Environment.NewLine, frmText.txtText.Text)
            frmText.chkWrap.Checked = True
            Assert.True(frmText.txtText.WordWrap)
        End Using
    End Sub

    <Fact>
    Public Sub TextPreview_DecodesWithTheChosenEncoding()
        Dim strTemp As String = NewTemp()
        Dim strFile As String = WriteFile(strTemp, "grüße.txt", "Grüße")

        Using frmText As New frmTextPreview
            frmText.Init(strFile, "grüße.txt")
            frmText.Show()
            Assert.Equal("Grüße" & Environment.NewLine, frmText.txtText.Text)

            frmText.cboEncoding.SelectedItem = "iso-8859-1"

            ' Read as iso-8859-1, each two-byte UTF-8 letter becomes two characters. For a file
            ' this short the range label stays hidden.
            Assert.Equal("GrÃ¼Ã" & ChrW(&H9F) & "e" & Environment.NewLine, frmText.txtText.Text)
            Assert.False(frmText.lblRange.Visible)
        End Using
    End Sub

#End Region

#Region " OpenFile "

    <Fact>
    Public Sub OpenFile_EndsWithoutFileAndWhenNothingOpensIt()
        Dim strTemp As String = NewTemp()
        Dim strFile As String = WriteFile(strTemp, "temp.txt", "T")

        ' OpenFile must end within 20 seconds each time: with no argument, with a missing file,
        ' and with an existing file.
        For Each strArgs As String In {"", """" & Path.Combine(strTemp, "fehlt.txt") & """", """" & strFile & """"}
            Using prcOpen As Process = Process.Start(New ProcessStartInfo("mono", "OpenFile.exe " & strArgs) With {.WorkingDirectory = ProgramDir, .UseShellExecute = False})
                Assert.True(prcOpen.WaitForExit(20000), strArgs)
            End Using
        Next
    End Sub

    <Fact>
    Public Sub OpenFile_DeletesFileOnceItsProgramEndsAndEndsIfItIsGone()
        Dim strTemp As String = NewTemp()
        ' An executable temp file is its own program: the first ends at once, the second removes
        ' itself first.
        For Each strScript As String In {"exit 0", "rm ""$0"""}
            ' The script is made executable so that opening it runs it.
            Dim strFile As String = WriteFile(strTemp, "temp.sh", "#!/bin/sh" & vbLf & strScript & vbLf)
            Process.Start("chmod", "+x """ & strFile & """").WaitForExit()
            Using prcOpen As Process = Process.Start(New ProcessStartInfo("mono", "OpenFile.exe """ & strFile & """") With {.WorkingDirectory = ProgramDir, .UseShellExecute = False})
                Dim boolEnded As Boolean = prcOpen.WaitForExit(20000)
                ' A process that does not end is killed so it cannot outlive the test.
                If Not boolEnded Then prcOpen.Kill()
                Assert.True(boolEnded, strScript)
            End Using
            ' In both cases the temp file must be gone once OpenFile has ended.
            Assert.False(File.Exists(strFile))
        Next
    End Sub

#End Region

End Class
