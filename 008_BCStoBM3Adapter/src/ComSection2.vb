' Exposes a SectionModel to COM callers through properties that read and write the wrapped model
' directly, so anything set through COM is visible in the object GetModel returns. The
' parameterless constructor starts from a new model, while the other adopts the caller's model and
' rejects Nothing. Most properties pass values straight through. EventGuid stores Nothing as an
' empty string. CombiSectionDirection converts between the model's four-way direction and a
' two-way pair direction.
Imports BellaLin.Bridgemate3.Infrastructure.Models
Imports System.Runtime.InteropServices

<ComClass(ComSection2.ClassId, ComSection2.InterfaceId, ComSection2.EventsId)>
<ComVisible(True)>
Public Class ComSection2
    '
    Public Const ClassId As String = "AFDCABB9-7447-4B66-A000-4A76EC5140AC"
    Public Const InterfaceId As String = "0C0EAE40-CB35-48F5-B73A-8EA7659605B4"
    Public Const EventsId As String = "A81BB7B2-7C54-4890-AAD8-7AC84A7BFF46"
    '
    Private _section As SectionModel
    '
    Public Sub New()
        _section = New SectionModel()
    End Sub

    ''' <summary>
    ''' Unlike the parameterless constructor, this one never builds a fallback model, so a Nothing
    ''' argument fails at once.
    ''' </summary>
    Public Sub New(sectionModel As SectionModel)
        If (sectionModel Is Nothing) Then
            Throw New ArgumentNullException("sectionModel")
        End If
        _section = sectionModel
    End Sub

    Public Property EventGuid As String
        Get
            Return _section.SessionGuid
        End Get
        Set
            ' Turns Nothing into String.Empty so this setter never writes a null SessionGuid. The
            ' getter still returns whatever the model holds.
            If value Is Nothing Then
                value = String.Empty
            End If
            _section.SessionGuid = value
        End Set
    End Property

    Public Property SectionLetters As String
        Get
            Return _section.SectionLetterId
        End Get
        Set
            _section.SectionLetterId = value
        End Set
    End Property

    Public Property Name As String
        Get
            Return _section.SectionName
        End Get
        Set
            _section.SectionName = value
        End Set
    End Property

    Public Property ScoringGroupId As Integer
        Get
            Return _section.ScoringGroupId
        End Get
        Set
            _section.ScoringGroupId = value
        End Set
    End Property

    Public Property MovingGroupId As Integer
        Get
            Return _section.MovingGroupId
        End Get
        Set
            _section.MovingGroupId = value
        End Set
    End Property

    Public Property Winners As Enums.ComWinnersType
        Get
            Return _section.Winners
        End Get
        Set
            _section.Winners = value
        End Set
    End Property

    Public Property GameType As Enums.ComGameTypes
        Get
            Return _section.GameType
        End Get
        Set
            _section.GameType = value
        End Set
    End Property

    Public Property IsCombiSection As Boolean
        Get
            Return _section.IsCombiSection
        End Get
        Set
            _section.IsCombiSection = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the model's UsesCombiSection field, whose name differs from this property's
    ''' name.
    ''' </summary>
    Public Property CombiSectionLetters As String
        Get
            Return _section.UsesCombiSection
        End Get
        Set
            _section.UsesCombiSection = value
        End Set
    End Property

    ''' <summary>
    ''' The getter folds North and South into NorthSouth and West and East into EastWest. NotSet and
    ''' any unnamed value read as NotSet.
    ''' </summary>
    Public Property CombiSectionDirection As Enums.ComPairDirection
        Get
            Select Case _section.CombinedSectionDirection
                Case BM3Infrastructure.Enums.B3I_Direction.North, BM3Infrastructure.Enums.B3I_Direction.South
                    Return Enums.ComPairDirection.NorthSouth
                Case BM3Infrastructure.Enums.B3I_Direction.West, BM3Infrastructure.Enums.B3I_Direction.East
                    Return Enums.ComPairDirection.EastWest
                Case BM3Infrastructure.Enums.B3I_Direction.NotSet
                    Return Enums.ComPairDirection.NotSet
                Case Else
                    Return Enums.ComPairDirection.NotSet
            End Select
        End Get
        Set
            ' The setter always writes one fixed compass side per pair, so a model holding South
            ' reads back as NorthSouth, and writing that value back stores North.
            Select Case value
                Case Enums.ComPairDirection.NorthSouth
                    _section.CombinedSectionDirection = BM3Infrastructure.Enums.B3I_Direction.North
                Case Enums.ComPairDirection.EastWest
                    _section.CombinedSectionDirection = BM3Infrastructure.Enums.B3I_Direction.East
                Case Enums.ComPairDirection.NotSet
                    _section.CombinedSectionDirection = BM3Infrastructure.Enums.B3I_Direction.NotSet
                Case Else
                    ' Any value outside the three named members, such as an integer cast to the
                    ' enum by a COM caller, is rejected rather than stored.
                    Throw New ArgumentOutOfRangeException(NameOf(value))
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Hidden from COM. It returns the live wrapped model, not a copy, so .NET code sees every
    ''' change made through the properties.
    ''' </summary>
    <ComVisible(False)>
    Public Function GetModel() As SectionModel
        Return _section
    End Function

End Class
