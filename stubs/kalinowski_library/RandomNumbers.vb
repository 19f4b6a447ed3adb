' Stands in for the outside library kalinowski_library, which cannot be had here: only the members that Mykiss calls.

''' <summary>
''' Random draws on Visual Basic's Rnd(), which the program seeds with Randomize().
''' </summary>
Public Module RandomNumbers

    ''' <summary>
    ''' 0 or 1.
    ''' </summary>
    Public Function Random01() As Integer
        Return RandomInteger(0, 1)
    End Function

    ''' <summary>
    ''' A uniform value from 0 up to 1.
    ''' </summary>
    Public Function RandomDouble() As Double
        Return CDbl(Rnd())
    End Function

    ''' <summary>
    ''' A whole number from lo to hi, both included.
    ''' </summary>
    Public Function RandomInteger(ByVal lo As Integer, ByVal hi As Integer) As Integer
        Return lo + CInt(Int(RandomDouble() * (hi - lo + 1)))
    End Function

    ''' <summary>
    ''' An index i drawn with probability p(i).
    ''' </summary>
    Public Function RandomNumberDistribution(ByVal p() As Double) As Integer
        Dim r As Double = RandomDouble()
        Dim Last As Integer = 0
        For i As Integer = 0 To p.Length - 1
            If p(i) > 0 Then Last = i
            r -= p(i)
            If r < 0 Then Return i
        Next
        ' Rounding can leave the sum of p just below r.
        Return Last
    End Function

    Public Function RandomNumberNormal(ByVal mean As Double, ByVal sd As Double) As Double
        ' Box-Muller; 1 - Rnd() lies in (0, 1], so its log is finite.
        Return mean + sd * Math.Sqrt(-2 * Math.Log(1 - RandomDouble())) * Math.Cos(2 * Math.PI * RandomDouble())
    End Function

    ''' <summary>
    ''' Proportions drawn from a Dirichlet distribution with parameters alpha.
    ''' </summary>
    Public Function RandomNumbersDirichlet(ByVal alpha() As Double) As Double()
        Dim x(alpha.Length - 1) As Double
        Dim Sum As Double = 0
        For i As Integer = 0 To alpha.Length - 1
            x(i) = RandomGamma(alpha(i))
            Sum += x(i)
        Next
        For i As Integer = 0 To alpha.Length - 1
            x(i) /= Sum
        Next
        Return x
    End Function

    ''' <summary>
    ''' A gamma variate of shape a and scale 1 (Marsaglia and Tsang).
    ''' </summary>
    Private Function RandomGamma(ByVal a As Double) As Double
        If a < 1 Then Return RandomGamma(a + 1) * (1 - RandomDouble()) ^ (1 / a)
        Dim d As Double = a - 1 / 3
        Dim c As Double = 1 / Math.Sqrt(9 * d)
        Do
            Dim z As Double = RandomNumberNormal(0, 1)
            Dim v As Double = (1 + c * z) ^ 3
            If v > 0 AndAlso Math.Log(1 - RandomDouble()) < z * z / 2 + d - d * v + d * Math.Log(v) Then Return d * v
        Loop
    End Function

End Module
