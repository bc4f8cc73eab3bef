Imports System.Runtime.InteropServices

''' <summary>Board result for a BCS instruction.</summary>
<ComClass(ComBoardResult2.ClassId, ComBoardResult2.InterfaceId, ComBoardResult2.EventsId), ComVisible(True)>
Public Class ComBoardResult2
    ''' <summary>ComClass ID.</summary>
    Public Const ClassId As String = "355580A0-767C-4DA4-BA70-5A40AC734E26"

    ''' <summary>Interface ID.</summary>
    Public Const InterfaceId As String = "4B56FCB8-F6DE-4F7E-B8BB-D9749ECED24B"

    ''' <summary>Events ID.</summary>
    Public Const EventsId As String = "F0FC71B1-1D3F-47F1-A40F-07CEF17C03AC"

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Stores the four values that identify the board result. They have no setters, so they stay
    ''' fixed for the object's life, and only Contract can change afterwards.
    ''' </summary>
    Public Sub New(ByVal sectionLetters As String, ByVal tableNumber As Integer, ByVal roundNumber As Integer,
                   ByVal boardNumber As Integer)
        _sectionLetters = sectionLetters
        _tableNumber = tableNumber
        _roundNumber = roundNumber
        _boardnumber = boardNumber

        ' Starts with an empty ComContract2 so callers can fill in the contract without creating
        ' one first. The parameterless constructor skips this step and leaves Contract as Nothing
        ' until it is assigned.
        Contract = New ComContract2()
    End Sub

    Private _sectionLetters As String

    Public ReadOnly Property SectionLetters As String
        Get
            Return _sectionLetters
        End Get
    End Property

    Private _tableNumber As Integer

    Public ReadOnly Property TableNumber As Integer
        Get
            Return _tableNumber
        End Get
    End Property

    Private _roundNumber As Integer

    Public ReadOnly Property RoundNumber As Integer
        Get
            Return _roundNumber
        End Get
    End Property

    Private _boardnumber As Integer

    Public ReadOnly Property BoardNumber As Integer
        Get
            Return _boardnumber
        End Get
    End Property

    ''' <summary>
    ''' Backing field for Contract. The setter accepts any ComContract2, including Nothing, and
    ''' replaces the one created by the constructor.
    ''' </summary>
    Private _contract As ComContract2

    Public Property Contract As ComContract2
        Get
            Return _contract
        End Get
        Set(ByVal Value As ComContract2)
            _contract = Value
        End Set
    End Property
End Class
