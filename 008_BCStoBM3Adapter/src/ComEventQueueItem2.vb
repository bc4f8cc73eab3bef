' Holds one queued event as a COM-visible record of auto-properties, which a COM client fills in
' as the item's Type needs. The only computed member is IsIndividal, and it is derived from South
' and West. ScoringGroupId starts at NoScoringGroupId (-1), and the player name fields start as
' empty strings rather than Nothing, so a new item has no scoring group and blank names until they
' are set.
Imports System.Runtime.InteropServices
Imports BCStoBM3Adapter.Enums

<ComClass(ComEventQueueItem2.ClassId, ComEventQueueItem2.InterfaceId, ComEventQueueItem2.EventsId)>
<ComVisible(True)>
Public Class ComEventQueueItem2

    Public Const ClassId As String = "940B4098-A01A-4E16-A003-CA82037C3EC4"
    Public Const InterfaceId As String = "3048BADC-CD7D-4508-9001-372558BC6AE9"
    Public Const EventsId As String = "A2DA533F-4BBE-4733-B364-7A1B865B5351"
    ''' <summary>
    ''' Sentinel for ScoringGroupId, so an item with no group set reads -1 rather than the Integer
    ''' default of 0.
    ''' </summary>
    Public Const NoScoringGroupId As Integer = -1

    Property EventGuid As String
    Property Id As Integer
    Property Type As ComEventQueueItemType
    Property SectionLetters As String
    Property ScoringGroupId As Integer = ComEventQueueItem2.NoScoringGroupId


    Property TableNumber As Integer
    Property RoundNumber As Integer
    Property Moment As ComMoment


    Property BoardNumber As Integer
    Property NorthSouth As Integer
    Property EastWest As Integer
    Property North As Integer
    Property East As Integer

    Property South As Integer
    Property West As Integer
    ''' <summary>
    ''' True only when both South and West are nonzero. For example, South=3 and West=0 gives False,
    ''' so an item that leaves either seat at 0 is not treated as individual.
    ''' </summary>
    ReadOnly Property IsIndividal As Boolean
        Get
            Return South <> 0 AndAlso West <> 0
        End Get
    End Property

    Property BridgemateMacAddress As String
    Property ForceConnectBridgemate As Boolean
    Property EraseReplacedBridgemateResult As Boolean
    Property BridgemateConnected As Boolean

    Property PlayerDirection As ComDirection
    Property PlayerNumber As String
    ''' <summary>
    ''' Initialized to String.Empty, so a COM caller that reads a name never set gets an empty
    ''' string instead of Nothing.
    ''' </summary>
    Property PlayerFirstName As String = String.Empty
    Property PlayerLastName As String = String.Empty

    Property Contract As ComContract2
    Property IsSwitched As Boolean
    Property Handrecord As ComHandrecord2
    Property IsBackupScore As Boolean
    Property ScoringSide As ComScoringSide

    Property SwapPlayersInSubsequentRoundsOnly As Boolean
End Class
