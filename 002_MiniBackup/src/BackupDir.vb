' Describes one source folder to be backed up and works out where its copies live under a target
' root. The constructor parses a tab-separated settings line, and ToString writes the same layout
' back. GetBackupDir builds the base folder from the alias or the source path, adding a week or
' month history subfolder when one is enabled. Check decides whether a file must be copied again.
' GetLatestBackup, GetRestorePoints and MoveUnusedIncrementals read the timestamped incremental
' folders, and they share a cached file map that is cleared whenever a folder is moved.
Imports System.IO
Imports System.Text.RegularExpressions
Imports Delimon.Win32.IO
Public Class BackupDir

    ''' <summary>
    ''' Comparison rules used by Check. The numeric gaps group the values by kind: date rules,
    ''' archive-bit rules and the size rule.
    ''' </summary>
    Public Enum MethodEnum
        Any = 0
        Date_Newer = 1
        Date_NotEqual = 2
        ArchiveBit_Keep = 10
        ArchiveBit_Reset = 11
        Size_NotEqual = 20
    End Enum

    ''' <summary>
    ''' Cache built by GetLatestBackup that maps a lower-cased relative path, starting with a
    ''' separator, to the newest full path found across all incremental folders. Nothing means it
    ''' has not been built yet.
    ''' </summary>
    Private _dicIncrementalBackupFiles As Dictionary(Of String, String)
    Private _strPath As String = ""
    Private _strAlias As String = ""
    Private _boolGZip As Boolean = False
    Private _boolBZip2 As Boolean = False
    Private _boolHistory_Month As Boolean = False
    Private _boolHistory_Week As Boolean = False
    Private _boolIncremental As Boolean = False
    Private _boolRecursive As Boolean = False
    Private _boolRemovableDrive As Boolean = False
    Private _boolNoHiddenFiles As Boolean = False
    Private _boolNoHiddenDirectories As Boolean = False
    Private _boolMarkDeleted As Boolean = False
    Private _boolMD5 As Boolean = False
    Private _lstMethods As List(Of BackupDir.MethodEnum)
    Private _lstIgnore As List(Of String)
    Private _lstInclude As List(Of String)

    Public Const RESTORE_POINT_NAME_NOHISTORY As String = "Letzte Vollsicherung"
    ''' <summary>
    ''' Subfolder of the backup folder that holds one timestamped folder per incremental run.
    ''' </summary>
    Public Const INCREMENTAL_DIR_NAME As String = ".Inkrementelle Sicherungen"
    ''' <summary>
    ''' Subfolder of the incremental root that receives superseded incremental folders. The code
    ''' skips it wherever it lists incremental runs.
    ''' </summary>
    Public Const UNUSED_INCREMENTAL_DIR_NAME As String = ".Archiv"
    Public Const HASH_FILE_NAME As String = ".Priterex_MiniBackup_Prüfsummen.dat"
    ''' <summary>
    ''' Appended to a backed-up file name to mark a file that no longer exists in the source. Check
    ''' treats such a target as missing.
    ''' </summary>
    Public Const DELETED_SUFFIX As String = ".Im_Quellverzeichnis_gelöscht"
    Public Const DELETED_MARKER_CONTENT As String = "Priterex MiniBackup Loeschmarker"

    ''' <summary>
    ''' Only the year part of a week folder name. The week number is appended separately in
    ''' GetBackupDir.
    ''' </summary>
    Private Const FORMAT_HISTORY_WEEK As String = "yyyy"
    Private Const FORMAT_HISTORY_MONTH As String = "yyyy-MM"
    ''' <summary>
    ''' Matches a path ending in a month folder ("yyyy-MM") or a week folder ("yyyy - KW n").
    ''' GetRestorePoints uses it to tell history layouts apart.
    ''' </summary>
    Private Const PATTERN_HISTORY As String = "[\\/]((\d{4}-\d{2})|(\d{4} - KW \d+))$"
    ''' <summary>
    ''' Minutes-resolution timestamp whose fields run from largest to smallest, so these folder
    ''' names sort chronologically as plain strings. GetLatestBackup relies on that ordering.
    ''' </summary>
    Private Const FORMAT_INCREMENTAL_DIR As String = "yyyy-MM-dd, HH-mm"


    Public Property Recursive As Boolean
        Get
            Return Me._boolRecursive
        End Get
        Set(value As Boolean)
            Me._boolRecursive = value
        End Set
    End Property
    Public Property RemovableDrive As Boolean
        Get
            Return Me._boolRemovableDrive
        End Get
        Set(value As Boolean)
            Me._boolRemovableDrive = value
        End Set
    End Property
    ''' <summary>
    ''' The setter trims one trailing slash or backslash, but the constructor writes the field
    ''' directly, so a parsed path keeps its separator.
    ''' </summary>
    Public Property Path As String
        Get
            Return Me._strPath
        End Get
        Set(value As String)
            Me._strPath = value
            If Me._strPath.EndsWith("\") OrElse Me._strPath.EndsWith("/") Then
                Me._strPath = Me._strPath.Substring(0, Me._strPath.Length - 1)
            End If
        End Set
    End Property
    ''' <summary>
    ''' The setter strips every invalid path or file-name character, for example "a:b" becomes "ab",
    ''' because GetBackupDir uses the alias as a folder name.
    ''' </summary>
    Public Property [Alias] As String
        Get
            Return Me._strAlias
        End Get
        Set(value As String)
            Dim lstRemove As New List(Of Char)
            lstRemove.AddRange(System.IO.Path.GetInvalidPathChars)
            lstRemove.AddRange(System.IO.Path.GetInvalidFileNameChars)
            If value.IndexOfAny(lstRemove.ToArray) > -1 Then
                For Each chrRemove In lstRemove
                    value = value.Replace(chrRemove.ToString, "")
                Next
            End If
            Me._strAlias = value
        End Set
    End Property
    ''' <summary>
    ''' Created empty on first read, so callers can Add without a null check.
    ''' </summary>
    Public Property Methods As List(Of BackupDir.MethodEnum)
        Get
            If Me._lstMethods Is Nothing Then
                Me._lstMethods = New List(Of BackupDir.MethodEnum)
            End If
            Return Me._lstMethods
        End Get
        Set(value As List(Of BackupDir.MethodEnum))
            Me._lstMethods = value
        End Set
    End Property
    Public Property Ignore As List(Of String)
        Get
            If Me._lstIgnore Is Nothing Then
                Me._lstIgnore = New List(Of String)
            End If
            Return Me._lstIgnore
        End Get
        Set(value As List(Of String))
            Me._lstIgnore = value
        End Set
    End Property
    Public Property Include As List(Of String)
        Get
            If Me._lstInclude Is Nothing Then
                Me._lstInclude = New List(Of String)
            End If
            Return Me._lstInclude
        End Get
        Set(value As List(Of String))
            Me._lstInclude = value
        End Set
    End Property
    ''' <summary>
    ''' True only for a non-empty path that has no invalid path characters and exists as a
    ''' directory.
    ''' </summary>
    Public ReadOnly Property IsValid As Boolean
        Get
            Return Me.Path.Length > 0 AndAlso _
                Me.Path.IndexOfAny(System.IO.Path.GetInvalidPathChars()) = -1 AndAlso _
                DelimonIO.Directory.Exists(Me.Path)
        End Get
    End Property
    ''' <summary>
    ''' Distinguishes a configured path that is missing from an empty path. An empty path yields
    ''' False here as well.
    ''' </summary>
    Public ReadOnly Property DirectoryNotFound As Boolean
        Get
            Return Me.Path.Length > 0 AndAlso _
                Not DelimonIO.Directory.Exists(Me.Path)
        End Get
    End Property
    Public ReadOnly Property ResetArchiveBit As Boolean
        Get
            Return Me.Methods.Contains(BackupDir.MethodEnum.ArchiveBit_Reset)
        End Get
    End Property
    ''' <summary>
    ''' Week history takes precedence: when both flags are stored, only History_Week reads as True.
    ''' </summary>
    Public Property History_Month As Boolean
        Get
            Return Me._boolHistory_Month AndAlso Not Me._boolHistory_Week
        End Get
        Set(value As Boolean)
            Me._boolHistory_Month = value
        End Set
    End Property
    Public Property History_Week As Boolean
        Get
            Return Me._boolHistory_Week
        End Get
        Set(value As Boolean)
            Me._boolHistory_Week = value
        End Set
    End Property
    Public Property Incremental As Boolean
        Get
            Return Me._boolIncremental
        End Get
        Set(value As Boolean)
            Me._boolIncremental = value
        End Set
    End Property
    Public Property NoHiddenFiles As Boolean
        Get
            Return Me._boolNoHiddenFiles
        End Get
        Set(value As Boolean)
            Me._boolNoHiddenFiles = value
        End Set
    End Property
    Public Property NoHiddenDirectories As Boolean
        Get
            Return Me._boolNoHiddenDirectories
        End Get
        Set(value As Boolean)
            Me._boolNoHiddenDirectories = value
        End Set
    End Property
    Public Property MarkDeleted As Boolean
        Get
            Return Me._boolMarkDeleted
        End Get
        Set(value As Boolean)
            Me._boolMarkDeleted = value
        End Set
    End Property
    Public Property MD5 As Boolean
        Get
            Return Me._boolMD5
        End Get
        Set(value As Boolean)
            Me._boolMD5 = value
        End Set
    End Property
    ''' <summary>
    ''' Effective value: GZip is dropped when BZip2 is also set, or when size comparison is active.
    ''' Comparing sizes against a compressed copy would always differ.
    ''' </summary>
    Public Property GZip As Boolean
        Get
            Return Me._boolGZip AndAlso Not Me._boolBZip2 AndAlso Not Me.Methods.Contains(BackupDir.MethodEnum.Size_NotEqual)
        End Get
        Set(value As Boolean)
            Me._boolGZip = value
        End Set
    End Property
    ''' <summary>
    ''' Setting the property, even to False, removes the Size_NotEqual rule. The getter also reads
    ''' False while that rule is present.
    ''' </summary>
    Public Property BZip2 As Boolean
        Get
            Return Me._boolBZip2 AndAlso Not Me.Methods.Contains(BackupDir.MethodEnum.Size_NotEqual)
        End Get
        Set(value As Boolean)
            Me._boolBZip2 = value
            If Me.Methods.Contains(BackupDir.MethodEnum.Size_NotEqual) Then
                Me.Methods.Remove(BackupDir.MethodEnum.Size_NotEqual)
            End If
        End Set
    End Property
    Public ReadOnly Property AliasAndPath As String
        Get
            Dim strReturn As String = Me.Path
            If Me.Alias.Length > 0 Then
                strReturn = Me.Alias & " (" & Me.Path & ")"
            End If
            Return strReturn
        End Get
    End Property
    Public ReadOnly Property AliasOrPath As String
        Get
            Dim strReturn As String = Me.Path
            If Me.Alias.Length > 0 Then
                strReturn = Me.Alias
            End If
            Return strReturn
        End Get
    End Property
    ''' <summary>
    ''' Parses "flags&lt;TAB&gt;path&lt;TAB&gt;alias&lt;TAB&gt;include&lt;TAB&gt;ignore". A line
    ''' without tabs is taken as a bare path with default settings. Example:
    ''' "rHs&lt;TAB&gt;C:\Data&lt;TAB&gt;Docs&lt;TAB&gt;*.doc|&lt;TAB&gt;~*" gives Recursive,
    ''' History_Month and Size_NotEqual, path "C:\Data", alias "Docs", Include {"*.doc"} and Ignore
    ''' {"~*"}.
    ''' </summary>
    Public Sub New(strParse As String)
        Dim strPart As String()
        strPart = strParse.Split(ControlChars.Tab)
        If strPart.Length = 1 Then
            Me._strPath = strPart(0)
        ElseIf strPart.Length >= 2 Then
            Me._boolRecursive = strPart(0).Contains("r")
            Me._boolRemovableDrive = strPart(0).Contains("W")
            Me._boolHistory_Week = strPart(0).Contains("h")
            Me._boolHistory_Month = strPart(0).Contains("H")
            Me._boolIncremental = strPart(0).Contains("i")
            Me._boolGZip = strPart(0).Contains("z")
            Me._boolBZip2 = strPart(0).Contains("j")
            Me._boolNoHiddenDirectories = strPart(0).Contains("V")
            ' Excluding hidden directories also excludes hidden files, so "V" implies "v".
            Me._boolNoHiddenFiles = Me._boolNoHiddenDirectories OrElse strPart(0).Contains("v")
            Me._boolMarkDeleted = strPart(0).Contains("x")
            Me._boolMD5 = strPart(0).Contains("5")
            Me._strPath = strPart(1)
            ' Lower-case letters take precedence within a pair: "a" wins over "A", and "d" wins
            ' over "D".
            If strPart(0).Contains("a") Then
                Me.Methods.Add(BackupDir.MethodEnum.ArchiveBit_Keep)
            ElseIf strPart(0).Contains("A") Then
                Me.Methods.Add(BackupDir.MethodEnum.ArchiveBit_Reset)
            End If
            If strPart(0).Contains("d") Then
                Me.Methods.Add(BackupDir.MethodEnum.Date_Newer)
            ElseIf strPart(0).Contains("D") Then
                Me.Methods.Add(BackupDir.MethodEnum.Date_NotEqual)
            End If
            If strPart(0).Contains("s") Then
                Me.Methods.Add(BackupDir.MethodEnum.Size_NotEqual)
            End If
        End If
        If strPart.Length >= 3 Then
            Me.Alias = strPart(2)
        End If
        If strPart.Length >= 4 Then
            Me.Include.AddRange(strPart(3).Split("|"c))
            ' Drops the blank entries left by a trailing or doubled "|".
            Me.Include.RemoveAll(Function(strItem As String) strItem.Trim.Length = 0)
        End If
        If strPart.Length >= 5 Then
            Me.Ignore.AddRange(strPart(4).Split("|"c))
            Me.Ignore.RemoveAll(Function(strItem As String) strItem.Trim.Length = 0)
        End If
        ' When no comparison letter was given, the defaults are date inequality plus size
        ' inequality. Size is left out when compression is on, because a compressed copy never
        ' matches the source size.
        If Me.Methods.Count = 0 Then
            Me.Methods.Add(BackupDir.MethodEnum.Date_NotEqual)
            If Not Me.BZip2 AndAlso Not Me.GZip Then
                Me.Methods.Add(BackupDir.MethodEnum.Size_NotEqual)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Writes the same layout the constructor reads. Flags come from the effective getters, so a
    ''' stored GZip hidden by BZip2 or Size_NotEqual is not written, and "H" is not written when
    ''' week history is on.
    ''' </summary>
    Public Function ToString() As String
        Dim sbReturn As New Text.StringBuilder
        If Me.Recursive Then
            sbReturn.Append("r")
        End If
        If Me.RemovableDrive Then
            sbReturn.Append("W")
        End If
        If Me.History_Week Then
            sbReturn.Append("h")
        End If
        If Me.History_Month Then
            sbReturn.Append("H")
        End If
        If Me.Incremental Then
            sbReturn.Append("i")
        End If
        If Me.GZip Then
            sbReturn.Append("z")
        End If
        If Me.BZip2 Then
            sbReturn.Append("j")
        End If
        If Me.NoHiddenDirectories Then
            sbReturn.Append("V")
        End If
        If Me.NoHiddenFiles Then
            ' Both "V" and "v" are written when hidden directories are excluded, because
            ' NoHiddenFiles was set from "V" during parsing.
            sbReturn.Append("v")
        End If
        If Me.MarkDeleted Then
            sbReturn.Append("x")
        End If
        If Me.MD5 Then
            sbReturn.Append("5")
        End If
        For Each Methode As BackupDir.MethodEnum In Me.Methods
            Select Case Methode
                Case BackupDir.MethodEnum.ArchiveBit_Keep
                    sbReturn.Append("a")
                Case BackupDir.MethodEnum.ArchiveBit_Reset
                    sbReturn.Append("A")
                Case BackupDir.MethodEnum.Date_Newer
                    sbReturn.Append("d")
                Case BackupDir.MethodEnum.Date_NotEqual
                    sbReturn.Append("D")
                Case BackupDir.MethodEnum.Size_NotEqual
                    sbReturn.Append("s")
            End Select
        Next
        sbReturn.Append(vbTab)
        sbReturn.Append(Me.Path)
        sbReturn.Append(vbTab)
        sbReturn.Append(Me.Alias)
        sbReturn.Append(vbTab)
        sbReturn.Append(String.Join("|", Me.Include.ToArray))
        sbReturn.Append(vbTab)
        sbReturn.Append(String.Join("|", Me.Ignore.ToArray))
        Return sbReturn.ToString
    End Function
    Public Function GetDirectoryInfo() As DelimonIO.DirectoryInfo
        Return New DelimonIO.DirectoryInfo(Me.Path)
    End Function
    ''' <summary>
    ''' Looks at the history root without adding the week or month folder. It keeps the incremental
    ''' flag untouched, so it can be called at any time without side effects.
    ''' </summary>
    Public Function HasBackup(strTargetRoot As String) As Boolean
        Return Common.HasFile(Me.GetBackupDir(strTargetRoot, True, True))
    End Function
    ''' <summary>
    ''' Without an alias, each drive and folder segment becomes a subfolder. Example: target
    ''' "E:\Backup" with source "C:\Data\Docs" gives "E:\Backup\C\Data\Docs". Pass boolHistoryRoot
    ''' to stop above the week or month folder.
    ''' </summary>
    Public Function GetBackupDir(strTargetRoot As String, Optional boolHistoryRoot As Boolean = False, Optional boolKeepIncremental As Boolean = False) As String
        Dim strReturn As String
        Dim arrPathParts As String()
        Dim datMonday As Date
        Dim intWeekOfYear As Integer
        strReturn = strTargetRoot
        If Me.Alias.Length > 0 Then
            strReturn = DelimonIO.Path.Combine(strReturn, Me.Alias)
        Else
            arrPathParts = Me.Path.Split({":"c, "/"c, "\"c})
            For Each strDirPart As String In arrPathParts
                If strDirPart.Length > 0 Then
                    strReturn = DelimonIO.Path.Combine(strReturn, strDirPart)
                End If
            Next
        End If
        If Not boolHistoryRoot Then
            If Me.History_Week Then
                ' Moves back to this week's Monday, treating Sunday as day seven. On a Wednesday,
                ' DayOfWeek is 3, so 2 days are subtracted; on a Sunday, 6 are.
                datMonday = Now.AddDays(-If(Now.DayOfWeek = DayOfWeek.Sunday, 6, Now.DayOfWeek - 1))
                intWeekOfYear = Threading.Thread.CurrentThread.CurrentCulture.Calendar.GetWeekOfYear(datMonday, Globalization.CalendarWeekRule.FirstFourDayWeek, DayOfWeek.Monday)
                ' Produces "<year> - KW <week>" with the week padded to two digits, so week 7
                ' becomes "07". This matches PATTERN_HISTORY.
                strReturn = DelimonIO.Path.Combine(strReturn, String.Format("{0} - KW {1}", datMonday.ToString(BackupDir.FORMAT_HISTORY_WEEK), intWeekOfYear.ToString("0#")))
            End If
            If Me.History_Month Then
                strReturn = DelimonIO.Path.Combine(strReturn, Now.ToString(BackupDir.FORMAT_HISTORY_MONTH))
            End If
        End If
        ' Side effect: when incremental mode is on but the target folder does not exist yet, the
        ' flag is cleared on this instance. Later calls to Incremental, GetLatestBackup and
        ' MoveUnusedIncrementals then act as for a full backup.
        If Not boolKeepIncremental Then
            If Me._boolIncremental AndAlso Not DelimonIO.Directory.Exists(strReturn) Then
                Me._boolIncremental = False
            End If
        End If
        Return strReturn
    End Function
    Public Function GetIncrementalRoot(strTargetRoot As String) As String
        Return DelimonIO.Path.Combine(Me.GetBackupDir(strTargetRoot), BackupDir.INCREMENTAL_DIR_NAME)
    End Function
    ''' <summary>
    ''' A Date parameter cannot be Nothing, so the default compares equal to Date.MinValue and the
    ''' current time is used instead.
    ''' </summary>
    Public Function GetIncrementalDir(strTargetRoot As String, Optional datDate As Date = Nothing) As String
        Dim strReturn As String
        Dim strFormat As String
        strFormat = BackupDir.FORMAT_INCREMENTAL_DIR
        If datDate = Nothing Then
            datDate = Now
        End If
        strReturn = DelimonIO.Path.Combine(Me.GetIncrementalRoot(strTargetRoot), datDate.ToString(strFormat))
        Return strReturn
    End Function
    ''' <summary>
    ''' Must be called after incremental folders change on disk, otherwise GetLatestBackup keeps
    ''' returning paths from the stale map.
    ''' </summary>
    Public Sub ResetIncrementalFileList()
        Me._dicIncrementalBackupFiles = Nothing
    End Sub
    ''' <summary>
    ''' Returns the full path of the newest stored copy of a file given relative to the backup
    ''' folder. That copy may be a deleted marker, and the path may not exist. Incremental folders
    ''' are searched first; otherwise the main backup folder is used.
    ''' </summary>
    Public Function GetLatestBackup(strTargetRoot As String, strFile As String) As String
        Dim strBackupDir As String
        Dim strIncrementalRoot As String
        Dim strReturn As String
        Dim strOriginalFile As String
        Dim strOriginalFileRelative As String
        Dim lstFiles As List(Of String)
        Dim strDeletedMarker As String
        Dim strGZipOriginalDeletedMarker As String
        Dim arrDirs As String()
        Dim strDir As String
        Dim strRelativeDir As String
        strBackupDir = Me.GetBackupDir(strTargetRoot)
        strIncrementalRoot = DelimonIO.Path.Combine(strBackupDir, BackupDir.INCREMENTAL_DIR_NAME)
        strReturn = ""
        strOriginalFile = ""
        ' For a compressed name such as "docs\a.txt.gz", strOriginalFile becomes "docs\a.txt". A
        ' deleted marker stored under the uncompressed name can then also be found.
        If (Me.BZip2 AndAlso strFile.EndsWith(".bz2", StringComparison.OrdinalIgnoreCase)) _
            OrElse (Me.GZip AndAlso strFile.EndsWith(".gz", StringComparison.OrdinalIgnoreCase)) Then
            strOriginalFile = strFile.Substring(0, strFile.Length - DelimonIO.Path.GetExtension(strFile).Length)
        End If
        If Me.Incremental Then
            strOriginalFileRelative = strFile
            strDeletedMarker = strOriginalFileRelative & BackupDir.DELETED_SUFFIX
            strGZipOriginalDeletedMarker = strOriginalFile & BackupDir.DELETED_SUFFIX
            Dim strStorageFileRelative As String = Nothing
            Dim strDeletedMarkerRelative As String = Nothing
            Dim strStorageFileOriginalRelative As String = Nothing
            If Me._dicIncrementalBackupFiles Is Nothing Then
                If DelimonIO.Directory.Exists(strIncrementalRoot) Then
                    arrDirs = DelimonIO.Directory.GetDirectories(DelimonIO.Path.Combine(Me.GetBackupDir(strTargetRoot), BackupDir.INCREMENTAL_DIR_NAME))

                    Dim datNow As Date = Now
                    ' Folders are visited oldest first, so a later folder overwrites an earlier
                    ' entry for the same relative path. Each key ends up holding its newest copy.
                    Array.Sort(arrDirs)
                    Me._dicIncrementalBackupFiles = New Dictionary(Of String, String)
                    For Each strDir In arrDirs
                        If Not strDir.EndsWith(BackupDir.UNUSED_INCREMENTAL_DIR_NAME, StringComparison.OrdinalIgnoreCase) Then
                            lstFiles = DelimonIO.Directory.GetFiles(strDir, "*", DelimonIO.SearchOption.AllDirectories, Nothing, False)
                            For Each strFullFile As String In lstFiles
                                ' The substring keeps the leading separator, which is why the
                                ' lookups below prefix one to their keys.
                                strRelativeDir = strFullFile.Substring(strDir.Length)
                                Me._dicIncrementalBackupFiles(strRelativeDir.ToLower) = strFullFile
                            Next
                        End If
                    Next
                Else
                    Me._dicIncrementalBackupFiles = New Dictionary(Of String, String)
                End If
            End If
            If Not strOriginalFileRelative.StartsWith(System.IO.Path.DirectorySeparatorChar) Then
                strOriginalFileRelative = System.IO.Path.DirectorySeparatorChar & strFile
            End If
            If Not strDeletedMarker.StartsWith(System.IO.Path.DirectorySeparatorChar) Then
                strDeletedMarker = System.IO.Path.DirectorySeparatorChar & strDeletedMarker
            End If
            If Not strGZipOriginalDeletedMarker.StartsWith(System.IO.Path.DirectorySeparatorChar) Then
                strGZipOriginalDeletedMarker = System.IO.Path.DirectorySeparatorChar & strGZipOriginalDeletedMarker
            End If
            ' Uses Or rather than OrElse so all three lookups run and each output variable is
            ' filled when its key exists.
            If Me._dicIncrementalBackupFiles.TryGetValue(strOriginalFileRelative.ToLower, strStorageFileRelative) _
                Or Me._dicIncrementalBackupFiles.TryGetValue(strDeletedMarker.ToLower, strDeletedMarkerRelative) _
                Or Me._dicIncrementalBackupFiles.TryGetValue(strGZipOriginalDeletedMarker.ToLower, strStorageFileOriginalRelative) _
                Then
                If strStorageFileRelative IsNot Nothing Then
                    strReturn = strStorageFileRelative
                End If
                If strDeletedMarkerRelative IsNot Nothing Then
                    ' All candidates sit under the same incremental root with sortable timestamp
                    ' folder names. The string that compares greater is therefore the newer run,
                    ' so a deletion recorded after the last copy wins.
                    If strDeletedMarkerRelative > strReturn OrElse strReturn.Length = 0 Then
                        strReturn = strDeletedMarkerRelative
                    End If
                End If
                If strStorageFileOriginalRelative IsNot Nothing Then
                    If strStorageFileOriginalRelative > strReturn OrElse strReturn.Length = 0 Then
                        strReturn = strStorageFileOriginalRelative
                    End If
                End If
            End If
        End If
        ' Fallback when no incremental copy exists: the plain file in the backup folder, or its
        ' deleted marker when only the marker is present.
        If strReturn.Length = 0 Then
            strReturn = DelimonIO.Path.Combine(strBackupDir, strFile)
            If Not DelimonIO.File.Exists(strReturn) AndAlso DelimonIO.File.Exists(strReturn & BackupDir.DELETED_SUFFIX) Then
                strReturn = strReturn & BackupDir.DELETED_SUFFIX
            ElseIf strOriginalFile.Length > 0 AndAlso Not DelimonIO.File.Exists(strReturn) AndAlso DelimonIO.File.Exists(DelimonIO.Path.Combine(strBackupDir, strOriginalFile) & BackupDir.DELETED_SUFFIX) Then
                strReturn = DelimonIO.Path.Combine(strBackupDir, strOriginalFile) & BackupDir.DELETED_SUFFIX
            End If
        End If
        Return strReturn
    End Function
    Public Function Check(strSourceFile As String, strTargetFile As String) As Boolean
        Return Me.Check(New DelimonIO.FileInfo(strSourceFile), New DelimonIO.FileInfo(strTargetFile))
    End Function
    ''' <summary>
    ''' Returns True when the file must be copied: the target is missing or is a deleted marker, or
    ''' any configured rule reports a change. The rules are ORed, and the loop stops at the first
    ''' True.
    ''' </summary>
    Public Function Check(fliSourceFile As DelimonIO.FileInfo, fliTargetFile As DelimonIO.FileInfo) As Boolean
        Dim boolReturn As Boolean = False
        If fliSourceFile IsNot Nothing AndAlso fliTargetFile IsNot Nothing Then
            If Not fliTargetFile.Exists OrElse fliTargetFile.Name.EndsWith(BackupDir.DELETED_SUFFIX, StringComparison.OrdinalIgnoreCase) Then
                boolReturn = True
            Else
                For Each Methode As BackupDir.MethodEnum In Me.Methods
                    Select Case Methode
                        Case BackupDir.MethodEnum.ArchiveBit_Keep, BackupDir.MethodEnum.ArchiveBit_Reset
                            ' Both archive-bit rules only test whether the source still has the
                            ' attribute set. Whether the bit is cleared afterwards is decided
                            ' elsewhere through ResetArchiveBit.
                            boolReturn = (fliSourceFile.Attributes And System.IO.FileAttributes.Archive) = System.IO.FileAttributes.Archive
                        Case BackupDir.MethodEnum.Size_NotEqual
                            boolReturn = fliSourceFile.Length <> fliTargetFile.Length
                        Case BackupDir.MethodEnum.Date_Newer
                            Dim dblSecondDiff As Double
                            dblSecondDiff = fliSourceFile.LastWriteTimeUtc.Subtract(fliTargetFile.LastWriteTimeUtc).TotalSeconds
                            ' Only source times more than 2 seconds newer count. Gaps of 3558 to
                            ' 3602 seconds, just under or over an hour, are treated as unchanged.
                            ' A 10-second gap returns True; a 3600-second gap returns False.
                            boolReturn = dblSecondDiff > 2 AndAlso Not (Math.Abs(dblSecondDiff) > 3558 AndAlso Math.Abs(dblSecondDiff) < 3602)
                        Case BackupDir.MethodEnum.Date_NotEqual
                            Dim dblSecondDiff As Double
                            dblSecondDiff = Math.Abs(fliSourceFile.LastWriteTimeUtc.Subtract(fliTargetFile.LastWriteTimeUtc).TotalSeconds)
                            ' Same tolerances as Date_Newer, but applied to the absolute
                            ' difference, so an older source also counts as changed.
                            boolReturn = dblSecondDiff > 2 AndAlso Not (dblSecondDiff > 3558 AndAlso dblSecondDiff < 3602)
                    End Select
                    If boolReturn Then
                        Exit For
                    End If
                Next
            End If
        End If
        Return boolReturn
    End Function

    ''' <summary>
    ''' Returns one point per history folder, each with its incremental runs. If the history root
    ''' contains anything besides history folders, or is empty, a single point for the root itself
    ''' is returned instead.
    ''' </summary>
    Public Function GetRestorePoints(strTargetRoot As String, Optional boolAddUnusedIncrementals As Boolean = True) As List(Of RestorePoint)
        Dim lstReturn As List(Of RestorePoint)
        Dim strHistoryRoot As String
        Dim arrRestore_Monthly As String()
        Dim strRestorePoint_Monthly As String
        Dim objRestorePoint As RestorePoint
        Dim strIncrementalDirectory As String
        Dim arrIncrementals As String()
        Dim strRestorePoint_Incremental As String
        Dim arrArchive_Incremental As String()
        Dim strArchive_Incremental As String
        lstReturn = New List(Of RestorePoint)
        strHistoryRoot = Me.GetBackupDir(strTargetRoot, True)
        If DelimonIO.Directory.Exists(strHistoryRoot) Then
            arrRestore_Monthly = DelimonIO.Directory.GetDirectories(strHistoryRoot)
            Array.Sort(arrRestore_Monthly)
            ' Every subfolder must match the pattern. A stray folder, including the incremental
            ' folder of a layout without history, switches to the single-point layout.
            If arrRestore_Monthly.Length > 0 AndAlso Array.FindAll(Of String)(arrRestore_Monthly, Function(Item As String) System.Text.RegularExpressions.Regex.IsMatch(Item, BackupDir.PATTERN_HISTORY)).Length = arrRestore_Monthly.Length Then
                For Each strRestorePoint_Monthly In arrRestore_Monthly
                    lstReturn.Add(New BackupDir.RestorePoint With {.Name = DelimonIO.Path.GetFileName(strRestorePoint_Monthly), .Path = strRestorePoint_Monthly, .ParentName = ""})
                Next
            Else
                lstReturn.Add(New BackupDir.RestorePoint With {.Name = BackupDir.RESTORE_POINT_NAME_NOHISTORY, .Path = strHistoryRoot, .ParentName = ""})
            End If
            For intRestoreIndex As Integer = 0 To lstReturn.Count - 1
                objRestorePoint = lstReturn.Item(intRestoreIndex)
                strIncrementalDirectory = DelimonIO.Path.Combine(objRestorePoint.Path, BackupDir.INCREMENTAL_DIR_NAME)
                ' RestorePoint is a structure, so objRestorePoint is a copy. The write-back at the
                ' end of the loop is what makes this new list appear in lstReturn.
                objRestorePoint.IncrementalPoints = New List(Of RestorePoint)
                If DelimonIO.Directory.Exists(strIncrementalDirectory) Then
                    arrIncrementals = DelimonIO.Directory.GetDirectories(strIncrementalDirectory)
                    If arrIncrementals.Length > 0 Then
                        Array.Sort(arrIncrementals)
                        For Each strRestorePoint_Incremental In arrIncrementals
                            If Not strRestorePoint_Incremental.EndsWith(BackupDir.UNUSED_INCREMENTAL_DIR_NAME, StringComparison.OrdinalIgnoreCase) Then
                                objRestorePoint.IncrementalPoints.Add(New RestorePoint With {.Name = DelimonIO.Path.GetFileName(strRestorePoint_Incremental), .ParentName = objRestorePoint.Name, .Path = strRestorePoint_Incremental})
                            ElseIf boolAddUnusedIncrementals Then
                                arrArchive_Incremental = DelimonIO.Directory.GetDirectories(strRestorePoint_Incremental)
                                For Each strArchive_Incremental In arrArchive_Incremental
                                    objRestorePoint.IncrementalPoints.Add(New RestorePoint With {.Name = DelimonIO.Path.GetFileName(strArchive_Incremental), .ParentName = objRestorePoint.Name, .Path = strArchive_Incremental})
                                Next
                            End If
                        Next
                        objRestorePoint.IncrementalPoints.Sort(Function(Item As RestorePoint, Item2 As RestorePoint) Item.Name.CompareTo(Item2.Name))
                    End If
                End If
                lstReturn.Item(intRestoreIndex) = objRestorePoint
            Next
        End If
        Return lstReturn
    End Function
    ''' <summary>
    ''' Moves incremental folders whose files all have a newer copy in a later run into the archive
    ''' folder, oldest first, and returns how many were moved. A failed move records its error in
    ''' staStatus, overwriting any earlier one, and the loop continues.
    ''' </summary>
    Public Function MoveUnusedIncrementals(strTargetRoot As String, ByRef staStatus As Status) As Integer
        Dim arrDirectories As String()
        Dim strDir As String
        Dim intReturn As Integer
        Dim strIncrementalRoot As String
        Dim strArchiveRoot As String
        Dim boolBZip2 As Boolean
        Dim boolGZip As Boolean
        Dim strErrorMessage As String
        Dim strMoveTarget As String
        intReturn = 0
        If Me.Incremental Then
            ' GetIncrementalRoot goes through GetBackupDir, which can clear the incremental flag
            ' when the target folder is missing.
            strIncrementalRoot = Me.GetIncrementalRoot(strTargetRoot)
            strArchiveRoot = DelimonIO.Path.Combine(strIncrementalRoot, BackupDir.UNUSED_INCREMENTAL_DIR_NAME)
            boolBZip2 = Me.BZip2
            boolGZip = Me.GZip
            If DelimonIO.Directory.Exists(strIncrementalRoot) Then
                arrDirectories = DelimonIO.Directory.GetDirectories(strIncrementalRoot)
                Array.Sort(arrDirectories)
                For intDir As Integer = 0 To arrDirectories.Length - 1
                    strDir = arrDirectories(intDir)
                    If Not strDir.EndsWith(BackupDir.UNUSED_INCREMENTAL_DIR_NAME, StringComparison.OrdinalIgnoreCase) AndAlso Me.IsUnusedIncremental(strDir, strDir, strTargetRoot, boolBZip2, boolGZip) Then
                        If Not DelimonIO.Directory.Exists(strArchiveRoot) Then
                            DelimonIO.Directory.CreateDirectory(strArchiveRoot)
                        End If
                        Try
                            strMoveTarget = DelimonIO.Path.Combine(strArchiveRoot, DelimonIO.Path.GetFileName(strDir))
                            ' Directory.Move fails when the destination exists, so an empty
                            ' leftover folder of the same name is removed first. A non-empty one
                            ' is left in place, and the move then fails into the Catch.
                            If DelimonIO.Directory.Exists(strMoveTarget) AndAlso Not Common.HasFile(strMoveTarget) Then
                                DelimonIO.Directory.Delete(strMoveTarget, True)
                            End If
                            DelimonIO.Directory.Move(strDir, DelimonIO.Path.Combine(strArchiveRoot, DelimonIO.Path.GetFileName(strDir)))
                            intReturn += 1
                            ' The moved folder's paths are still in the cached map, and
                            ' IsUnusedIncremental for later folders depends on an accurate map.
                            Me.ResetIncrementalFileList()
                        Catch ex As Exception
                            strErrorMessage = String.Format("Fehler beim Verschieben von {0}:{1}{2}", strDir, vbNewLine, ex.Message)
                            staStatus = New Status(Status.StatusEnum.Error, strErrorMessage)
                        End Try
                    End If
                Next
            End If
        End If
        Return intReturn
    End Function
    ''' <summary>
    ''' Recursively returns True only if every file below strDir, except the checksum file, has a
    ''' newer copy elsewhere in the incremental folders. A folder with no files counts as unused.
    ''' strBackupRoot stays the top run folder so relative paths are taken from it.
    ''' </summary>
    Private Function IsUnusedIncremental(strDir As String, strBackupRoot As String, strTargetRoot As String, boolBZip2 As Boolean, boolGZip As Boolean) As Boolean
        Dim boolReturn As Boolean = True
        Dim arrDirectories As String()
        Dim arrFiles As String()
        Dim strSingleDirectory As String
        Dim strSingleFile As String
        Dim strOriginalFile As String
        Dim strRelativeFile As String
        Dim strLastBackupFile As String
        If boolReturn Then
            arrDirectories = DelimonIO.Directory.GetDirectories(strDir)
            For Each strSingleDirectory In arrDirectories
                boolReturn = boolReturn AndAlso Me.IsUnusedIncremental(strSingleDirectory, strBackupRoot, strTargetRoot, boolBZip2, boolGZip)
            Next
            If boolReturn Then
                arrFiles = DelimonIO.Directory.GetFiles(strDir)
                For Each strSingleFile In arrFiles
                    If Not strSingleFile.EndsWith(BackupDir.HASH_FILE_NAME, StringComparison.OrdinalIgnoreCase) Then
                        strOriginalFile = strSingleFile
                        If boolBZip2 AndAlso strOriginalFile.EndsWith(".bz2", StringComparison.OrdinalIgnoreCase) Then
                            strOriginalFile = strOriginalFile.Substring(0, strOriginalFile.Length - ".bz2".Length)
                        ElseIf boolGZip AndAlso strOriginalFile.EndsWith(".gz", StringComparison.OrdinalIgnoreCase) Then
                            strOriginalFile = strOriginalFile.Substring(0, strOriginalFile.Length - ".gz".Length)
                        End If
                        ' The +1 skips the separator after the run folder. For "...\run\sub\x.txt"
                        ' this gives "sub\x.txt", the form GetLatestBackup expects.
                        strRelativeFile = strSingleFile.Substring(strBackupRoot.Length + 1)
                        strLastBackupFile = Me.GetLatestBackup(strTargetRoot, strRelativeFile)
                        ' If the newest copy is this very file, or a path that sorts lower, or
                        ' lies outside the incremental folders, this run is still needed.
                        If strLastBackupFile <= strSingleFile OrElse strLastBackupFile.IndexOf(BackupDir.INCREMENTAL_DIR_NAME, StringComparison.OrdinalIgnoreCase) = -1 Then
                            boolReturn = False
                            Exit For
                        End If
                    End If
                Next
            End If
        End If
        Return boolReturn
    End Function
    ''' <summary>
    ''' Value type: changes to a copy are lost unless it is stored back. The public fields also
    ''' bypass the setters' null handling.
    ''' </summary>
    Public Structure RestorePoint
        Public _strName As String
        Public _strParentName As String
        Public _strPath As String
        Public _lstIncrementalPoints As List(Of RestorePoint)

        Public Property Name As String
            Get
                Return Me._strName
            End Get
            Set(value As String)
                Me._strName = If(value Is Nothing, "", value)
            End Set
        End Property
        Public Property ParentName As String
            Get
                Return Me._strParentName
            End Get
            Set(value As String)
                Me._strParentName = If(value Is Nothing, "", value)
            End Set
        End Property
        ''' <summary>
        ''' Prefixes the parent for incremental points, for example "Parent: Name". Top-level points
        ''' have an empty parent and show only their name.
        ''' </summary>
        Public ReadOnly Property FullName As String
            Get
                Dim strReturn As String
                strReturn = Me.Name
                If Me.ParentName.Length > 0 Then
                    strReturn = Me.ParentName & ": " & Me.Name
                End If
                Return strReturn
            End Get
        End Property
        Public Property Path As String
            Get
                Return Me._strPath
            End Get
            Set(value As String)
                Me._strPath = If(value Is Nothing, "", value)
                If Me._strPath.EndsWith("\") OrElse Me._strPath.EndsWith("/") Then
                    Me._strPath = Me._strPath.Substring(0, Me._strPath.Length - 1)
                End If
            End Set
        End Property
        Public Property IncrementalPoints As List(Of RestorePoint)
            Get
                If Me._lstIncrementalPoints Is Nothing Then
                    Me._lstIncrementalPoints = New List(Of RestorePoint)
                End If
                Return Me._lstIncrementalPoints
            End Get
            Set(value As List(Of RestorePoint))
                Me._lstIncrementalPoints = value
            End Set
        End Property

        ''' <summary>
        ''' Collects, depth-first, up to intMax backup file paths under this point. A file matches
        ''' when its reconstructed source path contains strSearch, ignoring case.
        ''' </summary>
        Public Function SearchFiles(strSearch As String, strOriginalRoot As String, intMax As Integer) As List(Of String)
            Dim lstFound As List(Of String)
            lstFound = New List(Of String)
            Me.SearchFiles(strSearch, strOriginalRoot, Me.Path, lstFound, intMax)
            Return lstFound
        End Function
        Private Sub SearchFiles(strSearch As String, strOriginalRoot As String, strDir As String, ByRef lstFound As List(Of String), intMax As Integer)
            Dim strRelativeDir As String
            Dim strOriginalDir As String
            Dim arrDirs As String()
            Dim strSubDir As String
            Dim arrFiles As String()
            Dim strFile As String
            ' Math.Min handles the starting call where strDir equals Path and there is no
            ' separator to skip. Example: Path "E:\B\Data" with strDir "E:\B\Data\sub" gives
            ' "sub".
            strRelativeDir = strDir.Substring(Math.Min(strDir.Length, Me.Path.Length + 1))
            strOriginalDir = DelimonIO.Path.Combine(strOriginalRoot, strRelativeDir)
            If lstFound.Count < intMax Then
                arrDirs = DelimonIO.Directory.GetDirectories(strDir)
                For Each strSubDir In arrDirs
                    ' Incremental run folders are skipped so only this point's own copies are
                    ' searched.
                    If strSubDir.Length > 0 AndAlso Not strSubDir.EndsWith(BackupDir.INCREMENTAL_DIR_NAME, StringComparison.OrdinalIgnoreCase) Then
                        Me.SearchFiles(strSearch, strOriginalRoot, strSubDir, lstFound, intMax)
                    End If
                Next
                arrFiles = DelimonIO.Directory.GetFiles(strDir)
                For Each strFile In arrFiles
                    ' The match is tested against the source-side path (for example
                    ' "C:\Data\sub\x.txt"), but the backup path is what gets added. The checksum
                    ' file is never returned.
                    If lstFound.Count < intMax AndAlso DelimonIO.Path.Combine(strOriginalDir, DelimonIO.Path.GetFileName(strFile)).IndexOf(strSearch, StringComparison.OrdinalIgnoreCase) > -1 AndAlso Not strFile.EndsWith(BackupDir.HASH_FILE_NAME, StringComparison.OrdinalIgnoreCase) Then
                        lstFound.Add(strFile)
                        If lstFound.Count >= intMax Then
                            Exit For
                        End If
                    End If
                Next
            End If
        End Sub
    End Structure
End Class
