''' <summary>
''' Read stream wrapper that counts the bytes read and raises Progress after every read.
''' </summary>
Public Class ProgressStream
    Inherits IO.Stream

#Region " Members "

    ''' <summary>
    ''' The wrapped stream. Read, Close, Length and CanRead pass through to it. Reset replaces it
    ''' when given a stream, and rewinds it when given Nothing.
    ''' </summary>
    Private _stmStream As IO.Stream
    Private _strMessage As String = ""
    Private _lngBytesRead As Long = 0
    ''' <summary>
    ''' This is the total that the progress fraction is measured against. It stays 0 when the
    ''' wrapped stream cannot seek, and Read then reports a fraction of 1 on every call.
    ''' </summary>
    Private _lngBytesToRead As Long = 0
    ''' <summary>
    ''' Start time for BytesPerSecond. Reset sets it again, so the rate only covers reads since the
    ''' last reset.
    ''' </summary>
    Private _datStart As Date = Now

#End Region

#Region " Events "

    Public Event Progress As DlgProgressEvent

    ''' <summary>
    ''' dblProgress is a fraction from 0 to 1, not a percentage. For example, 512 bytes read of
    ''' 2,048 gives 0.25.
    ''' </summary>
    Public Delegate Sub DlgProgressEvent(ByVal strMessage As String, ByVal lngRead As Long, ByVal lngTotal As Long, ByVal dblProgress As Double, ByVal dblBytesPerSecond As Double)

#End Region

#Region " Constructor "

    Public Sub New(ByVal stmStream As IO.Stream, ByVal strMessage As String)
        Reset(stmStream, strMessage)
    End Sub

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Starts counting again. With Nothing the same stream is rewound to its start, otherwise the
    ''' given stream is read from now on.
    ''' </summary>
    Public Sub Reset(ByVal stmStream As IO.Stream, ByVal strMessage As String)

        If stmStream Is Nothing Then
            ' Rewinding needs a seekable stream. A stream that cannot seek throws
            ' NotSupportedException here.
            _stmStream.Position = 0
        Else
            _stmStream = stmStream
        End If

        Message = strMessage
        _lngBytesRead = 0
        ' The total is counted from the current position, not from the start. A 10,000-byte stream
        ' standing at position 4,000 gives 6,000.
        _lngBytesToRead = If(_stmStream.CanSeek, _stmStream.Length - _stmStream.Position, 0)
        _datStart = Now

    End Sub

    Public Overrides Function Read(ByVal bytBuffer() As Byte, ByVal intOffset As Integer, ByVal intCount As Integer) As Integer

        Dim intRead As Integer = _stmStream.Read(bytBuffer, intOffset, intCount)

        _lngBytesRead += intRead
        ' The event fires on every Read, including the final read that returns 0 bytes. In VB, /
        ' on two Longs yields a Double, so 3,000 of 6,000 gives 0.5.
        RaiseEvent Progress(Message, _lngBytesRead, _lngBytesToRead, If(_lngBytesToRead > 0, _lngBytesRead / _lngBytesToRead, 1), BytesPerSecond)

        Return intRead

    End Function

    Public Overrides Sub Close()
        ' Closing the wrapper also closes the wrapped stream, so the caller must not use that
        ' stream afterwards.
        _stmStream.Close()
        MyBase.Close()
    End Sub

#End Region

#Region " Properties "

    Public Property Message() As String
        Get
            Return _strMessage
        End Get
        Set(ByVal value As String)
            ' Nothing is stored as an empty string, so Progress never passes Nothing as the
            ' message.
            _strMessage = If(value, "")
        End Set
    End Property

    Public ReadOnly Property BytesRead() As Long
        Get
            Return _lngBytesRead
        End Get
    End Property

    ''' <summary>
    ''' Length of the stream from where reading started.
    ''' </summary>
    Public ReadOnly Property BytesToRead() As Long
        Get
            Return _lngBytesToRead
        End Get
    End Property

    Public ReadOnly Property BytesPerSecond() As Double
        Get
            ' The rate is the bytes read divided by the seconds since the start, e.g. 6,000 bytes
            ' after 2 seconds gives 3,000. If no time has passed yet, it returns 0 to avoid
            ' dividing by zero.
            Dim dblSeconds As Double = Now.Subtract(_datStart).TotalSeconds
            Return If(dblSeconds > 0, _lngBytesRead / dblSeconds, 0)
        End Get
    End Property

#End Region

#Region " Stream "

    Public Overrides ReadOnly Property CanRead As Boolean
        Get
            Return _stmStream.CanRead
        End Get
    End Property

    Public Overrides ReadOnly Property CanSeek As Boolean
        Get
            ' This reports False even when the wrapped stream can seek, because Seek and setting
            ' Position both throw.
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property CanWrite As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property Length As Long
        Get
            ' This is the whole length of the wrapped stream. After a reset in mid-stream it is
            ' larger than BytesToRead.
            Return _stmStream.Length
        End Get
    End Property

    ''' <summary>
    ''' The bytes read so far, so a new or reset stream stands at 0.
    ''' </summary>
    Public Overrides Property Position As Long
        Get
            Return _lngBytesRead
        End Get
        Set(ByVal value As Long)
            Throw New NotSupportedException
        End Set
    End Property

    ''' <summary>
    ''' Nothing to flush, because the wrapper never writes.
    ''' </summary>
    Public Overrides Sub Flush()
    End Sub

    Public Overrides Function Seek(ByVal lngOffset As Long, ByVal soOrigin As IO.SeekOrigin) As Long
        Throw New NotSupportedException
    End Function

    Public Overrides Sub SetLength(ByVal lngValue As Long)
        Throw New NotSupportedException
    End Sub

    Public Overrides Sub Write(ByVal bytBuffer() As Byte, ByVal intOffset As Integer, ByVal intCount As Integer)
        Throw New NotSupportedException
    End Sub

#End Region

End Class
