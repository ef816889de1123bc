Imports System.IO
Imports System.Reflection

' One backup target at a time: backupdir.dat next to the programs is shared by all tests.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test gets its own temp folder with a source and a target; backupdir.dat next to the
''' programs in the test output folder points the target root at it.
''' </summary>
Public Module TestHelper

    Public ReadOnly Property ProgramDir As String
        Get
            Return Path.GetDirectoryName(GetType(Common).Assembly.Location)
        End Get
    End Property

    ''' <summary>
    ''' Returns the new temp folder; its "target" is the target root, "src" an empty source.
    ''' </summary>
    Public Function NewTemp() As String
        Dim strTemp As String = Path.Combine(Path.GetTempPath, "MiniBackupTests", Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Path.Combine(strTemp, "src"))
        Directory.CreateDirectory(Path.Combine(strTemp, "target"))
        File.WriteAllText(Path.Combine(ProgramDir, "backupdir.dat"), Path.Combine(strTemp, "target"))
        Return strTemp
    End Function

    ''' <summary>
    ''' Writes config.dat into the target; each line is flags, path, alias, include, ignore.
    ''' </summary>
    Public Sub WriteConfig(strTemp As String, ParamArray strLines() As String)
        File.WriteAllLines(Path.Combine(strTemp, "target", "config.dat"), strLines)
    End Sub

    Public Function WriteFile(strTemp As String, strRelative As String, strContent As String) As String
        Dim strFile As String = Path.Combine(strTemp, strRelative)
        Directory.CreateDirectory(Path.GetDirectoryName(strFile))
        File.WriteAllText(strFile, strContent)
        Return strFile
    End Function

    ''' <summary>
    ''' A 3 MB source file, so that a copy takes several 1 MB reads.
    ''' </summary>
    Public Function WriteBigFile(strTemp As String) As Byte()
        Dim bytData(3 * 1024 * 1024 - 1) As Byte
        For intByte As Integer = 0 To bytData.Length - 1
            bytData(intByte) = CByte(intByte Mod 7)
        Next
        File.WriteAllBytes(Path.Combine(strTemp, "src", "groß.dat"), bytData)
        Return bytData
    End Function

    ''' <summary>
    ''' A full backup of a.txt and sub/b.txt, then an incremental set with a new a.txt and b.txt
    ''' marked deleted; returns the folder as config.dat holds it.
    ''' </summary>
    Public Function BackupWithIncrementalSet(strTemp As String) As BackupDir
        Dim strLine As String = "rix5z" & vbTab & Path.Combine(strTemp, "src") & vbTab & "Quelle"
        File.SetLastWriteTime(WriteFile(strTemp, Path.Combine("src", "a.txt"), "alt"), New Date(2020, 1, 1))
        WriteFile(strTemp, Path.Combine("src", "sub", "b.txt"), "B")
        WriteConfig(strTemp, strLine)
        Call New Backup().Start()
        WriteFile(strTemp, Path.Combine("src", "a.txt"), "neu")
        File.Delete(Path.Combine(strTemp, "src", "sub", "b.txt"))
        Call New Backup().Start()
        Return New BackupDir(strLine)
    End Function

    ''' <summary>
    ''' Runs MiniBackup.exe with mono from the program folder and returns standard output.
    ''' </summary>
    Public Function RunMiniBackup(strArgs As String, Optional ByRef strStdErr As String = Nothing) As String
        Dim psiStart As New ProcessStartInfo("mono", "MiniBackup.exe " & strArgs) With {
            .WorkingDirectory = ProgramDir, .UseShellExecute = False,
            .RedirectStandardOutput = True, .RedirectStandardError = True, .RedirectStandardInput = True}
        Using prcBackup As Process = Process.Start(psiStart)
            Dim tskErr = prcBackup.StandardError.ReadToEndAsync()
            Dim strOut As String = prcBackup.StandardOutput.ReadToEnd()
            prcBackup.WaitForExit()
            strStdErr = tskErr.Result
            Return strOut
        End Using
    End Function

    ''' <summary>
    ''' Running processes whose command line holds strCommand.
    ''' </summary>
    Public Function FindProcesses(strCommand As String) As List(Of Process)
        Dim lstFound As New List(Of Process)
        For Each strProc As String In Directory.GetDirectories("/proc")
            Dim intId As Integer
            If Integer.TryParse(Path.GetFileName(strProc), intId) AndAlso intId <> Process.GetCurrentProcess().Id Then
                Try
                    If File.ReadAllText(Path.Combine(strProc, "cmdline")).Contains(strCommand) Then lstFound.Add(Process.GetProcessById(intId))
                Catch ex As Exception
                End Try
            End If
        Next
        Return lstFound
    End Function

    ''' <summary>
    ''' Pumps the window messages until fnDone is true, at most intSeconds long.
    ''' </summary>
    Public Sub WaitFor(fnDone As Func(Of Boolean), Optional intSeconds As Integer = 30)
        Dim datEnd As Date = Now.AddSeconds(intSeconds)
        Do Until fnDone() OrElse Now > datEnd
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Assert.True(fnDone(), "Zeitüberschreitung")
    End Sub

    ''' <summary>
    ''' Calls a private method of a form, as its own events would.
    ''' </summary>
    Public Function CallPrivate(objTarget As Object, strMethod As String, ParamArray objArgs() As Object) As Object
        Return objTarget.GetType().GetMethod(strMethod, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(objTarget, objArgs)
    End Function

    ''' <summary>
    ''' Reads a private field or property of a form.
    ''' </summary>
    Public Function GetPrivate(objTarget As Object, strMember As String) As Object
        Dim fldMember As FieldInfo = objTarget.GetType().GetField(strMember, BindingFlags.NonPublic Or BindingFlags.Instance)
        If fldMember IsNot Nothing Then Return fldMember.GetValue(objTarget)
        Return objTarget.GetType().GetProperty(strMember, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(objTarget)
    End Function

    ''' <summary>
    ''' Sets a private field of a form.
    ''' </summary>
    Public Sub SetPrivate(objTarget As Object, strField As String, objValue As Object)
        objTarget.GetType().GetField(strField, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(objTarget, objValue)
    End Sub

    ''' <summary>
    ''' The folder dialog of a form, set to return strPath when DialogAnswers confirms it.
    ''' </summary>
    Public Function FolderDialog(frmForm As Form, strPath As String) As FolderBrowserDialog
        Dim fbdDialog As FolderBrowserDialog = CType(frmForm.GetType().GetProperty("fbdBrowse", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frmForm), FolderBrowserDialog)
        fbdDialog.SelectedPath = strPath
        Return fbdDialog
    End Function

End Module

''' <summary>
''' Answers the modal dialogs that the code under test opens, in the given order: a text clicks that
''' button of the next message box (on whatever thread it runs), a FolderBrowserDialog is confirmed,
''' a file dialog with a path (Tuple) gets that path, and a form for which a Func returns True is
''' closed. Messages holds the texts of the message boxes answered.
''' </summary>
Public Class DialogAnswers
    Implements IDisposable

    Private ReadOnly _tmrTimer As New Timer With {.Interval = 100}
    Private ReadOnly _queAnswers As Queue(Of Object)
    Public ReadOnly Property Messages As New List(Of String)

    Public Sub New(ParamArray objAnswers() As Object)
        _queAnswers = New Queue(Of Object)(objAnswers)
        AddHandler _tmrTimer.Tick, AddressOf Answer
        _tmrTimer.Start()
    End Sub

    Public ReadOnly Property Done As Boolean
        Get
            Return _queAnswers.Count = 0
        End Get
    End Property

    Private Sub Answer(sender As Object, e As EventArgs)
        ' A message box nobody expected is closed with its first button, so a test fails instead of hanging.
        If _queAnswers.Count = 0 Then _queAnswers.Enqueue("*")
        If TypeOf _queAnswers.Peek() Is Tuple(Of FileDialog, String) Then
            Dim tplFile As Tuple(Of FileDialog, String) = CType(_queAnswers.Peek(), Tuple(Of FileDialog, String))
            Dim btnOpen As Button = CType(GetType(FileDialog).GetField("openSaveButton", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(tplFile.Item1), Button)
            If btnOpen.Visible Then
                _queAnswers.Dequeue()
                CType(GetType(FileDialog).GetField("fileNameComboBox", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(tplFile.Item1), ComboBox).Text = tplFile.Item2
                btnOpen.PerformClick()
            End If
            Return
        End If
        If TypeOf _queAnswers.Peek() Is Func(Of Form, Boolean) Then
            For Each frmOpen As Form In Application.OpenForms
                If frmOpen.Visible AndAlso CType(_queAnswers.Peek(), Func(Of Form, Boolean))(frmOpen) Then
                    _queAnswers.Dequeue()
                    frmOpen.BeginInvoke(New Action(AddressOf frmOpen.Close))
                    Return
                End If
            Next
            Return
        End If
        If TypeOf _queAnswers.Peek() Is FolderBrowserDialog Then
            Dim btnOK As Button = CType(GetType(FolderBrowserDialog).GetField("okButton", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(_queAnswers.Peek()), Button)
            If btnOK.Visible Then
                _queAnswers.Dequeue()
                btnOK.PerformClick()
            End If
            Return
        End If
        For Each frmOpen As Form In Application.OpenForms
            Dim fldText As FieldInfo = frmOpen.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            Dim btnAnswer As Button = frmOpen.Controls.OfType(Of Button).FirstOrDefault(Function(btnItem) btnItem.Text = CStr(_queAnswers.Peek()) OrElse CStr(_queAnswers.Peek()) = "*")
            If fldText IsNot Nothing AndAlso btnAnswer IsNot Nothing AndAlso frmOpen.Visible Then
                Messages.Add(CStr(fldText.GetValue(frmOpen)))
                _queAnswers.Dequeue()
                frmOpen.BeginInvoke(New Action(AddressOf btnAnswer.PerformClick))
                Return
            End If
        Next
        If CStr(_queAnswers.Peek()) = "*" Then _queAnswers.Dequeue()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _tmrTimer.Dispose()
    End Sub

End Class
