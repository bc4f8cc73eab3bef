' Returns a session's GUID, name and date to COM callers, copying them from a SessionModel in the
' second constructor. The parameterless constructor, which COM needs in order to create the
' object, leaves every property at its default.
Imports BellaLin.Bridgemate3.Infrastructure.Models

<ComClass(ComEventResponse.ClassId, ComEventResponse.InterfaceId, ComEventResponse.EventsId)>
Public Class ComEventResponse

    Public Const ClassId As String = "57e2bd0f-35eb-41e9-83f7-a3723fd385c1"
    Public Const InterfaceId As String = "6fdf72c9-0060-47f8-b5d3-60cd60a3b39f"
    Public Const EventsId As String = "4c03db2b-c678-4a6a-9abe-0c85460fe6d9"

    Public Property Guid As String
    Public Property EventName As String
    Public Property EventDate As Date

    Sub New()
    End Sub

    Sub New(ev As SessionModel)
        ' A Nothing model leaves Guid and EventName as Nothing and EventDate at the default Date
        ' value.
        If ev Is Nothing = False Then
            With ev
                Guid = .SessionGuid
                EventName = .Name
                EventDate = .EventDate
            End With
        End If

    End Sub

End Class
