''' <summary>
''' Shared helpers only. Status parameters are ByRef. They stay Nothing or keep their incoming value
''' on success and are replaced with an Error or Warning on failure.
''' </summary>
Public Class Common

    ''' <summary>
    ''' One found copy of a file in the backup. Path is the stored file, OriginalPath the matching
    ''' location on the source.
    ''' </summary>
    Public Class FileBackup

        Private _bdrDir As BackupDir
        ''' <summary>
        ''' Pfad der einzelnen Datei.
        ''' </summary>
        Private _strPath As String
        ''' <summary>
        ''' Ursprünglicher Pfad der einzelnen Datei auf der Quelle.
        ''' </summary>
        Private _strOriginalPath As String
        Private _strFullBackup As String
        Private _strIncrementalBackup As String
        Private _strVersion As String

        ''' <summary>
        ''' Pfad der einzelnen Datei.
        ''' </summary>
        Public Property Path As String
            Set(value As String)
                _strPath = value
            End Set
            Get
                Return _strPath
            End Get
        End Property

        ''' <summary>
        ''' Ursprünglicher Pfad der einzelnen Datei auf der Quelle.
        ''' </summary>
        Public Property OriginalPath As String
            Set(value As String)
                _strOriginalPath = value
            End Set
            Get
                Return _strOriginalPath
            End Get
        End Property

        ''' <summary>
        ''' Das ganze Sicherungsverzeichnis, z. B. Backup_20121209T0258
        ''' </summary>
        Public Property Version As String
            Set(value As String)
                _strVersion = value
            End Set
            Get
                Return _strVersion
            End Get
        End Property

        ''' <summary>
        ''' Die Vollsicherung, aus der die Datei stammt, z. B. Woche_08
        ''' </summary>
        Public Property FullBackup As String
            Set(value As String)
                _strFullBackup = value
            End Set
            Get
                Return _strFullBackup
            End Get
        End Property

        ''' <summary>
        ''' Falls es eine inkrementelle Sicherung ist, der Name dieser
        ''' inkrementellen Sicherung, z. B. Backup_20121209T0258.
        ''' </summary>
        Public Property IncrementalBackup As String
            Set(value As String)
                _strIncrementalBackup = value
            End Set
            Get
                ' Concatenating with "" turns an unset Nothing into "", so IsIncremental can read
                ' Length without a null check.
                Return _strIncrementalBackup + ""
            End Get
        End Property

        ''' <summary>
        ''' Falls es eine inkrementelle Sicherung ist, entspricht diese Variable
        ''' der Version des Elternverzeichnisses.
        ''' </summary>
        Public Property BackupDir As BackupDir
            Set(value As BackupDir)
                _bdrDir = value
            End Set
            Get
                Return _bdrDir
            End Get
        End Property

        ''' <summary>
        ''' Wenn es eine inkrementelle Sicherung ist.
        ''' </summary>
        Public ReadOnly Property IsIncremental As Boolean
            Get
                ' True only when IncrementalBackup was set to a non-empty name, which FindBackups
                ' does for points that have a parent.
                Return IncrementalBackup.Length > 0
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Die Konfigurationsdatei suchen.
    ''' </summary>
    ''' <param name="strTargetRoot">Der Pfad zur Zielbasis. Wird als Rückgabewert gefüllt, für Performance, falls er ermittelt werden muss.</param>
    ''' <param name="staStatus">Status. null oder OK zeigt einen Erfolg, alles andere, dass die Datei nicht existiert.</param>
    ''' <returns>Der Pfad zur Konfigurationsdatei.</returns>
    ''' <remarks></remarks>
    Public Shared Function GetConfigFile(Optional ByRef strTargetRoot As String = Nothing, Optional ByRef staStatus As Status = Nothing) As String

        If strTargetRoot Is Nothing OrElse strTargetRoot.Length = 0 Then
            strTargetRoot = GetTargetRoot(staStatus)
        End If

        Return DelimonIO.Path.Combine(strTargetRoot, "config.dat")

    End Function

    ''' <summary>
    ''' Die Sperre-Datei suchen.
    ''' </summary>
    ''' <param name="strTargetRoot">Der Pfad zur Zielbasis. Wird als Rückgabewert gefüllt, für Performance, falls er ermittelt werden muss.</param>
    ''' <param name="staStatus">Status. null oder OK zeigt einen Erfolg, alles andere, dass die Datei nicht existiert.</param>
    ''' <returns>Der Pfad zur Sperre-Datei.</returns>
    ''' <remarks></remarks>
    Public Shared Function GetLockFile(Optional strTargetRoot As String = Nothing, Optional ByRef staStatus As Status = Nothing) As String

        ' Unlike GetConfigFile, the root is taken ByVal here, so a resolved root is not passed
        ' back to the caller.
        If strTargetRoot Is Nothing OrElse strTargetRoot.Length = 0 Then
            strTargetRoot = GetTargetRoot(staStatus)
        End If

        Return DelimonIO.Path.Combine(strTargetRoot, "lock.dat")

    End Function

    ''' <summary>
    ''' Den Pfad zur Datei suchen, die eine Umgeleitung angibt, für den Fall, wo die
    ''' Datei nicht schreibbar ist.
    ''' </summary>
    ''' <returns>Der Pfad zur Datei, wo die Umleitung zu finden ist.</returns>
    ''' <remarks></remarks>
    Public Shared Function GetTargetRedirectorFile() As String

        ' A file next to the executable takes precedence. Otherwise the path under the roaming
        ' application data folder is returned even if no file exists there, and the caller checks
        ' for existence.
        Dim strFile As String = DelimonIO.Path.Combine(My.Application.Info.DirectoryPath, "backupdir.dat")
        Dim strApplicationData As String

        If Not DelimonIO.File.Exists(strFile) Then
            strApplicationData = My.Application.Info.CompanyName + " " + My.Application.Info.ProductName
            strApplicationData = DelimonIO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), strApplicationData)
            strFile = DelimonIO.Path.Combine(strApplicationData, "backupdir.dat")
        End If

        Return strFile

    End Function

    ''' <summary>
    ''' Das Liste aller zu sichernden Dateien lesen.
    ''' </summary>
    ''' <param name="staStatus">Status. null oder OK zeigt einen Erfolg, alles andere, dass die Datei nicht existiert.</param>
    ''' <param name="strTargetRoot">Der Pfad zur Zielbasis. Wird als Rückgabewert gefüllt, für Performance, falls er ermittelt werden muss.</param>
    ''' <param name="boolReturn_TargetMissing">Rückgabe, ob das Zielverzeichnis nicht vorhanden ist.</param>
    ''' <returns>Die Konfiguration.</returns>
    ''' <remarks></remarks>
    Public Shared Function GetDirectoryList(Optional ByRef staStatus As Status = Nothing, Optional strTargetRoot As String = Nothing, Optional ByRef boolReturn_TargetMissing As Boolean = False) As List(Of BackupDir)

        Dim strLines As String() = Nothing
        ' GetConfigFile takes the root ByRef, so this call fills strTargetRoot when it was empty.
        ' It must run before the Exists check below, which would otherwise test an empty path.
        Dim strConfigFile As String = GetConfigFile(strTargetRoot, staStatus)
        Dim lstSources As New List(Of BackupDir)

        If DelimonIO.Directory.Exists(strTargetRoot) Then
            ' If GetTargetRoot reported an error, nothing is read and the empty list is returned
            ' with that error.
            If staStatus Is Nothing OrElse Not staStatus.IsError Then
                If DelimonIO.File.Exists(strConfigFile) Then
                    Try
                        strLines = DelimonIO.File.ReadAllLines(strConfigFile, System.Text.Encoding.UTF8)
                    Catch ex As Exception
                        staStatus = New Status(Status.StatusEnum.Error, String.Format("Fehler beim Öffnen der Konfigurationsdatei ""{0}"":{1}{2}", strConfigFile, vbCrLf, ex.Message))
                    End Try

                    ' Every line, blank ones included, becomes a BackupDir.
                    If Not strLines Is Nothing AndAlso strLines.Length > 0 Then

                        For Each strLine As String In strLines
                            Dim bdr As New BackupDir(strLine)
                            lstSources.Add(bdr)
                        Next

                    ElseIf Not staStatus Is Nothing AndAlso staStatus.IsError Then
                        ' Kann man nicht erweitern. Nichts tun.
                    Else
                        ' Reached only when the file was read without an exception but has no
                        ' lines. A read error set above is kept instead.
                        staStatus = New Status(Status.StatusEnum.Error, String.Format("Die Konfigurationsdatei ""{0}"" ist leer.", strConfigFile))
                    End If
                ElseIf staStatus Is Nothing OrElse Not staStatus.IsError Then
                    staStatus = New Status(Status.StatusEnum.Error, String.Format("Die Konfigurationsdatei ""{0}"" wurde nicht gefunden.", strConfigFile))
                End If
            End If
        Else
            ' A missing target is only a Warning and replaces any earlier status. The caller can
            ' tell this case apart through boolReturn_TargetMissing.
            boolReturn_TargetMissing = True
            staStatus = New Status(Status.StatusEnum.Warning, "Das Zielverzeichis ist nicht vorhanden: " + vbCrLf + strTargetRoot)
        End If

        Return lstSources

    End Function

    ''' <summary>
    ''' Das Liste aller zu sichernden Dateien schreiben.
    ''' </summary>
    ''' <param name="lstBackup">Die zu speichernden Einträge.</param>
    ''' <returns>true falls die Zielbasis gelöscht wird</returns>
    ''' <remarks></remarks>
    Public Shared Function SetDirectoryList(lstBackup As List(Of BackupDir), Optional strTargetRoot As String = Nothing) As Boolean

        Dim strConfigFile As String = GetConfigFile(strTargetRoot)
        Dim lstLines As List(Of String) = New List(Of String)
        Dim boolTargetRemoved As Boolean = False

        For Each bdr As BackupDir In lstBackup
            ' Entries without a path are not written, so they disappear from config.dat on the
            ' next save.
            If (bdr.Path.Length > 0) Then
                lstLines.Add(bdr.ToString())
            End If
        Next

        ' Schreiben.
        DelimonIO.File.WriteAllLines(strConfigFile, lstLines.ToArray(), System.Text.Encoding.UTF8)

        Return boolTargetRemoved

    End Function

    ''' <summary>
    ''' Den Pfad zur Zielbasis suchen.
    ''' </summary>
    ''' <param name="staStatus">Status. null oder OK zeigt einen Erfolg, alles andere, dass die Datei nicht existiert.</param>
    ''' <returns>Zielpfad</returns>
    ''' <remarks></remarks>
    Public Shared Function GetTargetRoot(Optional ByRef staStatus As Status = Nothing) As String
        Dim strTargetRedirectorFile As String = GetTargetRedirectorFile()
        Dim strTargetDirectoryName As String = "MiniBackup Sicherungen"
        Dim strTarget As String = DelimonIO.Path.Combine(My.Application.Info.DirectoryPath, strTargetDirectoryName)

        Try

            ' An empty redirector file counts as absent. Only its first line is used, untrimmed.
            If DelimonIO.File.Exists(strTargetRedirectorFile) AndAlso (New DelimonIO.FileInfo(strTargetRedirectorFile)).Length > 0 Then
                strTarget = DelimonIO.File.ReadAllLines(strTargetRedirectorFile, System.Text.Encoding.UTF8)(0)
            Else
                ' The default folder next to the executable is kept only if writable. The My
                ' Documents fallback is not tested here, only later at the final check.
                If Not CanWrite(strTarget) Then
                    strTarget = DelimonIO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), strTargetDirectoryName)
                End If
            End If

            If Not DelimonIO.Directory.Exists(strTarget) Then
                DelimonIO.Directory.CreateDirectory(strTarget)
            End If

        Catch ex As Exception
            ' The path is still returned after a failure. Callers must check the status before
            ' using it.
            staStatus = New Status(Status.StatusEnum.Error, String.Format("Fehler beim Erstellen des Zielverzeichnisses ""{0}"":{1}{2}", strTarget, vbCrLf, ex.Message))
        End Try

        ' Skipped after an error so the creation message is not replaced by a write-test message.
        If staStatus Is Nothing OrElse Not staStatus.IsError Then
            CanWrite(strTarget, staStatus)
        End If

        Return strTarget

    End Function

    ''' <summary>
    ''' Prüfen, ob in ein Verzeichnis schreibbar ist.
    ''' </summary>
    ''' <param name="strDirectory">Verzeichnis</param>
    ''' <returns>Status OK, falls ja, sonst Fehler der fehlschlug.</returns>
    ''' <remarks></remarks>
    Public Shared Function CanWrite(strDirectory As String, Optional ByRef staReturn_Status As Status = Nothing) As Boolean
        ' A file with this fixed name in the tested folder is overwritten and then deleted.
        Dim strTempName As String = "minibackup_writetest.tmp"
        Dim strFullTemp As String = DelimonIO.Path.Combine(strDirectory, strTempName)

        Try

            ' Walks up to the nearest existing ancestor, stopping at the path root. This tests the
            ' folder where a missing directory would be created, so a target that does not exist
            ' yet can still pass.
            While Not DelimonIO.Directory.Exists(strDirectory) AndAlso strDirectory <> System.IO.Path.GetPathRoot(strDirectory)
                strDirectory = DelimonIO.Path.GetDirectoryName(strDirectory)
                strFullTemp = DelimonIO.Path.Combine(strDirectory, strTempName)
            End While

            ' Writing and deleting must both succeed. The content itself does not matter.
            DelimonIO.File.WriteAllText(strFullTemp, ":)")
            DelimonIO.File.Delete(strFullTemp)

        Catch ex As Exception
            ' The temp file name is removed so the message refers only to the directory.
            staReturn_Status = New Status(Status.StatusEnum.Error, String.Format("In das Zielverzeichnis kann nicht geschrieben werden:{0}{1}", vbCrLf, ex.Message.Replace(strTempName, "")))
        End Try

        ' On success an incoming status is kept unchanged. A caller passing a Warning therefore
        ' gets False even though the write worked.
        If staReturn_Status Is Nothing Then
            staReturn_Status = New Status(Status.StatusEnum.OK, "")
        End If

        Return staReturn_Status.IsOK
    End Function

    ''' <summary>
    ''' Prüfen, ob auf dem Zielverzeichnis genug Platz ist, um die
    ''' Sicherung durchzuführen.
    ''' </summary>
    ''' <param name="strPath">Zielverzeichnis.</param>
    ''' <param name="lngFileSize">Größe der Datei, die kopiert werden will, in Bytes.</param>
    ''' <returns>true, falls es Sinn hat.</returns>
    ''' <remarks></remarks>
    Public Shared Function CheckFreeSpace(strPath As String, Optional lngFileSize As Long = 0) As Boolean
        Dim boolOK As Boolean = False

        ' Needs a volume separator, so UNC paths and relative paths always return False.
        If (strPath IsNot Nothing AndAlso strPath.Length > 1 AndAlso strPath.Contains(System.IO.Path.VolumeSeparatorChar)) Then
            ' Laufwerksname
            Dim strDriveLetter As String = strPath.Substring(0, strPath.IndexOf(System.IO.Path.VolumeSeparatorChar))
            ' Matches the first drive whose root starts with the text before the colon, e.g. "C"
            ' matches "C:\".
            Dim drvTarget As System.IO.DriveInfo = My.Computer.FileSystem.Drives.FirstOrDefault(Function(Item) Item.RootDirectory.FullName.StartsWith(strDriveLetter, StringComparison.OrdinalIgnoreCase))
            ' Puffer (10 MB)
            Dim lngBuffer As Long = 10 * 1024 * 1024

            If drvTarget IsNot Nothing Then
                ' Strictly more than 10 MB (10,485,760 bytes) must remain. For example, 100 MB
                ' free minus a 95 MB file leaves 5 MB, which gives False. An unknown drive also
                ' gives False.
                boolOK = (drvTarget.AvailableFreeSpace - lngFileSize > lngBuffer)
            End If

        End If

        Return boolOK
    End Function

    ''' <summary>
    ''' Prüfen, ob die angegebene Datei eine Löschmarkierung ist.
    ''' </summary>
    ''' <param name="strFile">
    ''' Die Datei.
    ''' </param>
    ''' <returns>
    ''' true, falls es eine Löschmarkierung ist.
    ''' </returns>
    ''' <remarks></remarks>
    Public Shared Function IsDeletedMarker(strFile As String) As Boolean

        Dim fifFile As New DelimonIO.FileInfo(strFile)
        Dim boolIsMarker As Boolean = False

        ' The marker text is 32 characters, so a file of any other size cannot be a marker and is
        ' never read. This keeps large backup files from being loaded just to compare them.
        If fifFile.Length = BackupDir.DELETED_MARKER_CONTENT.Length Then
            ' Kann eine Löschmarkierung sein. Inhalt prüfen.
            If DelimonIO.File.ReadAllText(strFile, System.Text.Encoding.ASCII).Equals(BackupDir.DELETED_MARKER_CONTENT, StringComparison.OrdinalIgnoreCase) Then
                ' OK, ist eine Löschmarkierung.
                boolIsMarker = True
            End If
        End If

        Return boolIsMarker
    End Function

    ''' <summary>
    ''' Prüfen, ob ein Verzeichnis irgendwelche Dateien enthält.
    ''' </summary>
    ''' <param name="strDir">Das Verzeichnis.</param>
    ''' <returns>true, falls irgendeine Datei vorhanden ist.</returns>
    ''' <remarks></remarks>
    Public Shared Function HasFile(strDir As String) As Boolean

        Dim boolReturn As Boolean = False

        ' True as soon as any file exists at any depth. A missing directory gives False.
        If DelimonIO.Directory.Exists(strDir) Then
            ' Das Verzeichnis kann überhaupt existieren, aber nach Prüfen
            ' der Ausschlüsse leer sein.

            If DelimonIO.Directory.GetFiles(strDir, "*.*", DelimonIO.SearchOption.AllDirectories, Nothing, False).Count > 0 Then
                boolReturn = True
            Else
                ' In den Unterverzeichnissen suchen.
                For Each strSubDir As String In DelimonIO.Directory.GetDirectories(strDir)
                    boolReturn = HasFile(strSubDir)
                    If boolReturn Then
                        Exit For
                    End If
                Next
            End If
        End If
        Return boolReturn

    End Function

    ''' <summary>
    ''' Gibt die Hilfe als Text zurück.
    ''' </summary>
    ''' <returns>Die Hilfe.</returns>
    ''' <remarks></remarks>
    Public Shared Function GetHelp() As String

        Dim sbbHelp As New System.Text.StringBuilder

        sbbHelp.AppendLine("Mögliche Parameter")
        sbbHelp.AppendLine("-help        Diese Informationen anzeigen")
        sbbHelp.AppendLine("-autoquit    Nach dem Sichern automatisch beenden")
        sbbHelp.AppendLine("-quiet       Weniger Details ausgeben")
        sbbHelp.AppendLine("-stderr      Fehler auch zur Fehlerausgabe senden")
        sbbHelp.AppendLine("-log [Datei] Speichert das Protokoll in der angegebenen Datei")
        sbbHelp.AppendLine("-hideskipped Übersprungene Dateien nicht anzeigen")
        sbbHelp.AppendLine()
        sbbHelp.AppendLine()
        sbbHelp.AppendLine("Konfigurationsdatei")
        sbbHelp.AppendLine("Was gesichert werden soll, steht in der Datei config.dat.")
        sbbHelp.AppendLine("Diese kann eine bis fuenf Spalten enthalten, die durch TAB getrennt sind.")
        sbbHelp.AppendLine()
        sbbHelp.AppendLine("Falls es nur eine Spalte gibt:")
        sbbHelp.AppendLine("1. Spalte:  Zu sicherndes Verzeichnis")
        sbbHelp.AppendLine()
        sbbHelp.AppendLine("Falls es zwei oder mehr Spalten gibt:")
        sbbHelp.AppendLine("Nur die ersten beiden Spalten müssen vorhanden sein.")
        sbbHelp.AppendLine("1. Spalte:  Flags")
        sbbHelp.AppendLine("2. Spalte:  Zu sicherndes Verzeichnis")
        sbbHelp.AppendLine("3. Spalte:  Aliasname der Sicherung")
        sbbHelp.AppendLine("4. Spalte:  Zu sichernde Dateien - Eine oder mehrere (durch | getrennte) Zeichenketten,")
        sbbHelp.AppendLine("            die in jedem Verzeichnis- und Dateinamen gesucht werden.")
        sbbHelp.AppendLine("            Leer lassen, wenn alles gesichert werden soll.")
        sbbHelp.AppendLine("5. Spalte:  Ausschlüsse - wie bei der vorherigen Spalte, bloß andersrum :)")
        sbbHelp.AppendLine()
        sbbHelp.AppendLine("Flags")
        sbbHelp.AppendLine("Hiermit können für jeden Eintrag in der Konfigurationsdatei weitere Optionen angegeben werden.")
        sbbHelp.AppendLine("Die Buchstaben werden einfach hintereinander geschrieben, die Reihenfolge ist unwichtig.")
        sbbHelp.AppendLine("r  Rekursiv alle Unterverzeichnisse durchgehen.")
        sbbHelp.AppendLine("W  Wechseldatenträger: Nur warnen, wenn nicht gefunden. Nicht beobachten lassen.")
        sbbHelp.AppendLine("h  Historie: Für jede Kalenderwoche ein neues Sicherungsverzeichnis anlegen.")
        sbbHelp.AppendLine("H  Historie: Für jeden Monat ein neues Sicherungsverzeichnis anlegen.")
        sbbHelp.AppendLine("i  Inkrementell: Ein Vollbackup erstellen, dann Änderungen in eigene Verzeichnisse.")
        sbbHelp.AppendLine("x  Löschmarkierung: Im Quellverzeichnis Gelöschtes im Backup als gelöscht markieren.")
        sbbHelp.AppendLine("5  Prüfsummen berechnen, um die Sicherung validieren zu können.")
        sbbHelp.AppendLine("v  Keine versteckten Dateien sichern.")
        sbbHelp.AppendLine("V  Keine versteckten Verzeichnisse sichern.")
        sbbHelp.AppendLine("a  Prüfmethode: Sichern bei gesetztem Archiv-Attribut. (Überschreibt A)")
        sbbHelp.AppendLine("A  Prüfmethode: Sichern bei gesetztem Archiv-Attribut, das Attribut danach zurücksetzen.")
        sbbHelp.AppendLine("d  Prüfmethode: Die Datei ist neuer als im Sicherungsverzeichnis. (Überschreibt D)")
        sbbHelp.AppendLine("D  Prüfmethode: Das Datum der Datei hat sich geändert.")
        sbbHelp.AppendLine("s  Prüfmethode: Die Dateigröße hat sich geändert.")
        sbbHelp.AppendLine("z  Komprimieren: Die Sicherungsdateien werden einzeln GZIP-komprimiert.")
        sbbHelp.AppendLine("j  Komprimieren: Die Sicherungsdateien werden einzeln BZIP2-komprimiert. (Überschreibt z)")
        sbbHelp.AppendLine()
        sbbHelp.AppendLine("Wenn keine Prüfmethode angegeben ist, wird gesichert,")
        sbbHelp.AppendLine("wenn sich das Datum oder die Größe geändert hat.")
        sbbHelp.AppendLine("Es kann nur dann komprimiert werden, wenn NICHT die Dateigröße geprüft wird.")

        Return sbbHelp.ToString()
    End Function

    ''' <summary>
    ''' Die MD5-Prüfsumme für einen Stream berechnen und als Hex zurückgeben.
    ''' </summary>
    ''' <param name="stmStream">Stream</param>
    ''' <returns>Hex</returns>
    ''' <remarks></remarks>
    Public Shared Function ComputeMD5(stmStream As IO.Stream) As String

        Dim MD5 = New Security.Cryptography.MD5CryptoServiceProvider()

        ' Hashes from the stream's current position to its end. The stream is neither rewound nor
        ' closed here.
        Dim bytHash() As Byte = MD5.ComputeHash(stmStream)
        MD5.Dispose()

        Return BytesToHex(bytHash)

    End Function

    ''' <summary>
    ''' Wandert eine Folge Bytes in Hexadezimal um.
    ''' </summary>
    ''' <param name="bytBytes">Byte-Folge</param>
    ''' <returns>Hexadezimal</returns>
    ''' <remarks></remarks>
    Public Shared Function BytesToHex(bytBytes() As Byte) As String

        Dim strBytes As String = ""
        For Each b As Byte In bytBytes
            ' Hex gives uppercase digits without a leading zero, e.g. 10 becomes "A", then "0a". A
            ' 16-byte MD5 thus gives the 32 characters GetHashes expects.
            strBytes += Hex(b).PadLeft(2, "0"c).ToLower()
        Next

        Return strBytes

    End Function

    ''' <summary>
    ''' Ersetzt eine TimeSpan durch leserlichen Text.
    ''' </summary>
    ''' <param name="tspSpan">Die Zeitspanne.</param>
    ''' <param name="boolIncludePlus">true, falls es beim Hinzufügen ein + geben soll, false für nur - bei einem negativen Wert.</param>
    ''' <param name="boolCirca">Kürzer machen; nur die größten beiden Zeiteinheiten werden im Text verwendet.</param>
    ''' <returns>Leserlicher Text.</returns>
    ''' <remarks></remarks>
    Public Shared Function TimespanToText(tspSpan As TimeSpan, Optional boolIncludePlus As Boolean = False, Optional boolCirca As Boolean = False) As String
        Dim strText As String = ""
        Dim lstText As New List(Of String)
        ' Negative spans are negated so all components are positive, and the sign is added back as
        ' a prefix at the end.
        Dim boolNegative As Boolean = tspSpan.TotalSeconds < 0

        If boolNegative Then
            tspSpan = tspSpan.Negate()
        End If

        ' Rounds to whole hours, e.g. 1 day 5 h 40 min = 29.67 h becomes 30 h, giving "1 Tag, 6
        ' Stunden". The 23.9 threshold makes 23 h 54 min round up to "1 Tag". Math.Round rounds
        ' halves to even, so 24.5 h becomes 24 h.
        If (boolCirca AndAlso tspSpan.TotalHours >= 23.9) Then
            ' Ein Tag oder mehr.
            tspSpan = New TimeSpan(CLng(System.Math.Round(tspSpan.TotalHours)) * TimeSpan.TicksPerHour)
        ElseIf (boolCirca AndAlso tspSpan.TotalDays < 1 AndAlso tspSpan.TotalMinutes >= 10) Then

            tspSpan = New TimeSpan(CLng(System.Math.Round(tspSpan.TotalMinutes)) * TimeSpan.TicksPerMinute)
        End If


        ' Zero components are omitted. A zero or sub-second span yields an empty text, or only the
        ' sign prefix.
        If tspSpan.Days > 0 Then
            lstText.Add(tspSpan.Days & If(tspSpan.Days = 1, " Tag", " Tage"))
        End If

        If tspSpan.Hours > 0 Then
            lstText.Add(tspSpan.Hours & If(tspSpan.Hours = 1, " Stunde", " Stunden"))
        End If

        ' In circa mode minutes are dropped once there are days.
        If tspSpan.Minutes > 0 And (tspSpan.Days < 1 OrElse Not boolCirca) Then
            lstText.Add(tspSpan.Minutes & If(tspSpan.Minutes = 1, " Minute", " Minuten"))
        End If

        ' In circa mode seconds are dropped once there are hours.
        If tspSpan.Seconds > 0 And (tspSpan.Hours < 1 OrElse Not boolCirca) Then
            lstText.Add(tspSpan.Seconds & If(tspSpan.Seconds = 1, " Sekunde", " Sekunden"))
        End If

        strText = String.Join(", ", lstText.ToArray())

        If (boolNegative) Then
            strText = "- " + strText
        ElseIf boolIncludePlus Then
            strText = "+ " + strText
        End If

        Return strText
    End Function

    ''' <summary>
    ''' Liest die Prüfsummen für ein Verzeichnis.
    ''' </summary>
    ''' <param name="strDir">Das Verzeichnis.</param>
    ''' <returns>Die Prüfsummen als Dictionary.</returns>
    ''' <remarks></remarks>
    Public Shared Function GetHashes(strDir As String) As Dictionary(Of String, String)
        Dim dicTemp As New Dictionary(Of String, String)
        ' The file name must match the one in SetHashes.
        Dim strDat As String = DelimonIO.Path.Combine(strDir, BackupDir.HASH_FILE_NAME)
        Dim strLines As String()
        Dim strName As String
        Dim strHash As String

        If DelimonIO.File.Exists(strDat) Then

            strLines = DelimonIO.File.ReadAllLines(strDat, System.Text.Encoding.UTF8)
            For Each strLine As String In strLines
                ' Expected line: 32 hex characters, one space, then the name, e.g. "0a1b...ff
                ' Ordner\a.txt". The name is everything after index 33, so it may contain spaces.
                ' Shorter or malformed lines are ignored.
                If strLine.Length > 33 AndAlso
                strLine(32) = " "c Then
                    ' Sieht ok aus.
                    strHash = strLine.Substring(0, 32)
                    strName = strLine.Substring(33)
                    ' A duplicate name overwrites the earlier entry, so the last line wins.
                    dicTemp(strName) = strHash
                End If
            Next

        End If

        Return dicTemp
    End Function

    ''' <summary>
    ''' Schreibt die Prüfsummen für ein Verzeichnis.
    ''' </summary>
    ''' <param name="strDir">Das Verzeichnis.</param>
    ''' <param name="dicHashes">Die Prüfsummen als Dictionary.</param>
    ''' <returns>true, falls es funktioniert hat.</returns>
    ''' <remarks></remarks>
    Public Shared Function SetHashes(strDir As String, dicHashes As Dictionary(Of String, String), Optional ByRef staReturn_Status As Status = Nothing) As Boolean
        Dim sbbBuilder As New System.Text.StringBuilder
        Dim strDat As String = DelimonIO.Path.Combine(strDir, BackupDir.HASH_FILE_NAME)

        For Each strKey As String In dicHashes.Keys
            ' Must match the layout parsed by GetHashes. A hash that is not exactly 32 characters
            ' is dropped on the next read.
            sbbBuilder.AppendLine(dicHashes(strKey) + " " + strKey)
        Next

        Try
            ' The whole checksum file is replaced, so entries missing from dicHashes are lost.
            DelimonIO.File.WriteAllText(strDat, sbbBuilder.ToString(), System.Text.Encoding.UTF8)
        Catch ex As Exception
            staReturn_Status = New Status(Status.StatusEnum.Error, String.Format("Die Pfüfsummendatei kann nicht gespeichert werden:{0}{1}", vbCrLf, ex.Message))
        End Try

        If staReturn_Status Is Nothing Then
            staReturn_Status = New Status(Status.StatusEnum.OK, "")
        End If

        Return staReturn_Status.IsOK
    End Function

    ''' <summary>
    ''' Sucht alle Sicherungsdateien, die für die Suche passen.
    ''' </summary>
    ''' <param name="strSearch">Suche. Entweder die vollständige, originale Datei, oder Teile davon.</param>
    ''' <param name="boolPart">Falls true, soll das Ergebnis jede Datei enthalten, die den Text enthält. Sonst nur die originale Datei.</param>
    ''' <param name="intMax">Die maximale Anzahl der Ergebnisse.</param>
    ''' <param name="staStatus">Status</param>
    ''' <returns>
    ''' Lister der gefundenen Dateien.
    ''' </returns>
    ''' <remarks></remarks>
    Public Shared Function FindBackups(strSearch As String, boolPart As Boolean, Optional intMax As Integer = 500, Optional ByRef staStatus As Status = Nothing) As List(Of FileBackup)

        Dim lstFiles As New List(Of FileBackup)
        ' With a minimum of 1, only an empty search is rejected. strSearch must not be Nothing.
        Dim intMinSearch As Integer = 1 ' Es macht keinen Sinn, mit weniger Buchstaben zu suchen.

        If strSearch.Length >= intMinSearch AndAlso strSearch.IndexOfAny(System.IO.Path.GetInvalidPathChars()) = -1 Then

            ' Erstmal das Zielverzeichnis überprüfen.
            Dim strTargetRoot As String = GetTargetRoot(staStatus)

            If staStatus Is Nothing OrElse Not staStatus.IsError Then

                ' Aktuelle Konfiguration überprüfen.
                Dim lstBackup As List(Of BackupDir) = GetDirectoryList(staStatus, strTargetRoot)

                If staStatus Is Nothing OrElse Not staStatus.IsError Then

                    For Each bdr As BackupDir In lstBackup
                        Dim lstVersions As List(Of BackupDir.RestorePoint) = bdr.GetRestorePoints(strTargetRoot, True)
                        Dim strLocal As String = ""
                        ' In partial mode every source is searched. In exact mode a source matches
                        ' only if its path is a case-insensitive prefix of the search.
                        Dim boolMatch As Boolean = boolPart

                        ' E.g. source "C:\Daten" and search "C:\Daten\a.txt" give strLocal
                        ' "a.txt". A search not longer than the source path never matches in exact
                        ' mode.
                        If Not boolPart AndAlso strSearch.Length > bdr.Path.Length Then
                            ' Nur prüfen, ob die Datei vorhanden ist und, wenn ja, eintragen.
                            boolMatch = strSearch.StartsWith(bdr.Path, StringComparison.OrdinalIgnoreCase)
                            strLocal = strSearch.Substring(bdr.Path.Length)

                            If strLocal.StartsWith("/") OrElse strLocal.StartsWith("\") Then
                                strLocal = strLocal.Substring(1)
                            End If
                        End If

                        If boolMatch Then

                            ' Also auch die inkrementellen Sicherungen durchgehen.
                            Dim lstAll As New List(Of BackupDir.RestorePoint)(lstVersions)
                            ' All full backups come first, followed by every incremental point.
                            For Each rpBackupDir As BackupDir.RestorePoint In lstVersions
                                lstAll.AddRange(rpBackupDir.IncrementalPoints)
                            Next


                            For Each rpBackupDir As BackupDir.RestorePoint In lstAll

                                ' An exact search whose relative part is empty is handled by
                                ' SearchFiles instead.
                                If Not boolPart AndAlso strLocal.Length > 0 Then
                                    ' Wir haben die tatsächliche Datei-Lokalisation schon, nur
                                    ' Eintragen, falls vorhanden.
                                    Dim strCheckFile As String = DelimonIO.Path.Combine(rpBackupDir.Path, strLocal)
                                    Dim fi As FileBackup = Nothing

                                    ' The first existing candidate wins: the plain file, then
                                    ' .bz2, then .gz, then the renamed deleted variants. A
                                    ' ".Im_Quellverzeichnis_gelöscht" file without a suffix counts
                                    ' only when it holds real content rather than the marker text.
                                    If DelimonIO.File.Exists(strCheckFile) Then
                                        ' Einfach eintragen.
                                        fi = New FileBackup() With {.Path = strCheckFile}
                                    ElseIf bdr.BZip2 AndAlso DelimonIO.File.Exists(strCheckFile + ".bz2") Then
                                        fi = New FileBackup() With {.Path = strCheckFile + ".bz2"}
                                    ElseIf bdr.GZip AndAlso DelimonIO.File.Exists(strCheckFile + ".gz") Then
                                        fi = New FileBackup() With {.Path = strCheckFile + ".gz"}
                                    ElseIf DelimonIO.File.Exists(strCheckFile + BackupDir.DELETED_SUFFIX) AndAlso Not IsDeletedMarker(strCheckFile + BackupDir.DELETED_SUFFIX) Then
                                        fi = New FileBackup() With {.Path = strCheckFile + BackupDir.DELETED_SUFFIX}
                                    ElseIf bdr.BZip2 AndAlso DelimonIO.File.Exists(strCheckFile + ".bz2" + BackupDir.DELETED_SUFFIX) Then
                                        fi = New FileBackup() With {.Path = strCheckFile + ".bz2" + BackupDir.DELETED_SUFFIX}
                                    ElseIf bdr.GZip AndAlso DelimonIO.File.Exists(strCheckFile + ".gz" + BackupDir.DELETED_SUFFIX) Then
                                        fi = New FileBackup() With {.Path = strCheckFile + ".gz" + BackupDir.DELETED_SUFFIX}
                                    End If

                                    If Not fi Is Nothing Then
                                        ' Vollen Pfad generieren.
                                        If rpBackupDir.ParentName.Length > 0 Then
                                            ' A point with a parent is incremental. The parent
                                            ' names the full backup and the point itself the
                                            ' increment.
                                            fi.FullBackup = rpBackupDir.ParentName
                                            fi.IncrementalBackup = rpBackupDir.Name
                                        Else
                                            fi.FullBackup = rpBackupDir.Name
                                        End If
                                        fi.Version = rpBackupDir.FullName
                                        fi.BackupDir = bdr
                                        ' OriginalPath is the search text exactly as given.
                                        fi.OriginalPath = strSearch
                                        lstFiles.Add(fi)
                                    End If

                                Else
                                    ' Passes the remaining quota so the total never exceeds
                                    ' intMax.
                                    Dim lstOriginalPath As List(Of String) = rpBackupDir.SearchFiles(strSearch, bdr.Path, intMax - lstFiles.Count)

                                    For Each strOriginalPath As String In lstOriginalPath
                                        ' Pfad zusammenstückeln.
                                        Dim fi As New FileBackup
                                        Dim strOriginal As String = strOriginalPath
                                        Dim boolContinue As Boolean = True

                                        If rpBackupDir.ParentName.Length > 0 Then
                                            ' Pfad generieren.
                                            fi.FullBackup = rpBackupDir.ParentName
                                            fi.IncrementalBackup = rpBackupDir.Name
                                            ' Deletion markers are filtered only in incremental
                                            ' points. A marker there is skipped, while a renamed
                                            ' file with real content is listed as an older
                                            ' version.
                                            If strOriginalPath.EndsWith(BackupDir.DELETED_SUFFIX, StringComparison.OrdinalIgnoreCase) Then
                                                boolContinue = Not IsDeletedMarker(strOriginalPath)
                                            End If
                                        Else
                                            fi.FullBackup = rpBackupDir.Name
                                        End If

                                        If boolContinue Then
                                            fi.Version = rpBackupDir.FullName
                                            fi.BackupDir = bdr
                                            fi.Path = strOriginalPath

                                            lstFiles.Add(fi)

                                            ' Endung auch entfernen.
                                            If strOriginal.EndsWith(BackupDir.DELETED_SUFFIX) Then
                                                strOriginal = strOriginal.Substring(0, strOriginal.Length - BackupDir.DELETED_SUFFIX.Length)
                                            End If
                                            ' The deletion suffix is removed before the
                                            ' compression suffix because names are stacked, e.g.
                                            ' "a.txt.gz.Im_Quellverzeichnis_gelöscht" becomes
                                            ' "a.txt.gz" and then "a.txt".
                                            If bdr.BZip2 AndAlso strOriginal.EndsWith(".bz2", StringComparison.OrdinalIgnoreCase) Then
                                                strOriginal = strOriginal.Substring(0, strOriginal.Length - ".bz2".Length)
                                            ElseIf bdr.GZip AndAlso strOriginal.EndsWith(".gz", StringComparison.OrdinalIgnoreCase) Then
                                                strOriginal = strOriginal.Substring(0, strOriginal.Length - ".gz".Length)
                                            End If
                                            ' Maps the backup location back to the source, e.g.
                                            ' "X:\Ziel\Woche_08\Daten\a.txt" with rpBackupDir.Path
                                            ' "X:\Ziel\Woche_08\Daten" and bdr.Path "C:\Daten"
                                            ' gives "C:\Daten\a.txt". Path keeps the stored name
                                            ' with its suffixes.
                                            fi.OriginalPath = strOriginal.Replace(rpBackupDir.Path, bdr.Path)
                                        End If
                                    Next
                                End If

                                ' Both loops stop once intMax results are collected.
                                If lstFiles.Count >= intMax Then
                                    Exit For
                                End If
                            Next
                        End If

                        If lstFiles.Count >= intMax Then
                            Exit For
                        End If
                    Next
                End If
            End If
        ElseIf strSearch.Length < intMinSearch Then
            staStatus = New Status(Status.StatusEnum.Error, "Der Suchtext ist zu kurz.")
        Else
            ' The message lists the characters that are not allowed.
            staStatus = New Status(Status.StatusEnum.Error, String.Format("Der Suchtext enthält Zeichen, die in Dateinamen nicht erlaubt sind:{0}{1}", vbCrLf + vbCrLf, New String(System.IO.Path.GetInvalidPathChars())))
        End If

        Return lstFiles
    End Function

End Class
