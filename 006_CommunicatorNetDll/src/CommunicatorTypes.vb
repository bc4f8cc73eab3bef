' The request and result classes VB6ApiClient sends and receives as JSON; their own assembly was not shipped.
' Only the members the client and its host use, under the JSON names the client sends.
Namespace Global.CommunicatorTypes

    Public Class CommunicationRequest
        ' Names the session a call is about (create, retrieve and the online queries send it so).
        Public Property internalid As String
    End Class

    Public Class CommunicationResult
        Public Property Success As Boolean
        Public Property Errors As List(Of String)
        ' What the service sends back (a session, the online sessions' ids) as Json.NET reads it; its ToString gives the JSON.
        Public Property Data As Object
    End Class

    Public Class IsSessionAliveRequest : Inherits CommunicationRequest : End Class
    Public Class SessionFinisherRequest : Inherits CommunicationRequest : End Class
    Public Class SessionInitializerRequest : Inherits CommunicationRequest : End Class
    Public Class SessionRetrievalRequest : Inherits CommunicationRequest : End Class
    Public Class RetrieveOnlineSessionsRequest : Inherits CommunicationRequest : End Class
    Public Class SessionInitializeOnlineEventRequest : Inherits CommunicationRequest : End Class

    Public Class SessionCreatorRequest : Inherits CommunicationRequest
        Public Property name As String
    End Class

    Public Class BoardResultsUpdaterRequest : Inherits CommunicationRequest
        Public Property boardresults As List(Of Object)
    End Class

    Public Class SessionRankingsUpdaterRequest : Inherits CommunicationRequest
        Public Property rankings As List(Of Object)
    End Class

    Public Class TdCallRequest : Inherits CommunicationRequest
        Public Property tdCalls As List(Of Object)
    End Class

    Public Class SessionBoardResultsRetrievalRequest : Inherits CommunicationRequest
        Public Property clubNumber As String
        Public Property verificationCode As String
        Public Property resultQueue As String
    End Class

    Public Class SessionOnlineDataRetrievalRequest : Inherits CommunicationRequest
        Public Property clubNumber As String
        Public Property verificationCode As String
        Public Property players As String
        Public Property boardResults As String
    End Class

    Public Class IsSessionAliveResult : Inherits CommunicationResult : End Class
    Public Class SessionCreatorResult : Inherits CommunicationResult : End Class
    Public Class SessionFinisherResult : Inherits CommunicationResult : End Class
    Public Class SessionInitializerResult : Inherits CommunicationResult : End Class
    Public Class SessionRetrievalResult : Inherits CommunicationResult : End Class
    Public Class BoardResultsUpdaterResult : Inherits CommunicationResult : End Class
    Public Class SessionRankingsUpdaterResult : Inherits CommunicationResult : End Class
    Public Class TdCallResult : Inherits CommunicationResult : End Class
    Public Class SlowResponseResult : Inherits CommunicationResult : End Class
    Public Class RetrieveOnlineSessionsResult : Inherits CommunicationResult : End Class
    Public Class SessionBoardResultsRetrievalResult : Inherits CommunicationResult : End Class
    Public Class SessionOnlineDataRetrievalResult : Inherits CommunicationResult : End Class

End Namespace
