' Carries a section letter, table number, round and a list of board numbers for COM clients. The
' list itself is hidden from COM, so clients pass boards in and out as Integer arrays through
' SetBoardNumbers and GetBoardNumbers, while .NET code can use BoardIDs directly.
Imports System.Runtime.InteropServices

<ComClass(ComBoardResponse.ClassId, ComBoardResponse.InterfaceId, ComBoardResponse.EventsId)>
Public Class ComBoardResponse

    Public Const ClassId As String = "758e4f0f-1f0b-4c9b-a63e-5dab4d69ca59"
    Public Const InterfaceId As String = "504e26dd-0186-41b2-b3a9-e3aaf4b72e71"
    Public Const EventsId As String = "a5050622-926a-4543-b142-e776a6da78c1"

    ''' <summary>
    ''' Starting with an empty list lets GetBoardNumbers return an empty array, rather than throw,
    ''' before any boards are set.
    ''' </summary>
    Sub New()
        BoardIDs = New List(Of Integer)
    End Sub

    Private _sectionLetterID As String
    Public Property SectionLetterID As String
        Get
            Return _sectionLetterID
        End Get
        Set(value As String)
            _sectionLetterID = value
        End Set
    End Property

    Private _tableNumberID As Integer
    Public Property TableNumberID As Integer
        Get
            Return _tableNumberID
        End Get
        Set(value As Integer)
            _tableNumberID = value
        End Set
    End Property

    Private _roundID As Integer
    Public Property RoundID As Integer
        Get
            Return _roundID
        End Get
        Set(value As Integer)
            _roundID = value
        End Set
    End Property

    Private _boardIDs As List(Of Integer)
    <ComVisible(False)>
    Public Property BoardIDs As List(Of Integer)
        Get
            Return _boardIDs
        End Get
        Set(value As List(Of Integer))
            _boardIDs = value
        End Set
    End Property

    ''' <summary>
    ''' Replaces the list with a new one built from the array; for example, {3, 4, 5} gives BoardIDs
    ''' 3, 4, 5. Later edits to the caller's array do not show here.
    ''' </summary>
    Public Sub SetBoardNumbers(ByRef boardNumbers As Integer())
        _boardIDs = boardNumbers.ToList()
    End Sub

    Public Function GetBoardNumbers() As Integer()
        Return _boardIDs.ToArray()
    End Function
End Class
