' Wraps a bridge table model for COM clients. Section letters and table number are read live from
' that model on every get. The Bridgemate wrapper is built once at construction and can be
' replaced afterwards.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices
Imports BellaLin.Bridgemate3.Infrastructure.Models

<ComClass(ComGetTableResponse2.ClassId,
          ComGetTableResponse2.InterfaceId,
          ComGetTableResponse2.EventsId)>
<ComVisible(True)>
Public Class ComGetTableResponse2
    Public Const ClassId As String = "E0647EE4-085D-49C7-9DF2-86CD1923DCB5"
    Public Const InterfaceId As String = "759D2D18-5190-40BF-84E8-A67E374D23FB"
    Public Const EventsId As String = "E842F521-4DC2-4EFF-A80A-CD3599635C30"
    ''' <summary>
    ''' Provide a default constructor.
    ''' </summary>
    ''' <remarks>
    ''' Not sure if this is important, but it seems like a good idea.
    ''' </remarks>
    Public Sub New()
        ' The Bridgemate property stays Nothing on this path; only the table-taking constructor
        ' fills it.
        _table = New BridgeTableModel()
    End Sub
    ''' <summary>
    ''' The checks run in order: a null table, then no Bridgemates, then more than one. After they
    ''' pass exactly one Bridgemate exists, so Single cannot throw.
    ''' </summary>
    Public Sub New(table As BridgeTableModel)
        If table Is Nothing Then
            Throw New ArgumentNullException(NameOf(table))
        ElseIf Not table.Bridgemates.Any Then
            Throw New ArgumentNullException("Do not pass a table without a Bridgemate.")
        ElseIf table.Bridgemates.Count > 1 Then
            Throw New InvalidOperationException("Currently only one Bridgemate may be present on a table.")
        End If
        _table = table
        _bridgemate = New ComBridgemateResponse2(table.Bridgemates.Single())
    End Sub
    Private ReadOnly _table As BridgeTableModel
    Public ReadOnly Property SectionLetters As String
        Get
            Return _table.SectionLetterId
        End Get
    End Property

    Public ReadOnly Property TableNumber As Integer
        Get
            Return _table.TableNumberId
        End Get
    End Property
    Private _bridgemate As ComBridgemateResponse2
    Public Property Bridgemate As ComBridgemateResponse2
        Get
            Return _bridgemate
        End Get
        Set(value As ComBridgemateResponse2)
            ' Replacing the wrapper does not touch the wrapped table's Bridgemates collection, so
            ' after a set the two can differ.
            _bridgemate = value
        End Set
    End Property

End Class
