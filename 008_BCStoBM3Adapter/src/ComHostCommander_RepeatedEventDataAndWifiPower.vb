Imports BackgroundUpdater
Imports BCStoBM3Adapter.Enums
Imports BellaLin.Bridgemate3.Client
Imports BellaLin.Bridgemate3.Infrastructure
Imports BellaLin.Bridgemate3.Infrastructure.ClientData
Imports BellaLin.Bridgemate3.Infrastructure.Dto.Responses
Imports BellaLin.Bridgemate3.Infrastructure.Enums
Imports BellaLin.Bridgemate3.Infrastructure.Helpers
Imports BellaLin.Bridgemate3.Infrastructure.Models
Imports BellaLin.Bridgemate3.Infrastructure.Models.EventQueue
Imports BellaLin.Bridgemate3.Infrastructure.Services
Imports BellaLin.Bridgemate3.Infrastructure.Services.DataUpdaters
Imports BellaLin.Bridgemate3.Infrastructure.Validation
Imports BellaLin.Framework.Net5.Extensions
Imports BellaLin.Framework.Net5.Logging.Loggers
Imports DateTimeOffset = BellaLin.Framework.Net5.Date.Types.DateTimeOffset
Imports DateTimeOffsetKind = BellaLin.Framework.Net5.Date.Types.DateTimeOffsetKind
Imports TimeSpan = BellaLin.Framework.Net5.Date.Types.TimeSpan

Partial Public Class ComHostCommander

#Region "BCS Handinterface"
    ''' <summary>
    ''' Asynchronous polling call for session related events not yet aknowledged
    ''' </summary>
    ''' <returns>The unacked events after the highest ID on which an Ack was
    ''' already sent to the server. 0 for the first request in a server session.
    ''' </returns>
    Public Function PollNewEventData(Optional FirstID As Integer = 0) As ComEventQueueItem2()
        ' COM clients cannot consume tasks, so the async call runs through TaskCall and its result
        ' is returned directly. An omitted FirstID and an explicit 0 reach the client call the
        ' same way.
        Dim arr As List(Of EventQueueItem) = TaskCall(Function() _bm3.PollNewEventDataAsync(FirstID.ToNullable(0)))
        Return arr.ToComResponse()
    End Function

    '''<summary>
    ''' The wrapping JSON response message is collected from the response channel
    ''' at success based on lastAckedId. At failure one out of 13002 or 13004 error
    ''' codes is reported and the Bridgemate server has not yet advanced its reponse
    ''' channel.
    '''</summary>
    ''' <param name="LastAckedID">ID of the last item processed by the program</param>
    Public Function AckEventData(LastAckedID As Integer) As ComCommunicationResult
        ' Call this only after every polled item up to LastAckedID is processed. On failure the
        ' server keeps those events, so the program can still process them and acknowledge them
        ' later.
        Return TaskCall(Function() _bm3.AckNewEventDataAsync(LastAckedID))
    End Function

#End Region

#Region "Wifi"
    ''' <summary>
    ''' The COM enum value is passed to the client call as it is.
    ''' </summary>
    Public Function WifiPower(mode As ComWifiPowerMode) As ComCommunicationResult
        Return TaskCall(Function() _bm3.WifiPower(mode))
    End Function

#End Region

End Class
