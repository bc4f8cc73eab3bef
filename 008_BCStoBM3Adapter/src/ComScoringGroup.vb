' Holds a scoring group's ID and scoring method for COM callers. The values come either from
' property setters or from a ScoringGroupModel. GetScoringGroupModel turns them back into a model,
' converting the method with ComCommunicator2.ConvertScoringroupMethod.
Imports BCStoBM3Adapter.Enums
Imports BellaLin.Bridgemate3.Infrastructure.Models
<ComClass(ComScoringGroup.ClassId, ComScoringGroup.InterfaceId, ComScoringGroup.EventsId)>
Public Class ComScoringGroup
    Public Const ClassId As String = "3498b708-d834-463e-ac26-26fe1610d5f3"
    Public Const InterfaceId As String = "574b74e3-e959-428c-82e1-62f65a13e044"
    Public Const EventsId As String = "abafb418-4375-4c39-8f71-ca692485919b"

    Private _id As Integer
    Private _scoringMethod As ComScoringMethods

    Public Sub New()
    End Sub

    Public Sub New(scoringGroup As ScoringGroupModel)
        ' When the model is Nothing, ID stays 0 and ScoringMethod stays at the enum's zero value.
        If scoringGroup IsNot Nothing Then
            Me.ID = scoringGroup.ScoringGroupId
            Me.ScoringMethod = scoringGroup.ScoringGroupMethod
        End If
    End Sub

    ''' <summary>
    ''' The model PutScoringGoup sends for this group.
    ''' </summary>
    Friend Function GetScoringGroupModel() As ScoringGroupModel
        ' Builds a fresh model on every call, so any property changes made after construction are
        ' included in what gets sent.
        Return New ScoringGroupModel(ID, ComCommunicator2.ConvertScoringroupMethod(ScoringMethod))
    End Function

    Public Property ID As Integer
        Get
            Return _id
        End Get
        Set(value As Integer)
            _id = value
        End Set
    End Property

    Public Property ScoringMethod As ComScoringMethods
        Get
            Return _scoringMethod
        End Get
        Set(value As ComScoringMethods)
            _scoringMethod = value
        End Set
    End Property

End Class
