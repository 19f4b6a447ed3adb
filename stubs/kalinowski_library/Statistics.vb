' Stands in for the outside library kalinowski_library, which cannot be had here: only the members that Mykiss calls.

Public Module Statistics

    ''' <summary>
    ''' The variance of the values: of a sample (divided by n - 1) or of the whole population.
    ''' </summary>
    Public Function Variance(ByVal values() As Integer, ByVal sample As Boolean) As Double
        Dim Mean As Double = 0
        For Each v As Integer In values
            Mean += v / values.Length
        Next
        Dim SS As Double = 0
        For Each v As Integer In values
            SS += (v - Mean) ^ 2
        Next
        Return SS / If(sample, values.Length - 1, values.Length)
    End Function

End Module

Public Module NumericalRecipes

    ''' <summary>
    ''' The column sums of the simplex p: psum(j) adds p(i, j) over its nitems points.
    ''' </summary>
    Public Function GET_PSUM(ByVal p(,) As Double, ByVal nvars As Integer, ByVal nitems As Integer) As Double()
        Dim psum(nvars - 1) As Double
        For j As Integer = 0 To nvars - 1
            For i As Integer = 0 To nitems - 1
                psum(j) += p(i, j)
            Next
        Next
        Return psum
    End Function

End Module
