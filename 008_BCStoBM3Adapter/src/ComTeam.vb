' Exposes a TeamModel to COM callers through three properties that read and write the wrapped
' model directly. A Nothing argument to the model-taking constructor leaves the fresh model
' created by the chained parameterless constructor.
Imports BellaLin.Bridgemate3.Infrastructure.Models
Imports System.Runtime.InteropServices

<ComClass(ComTeam.ClassId, ComTeam.InterfaceId, ComTeam.EventsId)>
Public Class ComTeam
    '
    Public Const ClassId As String = "3c90cc25-9d4e-4f4c-9c7a-15c5c0840151"
    Public Const InterfaceId As String = "92b799dd-9f64-41ba-95c6-2bf0cabde12e"
    Public Const EventsId As String = "78ce4caf-be97-4c27-b339-b3933ea9c7c9"
    ''' <summary>
    ''' The caller's model when one is supplied. Property writes therefore change that same object.
    ''' </summary>
    Private _model As TeamModel
    '
    Public Sub New()
        _model = New TeamModel()
    End Sub

    Public Sub New(model As TeamModel)
        ' Runs first so _model already holds a new TeamModel if the argument turns out to be
        ' Nothing.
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

    Public Property TeamName As String
        Get
            Return _model.TeamName
        End Get
        Set
            _model.TeamName = value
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

End Class
