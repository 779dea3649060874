' Stand-in for the Windows scripting runtime's Scripting.Dictionary: keys in the order added, and,
' as COM marshalling does, a copy of an array it is given.
Namespace Scripting

    Public Class Dictionary
        Private ReadOnly _items As New System.Collections.Specialized.OrderedDictionary()

        Public Sub Add(ByVal key As Object, ByVal item As Object)
            If TypeOf item Is Array Then item = CType(item, Array).Clone()
            _items.Add(key, item)
        End Sub

        Public Function Exists(ByVal key As Object) As Boolean
            Return _items.Contains(key)
        End Function

        Default Public ReadOnly Property Item(ByVal key As Object) As Object
            Get
                Return _items(key)
            End Get
        End Property

        ''' <summary>A fresh zero-based array of the keys.</summary>
        Public Function Keys() As Object()
            Dim k(_items.Count - 1) As Object
            _items.Keys.CopyTo(k, 0)
            Return k
        End Function

        Public Sub RemoveAll()
            _items.Clear()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property
    End Class

End Namespace
