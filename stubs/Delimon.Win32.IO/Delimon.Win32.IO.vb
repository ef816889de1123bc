' Stand-in for the Delimon.Win32.IO long-path library, which no registry serves. Only the members
' that MiniBackup calls are here, and each one hands on to System.IO.

#Region " Enums "

Public Enum FileMode
    Create = System.IO.FileMode.Create
    Open = System.IO.FileMode.Open
End Enum

Public Enum FileAccess
    Read = System.IO.FileAccess.Read
    Write = System.IO.FileAccess.Write
    ReadWrite = System.IO.FileAccess.ReadWrite
End Enum

Public Enum FileShare
    None = System.IO.FileShare.None
    Write = System.IO.FileShare.Write
End Enum

<Flags()>
Public Enum FileAttributes
    Hidden = System.IO.FileAttributes.Hidden
    Archive = System.IO.FileAttributes.Archive
End Enum

Public Enum SearchOption
    TopDirectoryOnly = System.IO.SearchOption.TopDirectoryOnly
    AllDirectories = System.IO.SearchOption.AllDirectories
End Enum

#End Region

#Region " Path "

Public Class Path

    Public Shared Function Combine(ByVal strPath1 As String, ByVal strPath2 As String) As String
        Return System.IO.Path.Combine(strPath1, strPath2)
    End Function

    Public Shared Function GetDirectoryName(ByVal strPath As String) As String
        Return System.IO.Path.GetDirectoryName(strPath)
    End Function

    Public Shared Function GetFileName(ByVal strPath As String) As String
        Return System.IO.Path.GetFileName(strPath)
    End Function

    Public Shared Function GetFileNameWithoutExtension(ByVal strPath As String) As String
        Return System.IO.Path.GetFileNameWithoutExtension(strPath)
    End Function

    Public Shared Function GetExtension(ByVal strPath As String) As String
        Return System.IO.Path.GetExtension(strPath)
    End Function

End Class

#End Region

#Region " File "

''' <summary>
''' Each member passes the call straight to System.IO, so the runtime's own path-length limits apply
''' here, unlike the long-path library this stands in for, which exists to handle paths longer than
''' System.IO accepts.
''' </summary>
Public Class File

    Public Shared Function Exists(ByVal strPath As String) As Boolean
        Return System.IO.File.Exists(strPath)
    End Function

    Public Shared Sub Delete(ByVal strPath As String)
        System.IO.File.Delete(strPath)
    End Sub

    Public Shared Sub Move(ByVal strSource As String, ByVal strTarget As String)
        System.IO.File.Move(strSource, strTarget)
    End Sub

    Public Shared Function Open(ByVal strPath As String, ByVal fmMode As FileMode, ByVal faAccess As FileAccess, Optional ByVal fsShare As FileShare = FileShare.None) As FileStream
        Return New FileStream(strPath, fmMode, faAccess, fsShare)
    End Function

    Public Shared Function OpenRead(ByVal strPath As String) As FileStream
        Return New FileStream(strPath, FileMode.Open, FileAccess.Read, System.IO.FileShare.Read)
    End Function

    Public Shared Function ReadAllLines(ByVal strPath As String, ByVal encEncoding As System.Text.Encoding) As String()
        Return System.IO.File.ReadAllLines(strPath, encEncoding)
    End Function

    Public Shared Function ReadAllText(ByVal strPath As String, ByVal encEncoding As System.Text.Encoding) As String
        Return System.IO.File.ReadAllText(strPath, encEncoding)
    End Function

    Public Shared Sub WriteAllLines(ByVal strPath As String, ByVal strLines As String(), ByVal encEncoding As System.Text.Encoding)
        System.IO.File.WriteAllLines(strPath, strLines, encEncoding)
    End Sub

    Public Shared Sub WriteAllText(ByVal strPath As String, ByVal strText As String, Optional ByVal encEncoding As System.Text.Encoding = Nothing)
        If encEncoding Is Nothing Then
            System.IO.File.WriteAllText(strPath, strText)
        Else
            System.IO.File.WriteAllText(strPath, strText, encEncoding)
        End If
    End Sub

    Public Shared Function GetLastWriteTime(ByVal strPath As String) As Date
        Return System.IO.File.GetLastWriteTime(strPath)
    End Function

End Class

Public Class FileStream
    Inherits System.IO.FileStream

    Public Sub New(ByVal strPath As String, ByVal fmMode As FileMode, ByVal faAccess As FileAccess, ByVal fsShare As FileShare)
        MyBase.New(strPath, CType(fmMode, System.IO.FileMode), CType(faAccess, System.IO.FileAccess), CType(fsShare, System.IO.FileShare))
    End Sub

End Class

#End Region

#Region " Directory "

Public Class Directory

    Public Shared Function Exists(ByVal strPath As String) As Boolean
        Return System.IO.Directory.Exists(strPath)
    End Function

    Public Shared Sub CreateDirectory(ByVal strPath As String)
        System.IO.Directory.CreateDirectory(strPath)
    End Sub

    Public Shared Sub Delete(ByVal strPath As String, ByVal boolRecursive As Boolean)
        System.IO.Directory.Delete(strPath, boolRecursive)
    End Sub

    Public Shared Sub Move(ByVal strSource As String, ByVal strTarget As String)
        System.IO.Directory.Move(strSource, strTarget)
    End Sub

    Public Shared Function GetDirectories(ByVal strPath As String) As String()
        Return System.IO.Directory.GetDirectories(strPath)
    End Function

    Public Shared Function GetFiles(ByVal strPath As String) As String()
        Return System.IO.Directory.GetFiles(strPath)
    End Function

    ''' <summary>
    ''' The callers pass Nothing and False for the last two arguments; they change nothing here.
    ''' </summary>
    Public Shared Function GetFiles(ByVal strPath As String, ByVal strPattern As String, ByVal soOption As SearchOption, ByVal objUnused As Object, ByVal boolUnused As Boolean) As List(Of String)
        Return New List(Of String)(System.IO.Directory.GetFiles(strPath, strPattern, CType(soOption, System.IO.SearchOption)))
    End Function

    Public Shared Function GetFileSystemEntries(ByVal strPath As String) As String()
        Return System.IO.Directory.GetFileSystemEntries(strPath)
    End Function

End Class

#End Region

#Region " FileInfo, DirectoryInfo "

Public Class FileInfo

    Private _fiInfo As System.IO.FileInfo

    Public Sub New(ByVal strPath As String)
        _fiInfo = New System.IO.FileInfo(strPath)
    End Sub

    Public ReadOnly Property Exists As Boolean
        Get
            Return _fiInfo.Exists
        End Get
    End Property

    Public ReadOnly Property FullName As String
        Get
            Return _fiInfo.FullName
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Return _fiInfo.Name
        End Get
    End Property

    Public ReadOnly Property Length As Long
        Get
            Return _fiInfo.Length
        End Get
    End Property

    Public ReadOnly Property IsReadOnly As Boolean
        Get
            Return _fiInfo.IsReadOnly
        End Get
    End Property

    Public ReadOnly Property Directory As DirectoryInfo
        Get
            Return New DirectoryInfo(_fiInfo.DirectoryName)
        End Get
    End Property

    Public Property Attributes As FileAttributes
        Get
            Return CType(_fiInfo.Attributes, FileAttributes)
        End Get
        Set(ByVal value As FileAttributes)
            _fiInfo.Attributes = CType(value, System.IO.FileAttributes)
        End Set
    End Property

    Public Property CreationTimeUtc As Date
        Get
            Return _fiInfo.CreationTimeUtc
        End Get
        Set(ByVal value As Date)
            _fiInfo.CreationTimeUtc = value
        End Set
    End Property

    Public Property LastAccessTimeUtc As Date
        Get
            Return _fiInfo.LastAccessTimeUtc
        End Get
        Set(ByVal value As Date)
            _fiInfo.LastAccessTimeUtc = value
        End Set
    End Property

    Public Property LastWriteTimeUtc As Date
        Get
            Return _fiInfo.LastWriteTimeUtc
        End Get
        Set(ByVal value As Date)
            _fiInfo.LastWriteTimeUtc = value
        End Set
    End Property

    Public Sub Refresh()
        _fiInfo.Refresh()
    End Sub

    Public Function OpenRead() As FileStream
        Return File.OpenRead(_fiInfo.FullName)
    End Function

    Public Function Open(ByVal fmMode As FileMode, ByVal faAccess As FileAccess, ByVal fsShare As FileShare) As FileStream
        Return File.Open(_fiInfo.FullName, fmMode, faAccess, fsShare)
    End Function

End Class

Public Class DirectoryInfo

    Private _diInfo As System.IO.DirectoryInfo

    Public Sub New(ByVal strPath As String)
        _diInfo = New System.IO.DirectoryInfo(strPath)
    End Sub

    Public ReadOnly Property FullName As String
        Get
            Return _diInfo.FullName
        End Get
    End Property

    Public ReadOnly Property Exists As Boolean
        Get
            Return _diInfo.Exists
        End Get
    End Property

    Public ReadOnly Property Attributes As FileAttributes
        Get
            Return CType(_diInfo.Attributes, FileAttributes)
        End Get
    End Property

    Public Function GetDirectories() As DirectoryInfo()
        Return Array.ConvertAll(_diInfo.GetDirectories(), Function(diItem) New DirectoryInfo(diItem.FullName))
    End Function

    Public Function GetFiles() As FileInfo()
        Return Array.ConvertAll(_diInfo.GetFiles(), Function(fiItem) New FileInfo(fiItem.FullName))
    End Function

End Class

#End Region
