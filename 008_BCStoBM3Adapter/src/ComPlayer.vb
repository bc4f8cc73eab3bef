' Wraps a PlayerModel and exposes its player number, first name, last name and country code to COM
' callers as read/write properties. Each property reads from and writes to the wrapped model, with
' no copy kept in the wrapper.
Imports BellaLin.Bridgemate3.Infrastructure.Models

<ComClass(ComPlayer.ClassId, ComPlayer.InterfaceId, ComPlayer.EventsId)>
Public Class ComPlayer
    Public Const ClassId As String = "fe068f28-c9cf-45b9-b741-e827ef05a65c"
    Public Const InterfaceId As String = "34034070-f8c1-487e-b97a-847f55a396c4"
    Public Const EventsId As String = "8537aabb-42d4-4a25-b3b9-b359758715be"

    Private _model As PlayerModel

    Public Sub New()
        ' Seeds the player number with an empty string, so PlayersID starts out empty rather than
        ' Nothing.
        _model = New PlayerModel() With {.PlayerNumberId = String.Empty}
    End Sub

    Public Sub New(model As PlayerModel)
        ' Runs the parameterless constructor first, so a Nothing model keeps the default empty-ID
        ' model in place. This stops every property from failing on a null _model.
        Me.New()
        If model IsNot Nothing Then _model = model
    End Sub

    Public Property PlayersID As String
        Get
            Return _Model.PlayerNumberId
        End Get
        Set(value As String)
            _Model.PlayerNumberId = value
        End Set
    End Property

    Public Property FirstName As String
        Get
            Return _Model.FirstName
        End Get
        Set(value As String)
            _Model.FirstName = value
        End Set
    End Property

    Public Property LastName As String
        Get
            Return _Model.LastName
        End Get
        Set(value As String)
            _Model.LastName = value
        End Set
    End Property

    Public Property CountryCode As String
        Get
            Return _Model.CountryCode
        End Get
        Set(value As String)
            _Model.CountryCode = value
        End Set
    End Property
End Class
