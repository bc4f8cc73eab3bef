' Holds a read-only snapshot of server details for COM callers, filled once by the parameterized
' constructor. Build and SerialNumber are taken from the firmware property dictionary during
' construction, and GetFirmwareProperty reads any other key on demand. The parameterless
' constructor throws, so only .NET code that has the values can create an instance.
Imports BellaLin.Framework.Net5.Extensions.CollectionExtensions
Imports System.Runtime.InteropServices

<ComClass(ComServerInfoResponse2.ClassId, ComServerInfoResponse2.InterfaceId, ComServerInfoResponse2.EventsId)>
<ComVisible(True)>
Public Class ComServerInfoResponse2
    '
    Public Const ClassId As String = "4287F66F-CE6F-40BD-9868-242F1DD397BD"
    Public Const InterfaceId As String = "F72E1A3F-454F-4B21-A0E6-12BFA4DC42C3"
    Public Const EventsId As String = "23721092-3581-4F40-B1EB-43C1E4F0EE6F"
    Private _netVersion As String
    Private _serverVersion As Integer
    Private _hardwareVersion As String
    Private _protocolVersion As Integer
    Private _build As String
    Private _serialNumber As String
    Private _serverOptions As String
    ''' <summary>
    ''' Set to an empty dictionary when the constructor receives Nothing, so GetFirmwareProperty
    ''' always has a dictionary to look in.
    ''' </summary>
    Private _firmwareProperties As Dictionary(Of String, String)
    '
    Public Sub New()
        Throw New NotSupportedException("A parameterless constructor is not supported")
    End Sub
    '
    Public Sub New(serverVersion As Integer, protocolVersion As Integer, hardwareVersion As Version, firmwareProperties As Dictionary(Of String, String), serverOptions As String)
        _serverVersion = serverVersion
        _protocolVersion = protocolVersion
        _serverOptions = serverOptions
        ' Must run before the two GetFirmwareProperty calls below, because those calls read
        ' _firmwareProperties.
        _firmwareProperties = If(firmwareProperties, New Dictionary(Of String, String))
        ' Looks up the "Build" and "Serial" keys, passing "" to SafeGet as the fallback value.
        _build = CStr(GetFirmwareProperty("Build"))
        _serialNumber = CStr(GetFirmwareProperty("Serial"))
        ' A missing Version becomes an empty string. Otherwise the text comes from
        ' Version.ToString, for example "2.1" for Version(2, 1).
        _hardwareVersion = If(hardwareVersion Is Nothing, "", hardwareVersion.ToString)
    End Sub

    Public ReadOnly Property NetVersion As String
        Get
            ' Returns a fixed string that does not depend on any constructor argument.
            Return "4.7.1"
        End Get
    End Property

    Public ReadOnly Property ServerVersion As Integer
        Get
            Return _serverVersion
        End Get
    End Property

    Public ReadOnly Property HardwareVersion As String
        Get
            Return _hardwareVersion
        End Get
    End Property

    ''' <summary>
    ''' Returns the protocolVersion constructor argument under a different name.
    ''' </summary>
    Public ReadOnly Property CommandVersion As Integer
        Get
            Return _protocolVersion
        End Get
    End Property

    Public ReadOnly Property Build As String
        Get
            Return _build
        End Get
    End Property

    Public ReadOnly Property SerialNumber As String
        Get
            Return _serialNumber
        End Get
    End Property

    Public ReadOnly Property ServerOptions As String
        Get
            Return _serverOptions
        End Get
    End Property

    Public Function GetFirmwareProperty(key As String) As Object
        Return _firmwareProperties.SafeGet(key, "")
    End Function

End Class
