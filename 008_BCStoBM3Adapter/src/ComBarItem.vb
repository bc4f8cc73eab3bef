' Wraps one bar item for COM clients: its id, owning category id, sort order, price and name. The
' values come either from a COM client setting the properties on an empty instance or from a
' BarItemModel copied by the second constructor.
Imports BellaLin.Bridgemate3.Infrastructure.Models

<ComClass(ComBarItem.ClassId, ComBarItem.InterfaceId, ComBarItem.EventsId)>
Public Class ComBarItem

    ''' <summary>
    ''' These three ComClass GUIDs fix this type's COM identity and must stay distinct from those of
    ''' the other COM classes.
    ''' </summary>
    Public Const ClassId As String = "d6e74f5a-b8c9-7adb-ecfd-a4b5c6d7e8f9"
    Public Const InterfaceId As String = "e7f85a6b-c9da-8bec-fdae-b5c6d7e8f9a0"
    Public Const EventsId As String = "f8a96b7c-daeb-9cfd-aebf-c6d7e8f9a0b1"

    ''' <summary>
    ''' The empty constructor lets COM create the object. Every field keeps its default, 0 or
    ''' Nothing, until it is set.
    ''' </summary>
    Sub New()

    End Sub

    Sub New(model As BarItemModel)
        ItemId = model.ItemId
        CategoryId = model.CategoryId
        SortOrder = model.SortOrder
        Price = model.Price
        ItemName = model.ItemName
    End Sub

    Private _itemId As Integer
    Public Property ItemId As Integer
        Get
            Return _itemId
        End Get
        Set(value As Integer)
            _itemId = value
        End Set
    End Property

    Private _categoryId As Integer
    Public Property CategoryId As Integer
        Get
            Return _categoryId
        End Get
        Set(value As Integer)
            _categoryId = value
        End Set
    End Property

    Private _sortOrder As Integer
    Public Property SortOrder As Integer
        Get
            Return _sortOrder
        End Get
        Set(value As Integer)
            _sortOrder = value
        End Set
    End Property

    ''' <summary>
    ''' Price is stored as the same Integer the model holds; no conversion happens here.
    ''' </summary>
    Private _price As Integer
    Public Property Price As Integer
        Get
            Return _price
        End Get
        Set(value As Integer)
            _price = value
        End Set
    End Property

    Private _itemName As String
    Public Property ItemName As String
        Get
            Return _itemName
        End Get
        Set(value As String)
            _itemName = value
        End Set
    End Property
End Class
