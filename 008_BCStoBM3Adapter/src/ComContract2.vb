' Carries one board result between .NET code and COM clients as a flat set of read/write
' properties, each backed by a private field with no checks or conversion. Each setter is
' independent, so callers may fill the properties in any order and nothing links one property to
' another. GetDescription reads them back to build a short display string. It picks a
' played-contract form or a special-result form depending on whether Level is above zero.
Imports System.Runtime.InteropServices

''' <summary>
''' Class used to transfer the contract object to com clients (managed -> legacy unmanaged)
''' </summary>
''' <remarks>Declaration needed as all other classes to pass the Option Strict checks</remarks>
<ComClass(ComContract2.ClassId, ComContract2.InterfaceId, ComContract2.EventsId)>
<ComVisible(True)>
Public Class ComContract2

    ''' <summary>
    ''' The clsid of this class = guid of this class
    ''' </summary>
    Public Const ClassId As String = "8269169A-0D26-48F2-BEBC-AF411A92E7A9"

    ''' <summary>
    ''' The _clssid = guid of the default interface created from newclass.vb
    ''' </summary>
    Public Const InterfaceId As String = "39A90216-E24B-4849-B382-40847141CF50"

    ''' <summary>
    ''' The default events id of the class. Does not realy have any events but suppress a
    ''' interop type dll warning.
    ''' </summary>
    Public Const EventsId As String = "2A60700C-D6A6-45FE-9997-FCEC66C724AD"

    ''' <summary>
    ''' Fields start at 0 or False, so a new instance has Level 0 and describes itself through the
    ''' special-result branch until Level is set above zero.
    ''' </summary>
    Private _level As Integer
    Private _denomination As Enums.ComDenomination
    Private _stake As Enums.ComStake
    Private _declarer As Enums.ComDirection
    Private _scoringSide As Enums.ComScoringSide
    Private _isSwitched As Boolean
    Private _numberOfTricksMade As Integer
    Private _specialResult As Enums.ComSpecialResult
    Private _artificialResultForOpponents As Enums.ComSpecialResult
    Private _leadSuit As Enums.ComDenomination
    Private _leadCard As Enums.ComCardRank

    Public Property Level As Integer
        Get
            Return _level
        End Get
        Set(ByVal value As Integer)
            _level = value
        End Set
    End Property

    Public Property Denomination As Enums.ComDenomination
        Get
            Return _denomination
        End Get
        Set(ByVal value As Enums.ComDenomination)
            _denomination = value
        End Set
    End Property

    Public Property Stake As Enums.ComStake
        Get
            Return _stake
        End Get
        Set(ByVal value As Enums.ComStake)
            _stake = value
        End Set
    End Property

    Public Property Declarer As Enums.ComDirection
        Get
            Return _declarer
        End Get
        Set(ByVal value As Enums.ComDirection)
            _declarer = value
        End Set
    End Property

    Public Property ScoringSide As Enums.ComScoringSide
        Get
            Return _scoringSide
        End Get
        Set(ByVal value As Enums.ComScoringSide)
            _scoringSide = value
        End Set
    End Property

    Public Property IsSwitched As Boolean
        Get
            Return _isSwitched
        End Get
        Set(ByVal value As Boolean)
            _isSwitched = value
        End Set
    End Property

    Public Property NumberOfTricksMade As Integer
        Get
            Return _numberOfTricksMade
        End Get
        Set(ByVal value As Integer)
            _numberOfTricksMade = value
        End Set
    End Property

    Property SpecialResult As Enums.ComSpecialResult
        Get
            Return _specialResult
        End Get
        Set(ByVal value As Enums.ComSpecialResult)
            _specialResult = value
        End Set
    End Property

    ''' <summary>
    ''' COM clients bind to the property name as spelled here, so renaming it changes the exposed
    ''' interface even though the backing field is named differently.
    ''' </summary>
    Property ArticicialResultForOppponents As Enums.ComSpecialResult
        Get
            Return _artificialResultForOpponents
        End Get
        Set(ByVal value As Enums.ComSpecialResult)
            _artificialResultForOpponents = value
        End Set
    End Property

    ''' <summary>
    ''' The lead suit reuses the denomination enum rather than a suit-only type, so any denomination
    ''' value is accepted here.
    ''' </summary>
    Property LeadSuit As Enums.ComDenomination
        Get
            Return _leadSuit
        End Get
        Set(value As Enums.ComDenomination)
            _leadSuit = value
        End Set
    End Property

    Property LeadCard As Enums.ComCardRank
        Get
            Return _leadCard
        End Get
        Set(value As Enums.ComCardRank)
            _leadCard = value
        End Set
    End Property

    ''' <summary>
    ''' Any Level above zero gives the contract form, built by interpolating the enum names. For
    ''' example, Level 4 with 10 tricks yields "4", the Denomination name, the Stake name in
    ''' parentheses, then "10".
    ''' </summary>
    Public Function GetDescription() As String
        If Level > 0 Then
            Return $"{Level}{Denomination} ({Stake}) {NumberOfTricksMade}"
        Else
            ' Stays empty unless the opponents' result is one of the three average values, so
            ' SpecialResult Average with any other opponents' value gives "Average/".
            Dim artificialResult = ""
            Select Case ArticicialResultForOppponents
                Case Enums.ComSpecialResult.AverageMinus
                    artificialResult = "Average Minus"
                Case Enums.ComSpecialResult.Average
                    artificialResult = "Average"
                Case Enums.ComSpecialResult.AveragePlus
                    artificialResult = "Average Plus"
            End Select
            ' Pass and NotPlayed ignore the opponents' result, while the three average cases
            ' append it after a slash. For example, AveragePlus with opponents AverageMinus gives
            ' "Average Plus/Average Minus".
            Select Case SpecialResult
                Case Enums.ComSpecialResult.Pass
                    Return "Pass"
                Case Enums.ComSpecialResult.NotPlayed
                    Return "NP"
                Case Enums.ComSpecialResult.AveragePlus
                    Return $"Average Plus/{artificialResult}"
                Case Enums.ComSpecialResult.Average
                    Return $"Average/{artificialResult}"
                Case Enums.ComSpecialResult.AverageMinus
                    Return $"Average Minus/{artificialResult}"
                ' Any other SpecialResult, including values outside the listed cases, yields "?"
                ' whenever Level is zero or negative.
                Case Else
                    Return "?"
            End Select
        End If
    End Function

End Class
