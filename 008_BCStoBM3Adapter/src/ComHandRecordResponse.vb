' Exposes a hand record to COM as flat read/write properties: scoring group, board number, each
' seat's holding per suit as a string, and a per-seat, per-strain set of double-dummy bytes. Every
' property forwards straight to one wrapped HandRecordModel, so nothing is cached here and a get
' reflects the latest set. The parameterless constructor supplies a blank model, and the
' model-taking constructor swaps in the caller's instance. After that swap, the caller and the COM
' client see each other's changes.
Option Explicit On
Option Strict On
Imports BellaLin.Bridgemate3.Infrastructure.Models
''' <summary>
''' The three GUID constants below feed this attribute, which generates the class and events
''' interfaces. Changing any of them changes the identity that COM clients bind to.
''' </summary>
<ComClass(ComHandRecordResponse.ClassId, ComHandRecordResponse.InterfaceId, ComHandRecordResponse.EventsId)>
Public Class ComHandRecordResponse

    Public Const ClassId As String = "9b9458e2-8034-481b-af24-684a81f7ce96"
    Public Const InterfaceId As String = "9caa5336-17ae-45d3-902c-390e29ac56f4"
    Public Const EventsId As String = "222d4578-2ca5-4bd3-832d-ca7e649b2646"

    ''' <summary>
    ''' Never Nothing after construction: both constructors assign it and no other code replaces it,
    ''' so the property bodies dereference it without checks.
    ''' </summary>
    Private _model As HandRecordModel
    ''' <summary>
    ''' A blank record built from two zero arguments and the AdhocScore source. A client that
    ''' creates the object without arguments starts from this and fills it through the setters.
    ''' </summary>
    Public Sub New()
        _model = New HandRecordModel(0, 0, BM3Infrastructure.Enums.B3I_Source.AdhocScore)
    End Sub
    Public Sub New(model As HandRecordModel)
        ' Runs the parameterless constructor first, so a default model already exists if the
        ' argument turns out to be Nothing.
        Me.New()

        ' A Nothing argument is tolerated rather than rejected, and the blank model stays.
        ' Otherwise the caller's instance is kept, not copied, so later sets through this wrapper
        ' change that same model.
        If model IsNot Nothing Then
            _model = model
        End If
    End Sub
    ''' <summary>
    ''' Pass-through with no range check, so zero or negative values are stored as given.
    ''' </summary>
    Public Property ScoringGroupId As Integer
        Get
            Return _model.ScoringGroupId
        End Get
        Set(value As Integer)
            _model.ScoringGroupId = value
        End Set
    End Property

    Public Property BoardNumberId As Integer
        Get
            Return _model.BoardNumberId
        End Get
        Set(value As Integer)
            _model.BoardNumberId = value
        End Set
    End Property
#Region "North Cards"
    ''' <summary>
    ''' Suit holdings are plain strings forwarded without parsing or validation. This wrapper
    ''' enforces no card format, and Nothing is passed on as is.
    ''' </summary>
    Public Property NorthSpades As String
        Get
            Return _model.NorthSpades
        End Get
        Set(value As String)
            _model.NorthSpades = value
        End Set
    End Property

    Public Property NorthHearts As String
        Get
            Return _model.NorthHearts
        End Get
        Set(value As String)
            _model.NorthHearts = value
        End Set
    End Property

    Public Property NorthDiamonds As String
        Get
            Return _model.NorthDiamonds
        End Get
        Set(value As String)
            _model.NorthDiamonds = value
        End Set
    End Property

    Public Property NorthClubs As String
        Get
            Return _model.NorthClubs
        End Get
        Set(value As String)
            _model.NorthClubs = value
        End Set
    End Property
#End Region
#Region "East Cards"
    ''' <summary>
    ''' The East, South and West regions repeat the North pattern: one string property per suit,
    ''' each mapped to the model member of the same name.
    ''' </summary>
    Public Property EastSpades As String
        Get
            Return _model.EastSpades
        End Get
        Set(value As String)
            _model.EastSpades = value
        End Set
    End Property
    Public Property EastHearts As String
        Get
            Return _model.EastHearts
        End Get
        Set(value As String)
            _model.EastHearts = value
        End Set
    End Property
    Public Property EastDiamonds As String
        Get
            Return _model.EastDiamonds
        End Get
        Set(value As String)
            _model.EastDiamonds = value
        End Set
    End Property

    Public Property EastClubs As String
        Get
            Return _model.EastClubs
        End Get
        Set(value As String)
            _model.EastClubs = value
        End Set
    End Property
#End Region
#Region "South Cards"
    Public Property SouthSpades As String
        Get
            Return _model.SouthSpades
        End Get
        Set(value As String)
            _model.SouthSpades = value
        End Set
    End Property
    Public Property SouthHearts As String
        Get
            Return _model.SouthHearts
        End Get
        Set(value As String)
            _model.SouthHearts = value
        End Set
    End Property

    Public Property SouthDiamonds As String
        Get
            Return _model.SouthDiamonds
        End Get
        Set(value As String)
            _model.SouthDiamonds = value
        End Set
    End Property

    Public Property SouthClubs As String
        Get
            Return _model.SouthClubs
        End Get
        Set(value As String)
            _model.SouthClubs = value
        End Set
    End Property
#End Region
#Region "West Cards"
    Public Property WestSpades As String
        Get
            Return _model.WestSpades
        End Get
        Set(value As String)
            _model.WestSpades = value
        End Set
    End Property
    Public Property WestHearts As String
        Get
            Return _model.WestHearts
        End Get
        Set(value As String)
            _model.WestHearts = value
        End Set
    End Property

    Public Property WestDiamonds As String
        Get
            Return _model.WestDiamonds
        End Get
        Set(value As String)
            _model.WestDiamonds = value
        End Set
    End Property

    Public Property WestClubs As String
        Get
            Return _model.WestClubs
        End Get
        Set(value As String)
            _model.WestClubs = value
        End Set
    End Property
#End Region
    ''' <summary>
    ''' Equals Byte.MaxValue; none of the double-dummy setters below compare against it or reject
    ''' any value.
    ''' </summary>
    Public Const NoDoubleDummyValue As Byte = 255
    ''' <summary>
    ''' Twenty double-dummy properties follow: five strains (spades, hearts, diamonds, clubs, no
    ''' trump) for each of four seats. Each maps to the model member with the dd_ prefix, for
    ''' example DoubleDummyEastHearts to dd_EastHearts.
    ''' </summary>
    Public Property DoubleDummyNorthSpades As Byte
        Get
            Return _model.dd_NorthSpades
        End Get
        Set(value As Byte)
            ' Any byte from 0 to 255 is accepted and stored unchanged.
            _model.dd_NorthSpades = value
        End Set
    End Property

    Public Property DoubleDummyNorthHearts As Byte
        Get
            Return _model.dd_NorthHearts
        End Get
        Set(value As Byte)
            _model.dd_NorthHearts = value
        End Set
    End Property

    Public Property DoubleDummyNorthDiamonds As Byte
        Get
            Return _model.dd_NorthDiamonds
        End Get
        Set(value As Byte)
            _model.dd_NorthDiamonds = value
        End Set
    End Property

    Public Property DoubleDummyNorthClubs As Byte
        Get
            Return _model.dd_NorthClubs
        End Get
        Set(value As Byte)
            _model.dd_NorthClubs = value
        End Set
    End Property

    ''' <summary>
    ''' No trump is each seat's fifth strain, so North's block ends here and East's starts with the
    ''' next property.
    ''' </summary>
    Public Property DoubleDummyNorthNoTrump As Byte
        Get
            Return _model.dd_NorthNoTrump
        End Get
        Set(value As Byte)
            _model.dd_NorthNoTrump = value
        End Set
    End Property

    Public Property DoubleDummyEastSpades As Byte
        Get
            Return _model.dd_EastSpades
        End Get
        Set(value As Byte)
            _model.dd_EastSpades = value
        End Set
    End Property

    Public Property DoubleDummyEastHearts As Byte
        Get
            Return _model.dd_EastHearts
        End Get
        Set(value As Byte)
            _model.dd_EastHearts = value
        End Set
    End Property

    Public Property DoubleDummyEastDiamonds As Byte
        Get
            Return _model.dd_EastDiamonds
        End Get
        Set(value As Byte)
            _model.dd_EastDiamonds = value
        End Set
    End Property

    Public Property DoubleDummyEastClubs As Byte
        Get
            Return _model.dd_EastClubs
        End Get
        Set(value As Byte)
            _model.dd_EastClubs = value
        End Set
    End Property

    Public Property DoubleDummyEastNoTrump As Byte
        Get
            Return _model.dd_EastNoTrump
        End Get
        Set(value As Byte)
            _model.dd_EastNoTrump = value
        End Set
    End Property

    Public Property DoubleDummySouthSpades As Byte
        Get
            Return _model.dd_SouthSpades
        End Get
        Set(value As Byte)
            _model.dd_SouthSpades = value
        End Set
    End Property

    Public Property DoubleDummySouthHearts As Byte
        Get
            Return _model.dd_SouthHearts
        End Get
        Set(value As Byte)
            _model.dd_SouthHearts = value
        End Set
    End Property

    Public Property DoubleDummySouthDiamonds As Byte
        Get
            Return _model.dd_SouthDiamonds
        End Get
        Set(value As Byte)
            _model.dd_SouthDiamonds = value
        End Set
    End Property

    Public Property DoubleDummySouthClubs As Byte
        Get
            Return _model.dd_SouthClubs
        End Get
        Set(value As Byte)
            _model.dd_SouthClubs = value
        End Set
    End Property

    Public Property DoubleDummySouthNoTrump As Byte
        Get
            Return _model.dd_SouthNoTrump
        End Get
        Set(value As Byte)
            _model.dd_SouthNoTrump = value
        End Set
    End Property

    Public Property DoubleDummyWestSpades As Byte
        Get
            Return _model.dd_WestSpades
        End Get
        Set(value As Byte)
            _model.dd_WestSpades = value
        End Set
    End Property

    Public Property DoubleDummyWestHearts As Byte
        Get
            Return _model.dd_WestHearts
        End Get
        Set(value As Byte)
            _model.dd_WestHearts = value
        End Set
    End Property

    Public Property DoubleDummyWestDiamonds As Byte
        Get
            Return _model.dd_WestDiamonds
        End Get
        Set(value As Byte)
            _model.dd_WestDiamonds = value
        End Set
    End Property

    Public Property DoubleDummyWestClubs As Byte
        Get
            Return _model.dd_WestClubs
        End Get
        Set(value As Byte)
            _model.dd_WestClubs = value
        End Set
    End Property

    ''' <summary>
    ''' Last of the twenty. Every value is read or written on its own, so a client that sets only
    ''' part of the table leaves the rest as the model already held it.
    ''' </summary>
    Public Property DoubleDummyWestNoTrump As Byte
        Get
            Return _model.dd_WestNoTrump
        End Get
        Set(value As Byte)
            _model.dd_WestNoTrump = value
        End Set
    End Property

    ''' <summary>
    ''' Thirteen comma-separated rank symbols in descending order, from ace down to two; splitting
    ''' on the comma yields one symbol per rank.
    ''' </summary>
    Public Const Cards As String = "A,K,Q,J,T,9,8,7,6,5,4,3,2"
End Class
