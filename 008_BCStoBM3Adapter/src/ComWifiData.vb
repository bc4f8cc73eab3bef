Imports System.Runtime.InteropServices

''' <summary>
''' COM clients cannot create this type, because the parameterless constructor always throws
''' NotSupportedException.
''' </summary>
<ComClass(ComWifiData.ClassId, ComWifiData.InterfaceId, ComWifiData.EventsId)>
Public Class ComWifiData

    ''' <summary>
    ''' The clsid of this class = guid of this class
    ''' </summary>
    Public Const ClassId As String = "609079c8-9306-49fd-bdb9-e62e47f811a9"

    ''' <summary>
    ''' The _clssid = guid of the default interface created from newclass.vb
    ''' </summary>
    Public Const InterfaceId As String = "161459f1-b788-4331-a0ff-9d6ce2811c83"

    ''' <summary>
    ''' The default events id of the class. Does not realy have any events but suppress a
    ''' interop type dll warning.
    ''' </summary>
    Public Const EventsId As String = "99e86969-3877-416f-a7c4-f666758a5267"

    Private _apName As String
    Private _level As Integer
    Private _isEncrypted As Boolean

    ''' <summary>
    ''' Com can create the instance
    ''' </summary>
    Public Sub New()
        Throw New NotSupportedException("Class can only be instantiated from the .Net code.")
    End Sub

    ''' <summary>
    ''' Net Client can create the instance
    ''' </summary>
    Public Sub New(apName As String, level As Integer, isEncrypted As Boolean)
        ' Goes through the setters, which only store values. Level has no range check and apName
        ' may be Nothing.
        Me.ApName = apName
        Me.Level = level
        Me.IsEncrypted = isEncrypted
    End Sub

    ''' <summary>
    ''' The setters stay public, so a COM client can change any value after receiving the object.
    ''' </summary>
    Public Property ApName As String
        Get
            Return _apName
        End Get
        Set(value As String)
            _apName = value
        End Set
    End Property

    Public Property Level As Integer
        Get
            Return _level
        End Get
        Set(value As Integer)
            _level = value
        End Set
    End Property

    Public Property IsEncrypted As Boolean
        Get
            Return _isEncrypted
        End Get
        Set(value As Boolean)
            _isEncrypted = value
        End Set
    End Property

End Class
