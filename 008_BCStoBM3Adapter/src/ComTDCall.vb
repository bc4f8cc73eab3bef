' Exposes a TDCallModel to COM callers through properties that read and write the wrapped model
' directly. The model-taking constructor first chains to the parameterless one, which creates a
' fresh model, and replaces it only when a model is supplied. A Nothing argument therefore leaves
' an empty model instead of raising an error. TimeStamp is the one property that converts between
' types, moving between a Date and the model's Unix-seconds value.
Imports BellaLin.Bridgemate3.Infrastructure.Models
Imports BellaLin.Framework.Net5.SpecialTypes
Imports System.Runtime.InteropServices

<ComClass(ComTDCall.ClassId, ComTDCall.InterfaceId, ComTDCall.EventsId)>
Public Class ComTDCall
    '
    Public Const ClassId As String = "da6a6cd9-9224-4ba6-8aa4-dfecdb49d3fb"
    Public Const InterfaceId As String = "afd01a03-4893-4d62-a9c6-1ae0659dcbee"
    Public Const EventsId As String = "491739fd-3688-489b-9272-9d115342a294"
    '
    Private _model As TDCallModel
    '
    Public Sub New()
        _model = New TDCallModel
    End Sub

    Public Sub New(model As TDCallModel)
        ' Chaining to the parameterless constructor first means _model is never Nothing, even when
        ' the argument is Nothing.
        Me.New()
        If model IsNot Nothing Then
            _model = model
        End If
    End Sub

    Public Property SectionLetterID As String
        Get
            Return _model.SectionLetterId
        End Get
        Set
            _model.SectionLetterId = value
        End Set
    End Property

    Public Property TableNumberID As Integer
        Get
            Return _model.TableNumberId
        End Get
        Set
            _model.TableNumberId = value
        End Set
    End Property

    Public Property Direction As Enums.ComDirection
        Get
            Return _model.Direction
        End Get
        Set
            _model.Direction = value
        End Set
    End Property

    Public Property RoundID As Integer
        Get
            Return _model.RoundId
        End Get
        Set
            _model.RoundId = value
        End Set
    End Property

    Public Property Connected As Boolean
        Get
            Return _model.Connected
        End Get
        Set
            _model.Connected = value
        End Set
    End Property

    Public Property TimeStamp As Date
        Get
            ' The model stores Unix seconds; the returned Date is local time.
            Return UnixDateTime.FromUnixTimeSeconds(_model.Timestamp)
        End Get
        Set
            ' Reverses the getter's conversion, turning the Date into Unix seconds through
            ' UnixDateTime.ToUnixTimeSeconds before storing it.
            _model.Timestamp = UnixDateTime.ToUnixTimeSeconds(value)
        End Set
    End Property

End Class
