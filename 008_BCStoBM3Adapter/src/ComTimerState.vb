Imports System.Runtime.InteropServices
Imports BellaLin.Bridgemate3.Infrastructure.Models
Imports BellaLin.Framework.Net5.Extensions

''' <summary>
''' Class used to transfer the timer state object to com clients (managed -> legacy unmanaged)
''' </summary>
<ComClass(ComTimerState.ClassId, ComTimerState.InterfaceId, ComTimerState.EventsId)>
Public Class ComTimerState

    ''' <summary>
    ''' The clsid of this class = guid of this class
    ''' </summary>
    Public Const ClassId As String = "1c6ccfc9-5d09-4e67-9c2e-024ffdc7332b"

    ''' <summary>
    ''' The _clssid = guid of the default interface created from newclass.vb
    ''' </summary>
    Public Const InterfaceId As String = "763566b1-2856-465a-b4d6-9aed93e62561"

    ''' <summary>
    ''' The default events id of the class. Does not realy have any events but suppress a
    ''' interop type dll warning.
    ''' </summary>
    Public Const EventsId As String = "e39e4f6d-aa0c-499e-b9fd-5ed43c54ebf6"

    ''' <summary>
    ''' Value for "invalid" or "not set" column ids.
    ''' </summary>
    Public Const NotSpecified As Integer = -1

    ''' <summary>
    ''' Setters write straight into this model, and GetNetState hands out the same object, so
    ''' changes on either side show on both.
    ''' </summary>
    Private _timerState As TimerStateModel

    ''' <summary>
    ''' COM clients get an empty model and fill it through the property setters.
    ''' </summary>
    Public Sub New()
        _timerState = New TimerStateModel()
    End Sub

    Public Sub New(timerState As TimerStateModel)
        ' Nothing is rejected here, so the properties never have to check for a missing model.
        If timerState Is Nothing Then Throw New ArgumentNullException(NameOf(timerState))
        _timerState = timerState
    End Sub

    ''' <summary>
    ''' If a valid section letter was found (assuming that only one section may be scored) this property contains the letter Id.
    ''' </summary>
    Public Property SectionLetters As String
        Get
            ' A Nothing section letter reads back as an empty string. Setting an empty string
            ' stores it as given, not as Nothing.
            Return If(_timerState.SectionLetterId, String.Empty)
        End Get
        Set(ByVal value As String)
            _timerState.SectionLetterId = value
        End Set
    End Property

    ''' <summary>
    ''' If a valid table number was finally found this property contains the corresponding table number Id.
    ''' </summary>
    Public Property TableNumber As Integer
        Get
            ' NotSpecified (-1) is given to both conversions, so all integer properties share one
            ' marker for "not set" on the COM side.
            Return _timerState.TableNumberId.ToInteger(NotSpecified)
        End Get
        Set(ByVal value As Integer)
            _timerState.TableNumberId = value.ToNullable(NotSpecified)
        End Set
    End Property

    ''' <summary>
    ''' If a valid round string was finally set in the database this property contains the round number. Note that multi
    ''' covers are possible - e.g. 8-9 for rounds 8 and 9 - thus the current round can also be a little game between the
    ''' other
    ''' </summary>
    Public Property CurrentRoundNumber As Integer
        Get
            Return _timerState.RoundId.ToInteger(NotSpecified)
        End Get
        Set(ByVal value As Integer)
            _timerState.RoundId = value.ToNullable(NotSpecified)
        End Set
    End Property

    ''' <summary>
    ''' The rounds remaining time in [sec].
    ''' </summary>
    Public Property RemainingTime As Integer
        Get
            Return _timerState.RemainingTime.ToInteger(NotSpecified)
        End Get
        Set(ByVal value As Integer)
            _timerState.RemainingTime = value.ToNullable(NotSpecified)
        End Set
    End Property

    ''' <summary>
    ''' True, if the timer is running. Not set if no connected container was found!
    ''' </summary>
    Public Property IsRunning As Enums.TriBooleanState
        Get
            ' Exposed as a tri-state so COM clients can see an unset value, which a plain Boolean
            ' property could not carry.
            Return _timerState.Running.ToTriState()
        End Get
        Set(ByVal value As Enums.TriBooleanState)
            _timerState.Running = value.ToNullable()
        End Set
    End Property

    ''' <summary>
    ''' true if it is the break time. Note that several runs must be running at a time - so currently it happens that
    ''' nothing is running because of the run before break or after.
    ''' </summary>
    Public Property IsInBreakTime As Enums.TriBooleanState
        Get
            Return _timerState.Break.ToTriState()
        End Get
        Set(ByVal value As Enums.TriBooleanState)
            _timerState.Break = value.ToNullable()
        End Set
    End Property

    ''' <summary>
    ''' Kept out of the COM interface. .Net callers get the wrapped model itself, not a copy.
    ''' </summary>
    <ComVisible(False)>
    Public Function GetNetState() As TimerStateModel
        Return _timerState
    End Function

End Class
