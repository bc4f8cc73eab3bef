Imports BellaLin.Bridgemate3.Infrastructure.Models

''' <summary>Class that contains information about a certain section/table combination.</summary>
<ComClass(ComBridgeTable.ClassId, ComBridgeTable.InterfaceId, ComBridgeTable.EventsId)>
Public Class ComBridgeTable
    ''' <summary>ComClass ID.</summary>
    Public Const ClassId As String = "f300d588-f8b7-40b1-a086-95794780dc18"

    ''' <summary>Interface ID.</summary>
    Public Const InterfaceId As String = "0a136de6-4250-4ab4-a94a-b4ca2f3417c4"

    ''' <summary>Events ID.</summary>
    Public Const EventsId As String = "7392e2df-fbff-4230-9a15-9e6bc7c95b1c"

    ''' <summary>
    ''' Section letters plus table number together form the key of a table. Both are plain copies,
    ''' so later changes to the source model do not show here.
    ''' </summary>
    Private _sectionLetterId As String
    Private _tableNumberId As Integer

    ''' <summary>Creates a ComBridgeTable.</summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Copies only the key from the model. A Nothing table returns early without an exception and
    ''' leaves the same defaults as the parameterless constructor: SectionLetterId Nothing and
    ''' TableNumberId 0.
    ''' </summary>
    Public Sub New(ByVal table As BridgeTableModel)
        If table Is Nothing Then Return
        Me.SectionLetterId = table.SectionLetterId
        Me.TableNumberId = table.TableNumberId
    End Sub


    ''' <summary>Key of a table.</summary>
    Public Property SectionLetterId As String
        Get
            Return _sectionLetterId
        End Get
        Set(ByVal value As String)
            _sectionLetterId = value
        End Set
    End Property

    ''' <summary>Key of a table.</summary>
    Public Property TableNumberId As Integer
        Get
            Return _tableNumberId
        End Get
        Set(ByVal value As Integer)
            _tableNumberId = value
        End Set
    End Property

    ''' <summary>
    ''' Joins letters and number with no separator, so section "AB" with table 7 gives "Table: AB7".
    ''' String.Format writes a Nothing SectionLetterId as empty text, which gives "Table: 7".
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Format("Table: {0}{1}", SectionLetterId, TableNumberId)
    End Function
End Class
