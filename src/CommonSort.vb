Module CommonSort

    ''' <summary>
    ''' Sorts Keys(1..Count) (1-based) ascending, or descending when Descending, and moves
    ''' Data(1..Count) with them. Equal keys keep their order.
    ''' </summary>
    Friend Sub Sort_Integer_Array_With_IntegerData(ByRef Keys() As Integer, ByRef Data() As Integer, ByVal Count As Integer, ByVal Descending As Boolean)
        SortKeysWithData(Keys, Data, Count, Function(K, D, K2, D2) If(Descending, K > K2, K < K2))
    End Sub

    ''' <summary>
    ''' Insertion sort of Keys(1..Count) (1-based), moving Data(1..Count) with them: an entry goes
    ''' before another when Before(its key, its data, the other's key, the other's data). Equal
    ''' entries keep their order.
    ''' </summary>
    Private Sub SortKeysWithData(Of TKey, TData)(ByVal Keys() As TKey, ByVal Data() As TData, ByVal Count As Integer,
                                                 ByVal Before As Func(Of TKey, TData, TKey, TData, Boolean))
        For I As Integer = 2 To Count
            Dim Key As TKey = Keys(I)
            Dim Item As TData = Data(I)
            Dim J As Integer = I - 1
            Do While J >= 1 AndAlso Before(Key, Item, Keys(J), Data(J))
                Keys(J + 1) = Keys(J)
                Data(J + 1) = Data(J)
                J -= 1
            Loop
            Keys(J + 1) = Key
            Data(J + 1) = Item
        Next
    End Sub

    ''' <summary>Sorts Values(1..Count) largest first and moves Strings with them; equal values go in the order of their strings, so equal labels end up side by side.</summary>
    Friend Sub SortSingleArrayWithStringDescending(ByRef Values() As Single, ByRef Strings() As String, ByVal Count As Integer)
        SortKeysWithData(Values, Strings, Count, Function(V, S, V2, S2) V > V2 OrElse (V = V2 AndAlso String.CompareOrdinal(S, S2) < 0))
    End Sub

    ''' <summary>Sorts Values(1..Count) largest first and moves Strings with them; equal values go in the order of their strings.</summary>
    Friend Sub SortIntegerArrayWithStringDescending(ByRef Values() As Integer, ByRef Strings() As String, ByVal Count As Integer)
        SortKeysWithData(Values, Strings, Count, Function(V, S, V2, S2) V > V2 OrElse (V = V2 AndAlso String.CompareOrdinal(S, S2) < 0))
    End Sub

    ''' <summary>Sorts Values(1..Count) largest first and moves the pointers Ptr with them.</summary>
    Friend Sub SortSingleArrayWithIntegerDescending(ByRef Values() As Single, ByRef Ptr() As Integer, ByVal Count As Integer)
        SortKeysWithData(Values, Ptr, Count, Function(V, P, V2, P2) V > V2)
    End Sub

    ''' <summary>
    ''' Sorts Strings(1..Count) in character order and moves the pointers Ptr with them. The order
    ''' is that of Sort_String_Array, so the "zzzzzzzzzzz" place holders of the bill of materials
    ''' go behind every real entry, as its counting needs.
    ''' </summary>
    Friend Sub SortStringArrayWithIntegerDescending(ByRef Strings() As String, ByRef Ptr() As Integer, ByVal Count As Integer)
        SortKeysWithData(Strings, Ptr, Count, Function(S, P, S2, P2) String.CompareOrdinal(S, S2) < 0)
    End Sub

    ''' <summary>Sorts Strings(1..Count) in character order.</summary>
    Friend Sub Sort_String_Array(ByRef Strings() As String, ByVal Count As Integer)
        SortKeysWithData(Strings, New Integer(Count) {}, Count, Function(S, P, S2, P2) String.CompareOrdinal(S, S2) < 0)
    End Sub

End Module
