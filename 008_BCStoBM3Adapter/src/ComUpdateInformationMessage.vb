Imports System.Runtime.InteropServices

''' <summary>
''' Class used to transfer the update information message object to com clients (managed -> legacy unmanaged)
''' </summary>
''' <remarks>Declaration needed as all other classes to pass the Option Strict checks</remarks>
<ComClass(ComUpdateInformationMessage.ClassId, ComUpdateInformationMessage.InterfaceId, ComUpdateInformationMessage.EventsId)>
Public Class ComUpdateInformationMessage

    ''' <summary>
    ''' The clsid of this class = guid of this class
    ''' </summary>
    Public Const ClassId As String = "de91b2cb-e06d-4cb7-84c1-8603720d29e6"

    ''' <summary>
    ''' The _clssid = guid of the default interface created from newclass.vb
    ''' </summary>
    Public Const InterfaceId As String = "c87cbfe6-4ebc-4c17-bdaa-274e045c15df"

    ''' <summary>
    ''' The default events id of the class. Does not realy have any events but suppress a
    ''' interop type dll warning.
    ''' </summary>
    Public Const EventsId As String = "f85ace6f-9a4d-44a4-8b15-6658a20780ce"

    ''' <summary>
    ''' A plain holder with no checks, so any value may be Nothing. ComSystemUpdateResponse fills
    ''' Language, Title and Text per message.
    ''' </summary>
    Private _language As String
    Private _type As String
    Private _action As String
    Private _title As String
    Private _text As String

    Public Property Language As String
        Get
            Return _language
        End Get
        Set(value As String)
            _language = value
        End Set
    End Property

    ''' <summary>
    ''' When built by ComSystemUpdateResponse, Type and Action carry the response's AlertType and
    ''' AlertAction, identical on every message of that response.
    ''' </summary>
    Public Property Type As String
        Get
            Return _type
        End Get
        Set(value As String)
            _type = value
        End Set
    End Property

    Public Property Action As String
        Get
            Return _action
        End Get
        Set(value As String)
            _action = value
        End Set
    End Property

    Public Property Title As String
        Get
            Return _title
        End Get
        Set(value As String)
            _title = value
        End Set
    End Property

    Public Property Text As String
        Get
            Return _text
        End Get
        Set(value As String)
            _text = value
        End Set
    End Property

End Class
