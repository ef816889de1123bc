' A Windows Forms window that searches backups for files and restores the copies it finds. A
' search starts from a command-line argument, from a file chosen in a dialog (exact path) or from
' a typed term. The search runs on a background thread through Common.FindBackups, and the result
' is marshalled back to the UI thread with Invoke. Results are shown as a tree of backup location,
' full backup, optional incremental backup and file leaves. Each leaf's Text holds the original
' path and its Tag holds the stored backup path, which the restore, preview and overwrite actions
' all rely on.
Imports MiniBackup
Imports Delimon.Win32.IO

Public Class frmSearch
    ''' <summary>
    ''' Passed to FindBackups as the result limit; a result count that reaches it makes the label
    ''' say that only the first results are shown.
    ''' </summary>
    Private Const SEARCH_MAX As Integer = 500
    ''' <summary>
    ''' Written by StartSearch on the UI thread just before the worker starts and read by
    ''' AsyncSearch on that worker; the search controls stay disabled until SearchFinished, so their
    ''' handlers cannot overwrite these fields while a search runs.
    ''' </summary>
    Private _strSearch As String
    Private _boolPart As Boolean

    Private Sub frmSearch_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Dim strFile As String = Nothing
        ' Only the first argument is used; further arguments are ignored.
        If My.Application.CommandLineArgs.Count > 0 Then
            strFile = My.Application.CommandLineArgs(0)
        End If
        lblSearching.Text = ""

        Me.btnRestore.Text = "Keine Datei gewählt"
        Me.btnRestore.Enabled = False

        ' Shown before searching so the window exists while the worker runs, because the worker
        ' delivers its result through Me.Invoke, which needs the form's window handle.
        Me.Show()
        ' A path beginning with a drive colon, "\\" or "/" and rooted is searched as one exact file;
        ' any other argument becomes a term search. The length check keeps strFile(1) in range.
        If strFile IsNot Nothing AndAlso strFile.Length > 3 AndAlso strFile.IndexOfAny(IO.Path.GetInvalidPathChars) = -1 Then
            Dim boolPart As Boolean
            If strFile(1) = ":" OrElse strFile.StartsWith("\\") OrElse strFile.StartsWith("/") Then
                ' For example "D:\Data\a.doc" is rooted and gives an exact search (False), while
                ' "report" skips this branch and gives a term search (True).
                boolPart = Not IO.Path.IsPathRooted(strFile)
            Else
                boolPart = True
            End If
            StartSearch(strFile, boolPart)
        End If

    End Sub

    Private Sub btnSearch_Click(sender As System.Object, e As System.EventArgs) Handles btnSearchFile.Click
        ' Only a file that still exists at the chosen path is searched, always as an exact path.
        If ofdFile.ShowDialog() = DialogResult.OK Then
            Dim strPath As String = ofdFile.FileName
            If strPath.Length > 0 AndAlso File.Exists(strPath) Then
                StartSearch(strPath, False)
            End If
        End If
    End Sub

    Private Sub btnSearchPart_Click(sender As Object, e As System.EventArgs) Handles btnSearchPart.Click
        StartSearch(txtSearchPart.Text, True)
    End Sub

    Public Sub StartSearch(strSearch As String, boolPart As Boolean)
        ' The thread is only created here; it starts at the end, after the UI is reset and the
        ' shared fields are set.
        Dim thdSearch As New System.Threading.Thread(AddressOf AsyncSearch)
        lblSearching.Text = String.Format("Suche nach ""{0}""...", strSearch)
        lblSearching.ForeColor = Color.DarkBlue
        btnSearchFile.Enabled = False
        btnSearchPart.Enabled = False
        txtSearchPart.Enabled = False
        ' Old results are cleared at once, so a failed search leaves an empty tree.
        trvFound.Nodes.Clear()
        _strSearch = strSearch
        _boolPart = boolPart
        thdSearch.Start()
    End Sub

    Private Sub AsyncSearch()
        Dim sta As New Status
        ' Runs on the worker thread; sta is handed to FindBackups and checked later by
        ' SearchFinished for an error.
        Dim lstFound As List(Of Common.FileBackup) = Common.FindBackups(_strSearch, _boolPart, SEARCH_MAX, sta)
        Try
            ' Invoke runs SearchFinished on the UI thread and waits for it; an exception raised
            ' here or inside SearchFinished is swallowed and the worker simply ends.
            Me.Invoke(New DlgSearchFinished(AddressOf SearchFinished), _strSearch, lstFound, sta)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Signature matching SearchFinished so it can be passed to Invoke with its three arguments.
    ''' </summary>
    Private Delegate Sub DlgSearchFinished(strSearch As String, lstFound As List(Of Common.FileBackup), staStatus As Status)

    ''' <summary>
    ''' On error only the red message is shown; otherwise the tree is built from lstFound. Either
    ''' way the search controls are enabled again at the end.
    ''' </summary>
    Private Sub SearchFinished(strSearch As String, lstFound As List(Of Common.FileBackup), staStatus As Status)
        If staStatus IsNot Nothing AndAlso staStatus.IsError Then
            lblSearching.Text = staStatus.Message
            lblSearching.ForeColor = Color.Red
        Else
            Dim dicGroups As New Dictionary(Of String, ListViewGroup)
            Dim dicNodes As New Dictionary(Of String, TreeNode)
            ' Item2 is compared with Item, so the list is in descending Version order; versions 1,
            ' 3, 2 become 3, 2, 1.
            lstFound.Sort(Function(Item, Item2) Item2.Version.CompareTo(Item.Version))
            Dim nodCurrent As TreeNode
            For Each fbkCurrent As Common.FileBackup In lstFound
                Dim strVersion As String
                ' A file that is not incremental but lies in a directory using incremental backups
                ' is grouped under a "Vollsicherung" node; otherwise its incremental name is used,
                ' and an empty one attaches the file directly to its full-backup node.
                If (Not fbkCurrent.IsIncremental) AndAlso fbkCurrent.BackupDir.Incremental Then
                    strVersion = "Vollsicherung"
                Else
                    strVersion = fbkCurrent.IncrementalBackup
                End If
                nodCurrent = Me.GetVersionNode(fbkCurrent.BackupDir.AliasOrPath, fbkCurrent.FullBackup, strVersion, dicNodes)
                ' The leaf Text is the original path and its Tag the backup path; a non-null Tag
                ' is what marks a node as a restorable file.
                nodCurrent = nodCurrent.Nodes.Add(fbkCurrent.OriginalPath)
                nodCurrent.Tag = fbkCurrent.Path
                nodCurrent.NodeFont = New Font(trvFound.Font, FontStyle.Regular)
            Next
            trvFound.ExpandAll()
            If trvFound.Nodes.Count > 0 Then
                trvFound.Nodes(0).EnsureVisible()
            End If
            If lstFound.Count > 0 Then
                lblSearching.Text = String.Format("Ergebnisse für ""{0}""", strSearch)
                lblSearching.ForeColor = Color.Green
                ' Reaching the limit is taken to mean that more matches may exist.
                If lstFound.Count >= SEARCH_MAX Then
                    lblSearching.Text = String.Format("Die ersten {0} Ergebnisse für ""{1}""", lstFound.Count, strSearch)
                End If
            Else
                lblSearching.Text = String.Format("Keine Ergebnisse für ""{0}"" gefunden!", strSearch)
                lblSearching.ForeColor = Color.Red
            End If
        End If
        btnSearchFile.Enabled = True
        btnSearchPart.Enabled = True
        txtSearchPart.Enabled = True
    End Sub

    ''' <summary>
    ''' A selected leaf with a Tag yields itself; a selected inner node yields only its direct
    ''' children that are tagged leaves. Selecting a full-backup node therefore skips files under
    ''' its incremental nodes, and no selection gives an empty list.
    ''' </summary>
    Private Function GetSelectedNodes() As List(Of TreeNode)
        Dim lst As New List(Of TreeNode)
        If Me.trvFound.SelectedNode IsNot Nothing Then
            Dim nod As TreeNode = Me.trvFound.SelectedNode
            If nod.Nodes.Count > 0 Then
                For Each nodChild As TreeNode In nod.Nodes
                    If nodChild.Nodes.Count = 0 AndAlso nodChild.Tag IsNot Nothing Then
                        lst.Add(nodChild)
                    End If
                Next
            ElseIf nod.Tag IsNot Nothing Then
                lst.Add(nod)
            End If
        End If
        Return lst
    End Function

    ''' <summary>
    ''' One root per location name, created on first use and then taken from dicNodes, which
    ''' SearchFinished shares with GetVersionNode for one tree build.
    ''' </summary>
    Private Function GetTopNode(strNode As String, dicNodes As Dictionary(Of String, TreeNode)) As TreeNode
        Dim node As TreeNode = Nothing
        If Not dicNodes.ContainsKey(strNode) Then
            node = Me.trvFound.Nodes.Add(strNode)
            dicNodes(strNode) = node
        Else
            node = dicNodes(strNode)
        End If
        Return node
    End Function

    ''' <summary>
    ''' Keys are "top_full" and "top_full_incremental". For top "Docs", full "F1" and incremental
    ''' "I2", the keys are "Docs_F1" and "Docs_F1_I2", the chain Docs &gt; F1 &gt; I2 is created as
    ''' needed, and I2 is returned; with an empty incremental, F1 is returned.
    ''' </summary>
    Private Function GetVersionNode(strTop As String, strFullBackup As String, strIncremental As String, dicNodes As Dictionary(Of String, TreeNode)) As TreeNode
        Dim node As TreeNode = Nothing
        Dim boolIncremental As Boolean = strIncremental IsNot Nothing AndAlso strIncremental.Length > 0
        Dim strKeyFull As String = strTop & "_" & strFullBackup
        Dim strKeyIncremental As String = strKeyFull
        If boolIncremental Then
            strKeyIncremental = strKeyFull & "_" & strIncremental
        End If
        ' If the deepest node already exists, it is reused without touching the upper levels.
        If Not dicNodes.ContainsKey(strKeyIncremental) Then
            Dim nodTop As TreeNode = Me.GetTopNode(strTop, dicNodes)
            Dim nodFull As TreeNode = Nothing
            If Not dicNodes.ContainsKey(strKeyFull) Then
                nodFull = nodTop.Nodes.Add(strFullBackup)
                dicNodes(strKeyFull) = nodFull
            Else
                nodFull = dicNodes(strKeyFull)
            End If
            If boolIncremental Then
                If Not dicNodes.ContainsKey(strKeyIncremental) Then
                    node = nodFull.Nodes.Add(strIncremental)
                    ' Incremental nodes are coloured dark green to set them apart from full-backup
                    ' nodes.
                    node.ForeColor = Color.DarkGreen
                    dicNodes(strKeyIncremental) = node
                Else
                    node = dicNodes(strKeyIncremental)
                End If
            Else
                node = nodFull
            End If
        Else
            node = dicNodes(strKeyIncremental)
        End If
        Return node
    End Function

    Private Sub txtSearchPart_KeyPress(sender As System.Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtSearchPart.KeyPress
        ' Enter in the search box runs the term search; the click handler does not use its
        ' arguments, so Nothing is passed.
        If e.KeyChar = ControlChars.Cr Then
            btnSearchPart_Click(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Copies the stored file strPath to strSaveAs, unpacking it when needed, checks the result's
    ''' MD5 against the hash list of the backup directory, and copies times and attributes from the
    ''' stored file. Returns True only if no exception occurred and the hash matched or had no
    ''' entry; failures are reported by message box, not thrown.
    ''' </summary>
    Private Function RestoreFile(strPath As String, strSaveAs As String, strOriginalPath As String) As Boolean
        Dim boolSuccess As Boolean = False
        Dim isInput As IO.Stream = Nothing
        Dim osOutput As IO.Stream = Nothing
        Try
            Dim strReadPath As String = strPath
            Dim strDirectory As String = Path.GetDirectoryName(strSaveAs)
            ' 2 ^ 20 is 1,048,576, so data is copied in 1 MiB blocks.
            Dim intBufferSize As Integer = 2 ^ 20
            Dim intRead As Integer = 0
            Dim bytBuffer(0 To intBufferSize - 1) As Byte
            ' Hashes are read from the stored file's directory and looked up by the original file
            ' name, not by the stored name.
            Dim dicHash As Dictionary(Of String, String) = Common.GetHashes(Path.GetDirectoryName(strPath))
            isInput = File.OpenRead(strPath)
            Dim boolIncorrectHash As Boolean = False
            'read the data:
            If Not Directory.Exists(strDirectory) Then
                Directory.CreateDirectory(strDirectory)
            End If
            ' FileMode.Create replaces any existing file at the target.
            osOutput = File.Open(strSaveAs, Delimon.Win32.IO.FileMode.Create, Delimon.Win32.IO.FileAccess.ReadWrite, Delimon.Win32.IO.FileShare.None)
            ' The deleted marker is stripped only from the name used for the compression check;
            ' data is still read from strPath.
            If strReadPath.EndsWith(BackupDir.DELETED_SUFFIX, StringComparison.OrdinalIgnoreCase) Then
                strReadPath = strReadPath.Substring(0, strReadPath.Length - BackupDir.DELETED_SUFFIX.Length)
            End If
            ' Decompress only when the compression suffix was added by the backup. Original
            ' "x.log" stored as "x.log.bz2" is unpacked, and so is "x.bz2" stored as "x.bz2.bz2";
            ' an original "x.bz2" stored without compression is copied as stored.
            If strReadPath.EndsWith(Path.GetFileName(strOriginalPath) & ".bz2", StringComparison.OrdinalIgnoreCase) Then
                isInput = New ICSharpCode.SharpZipLib.BZip2.BZip2InputStream(isInput)
            ElseIf strReadPath.EndsWith(Path.GetFileName(strOriginalPath) & ".gz", StringComparison.OrdinalIgnoreCase) Then
                isInput = New ICSharpCode.SharpZipLib.GZip.GZipInputStream(isInput)
            End If
            ' Read returning 0 marks the end of the stream.
            Do
                intRead = isInput.Read(bytBuffer, 0, bytBuffer.Length)
                'write back to the file if anything has been read:
                If intRead > 0 Then
                    osOutput.Write(bytBuffer, 0, intRead)
                End If
            Loop While intRead > 0
            ' The output is closed to flush it and reopened for reading, so the MD5 is taken over
            ' the restored, unpacked bytes. The comparison is an ordinary case-sensitive string
            ' Equals.
            If dicHash IsNot Nothing AndAlso dicHash.ContainsKey(Path.GetFileName(strOriginalPath)) Then
                osOutput.Close()
                osOutput = File.OpenRead(strSaveAs)
                boolIncorrectHash = Not Common.ComputeMD5(osOutput).Equals(dicHash(Path.GetFileName(strOriginalPath)))
            End If
            'Close the files
            isInput.Close()
            osOutput.Close()
            ' Times and attributes come from the stored backup file; failing to set them is
            ' ignored and does not change the result.
            Try
                'Copy the attributes.
                Dim fiTo As New FileInfo(strSaveAs)
                Dim fiFrom As New FileInfo(strPath)
                fiTo.CreationTimeUtc = fiFrom.CreationTimeUtc
                fiTo.LastAccessTimeUtc = fiFrom.LastAccessTimeUtc
                fiTo.LastWriteTimeUtc = fiFrom.LastWriteTimeUtc
                fiTo.Attributes = fiFrom.Attributes
            Catch ex3 As Exception

            End Try
            If boolIncorrectHash Then
                MsgBox(String.Format("Die Datei wurde wiederhergestellt, aber die Prüfsumme ist falsch:{0}{1}", vbCrLf, strSaveAs), MsgBoxStyle.Exclamation)
            End If
            boolSuccess = Not boolIncorrectHash
        Catch ex As Exception
            ' Closed so that the written file can be moved or deleted.
            If isInput IsNot Nothing Then isInput.Close()
            If osOutput IsNot Nothing Then osOutput.Close()
            MsgBox(String.Format("Fehler beim Wiederherstellen von {0}:{1}{2}", strSaveAs, vbCrLf, ex.Message), MsgBoxStyle.Exclamation)
        End Try
        Return boolSuccess
    End Function

    ''' <summary>
    ''' Restores the selected leaves. All of them must share one parent, that is, one backup
    ''' version. A single file goes to a path chosen in a save dialog; several files go into a
    ''' chosen folder, keeping their subfolders below the backup paths' common prefix.
    ''' </summary>
    Private Sub btnRestore_Click(sender As Object, e As System.EventArgs) Handles btnRestore.Click
        'Get the list of backup files to restore
        Dim lstSelected As List(Of TreeNode) = Me.GetSelectedNodes
        ' TrueForAll on an empty list returns True without calling the lambda, so lstSelected(0)
        ' is never read when nothing is selected.
        If Not lstSelected.TrueForAll(Function(Item) Item.Parent Is lstSelected(0).Parent) Then
            MsgBox("Es können nicht Dateien aus verschiedenen Sicherungen zusammen wiederhergestellt werden.", MsgBoxStyle.Information)
            Exit Sub
        End If

        If lstSelected.Count > 0 Then
            'Let the user decide where to save the files
            Dim strSave As String = ""
            Dim boolSingle As Boolean = lstSelected.Count = 1
            If boolSingle = False Then
                Me.fbdDir.Description = "Wohin sollen die Dateien wiederhergestellt werden?"
                Me.fbdDir.RootFolder = Environment.SpecialFolder.MyComputer
                Me.fbdDir.ShowNewFolderButton = True
                If Me.fbdDir.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    strSave = Me.fbdDir.SelectedPath
                    ' The trailing separator ends strSave, which replaces strCommon (which ends in
                    ' one) at the per-file target step.
                    If strSave.EndsWith(IO.Path.DirectorySeparatorChar) = False Then
                        strSave = strSave & IO.Path.DirectorySeparatorChar
                    End If
                End If
            Else
                'Only one file is selected
                Dim strName As String = lstSelected(0).Text
                ' Text is the original path, so the dialog opens in the original folder with the
                ' original name.
                Me.sfdRestore.InitialDirectory = Path.GetDirectoryName(strName)
                Me.sfdRestore.FileName = strName
                If Me.sfdRestore.ShowDialog() = DialogResult.OK Then
                    strSave = sfdRestore.FileName
                End If
            End If
            ' A cancelled dialog leaves strSave empty and nothing is restored.
            If strSave.Length > 0 Then
                'Get the common directory
                Dim strCommon As String = ""
                Dim chrSeparator As Char = IO.Path.DirectorySeparatorChar
                Dim boolAll As Boolean = True
                ' For example, tags "X\B\a\1.txt" and "X\B\b\2.txt" accept "X\" and "X\B\" but not
                ' "X\B\a\", so strCommon becomes "X\B\".
                For Each strParent As String In CStr(lstSelected(0).Tag).Split(chrSeparator)
                    Dim strNext As String = strCommon & strParent & chrSeparator
                    If lstSelected.TrueForAll(Function(Item) CStr(Item.Tag).StartsWith(strNext, StringComparison.OrdinalIgnoreCase)) Then
                        strCommon = strNext
                    Else
                        Exit For
                    End If
                Next
                'Restore each file:
                For Each nodCurrent As TreeNode In lstSelected
                    Dim strCurrentSave As String = strSave
                    Dim strOriginalPath As String = nodCurrent.Text
                    Dim strCurrentPath As String = CStr(nodCurrent.Tag)
                    If boolSingle Then
                        boolAll = RestoreFile(strCurrentPath, strCurrentSave, strOriginalPath)
                    Else
                        ' With strCommon "X\B\" and target "T\", the tag "X\B\a\1.txt" becomes
                        ' "T\a\1.txt"; its folder "T\a" is joined with the original file name, so
                        ' compression suffixes of the stored name are dropped.
                        strCurrentSave = Path.Combine(Path.GetDirectoryName(strCurrentPath.Replace(strCommon, strSave)), Path.GetFileName(strOriginalPath))
                        If Not RestoreFile(strCurrentPath, strCurrentSave, strOriginalPath) Then
                            boolAll = False
                        End If
                    End If
                Next
                ' The success message appears only when boolAll is still True; each failure has
                ' already been reported by RestoreFile.
                If boolAll Then
                    MsgBox("Die Wiederherstellung war erfolgreich.", MsgBoxStyle.Information)
                End If
            End If
        End If
    End Sub

    Private Sub trvFound_AfterSelect(sender As Object, e As System.Windows.Forms.TreeViewEventArgs) Handles trvFound.AfterSelect
        Me.CheckSelection()
    End Sub

    ''' <summary>
    ''' Only leaves get the context menu; the leaf is selected first so GetSelectedNodes returns it
    ''' when a menu item is clicked.
    ''' </summary>
    Private Sub trvFound_NodeMouseClick(sender As Object, e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles trvFound.NodeMouseClick
        If e.Button = Windows.Forms.MouseButtons.Right Then
            If e.Node.Nodes.Count = 0 Then
                Me.trvFound.SelectedNode = e.Node
                Me.cmsOpen.Show(Me.trvFound, e.Location)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Button text and enabled state follow the number of files GetSelectedNodes would restore.
    ''' </summary>
    Private Sub CheckSelection()
        Dim lstSelected As List(Of TreeNode) = Me.GetSelectedNodes
        If lstSelected.Count = 1 Then
            Me.btnRestore.Text = "Datei wiederherstellen"
        ElseIf lstSelected.Count > 1 Then
            Me.btnRestore.Text = "Dateien wiederherstellen"
        Else
            Me.btnRestore.Text = "Keine Datei gewählt"
        End If
        Me.btnRestore.Enabled = lstSelected.Count > 0
    End Sub

    Private Sub cmsOpen_ItemClicked(sender As System.Object, e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles cmsOpen.ItemClicked
        ' GetTempFileName creates an empty file; it is deleted below and its name is used only as
        ' a unique prefix.
        Dim strTempFile As String = IO.Path.GetTempFileName
        Dim lstNodes As List(Of TreeNode) = Me.GetSelectedNodes
        Me.cmsOpen.Hide()
        If lstNodes.Count = 1 Then
            Dim nodCurrent As TreeNode = lstNodes(0)
            Dim strOriginalPath As String = nodCurrent.Text
            Dim strName As String = Path.GetFileNameWithoutExtension(strOriginalPath)
            Dim strExtension As String = Path.GetExtension(strOriginalPath)
            Dim strPath As String = CStr(nodCurrent.Tag)
            Dim strTempFileCurrent As String
            Dim boolTempUsed As Boolean = False
            Dim intMaxLength As Integer = strName.Length
            If File.Exists(strTempFile) Then
                File.Delete(strTempFile)
            End If
            ' Builds "<temp>_<name><ext>", for example "tmp1.tmp_report.docx", keeping the
            ' original extension; the name is cut one character per pass only while the loop
            ' condition holds.
            Do
                strTempFileCurrent = strTempFile & "_" & strName.Substring(0, intMaxLength) & strExtension
                intMaxLength -= 1
            Loop While strTempFileCurrent.Length >= 260 AndAlso intMaxLength > 0 AndAlso File.Exists(strTempFileCurrent) = False
            strTempFile = strTempFileCurrent
            ' This result decides only whether the overwrite action may proceed.
            Dim boolTempRestored As Boolean = Me.RestoreFile(strPath, strTempFile, strOriginalPath)

            Select Case e.ClickedItem.Name
                Case Me.tmiOpenDefault.Name
                    ' The temp copy is left in place here, since boolTempUsed stays False.
                    System.Diagnostics.Process.Start("OpenFile.exe", strTempFile)
                Case Me.tmiOpenText.Name
                    ' The preview is modal, so the temp copy can be deleted once it closes.
                    Dim frmText As New frmTextPreview
                    frmText.Init(strTempFile, Path.GetFileName(strOriginalPath))
                    frmText.ShowDialog()
                    boolTempUsed = True
                Case Me.tmiSaveAs.Name
                    ' Restores again from the backup through the normal dialog, not from this temp
                    ' copy, which is therefore removed.
                    Me.btnRestore_Click(Me.btnRestore, Nothing)
                    boolTempUsed = True
                Case Me.tmiSaveOriginal.Name
                    ' A copy that could not be restored correctly does not replace the original.
                    Dim boolRestore As Boolean = boolTempRestored
                    Dim boolSuccess As Boolean = False
                    ' The confirmation is asked only when a current file exists at the original
                    ' path.
                    If boolRestore AndAlso File.Exists(strOriginalPath) Then
                        If MsgBox("Möchten Sie die aktuelle Version wirklich überschreiben?", MsgBoxStyle.OkCancel Or MsgBoxStyle.Question Or MsgBoxStyle.Critical, "Datei wiederherstellen") = MsgBoxResult.Cancel Then
                            boolRestore = False
                        End If
                    End If
                    If boolRestore Then
                        ' The current file is removed before the temp copy is moved into its
                        ' place.
                        File.Delete(strOriginalPath)
                        'Try to move
                        Try
                            File.Move(strTempFile, strOriginalPath)
                            boolSuccess = True
                        Catch exMove As Exception
                            ' If the move fails, the file is restored again straight from the
                            ' backup to the original path, and the temp copy is then removed.
                            boolSuccess = Me.RestoreFile(strPath, strOriginalPath, nodCurrent.Text)
                            boolTempUsed = True
                        End Try
                        If boolSuccess Then
                            MsgBox("Die Datei wurde wiederhergestellt.", MsgBoxStyle.Information, "Datei wiederherstellen")
                        End If
                    End If
            End Select
            ' The temp copy is deleted only for actions that set boolTempUsed.
            If boolTempUsed AndAlso File.Exists(strTempFile) Then
                File.Delete(strTempFile)
            End If
        End If
    End Sub

End Class
