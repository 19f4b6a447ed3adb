' Stands in for the outside library kalinowski_library, which cannot be had here: only the members that Mykiss calls.

''' <summary>
''' Mendelian checks and probabilities on genotypes given as allele indices; -1 is an unscored
''' allele, which never excludes a parent.
''' </summary>
Public Module RelatednessCalculations

    ''' <summary>
    ''' True when the parent (p1, p2) can have passed allele a.
    ''' </summary>
    Private Function CanPass(ByVal p1 As Integer, ByVal p2 As Integer, ByVal a As Integer) As Boolean
        Return a = -1 Or p1 = -1 Or p2 = -1 Or a = p1 Or a = p2
    End Function

    ''' <summary>
    ''' True when the offspring (o1, o2) carries an allele of the parent (p1, p2).
    ''' </summary>
    Public Function ParentagePairPossible(ByVal p1 As Integer, ByVal p2 As Integer, ByVal o1 As Integer, ByVal o2 As Integer) As Boolean
        Return CanPass(p1, p2, o1) Or CanPass(p1, p2, o2)
    End Function

    ''' <summary>
    ''' True when one offspring allele can come from the mother (m1, m2) and the other from the
    ''' father (f1, f2).
    ''' </summary>
    Public Function ParentageTripletPossible(ByVal m1 As Integer, ByVal m2 As Integer, ByVal o1 As Integer, ByVal o2 As Integer, ByVal f1 As Integer, ByVal f2 As Integer) As Boolean
        Return (CanPass(m1, m2, o1) And CanPass(f1, f2, o2)) Or (CanPass(m1, m2, o2) And CanPass(f1, f2, o1))
    End Function

    ''' <summary>
    ''' Probability that dam (d1, d2) and sire (s1, s2) have offspring (o1, o2): each parent
    ''' passes either allele with probability 1/2.
    ''' </summary>
    Public Function TransmissionProbability(ByVal d1 As Integer, ByVal d2 As Integer, ByVal s1 As Integer, ByVal s2 As Integer, ByVal o1 As Integer, ByVal o2 As Integer) As Double
        Dim p As Double = 0
        For Each a As Integer In New Integer() {d1, d2}
            For Each b As Integer In New Integer() {s1, s2}
                If (a = o1 And b = o2) Or (a = o2 And b = o1) Then p += 0.25
            Next
        Next
        Return p
    End Function

    ''' <summary>
    ''' Probability of offspring (o1, o2) from parent (p1, p2) and an unknown parent, whose
    ''' allele is drawn from the population: fo1 and fo2 are the frequencies of o1 and o2.
    ''' </summary>
    Public Function TransmissionProbability_OneParentUnknown(ByVal p1 As Integer, ByVal p2 As Integer, ByVal o1 As Integer, ByVal o2 As Integer, ByVal fo1 As Double, ByVal fo2 As Double) As Double
        Dim p As Double = 0
        For Each a As Integer In New Integer() {p1, p2}
            If a = o1 Then p += 0.5 * fo2
            If a = o2 And o1 <> o2 Then p += 0.5 * fo1
        Next
        Return p
    End Function

End Module
