''' <summary>
''' Result of a step: OK, Warning or Error with a message. A new Status is OK with an empty
''' message.
''' </summary>
Public Class Status

    Public Enum StatusEnum
        OK = 0
        Warning = 1
        [Error] = 2
    End Enum

#Region " Members "

    Private _staStatus As StatusEnum = StatusEnum.OK
    Private _strMessage As String = ""

#End Region

#Region " Constructor "

    Public Sub New()
    End Sub

    Public Sub New(ByVal staStatus As StatusEnum, ByVal strMessage As String)
        _staStatus = staStatus
        Message = strMessage
    End Sub

#End Region

#Region " Properties "

    Public Property Status() As StatusEnum
        Get
            Return _staStatus
        End Get
        Set(ByVal value As StatusEnum)
            _staStatus = value
        End Set
    End Property

    ''' <summary>
    ''' Never Nothing, so callers can read Length directly.
    ''' </summary>
    Public Property Message() As String
        Get
            Return _strMessage
        End Get
        Set(ByVal value As String)
            _strMessage = If(value, "")
        End Set
    End Property

    Public ReadOnly Property IsOK() As Boolean
        Get
            Return _staStatus = StatusEnum.OK
        End Get
    End Property

    Public ReadOnly Property IsWarning() As Boolean
        Get
            Return _staStatus = StatusEnum.Warning
        End Get
    End Property

    Public ReadOnly Property IsError() As Boolean
        Get
            Return _staStatus = StatusEnum.Error
        End Get
    End Property

#End Region

End Class
