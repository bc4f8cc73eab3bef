' Describes one board result for COM callers. Section, table, round and board locate the result,
' and the other fields give the scoring side, pair data, contract, tricks, opening lead and
' completion state. Every property is a plain get/set over a private backing field, except
' Complete, which is exposed as Short but stored as SByte. A range check happens only when
' Complete is set.
Imports BCStoBM3Adapter.Enums

<ComClass(ComGetBoardResultResponse.ClassId, ComGetBoardResultResponse.InterfaceId, ComGetBoardResultResponse.EventsId)>
Public Class ComGetBoardResultResponse
    Public Const ClassId As String = "a4730473-9aba-47bf-a3a1-06b15cd7c2bc"
    Public Const InterfaceId As String = "1f1995e1-0b96-4629-a2d7-f3a05ec9afc9"
    Public Const EventsId As String = "da395ab5-ff2f-4263-bc31-1a939704b8bc"

    Private _sectionLetters As String
    Private _tableNumber As Integer
    Private _roundNumber As Integer
    Private _boardnumber As Integer
    Private _scoringSide As ComScoringSide
    Private _pairPlayer As Integer
    Private _pairSwitch As Boolean
    Private _declarerDirection As ComDirection
    Private _denomination As ComDenomination
    Private _level As ComContractLevel
    Private _stake As ComStake
    ''' <summary>
    ''' A Byte, so Tricks accepts 0 to 255 here with no check against a real trick count.
    ''' </summary>
    Private _tricks As Byte
    Private _leadCardSuit As ComSuit
    Private _leadCardRank As ComCardRank
    ''' <summary>
    ''' Narrower than the Short that Complete exposes, so only -128 to 127 can be stored.
    ''' </summary>
    Private _complete As SByte


    ''' <summary>
    ''' The public names end in ID while the backing fields use plain names. For example,
    ''' SectionLetterID reads _sectionLetters and BoardID reads _boardnumber, which matters when you
    ''' search for where a value is kept.
    ''' </summary>
    Public Property SectionLetterID() As String
        Get
            Return _sectionLetters
        End Get
        Set(value As String)
            _sectionLetters = value
        End Set
    End Property

    Public Property TableNumberID() As Integer
        Get
            Return _tableNumber
        End Get
        Set(value As Integer)
            _tableNumber = value
        End Set
    End Property

    Public Property RoundID() As Integer
        Get
            Return _roundNumber
        End Get
        Set(value As Integer)
            _roundNumber = value
        End Set
    End Property

    Public Property BoardID() As Integer
        Get
            Return _boardnumber
        End Get
        Set(value As Integer)
            _boardnumber = value
        End Set
    End Property

    Public Property ScoringSide() As ComScoringSide
        Get
            Return _scoringSide
        End Get
        Set(value As ComScoringSide)
            _scoringSide = value
        End Set
    End Property

    Public Property PairPlayer() As Integer
        Get
            Return _pairPlayer
        End Get
        Set(value As Integer)
            _pairPlayer = value
        End Set
    End Property

    Public Property PairSwitch() As Boolean
        Get
            Return _pairSwitch
        End Get
        Set(value As Boolean)
            _pairSwitch = value
        End Set
    End Property

    Public Property DeclarerDirection() As ComDirection
        Get
            Return _declarerDirection
        End Get
        Set(value As ComDirection)
            _declarerDirection = value
        End Set
    End Property

    Public Property Denomination() As ComDenomination
        Get
            Return _denomination
        End Get
        Set(value As ComDenomination)
            _denomination = value
        End Set
    End Property

    Public Property Level() As ComContractLevel
        Get
            Return _level
        End Get
        Set(value As ComContractLevel)
            _level = value
        End Set
    End Property

    Public Property Stake() As ComStake
        Get
            Return _stake
        End Get
        Set(value As ComStake)
            _stake = value
        End Set
    End Property

    Public Property Tricks() As Byte
        Get
            Return _tricks
        End Get
        Set(value As Byte)
            _tricks = value
        End Set
    End Property

    Public Property LeadCardSuit() As ComSuit
        Get
            Return _leadCardSuit
        End Get
        Set(value As ComSuit)
            _leadCardSuit = value
        End Set
    End Property

    Public Property LeadCardRank() As ComCardRank
        Get
            Return _leadCardRank
        End Get
        Set(value As ComCardRank)
            _leadCardRank = value
        End Set
    End Property

    ''' <summary>
    ''' The getter widens the stored SByte back to Short, so any value that was accepted comes back
    ''' unchanged.
    ''' </summary>
    Public Property Complete() As Short
        Get
            Return _complete
        End Get
        Set(value As Short)
            ' Convert.ToSByte throws OverflowException for values outside -128 to 127, such as
            ' 200. In that case the assignment never runs and the previous value stays. Values
            ' such as 1 or -1 are stored as they are.
            _complete = Convert.ToSByte(value)
        End Set
    End Property
End Class
