' Wraps one bar category as a COM-creatable object. A COM client can create it empty and set
' CategoryId, SortOrder and CategoryName, or .NET code can fill it from a BarCategoryModel through
' the second constructor.
Imports BellaLin.Bridgemate3.Infrastructure.Models

<ComClass(ComBarCategory.ClassId, ComBarCategory.InterfaceId, ComBarCategory.EventsId)>
Public Class ComBarCategory

    ''' <summary>
    ''' ComClass reads these three strings as the class, interface and event GUIDs. Changing any of
    ''' them gives the COM type a new identity, so already registered clients no longer find it.
    ''' </summary>
    Public Const ClassId As String = "a3b41c2d-e5f6-47a8-b9c0-d1e2f3a4b5c6"
    Public Const InterfaceId As String = "b4c52d3e-f6a7-58b9-cadb-e2f3a4b5c6d7"
    Public Const EventsId As String = "c5d63e4f-a7b8-69ca-dbec-f3a4b5c6d7e8"


    Sub New()
    End Sub

    ''' <summary>
    ''' Copies the three values once, so later changes to the model are not seen here. A Nothing
    ''' model throws NullReferenceException.
    ''' </summary>
    Sub New(model As BarCategoryModel)
        CategoryId = model.CategoryId
        SortOrder = model.SortOrder
        CategoryName = model.CategoryName
    End Sub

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

    Private _categoryName As String
    Public Property CategoryName As String
        Get
            Return _categoryName
        End Get
        Set(value As String)
            _categoryName = value
        End Set
    End Property
End Class
