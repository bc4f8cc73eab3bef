' Stand-in for Scripting.Dictionary, the COM dictionary of the Windows scripting runtime that the host
' creates, fills and passes to the adapter and gets back from it: keys and items are any value, the order
' is the insertion order, For Each runs over the keys, and the default Item property reads (Nothing for a
' missing key) or adds/overwrites.
Namespace Scripting
    Public Class Dictionary
        Implements IEnumerable

        Private ReadOnly _items As New Generic.OrderedDictionary(Of Object, Object)

        Default Public Property Item(key As Object) As Object
            Get
                Dim value As Object = Nothing
                _items.TryGetValue(key, value)
                Return value
            End Get
            Set(value As Object)
                _items(key) = value
            End Set
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Public Function Keys() As Object()
            Return _items.Keys.ToArray()
        End Function

        Public Function Items() As Object()
            Return _items.Values.ToArray()
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Keys().GetEnumerator()
        End Function
    End Class
End Namespace
