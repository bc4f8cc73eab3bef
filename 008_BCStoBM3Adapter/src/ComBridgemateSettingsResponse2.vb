Imports System.Runtime.InteropServices

<ComClass(ComBridgemateSettingsResponse2.ClassId, ComBridgemateSettingsResponse2.InterfaceId, ComBridgemateSettingsResponse2.EventsId)> _
<ComVisible(True)>
Public Class ComBridgemateSettingsResponse2

    ''' <summary>ComClass ID.</summary>
    Public Const ClassId As String = "10B90F52-83AD-472E-A2F1-7966E6A4F4FD"

    ''' <summary>Interface ID.</summary>
    Public Const InterfaceId As String = "7D781FA5-AD5C-4BD2-9857-B4F736807D95"

    ''' <summary>Events ID.</summary>
    Public Const EventsId As String = "E549DBF1-B2E5-4738-B9CC-3D2174B6579A"

    ''' <summary>Creates a ComBridgemateSettingsResponse2.</summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Checks all arguments before assigning any field, so a failed call sets nothing. For example,
    ''' ("A", 0, dict) passes, while ("A", -1, dict) throws ArgumentOutOfRangeException and a
    ''' Nothing section or Nothing settings throws ArgumentNullException.
    ''' </summary>
    Public Sub New(ByVal sectionLetters As String, ByVal tableNumber As Integer, ByVal settings As Scripting.Dictionary)
        If settings Is Nothing Then Throw New ArgumentNullException("settings")
        ' An empty section and table 0 are the event-wide and section-wide settings.
        If sectionLetters Is Nothing Then Throw New ArgumentNullException("sectionLetters")
        If tableNumber < 0 Then Throw New ArgumentOutOfRangeException("tableNumber")

        _sectionLetters = sectionLetters
        _tableNumber = tableNumber
        ' Stores a reference to the caller's dictionary, not a copy, so later changes the caller
        ' makes to it appear in Settings.
        _settings = settings
    End Sub

    ''' <summary>
    ''' Stays Nothing after the parameterless constructor and has no setter. Only the validating
    ''' constructor can provide a dictionary.
    ''' </summary>
    Private _settings As Scripting.Dictionary
    ''' <summary>Settings identified by key values. (Keys are equal to persistence of the settings!)</summary>
    Public ReadOnly Property Settings As Scripting.Dictionary
        Get
            Return _settings
        End Get
    End Property

    Private _sectionLetters As String
    Public ReadOnly Property SectionLetters As String
        Get
            Return _sectionLetters
        End Get
    End Property

    ''' <summary>
    ''' Zero is allowed as a value, and per the constructor's own comment it stands for settings
    ''' that apply to a whole section or event rather than to one table.
    ''' </summary>
    Private _tableNumber As Integer
    Public ReadOnly Property TableNumber As Integer
        Get
            Return _tableNumber
        End Get
    End Property
End Class
