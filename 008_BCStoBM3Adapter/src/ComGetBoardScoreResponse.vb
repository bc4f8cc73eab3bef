''' <summary>
''' Returns one board's score to COM callers as a flat record of auto-properties. Section, table,
''' round and board locate the score, and ScoringSide, PairSwitch, ScoreValue and Complete describe
''' it, with no checks or conversions.
''' </summary>
<ComClass(ComGetBoardScoreResponse.ClassId, ComGetBoardScoreResponse.InterfaceId, ComGetBoardScoreResponse.EventsId)>
Public Class ComGetBoardScoreResponse
    Public Const ClassId As String = "03062336-15a0-4215-8870-416cae9867b3"
    Public Const InterfaceId As String = "e5a29091-ac97-4146-b238-8106548a3fad"
    Public Const EventsId As String = "ac70f617-1254-4213-ae0e-34bcbbc8463a"

    Public Property SectionLetterId As String
    Public Property TableNumberId As Integer
    Public Property RoundId As Integer
    Public Property BoardId As Integer
    Public Property ScoringSide As Byte
    Public Property PairSwitch As Boolean
    Public Property ScoreValue As Short
    Public Property Complete As Byte
End Class
