Imports System.Runtime.InteropServices
Imports BCStoBM3Adapter.Enums
Imports BellaLin.Bridgemate3.Infrastructure.Models

''' <summary>
''' This class is extending the previous movement record defined in Bridgemate database oriented
''' data package.
''' It introduces the notion of a Board event, defined as a quadruple
''' (Board, northsouth, eastwest, moment). The missing Board which is request relevant,
''' is added as an array of Board numbers. The interpretation of the array:
''' 0 - no board data, the moment represents a result oriented event and will not be
''' communicated on-line.
''' array size 1 - The Board will be played at moment. For Mult sessions we expect 
''' 4 Movement records to be created in the database as an equivalent.
''' array size 2 - The boards will be played according to the reading/distribution 
''' order all at the moment. For Mult sessions we expect 8 Movement records to be 
''' created in the database as an equivalent.
''' The array size will 1 in all cases observed so far.
''' </summary>
<ComClass(ComMovement2.ClassId, ComMovement2.InterfaceId, ComMovement2.EventsId)>
Public Class ComMovement2
    ''' <summary>
    ''' These GUIDs are the COM identity of the class and its interfaces. Changing them breaks
    ''' clients that are already registered against them.
    ''' </summary>
    Public Const ClassId As String = "D9607F1E-4355-4D72-A373-6FC3C60E4946"
    Public Const InterfaceId As String = "E56E4311-9B9E-41C3-BB67-D4F7F99C0BCD"
    Public Const EventsId As String = "20F7A96E-DB35-4B96-B219-74A8D75D836D"
    ''' <summary>
    ''' Stays Nothing after the parameterless constructor, so SetBoardNumbers must run before
    ''' GetBoardNumbers.
    ''' </summary>
    Private _boardNumbers As List(Of Integer)
    Private _sectionLetters As String
    Private _tableNumber As Integer
    Private _roundNumber As Integer
    Private _moment As ComMoment
    Private _northSouth As Integer
    Private _eastWest As Integer
    Private _north As Integer
    Private _east As Integer
    Private _south As Integer
    Private _west As Integer

    Private _teamNS As Integer
    Private _teamEW As Integer
    Private _teamOpponentSection As String
    Private _teamOpponentTableID As Integer
    Private _teamOpponentRound As Integer

    ''' <summary>
    ''' COM creation needs a public parameterless constructor. Fields then keep their defaults: 0,
    ''' Nothing, or Nothing for strings.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(movement As MovementModel, boardNumbers As IEnumerable(Of Integer))
        If movement Is Nothing Then Throw New ArgumentNullException("movement")
        ' Copies the sequence into a list of its own. A Nothing sequence throws here, after the
        ' movement check.
        _boardNumbers = boardNumbers.ToList()
        SectionLetters = movement.SectionLetterId
        TableNumber = movement.TableNumberId
        RoundNumber = movement.RoundId
        Moment = movement.Moment
        NorthSouth = movement.PairNorthSouth
        EastWest = movement.PairEastWest
        ' Seats without an assigned player become 0, so COM callers never see a Nullable.
        North = movement.North.GetValueOrDefault()
        East = movement.East.GetValueOrDefault()
        South = movement.South.GetValueOrDefault()
        West = movement.West.GetValueOrDefault()
        TeamsNS = movement.TeamNS
        _teamEW = movement.TeamEW
        ' A missing opponent section is exposed as an empty string rather than Nothing.
        TeamOpponentSection = If(movement.TeamOpponentSection, String.Empty)
        TeamOpponentTable = movement.TeamOpponentTable
        TeamOpponentRound = movement.TeamOpponentRound
    End Sub

    Public Property SectionLetters As String
        Get
            Return _sectionLetters
        End Get
        Set(value As String)
            _sectionLetters = value
        End Set
    End Property

    Public Property TableNumber As Integer
        Get
            Return _tableNumber
        End Get
        Set(value As Integer)
            _tableNumber = value
        End Set
    End Property

    Public Property RoundNumber As Integer
        Get
            Return _roundNumber
        End Get
        Set(value As Integer)
            _roundNumber = value
        End Set
    End Property

    Public Property Moment As ComMoment
        Get
            Return _moment
        End Get
        Set(value As ComMoment)
            _moment = value
        End Set
    End Property

    Public Property NorthSouth As Integer
        Get
            Return _northSouth
        End Get
        Set(value As Integer)
            _northSouth = value
        End Set
    End Property

    Public Property EastWest As Integer
        Get
            Return _eastWest
        End Get
        Set(value As Integer)
            _eastWest = value
        End Set
    End Property

    Public Property North As Integer
        Get
            Return _north
        End Get
        Set(value As Integer)
            _north = value
        End Set
    End Property

    Public Property East As Integer
        Get
            Return _east
        End Get
        Set(value As Integer)
            _east = value
        End Set
    End Property

    Public Property South As Integer
        Get
            Return _south
        End Get
        Set(value As Integer)
            _south = value
        End Set
    End Property

    Public Property West As Integer
        Get
            Return _west
        End Get
        Set(value As Integer)
            _west = value
        End Set
    End Property

    Public Property TeamsNS As Integer
        Get
            Return _teamNS
        End Get
        Set(value As Integer)
            _teamNS = value
        End Set
    End Property

    Public Property TeamEW As Integer
        Get
            Return _teamEW
        End Get
        Set(value As Integer)
            _teamEW = value
        End Set
    End Property

    Public Property TeamOpponentSection As String
        Get
            Return _teamOpponentSection
        End Get
        Set(value As String)
            _teamOpponentSection = value
        End Set
    End Property

    Public Property TeamOpponentTable As Integer
        Get
            Return _teamOpponentTableID
        End Get
        Set(value As Integer)
            _teamOpponentTableID = value
        End Set
    End Property

    Public Property TeamOpponentRound As Integer
        Get
            Return _teamOpponentRound
        End Get
        Set(value As Integer)
            _teamOpponentRound = value
        End Set
    End Property

    ''' <summary>
    ''' A record counts as empty only when both the pair and the individual North seat are 0. For
    ''' example, NorthSouth 0 with North 5 is an individual movement and is not empty.
    ''' </summary>
    Public ReadOnly Property IsEmpty As Boolean
        Get
            Return Me.NorthSouth = 0 AndAlso Me.North = 0
        End Get
    End Property

    ''' <summary>
    ''' Copies the array into a list, so later changes to the caller's array do not alter this
    ''' record.
    ''' </summary>
    Public Sub SetBoardNumbers(ByRef boardNumbers As Integer())
        Me._boardNumbers = boardNumbers.ToList()
    End Sub

    Public Function GetBoardNumbers() As Integer()
        ' Returns a new array each call, so a caller that edits it leaves the stored board numbers
        ' unchanged.
        Return Me._boardNumbers.ToArray()
    End Function

End Class
