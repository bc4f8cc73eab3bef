' Read-only COM view of a domain BridgeHandrecord. Board number, dealer and the sixteen seat-suit
' holdings are computed on every get, dealer and holdings through
' ComCommunicator2.ConvertPlayerDirection and ConvertCardsToFlags, so each read reflects the
' record's current state. Only the scoring group is stored here and can be changed. The record
' must come in through the two-argument constructor, and managed callers can fetch it again
' through GetHandrecord, which COM does not see.
Imports System.Runtime.InteropServices
Imports BellaLin.Bridge.Net5.Domain

<ComVisible(True)>
<ComClass(ComHandrecord2.ClassId,
          ComHandrecord2.InterfaceId,
          ComHandrecord2.EventsId)>
Public Class ComHandrecord2

    Public Const ClassId As String = "0BBB4CD0-D09F-4B41-A5BF-396241ABA429"
    Public Const InterfaceId As String = "3BB6E313-DEA3-4DC6-995C-1267113EA653"
    Public Const EventsId As String = "3574079D-5CEC-44E6-8614-A4C5FBED131D"

    ''' <summary>
    ''' Throws unconditionally, so COM activation cannot create this class. Instances must come from
    ''' .NET code that already has a BridgeHandrecord.
    ''' </summary>
    Public Sub New()
        Throw New NotSupportedException("Do not use the parameterless constructor for this class.")
    End Sub
    ''' <summary>
    ''' Set once in the constructor and ReadOnly, so the wrapper always views the same record.
    ''' Changes made to that record elsewhere show up in the next property read.
    ''' </summary>
    Private ReadOnly _handrecord As BridgeHandrecord
    ''' <summary>
    ''' A null record is rejected; the scoring group is taken as given, with no range check.
    ''' </summary>
    Public Sub New(handrecord As BridgeHandrecord, scoringGroupId As Integer)
        If handrecord Is Nothing Then
            Throw New ArgumentNullException(NameOf(handrecord))
        End If
        Me.ScoringGroupId = scoringGroupId
        _handrecord = handrecord
    End Sub
    Private _scoringGroupId As Integer
    Public Property ScoringGroupId As Integer
        Get
            Return _scoringGroupId
        End Get
        Set(value As Integer)
            _scoringGroupId = value
        End Set
    End Property

    Public ReadOnly Property BoardNumber As Integer
        Get
            Return _handrecord.BoardNumber.Value 'A board number is always assigned.
        End Get
    End Property

    Public ReadOnly Property Dealer As Enums.ComDirection
        Get
            ' The dealer is translated to the COM direction enum on each read rather than stored.
            Return ComCommunicator2.ConvertPlayerDirection(_handrecord.Dealer)
        End Get
    End Property

    ''' <summary>
    ''' Each holding is converted to a ComCardFlags value on every read. These properties are
    ''' grouped by suit (spades, hearts, diamonds, clubs), each group in North, East, South, West
    ''' order, unlike ComHandRecordResponse, which groups by seat.
    ''' </summary>
    Public ReadOnly Property NorthSpades As Enums.ComCardFlags
        Get
            Return ComCommunicator2.ConvertCardsToFlags(_handrecord.NorthSpades)
        End Get
    End Property

    Public ReadOnly Property EastSpades As Enums.ComCardFlags
        Get
            Return ComCommunicator2.ConvertCardsToFlags(_handrecord.EastSpades)
        End Get
    End Property

    Public ReadOnly Property SouthSpades As Enums.ComCardFlags
        Get
            Return ComCommunicator2.ConvertCardsToFlags(_handrecord.SouthSpades)
        End Get
    End Property

    Public ReadOnly Property WestSpades As Enums.ComCardFlags
        Get
            Return ComCommunicator2.ConvertCardsToFlags(_handrecord.WestSpades)
        End Get
    End Property

    Public ReadOnly Property NorthHearts As Enums.ComCardFlags
        Get
            Return ComCommunicator2.ConvertCardsToFlags(_handrecord.NorthHearts)
        End Get
    End Property

    Public ReadOnly Property EastHearts As Enums.ComCardFlags
        Get
            Return ComCommunicator2.ConvertCardsToFlags(_handrecord.EastHearts)
        End Get
    End Property

    Public ReadOnly Property SouthHearts As Enums.ComCardFlags
        Get
            Return ComCommunicator2.ConvertCardsToFlags(_handrecord.SouthHearts)
        End Get
    End Property

    Public ReadOnly Property WestHearts As Enums.ComCardFlags
        Get
            Return ComCommunicator2.ConvertCardsToFlags(_handrecord.WestHearts)
        End Get
    End Property

    Public ReadOnly Property NorthDiamonds As Enums.ComCardFlags
        Get
            Return ComCommunicator2.ConvertCardsToFlags(_handrecord.NorthDiamonds)
        End Get
    End Property

    Public ReadOnly Property EastDiamonds As Enums.ComCardFlags
        Get
            Return ComCommunicator2.ConvertCardsToFlags(_handrecord.EastDiamonds)
        End Get
    End Property

    Public ReadOnly Property SouthDiamonds As Enums.ComCardFlags
        Get
            Return ComCommunicator2.ConvertCardsToFlags(_handrecord.SouthDiamonds)
        End Get
    End Property

    Public ReadOnly Property WestDiamonds As Enums.ComCardFlags
        Get
            Return ComCommunicator2.ConvertCardsToFlags(_handrecord.WestDiamonds)
        End Get
    End Property

    Public ReadOnly Property NorthClubs As Enums.ComCardFlags
        Get
            Return ComCommunicator2.ConvertCardsToFlags(_handrecord.NorthClubs)
        End Get
    End Property

    Public ReadOnly Property EastClubs As Enums.ComCardFlags
        Get
            Return ComCommunicator2.ConvertCardsToFlags(_handrecord.EastClubs)
        End Get
    End Property

    Public ReadOnly Property SouthClubs As Enums.ComCardFlags
        Get
            Return ComCommunicator2.ConvertCardsToFlags(_handrecord.SouthClubs)
        End Get
    End Property

    Public ReadOnly Property WestClubs As Enums.ComCardFlags
        Get
            Return ComCommunicator2.ConvertCardsToFlags(_handrecord.WestClubs)
        End Get
    End Property

    <ComVisible(False)>
    Public Function GetHandrecord() As BridgeHandrecord
        Return _handrecord
    End Function
End Class
