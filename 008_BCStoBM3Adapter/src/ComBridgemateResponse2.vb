Imports BellaLin.Bridgemate3.Infrastructure.Models
Imports System.Runtime.InteropServices


''' <summary>Object containing all relevant information of a bridgemate.</summary>
<ComClass(ComBridgemateResponse2.ClassId, ComBridgemateResponse2.InterfaceId, ComBridgemateResponse2.EventsId), ComVisible(True)>
Public Class ComBridgemateResponse2

    ''' <summary>ComClass ID.</summary>
    Public Const ClassId As String = "BA5DA0A4-821E-4F03-893D-7372159B48E9"

    ''' <summary>Interface ID.</summary>
    Public Const InterfaceId As String = "04E80CC9-6F71-4718-ADA5-4310E42666FE"

    ''' <summary>Events ID.</summary>
    Public Const EventsId As String = "B03631CE-985C-43CC-9EDB-1E24C02B07AE"

    ''' <summary>
    ''' Every property reads and writes through this model, so a setter changes the model itself and
    ''' any other holder of the same model sees the change. It is never Nothing, because both
    ''' constructors assign it and the second one rejects Nothing.
    ''' </summary>
    Private _bridgemate As BridgemateModel

    ''' <summary>
    ''' Wraps a fresh model created with ConnectionMode.None and False, so the properties can be
    ''' read and set before any real bridgemate data exists.
    ''' </summary>
    Public Sub New()
        _bridgemate = New BridgemateModel(BridgemateModel.ConnectionMode.None, False)
    End Sub

    ''' <summary>
    ''' Rejects Nothing here rather than later, because every property dereferences _bridgemate and
    ''' would otherwise fail on first use.
    ''' </summary>
    Public Sub New(ByVal bridgemate As BridgemateModel)
        If bridgemate Is Nothing Then Throw New ArgumentNullException("bridgemate")
        _bridgemate = bridgemate
    End Sub

    ''' <summary>
    ''' The wrapped model, as PutBridgemate sends it.
    ''' </summary>
    Friend ReadOnly Property BridgemateModel As BridgemateModel
        Get
            Return _bridgemate
        End Get
    End Property

    Public Property SectionLetterID As String
        Get
            Return _bridgemate.SectionLetterId
        End Get
        Set(ByVal Value As String)
            _bridgemate.SectionLetterId = Value
        End Set
    End Property

    Public Property TableNumberID As Integer
        Get
            Return _bridgemate.TableNumberId
        End Get
        Set(ByVal Value As Integer)
            _bridgemate.TableNumberId = Value
        End Set
    End Property

    Property Direction As Enums.ComDirection
        Get
            Return _bridgemate.Direction
        End Get
        Set(ByVal Value As Enums.ComDirection)
            _bridgemate.Direction = Value
        End Set
    End Property

    ''' <summary>
    ''' MAC, battery level, connected state and locked state have only getters. Through COM, only
    ''' section, table, direction and mode can be changed.
    ''' </summary>
    ReadOnly Property MacAddress As String
        Get
            Return _bridgemate.Mac
        End Get
    End Property

    ''' <summary>
    ''' Converts on every get and set between the COM enum and the model's own mode enum through
    ''' ComCommunicator2. The model therefore always holds its own enum type.
    ''' </summary>
    Property ConnectionMode As Enums.ComConnectionMode
        Get
            Return ComCommunicator2.ConvertToComConnectionMode(_bridgemate.Mode)
        End Get
        Set(ByVal Value As Enums.ComConnectionMode)
            _bridgemate.Mode = ComCommunicator2.ConvertToNetConnectionMode(Value)
        End Set
    End Property

    ReadOnly Property Batterylevel As Byte
        Get
            Return _bridgemate.BatteryLevel
        End Get
    End Property

    ReadOnly Property IsConnected As Boolean
        Get
            Return _bridgemate.ConnectedState
        End Get
    End Property

    ReadOnly Property IsLocked As Boolean
        Get
            Return _bridgemate.LockedState
        End Get
    End Property

End Class
