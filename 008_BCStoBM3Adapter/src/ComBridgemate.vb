Imports BellaLin.Bridgemate3.Infrastructure.Models

''' <summary>Object containing all relevant information of a bridgemate.</summary>
<ComClass(ComBridgemate.ClassId, ComBridgemate.InterfaceId, ComBridgemate.EventsId)>
Public Class ComBridgemate
    ''' <summary>ComClass ID.</summary>
    Public Const ClassId As String = "aacd4705-df1e-47cb-aeaf-4cbbcbb6dffd"

    ''' <summary>Interface ID.</summary>
    Public Const InterfaceId As String = "40742184-26df-4381-bb5a-487925118b37"

    ''' <summary>Events ID.</summary>
    Public Const EventsId As String = "c6c32e8c-ceaf-428e-b08d-d83ba44d8462"

    ''' <summary>
    ''' Each field is a copy taken once in the constructor. Later changes to the source
    ''' BridgemateModel do not reach this object, unlike ComBridgemateResponse2, which reads and
    ''' writes through its model.
    ''' </summary>
    Private _sectionLetterId As String
    Private _tableNumberId As Integer
    Private _direction As Enums.ComDirection
    Private _mac As String
    Private _connectionMode As Enums.ComConnectionMode
    ''' <summary>
    ''' Held as a Byte, so the range is 0 to 255. The setter passes any value through unchanged and
    ''' does not enforce the percentage range the summary mentions.
    ''' </summary>
    Private _batteryLevel As Byte
    Private _connectedState As Boolean
    Private _lockedState As Boolean

    ''' <summary>Section letters where bridgemate has been placed.</summary>
    Public Property SectionLetterId As String
        Get
            Return _sectionLetterId
        End Get
        Set(ByVal value As String)
            _sectionLetterId = value
        End Set
    End Property

    ''' <summary>Table number where bridgemate has been placed.</summary>
    Public Property TableNumberId As Integer
        Get
            Return _tableNumberId
        End Get
        Set(ByVal value As Integer)
            _tableNumberId = value
        End Set
    End Property

    ''' <summary>Direction (seat) of the bridgemate at its table.</summary>
    Public Property Direction As Enums.ComDirection
        Get
            Return _direction
        End Get
        Set(ByVal value As Enums.ComDirection)
            _direction = value
        End Set
    End Property

    ''' <summary>MAC notation (unique for every bridgemate).</summary>
    Public Property Mac As String
        Get
            Return _mac
        End Get
        Set(ByVal value As String)
            _mac = value
        End Set
    End Property

    ''' <summary>Online or Offline.</summary>
    Public Property ConnectionMode As Enums.ComConnectionMode
        Get
            Return _connectionMode
        End Get
        Set(ByVal value As Enums.ComConnectionMode)
            _connectionMode = value
        End Set
    End Property

    ''' <summary>Batterylevel (percentage).</summary>
    Public Property BateryLevel As Byte
        Get
            Return _batteryLevel
        End Get
        Set(ByVal value As Byte)
            _batteryLevel = value
        End Set
    End Property

    ''' <summary>Connected or not.</summary>
    Public Property ConnectedState As Boolean
        Get
            Return _connectedState
        End Get
        Set(ByVal value As Boolean)
            _connectedState = value
        End Set
    End Property

    ''' <summary>Bridgemate is locked (table config might have been altered).</summary>
    Public Property LockedState As Boolean
        Get
            Return _lockedState
        End Get
        Set(ByVal value As Boolean)
            _lockedState = value
        End Set
    End Property


    ''' <summary>Creates a ComBridgemate.</summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Takes a one-time snapshot of the model through the property setters. A Nothing model returns
    ''' early without an exception and leaves the defaults: Nothing strings, zero numbers, False
    ''' flags and the zero value of each enum.
    ''' </summary>
    Public Sub New(bm As BridgemateModel)
        If bm Is Nothing Then Return
        Me.SectionLetterId = bm.SectionLetterId
        Me.TableNumberId = bm.TableNumberId
        ' Direction is assigned as is. The connection mode below goes through a converter instead,
        ' because the model's Mode is a separate enum from Enums.ComConnectionMode.
        Me.Direction = bm.Direction
        Me.Mac = bm.Mac
        Me.BateryLevel = bm.BatteryLevel
        Me.ConnectedState = bm.ConnectedState
        Me.LockedState = bm.LockedState
        ' Maps the model's mode to the COM enum with ComCommunicator2.ConvertToComConnectionMode.
        ' ComBridgemateResponse2.ConnectionMode uses the same helper, so both wrappers report a
        ' given model mode the same way.
        Me.ConnectionMode = ComCommunicator2.ConvertToComConnectionMode(bm.Mode)

    End Sub

End Class
