Imports System.Runtime.InteropServices
Imports BellaLin.Bridgemate3.Infrastructure.ValueTypes

''' <summary>
''' Class used to transfer the current wifi info object to com clients (managed -> legacy unmanaged)
''' </summary>
''' <remarks>Declaration needed as all other classes to pass the Option Strict checks</remarks>
<ComClass(ComCurrentWifiNetworkInfo.ClassId, ComCurrentWifiNetworkInfo.InterfaceId, ComCurrentWifiNetworkInfo.EventsId)>
Public Class ComCurrentWifiNetworkInfo

    ''' <summary>
    ''' The clsid of this class = guid of this class
    ''' </summary>
    Public Const ClassId As String = "e8164be0-cecb-4e57-9461-de84d01dc379"

    ''' <summary>
    ''' The _clssid = guid of the default interface created from newclass.vb
    ''' </summary>
    Public Const InterfaceId As String = "39d07458-6cc8-4b12-8f9c-6905862b400c"

    ''' <summary>
    ''' The default events id of the class. Does not realy have any events but suppress a
    ''' interop type dll warning.
    ''' </summary>
    Public Const EventsId As String = "4a173191-bf11-4b71-9a40-be544f11932d"

    ''' <summary>
    ''' Filled only by the .Net constructor. An instance made through the parameterless constructor
    ''' reports the default state and Nothing for every string.
    ''' </summary>
    Private _state As Enums.ComWifiNetworkState
    Private _ssid As String
    Private _macAddress As String
    Private _bssid As String
    Private _ipAddress As String
    Private _netMask As String
    Private _gateway As String

    ''' <summary>
    ''' Instantiate MUST be called from .net interface!
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(info As CurrentWifiNetworkInfo)
        ' Nothing is rejected first, so the copy below never reads from a missing object.
        If info Is Nothing Then Throw New ArgumentNullException(NameOf(info))
        ' Values are copied once here. Every property is read-only, so later changes to info are
        ' not seen through this object.
        _state = info.State
        _ssid = info.SSID
        _macAddress = info.MacAddress
        _bssid = info.BSSID
        _ipAddress = info.IpAddress
        _netMask = info.NetMask
        _gateway = info.Gateway
    End Sub

    ''' <summary>
    ''' The state of the wifi network
    ''' </summary>
    Public ReadOnly Property State As Enums.ComWifiNetworkState
        Get
            ' Read-only for COM clients, since only the constructor sets the backing field.
            Return _state
        End Get
    End Property

    Public ReadOnly Property SSID As String
        Get
            Return _ssid
        End Get
    End Property

    Public ReadOnly Property MacAddress As String
        Get
            Return _macAddress
        End Get
    End Property

    Public ReadOnly Property BSSID As String
        Get
            Return _bssid
        End Get
    End Property

    Public ReadOnly Property IpAddress As String
        Get
            Return _ipAddress
        End Get
    End Property

    Public ReadOnly Property NetMask As String
        Get
            Return _netMask
        End Get
    End Property

    Public ReadOnly Property Gateway As String
        Get
            Return _gateway
        End Get
    End Property

End Class
