' Stands in for the outside library kalinowski_library, which cannot be had here: only the members that Mykiss calls.

Public Module Sorting

    Public Sub SwapIntegers(ByRef a As Integer, ByRef b As Integer)
        Dim t As Integer = a
        a = b
        b = t
    End Sub

    ''' <summary>
    ''' The indices of the values in sorted order, ascending or descending; equal values keep
    ''' their order.
    ''' </summary>
    Public Function HeapSortIndex(ByVal values() As Double, ByVal descending As Boolean) As Integer()
        Return HeapSortIndex(values.Length, Function(i, j) If(descending, values(i) > values(j), values(i) < values(j)) Or (values(i) = values(j) And i < j))
    End Function

    Public Function HeapSortIndex(ByVal values() As Integer, ByVal descending As Boolean) As Integer()
        Return HeapSortIndex(values.Length, Function(i, j) If(descending, values(i) > values(j), values(i) < values(j)) Or (values(i) = values(j) And i < j))
    End Function

    ''' <summary>
    ''' Heap sort of the indices 0 to n - 1, where Before(i, j) tells that i goes ahead of j.
    ''' </summary>
    Private Function HeapSortIndex(ByVal n As Integer, ByVal Before As Func(Of Integer, Integer, Boolean)) As Integer()
        Dim index(n - 1) As Integer
        For i As Integer = 0 To n - 1
            index(i) = i
        Next
        For start As Integer = n \ 2 - 1 To 0 Step -1
            SiftDown(index, start, n - 1, Before)
        Next
        For last As Integer = n - 1 To 1 Step -1
            SwapIntegers(index(0), index(last))
            SiftDown(index, 0, last - 1, Before)
        Next
        Return index
    End Function

    ''' <summary>
    ''' Moves index(root) down until no entry below it up to index(last) goes after it.
    ''' </summary>
    Private Sub SiftDown(ByVal index() As Integer, ByVal root As Integer, ByVal last As Integer, ByVal Before As Func(Of Integer, Integer, Boolean))
        Do While 2 * root + 1 <= last
            Dim child As Integer = 2 * root + 1
            If child < last AndAlso Before(index(child), index(child + 1)) Then child += 1
            If Not Before(index(root), index(child)) Then Exit Do
            SwapIntegers(index(root), index(child))
            root = child
        Loop
    End Sub

End Module
