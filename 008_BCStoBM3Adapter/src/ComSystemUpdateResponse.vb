Imports System.Runtime.InteropServices
Imports BellaLin.Bridgemate3.Client.Responses
Imports BellaLin.Bridgemate3.Infrastructure.ValueTypes

''' <summary>
''' Class used to transfer the system update response object to com clients (managed -> legacy unmanaged)
''' </summary>
''' <remarks>Declaration needed as all other classes to pass the Option Strict checks</remarks>
<ComClass(ComSystemUpdateResponse.ClassId, ComSystemUpdateResponse.InterfaceId, ComSystemUpdateResponse.EventsId)>
Public Class ComSystemUpdateResponse

    ''' <summary>
    ''' The clsid of this class = guid of this class
    ''' </summary>
    Public Const ClassId As String = "8e703db9-52c6-457d-9c4e-cd70e1302004"

    ''' <summary>
    ''' The _clssid = guid of the default interface created from newclass.vb
    ''' </summary>
    Public Const InterfaceId As String = "eb815f2a-5eb5-4a47-a514-fc15de902e17"

    ''' <summary>
    ''' The default events id of the class. Does not realy have any events but suppress a
    ''' interop type dll warning.
    ''' </summary>
    Public Const EventsId As String = "983a374d-f8de-40fb-b67a-b2e3f9312760"

    ''' <summary>
    ''' Every property except Messages reads this response on each call, while Messages is built
    ''' once and then cached.
    ''' </summary>
    Private _updateResponse As SystemUpdateResponse

    Private _messages As ComUpdateInformationMessage()

    ''' <summary>
    ''' Must be available for com result interop
    ''' </summary>
    Public Sub New()
        ' Creating this class from COM fails with NotSupportedException. The only usable
        ' constructor rejects Nothing, so _updateResponse is never Nothing on a live instance.
        Throw New NotSupportedException($"{NameOf(ComSystemUpdateResponse)} can only be instantiated from the Net layer.")
    End Sub

    ''' <summary>
    ''' Instantiate can only be called from .net interface.
    ''' </summary>
    Public Sub New(updateResponse As SystemUpdateResponse)
        If updateResponse Is Nothing Then Throw New ArgumentNullException(NameOf(updateResponse))
        _updateResponse = updateResponse
    End Sub

    ''' <summary>
    ''' Returns the current update result (may reside in download progress).
    ''' </summary>
    Public ReadOnly Property UpdateResult As Enums.SystemUpdateResult
        Get
            Return _updateResponse.UpdateResult
        End Get
    End Property

    Public ReadOnly Property ResultDetails As String
        Get
            Return _updateResponse.ResultDetail
        End Get
    End Property

    Public ReadOnly Property DateTime As Date
        Get
            Return _updateResponse.DateTime
        End Get
    End Property

    Public ReadOnly Property Filename As String
        Get
            Return _updateResponse.FileName
        End Get
    End Property

    Public ReadOnly Property UpdateType As Enums.SystemUpdateType
        Get
            Return _updateResponse.SystemUpdateType
        End Get
    End Property

    ''' <summary>
    ''' Returns the progress percentage of the current download
    ''' </summary>
    Public ReadOnly Property DownloadProgess As Integer
        Get
            Return _updateResponse.Progress
        End Get
    End Property

    Public ReadOnly Property Messages As ComUpdateInformationMessage()
        Get
            ' Built on the first read and then reused. Later reads return this same array even if
            ' the response's messages change.
            If _messages Is Nothing Then
                ' Item1, Item2 and Item3 of each message become Language, Title and Text. Type and
                ' Action get the same response-wide AlertType and AlertAction on every message.
                _messages = _updateResponse.Messages.Select(
                    Function(msg) As ComUpdateInformationMessage
                        Return New ComUpdateInformationMessage() With {
                                .Language = msg.Item1,
                                .Title = msg.Item2,
                                .Text = msg.Item3,
                                .Type = _updateResponse.AlertType,
                                .Action = _updateResponse.AlertAction}
                    End Function).ToArray()
            End If
            Return _messages
        End Get
    End Property

End Class
