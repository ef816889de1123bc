''' <summary>
''' Counters and times of one backup run. Backup.Start creates one per run, its events fill the
''' counters, and Stop ends the run.
''' </summary>
Public Class Summary

#Region " Members "

    Private _intFiles As Integer = 0
    Private _intFiles_Copied As Integer = 0
    Private _intFiles_Failed As Integer = 0
    Private _intFiles_Deleted As Integer = 0
    Private _intFiles_Ignored As Integer = 0
    Private _intErrors As Integer = 0
    Private _intWarnings As Integer = 0
    Private _lngBytes_Copied As Long = 0
    Private _lngBytes_Copied_Compressed As Long = 0
    Private _lngBytes_Copied_Uncompressed As Long = 0
    Private _datStart As Date = Now
    Private _datStop As Date = Date.MinValue
    Private _boolBackupDirsSkipped As Boolean = False
    Private _boolTargetMissing As Boolean = False

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Counts a file that had to be backed up. Only a created copy adds its source bytes; the
    ''' compressed size is given for compressed copies only, otherwise the source bytes count as
    ''' written uncompressed.
    ''' </summary>
    Public Sub AddFile(ByVal boolCopied As Boolean, ByVal boolSkipped As Boolean, ByVal lngBytes As Long, ByVal lngBytesCompressed As Long)

        _intFiles += 1

        If boolCopied Then

            _intFiles_Copied += 1
            _lngBytes_Copied += lngBytes

            If lngBytesCompressed > 0 Then
                _lngBytes_Copied_Compressed += lngBytesCompressed
            Else
                _lngBytes_Copied_Uncompressed += lngBytes
            End If

        ElseIf boolSkipped Then

            _intFiles_Failed += 1

        End If

    End Sub

    Public Sub AddDeleted()
        _intFiles_Deleted += 1
    End Sub

    Public Sub AddIgnored()
        _intFiles_Ignored += 1
    End Sub

    Public Sub AddError()
        _intErrors += 1
    End Sub

    Public Sub AddWarning()
        _intWarnings += 1
    End Sub

    Public Sub BackupDirSkipped()
        _boolBackupDirsSkipped = True
    End Sub

    ''' <summary>
    ''' Ends the run. boolTargetMissing comes from Common.GetDirectoryList and is read back as
    ''' TargetMissing.
    ''' </summary>
    Public Sub [Stop](ByVal boolTargetMissing As Boolean)
        _datStop = Now
        _boolTargetMissing = boolTargetMissing
    End Sub

    ''' <summary>
    ''' The summary as a table for the log: each description padded to intDescription, each value
    ''' right-aligned in intValue characters.
    ''' </summary>
    Public Function ToText(ByVal intValue As Integer, ByVal intDescription As Integer) As String

        Dim sbbText As New System.Text.StringBuilder
        Dim strData As String = FormatBytes(Bytes_Copied)

        If Bytes_Copied_Compressed > 0 Then
            strData &= " in " & FormatBytes(Bytes_Copied_Compressed + Bytes_Copied_Uncompressed) & ": " & (100 - Percent_SavedByCompression).ToString("0.0") & "%"
        End If

        sbbText.AppendLine("Zusammenfassung")
        AppendLine(sbbText, "Dateien insgesamt:", Files.ToString("#,##0"), intValue, intDescription)
        AppendLine(sbbText, "Gesichert:", Files_Copied.ToString("#,##0"), intValue, intDescription)
        AppendLine(sbbText, "Nicht gesichert:", _intFiles_Failed.ToString("#,##0"), intValue, intDescription)
        AppendLine(sbbText, "Datenmenge:", strData, intValue, intDescription)
        AppendLine(sbbText, "Als gelöscht markiert:", Files_Deleted.ToString("#,##0"), intValue, intDescription)
        AppendLine(sbbText, "Ignoriert:", Files_Ignored.ToString("#,##0"), intValue, intDescription)
        AppendLine(sbbText, "Fehler:", Errors.ToString("#,##0"), intValue, intDescription)
        AppendLine(sbbText, "Warnungen:", _intWarnings.ToString("#,##0"), intValue, intDescription)
        AppendLine(sbbText, "Gestartet:", Date_Start.ToString("g"), intValue, intDescription)
        If Date_Stop <> Date.MinValue Then
            AppendLine(sbbText, "Beendet:", Date_Stop.ToString("g"), intValue, intDescription)
        End If
        AppendLine(sbbText, "Dauer:", Duration_Text, intValue, intDescription)

        If BackupDirsSkipped Then
            sbbText.AppendLine("Es wurde nur ein Teil gesichert.")
        End If
        If TargetMissing Then
            sbbText.AppendLine("Das Zielverzeichnis ist nicht vorhanden.")
        End If

        Return sbbText.ToString

    End Function

    ''' <summary>
    ''' Bytes in the largest unit that keeps the number at 1 or above, e.g. 1536 gives "1.5 KB" in
    ''' the current culture.
    ''' </summary>
    Public Shared Function FormatBytes(ByVal lngBytes As Long) As String

        Dim strUnits() As String = {"Bytes", "KB", "MB", "GB", "TB"}
        Dim dblValue As Double = lngBytes
        Dim intUnit As Integer = 0

        While Math.Abs(dblValue) >= 1024 AndAlso intUnit < strUnits.Length - 1
            dblValue /= 1024
            intUnit += 1
        End While

        If intUnit = 0 Then
            Return lngBytes.ToString("#,##0") & " " & strUnits(0)
        End If

        Return dblValue.ToString("#,##0.0") & " " & strUnits(intUnit)

    End Function

#End Region

#Region " Properties "

    Public ReadOnly Property Files() As Integer
        Get
            Return _intFiles
        End Get
    End Property

    Public ReadOnly Property Files_Copied() As Integer
        Get
            Return _intFiles_Copied
        End Get
    End Property

    Public ReadOnly Property Files_Deleted() As Integer
        Get
            Return _intFiles_Deleted
        End Get
    End Property

    Public ReadOnly Property Files_Ignored() As Integer
        Get
            Return _intFiles_Ignored
        End Get
    End Property

    Public ReadOnly Property Errors() As Integer
        Get
            Return _intErrors
        End Get
    End Property

    ''' <summary>
    ''' Source bytes of all created copies.
    ''' </summary>
    Public ReadOnly Property Bytes_Copied() As Long
        Get
            Return _lngBytes_Copied
        End Get
    End Property

    ''' <summary>
    ''' Bytes written for the compressed copies.
    ''' </summary>
    Public ReadOnly Property Bytes_Copied_Compressed() As Long
        Get
            Return _lngBytes_Copied_Compressed
        End Get
    End Property

    ''' <summary>
    ''' Bytes written for the copies that were not compressed.
    ''' </summary>
    Public ReadOnly Property Bytes_Copied_Uncompressed() As Long
        Get
            Return _lngBytes_Copied_Uncompressed
        End Get
    End Property

    ''' <summary>
    ''' Share of the copied bytes that compression saved, in percent: 100 MB written as 75 MB
    ''' gives 25.
    ''' </summary>
    Public ReadOnly Property Percent_SavedByCompression() As Double
        Get
            If _lngBytes_Copied = 0 Then
                Return 0
            End If
            Return 100 * (1 - (_lngBytes_Copied_Compressed + _lngBytes_Copied_Uncompressed) / _lngBytes_Copied)
        End Get
    End Property

    Public ReadOnly Property Date_Start() As Date
        Get
            Return _datStart
        End Get
    End Property

    ''' <summary>
    ''' Date.MinValue until Stop is called.
    ''' </summary>
    Public ReadOnly Property Date_Stop() As Date
        Get
            Return _datStop
        End Get
    End Property

    ''' <summary>
    ''' Runs until now while the backup is still going.
    ''' </summary>
    Public ReadOnly Property Duration_Text() As String
        Get
            Return Common.TimespanToText(If(_datStop = Date.MinValue, Now, _datStop).Subtract(_datStart))
        End Get
    End Property

    Public ReadOnly Property BackupDirsSkipped() As Boolean
        Get
            Return _boolBackupDirsSkipped
        End Get
    End Property

    Public ReadOnly Property TargetMissing() As Boolean
        Get
            Return _boolTargetMissing
        End Get
    End Property

#End Region

#Region " Private Methods "

    Private Shared Sub AppendLine(ByVal sbbText As System.Text.StringBuilder, ByVal strDescription As String, ByVal strValue As String, ByVal intValue As Integer, ByVal intDescription As Integer)
        sbbText.AppendLine(strDescription.PadRight(intDescription) & strValue.PadLeft(intValue))
    End Sub

#End Region

End Class
