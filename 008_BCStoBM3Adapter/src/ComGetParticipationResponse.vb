' Gives COM callers one player's seat and identity for a section, table, round and moment, copied
' property by property from a ParticipationModel. IncludePlayerDetails records whether details
' were supplied. The parameterless constructor sets it to True. The model constructor sets it to
' False when given Nothing and to True otherwise.
Imports BCStoBM3Adapter.Enums
Imports BellaLin.Bridgemate3.Infrastructure.Models

<ComClass(ComGetParticipationResponse.ClassId, ComGetParticipationResponse.InterfaceId, ComGetParticipationResponse.EventsId)>
Public Class ComGetParticipationResponse

    Public Const ClassId As String = "7ead350d-e0d8-4b29-83c2-1fbedfbb6aee"
    Public Const InterfaceId As String = "4b1b35da-fc23-48f7-8a94-f927b2b9ccb0"
    Public Const EventsId As String = "2bbdae7c-3763-493b-a56f-99cdbc830c87"

    Public Property SectionLetterID As String
    Public Property TableNumberID As Integer
    Public Property RoundID As Integer
    Public Property Moment As ComMoment
    Public Property Position As ComDirection
    Public Property PlayerNumberID As String
    Public Property IncludePlayerDetails As Boolean
    Public Property FirstName As String
    Public Property LastName As String
    Public Property CountryCode As String

    Sub New()
        ' Set to True even though no details are filled in, unlike the Nothing branch of the model
        ' constructor.
        IncludePlayerDetails = True
    End Sub

    Sub New(ByVal participation As ParticipationModel)
        ' When the model is Nothing, only the flag changes and every other property keeps its
        ' default. Callers therefore need to check IncludePlayerDetails before reading names or
        ' IDs.
        If participation Is Nothing = True Then
            Me.IncludePlayerDetails = False
        Else
            Me.IncludePlayerDetails = True

            Me.SectionLetterID = participation.SectionLetterId
            Me.TableNumberID = participation.TableNumberId
            Me.RoundID = participation.RoundId

            Me.Moment = participation.Moment
            Me.Position = participation.Position
            Me.PlayerNumberID = participation.PlayerNumberId

            Me.FirstName = participation.PlayerFirstName
            Me.LastName = participation.PlayerLastName
            Me.CountryCode = participation.PlayerCountryCode
        End If
    End Sub
End Class
