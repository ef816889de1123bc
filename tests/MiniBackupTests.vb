Imports System.IO
Imports ICSharpCode.SharpZipLib.GZip

''' <summary>
''' MiniBackup.exe and the backup engine it starts.
''' </summary>
Public Class MiniBackupTests

#Region " Jobs "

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
        WriteConfig(strTemp, "r" & vbTab & strSource & vbTab & "Quelle")

        Dim strOut As String = RunMiniBackup("-autoquit -log """ & strLog & """")

        Assert.Equal("Inhalt B", File.ReadAllText(Path.Combine(strTemp, "target", "Quelle", "sub", "b.txt")))
        Assert.Contains("Gesichert: Quelle: a.txt", strOut)
        Assert.Contains("Fertig!", strOut)
        Assert.Contains("Gesichert: Quelle: a.txt", File.ReadAllText(strLog))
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
        WriteConfig(strTemp, "rx" & vbTab & strSource & vbTab & "Quelle" & vbTab & vbTab & ".tmp")

        Dim sumFirst As Summary = New Backup().Start()

        Assert.Equal(2, sumFirst.Files_Copied)
        Assert.Equal(15, sumFirst.Bytes_Copied)
        Assert.Equal(15, sumFirst.Bytes_Copied_Uncompressed)
        Assert.Equal(0.0, sumFirst.Percent_SavedByCompression)
        Assert.Equal(1, sumFirst.Files_Ignored)
        Assert.Equal(0, sumFirst.Errors)
        Assert.False(sumFirst.TargetMissing)
        Assert.NotEqual(Date.MinValue, sumFirst.Date_Stop)

        File.Delete(Path.Combine(strSource, "b.txt"))
        Dim sumSecond As Summary = New Backup().Start()

        Assert.Equal(0, sumSecond.Files_Copied)
        Assert.Equal(1, sumSecond.Files_Deleted)
        Assert.True(File.Exists(Path.Combine(strTemp, "target", "Quelle", "b.txt.Im_Quellverzeichnis_gelöscht")))
    End Sub

    <Fact>
    Public Sub Start_MissingSourceIsErrorAndSummaryCountsIt()
        Dim strTemp As String = NewTemp()
        WriteConfig(strTemp, "r" & vbTab & Path.Combine(strTemp, "fehlt") & vbTab & "Weg")
        Dim bckBackup As New Backup
        Dim lstErrors As New List(Of Status)
        AddHandler bckBackup.Error, Sub(staStatus As Status) lstErrors.Add(staStatus)

        Dim sumSummary As Summary = bckBackup.Start()

        Assert.Equal(1, sumSummary.Errors)
        Assert.True(bckBackup.HasError)
        Assert.True(lstErrors(0).IsError)
        Assert.Contains("Das Verzeichnis wurde nicht gefunden", lstErrors(0).Message)
    End Sub

    <Fact>
    Public Sub Start_GZipWithMD5_StoresChecksumsAndReportsProgress()
        Dim strTemp As String = NewTemp()
        Dim strSource As String = Path.Combine(strTemp, "src")
        Dim bytData(3 * 1024 * 1024 - 1) As Byte
        Dim lstProgress As New List(Of Double)
        For intByte As Integer = 0 To bytData.Length - 1
            bytData(intByte) = CByte(intByte Mod 7)
        Next
        File.WriteAllBytes(Path.Combine(strSource, "groß.dat"), bytData)
        WriteConfig(strTemp, "rz5" & vbTab & strSource & vbTab & "Quelle")
        Dim bckBackup As New Backup
        AddHandler bckBackup.FileProgress, Sub(strMessage As String, lngCopied As Long, lngTotal As Long, dblProgress As Double, dblBytesPerSecond As Double)
                                                If lngTotal = bytData.Length Then lstProgress.Add(dblProgress)
                                            End Sub

        Dim sumSummary As Summary = bckBackup.Start()

        Dim strStored As String = Path.Combine(strTemp, "target", "Quelle", "groß.dat.gz")
        Dim dicHashes As Dictionary(Of String, String) = Common.GetHashes(Path.GetDirectoryName(strStored))
        Using stmSource As New MemoryStream(bytData)
            Assert.Equal(Common.ComputeMD5(stmSource), dicHashes("groß.dat"))
        End Using
        Using stmStored As Stream = File.OpenRead(strStored)
            Assert.Equal(Common.ComputeMD5(stmStored), dicHashes("groß.dat.gz"))
        End Using
        Using stmUnpacked As New MemoryStream, stmZip As New GZipInputStream(File.OpenRead(strStored))
            stmZip.CopyTo(stmUnpacked)
            Assert.Equal(bytData, stmUnpacked.ToArray())
        End Using
        Assert.Equal(New FileInfo(strStored).Length, sumSummary.Bytes_Copied_Compressed)
        Assert.True(sumSummary.Percent_SavedByCompression > 90)
        Assert.Contains(lstProgress, Function(dblProgress) dblProgress > 0 AndAlso dblProgress < 1)
        Assert.Equal(1.0, lstProgress.Last())
    End Sub

#End Region

End Class
