' Carries the result of a registration inquiry, meaning a result byte, club id, club name and last
' message, to COM callers. Instances come only from the Friend constructor inside this assembly.
' After that, each property reads or replaces its private field.
Imports System.Runtime.InteropServices

<ComClass(ComServerRegistrationInfo.ClassId, ComServerRegistrationInfo.InterfaceId, ComServerRegistrationInfo.EventsId)>
Public Class ComServerRegistrationInfo
    '
    Public Const ClassId As String = "663ddb57-2eb0-4c8e-b637-80778ea55543"
    Public Const InterfaceId As String = "d7cfd745-52b3-416a-a37f-072b181b481f"
    Public Const EventsId As String = "8bc7e434-9d26-4950-a178-b916d3f016ba"
    ''' <summary>
    ''' Stored exactly as given. This class does not interpret the byte.
    ''' </summary>
    Private _registrationResult As Byte
    Private _clubId As String
    Private _clubName As String
    Private _lastMessage As String

    ''' <summary>
    ''' COM callers cannot create this class: this constructor throws NotSupportedException.
    ''' </summary>
    Public Sub New()
        Throw New NotSupportedException
    End Sub

    ''' <summary>
    ''' The values the server reports on a registration inquiry.
    ''' </summary>
    Friend Sub New(registrationResult As Byte, clubId As String, clubName As String, lastMessage As String)
        _registrationResult = registrationResult
        _clubId = clubId
        _clubName = clubName
        _lastMessage = lastMessage
    End Sub

    ''' <summary>
    ''' Each setter replaces the stored field without any checks, so Nothing strings are kept as
    ''' Nothing.
    ''' </summary>
    Public Property RegistrationResult As Byte
        Get
            Return _registrationResult
        End Get
        Set
            _registrationResult = Value
        End Set
    End Property

    Public Property ClubId As String
        Get
            Return _clubId
        End Get
        Set
            _clubId = Value
        End Set
    End Property

    Public Property ClubName As String
        Get
            Return _clubName
        End Get
        Set
            _clubName = Value
        End Set
    End Property

    Public Property LastMessage As String
        Get
            Return _lastMessage
        End Get
        Set
            _lastMessage = Value
        End Set
    End Property
End Class
