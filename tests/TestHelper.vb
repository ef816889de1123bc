Imports System.IO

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

End Module
