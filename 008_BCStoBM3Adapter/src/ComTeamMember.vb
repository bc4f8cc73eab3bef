' Exposes a TeamMemberModel to COM callers. Its team id, player id, names, country code and
' captain flag are read and written directly on the wrapped model. The model-taking constructor
' chains to the parameterless one, so a Nothing argument leaves a fresh empty model instead of
' failing.
Imports BellaLin.Bridgemate3.Infrastructure.Models
Imports System.Runtime.InteropServices

<ComClass(ComTeamMember.ClassId, ComTeamMember.InterfaceId, ComTeamMember.EventsId)>
Public Class ComTeamMember
    '
    Public Const ClassId As String = "91be9cab-4993-4fad-8319-ce8fac28f4ca"
    Public Const InterfaceId As String = "78aa8a82-2a58-4fba-a993-18029c93b004"
    Public Const EventsId As String = "afc0e783-1ec1-4684-b247-5bea63226f95"
    ''' <summary>
    ''' Shared with whoever supplied it, so setters made through COM change the caller's model.
    ''' </summary>
    Private _model As TeamMemberModel
    '
    Public Sub New()
        _model = New TeamMemberModel()
    End Sub

    Public Sub New(model As TeamMemberModel)
        ' Guarantees a non-Nothing _model before the supplied model, if any, replaces it.
        Me.New()
        If model IsNot Nothing Then
            _model = model
        End If
    End Sub

    Public Property TeamID As Integer
        Get
            Return _model.TeamId
        End Get
        Set
            _model.TeamId = value
        End Set
    End Property

    ''' <summary>
    ''' PlayerID is a String here while TeamID is an Integer, matching the model's field types.
    ''' </summary>
    Public Property PlayerID As String
        Get
            Return _model.PlayerId
        End Get
        Set
            _model.PlayerId = value
        End Set
    End Property

    Public Property FirstName As String
        Get
            Return _model.FirstName
        End Get
        Set
            _model.FirstName = value
        End Set
    End Property

    Public Property LastName As String
        Get
            Return _model.LastName
        End Get
        Set
            _model.LastName = value
        End Set
    End Property

    Public Property CountryCode As String
        Get
            Return _model.CountryCode
        End Get
        Set
            _model.CountryCode = value
        End Set
    End Property

    ''' <summary>
    ''' Passes the model's Boolean straight through, with no tri-state handling.
    ''' </summary>
    Public Property Captain As Boolean
        Get
            Return _model.Captain
        End Get
        Set
            _model.Captain = value
        End Set
    End Property

End Class
