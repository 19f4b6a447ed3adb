' Stands in for the outside library kalinowski_library, which cannot be had here: only the members that Mykiss calls.

''' <summary>
''' Genotypes read from a GENEPOP file, sample by sample. Genotypes are allele indices into
''' AlleleIDs, with -1 for an unscored allele.
''' </summary>
Public Class CGENEPOPGenotypes
    Inherits CGenotypeData

    Public FileName As String
    Private mIndIDs As New List(Of List(Of String))
    Private mGenotypes As New List(Of List(Of Integer(,)))

    Public ReadOnly Property NPops() As Integer
        Get
            Return mIndIDs.Count
        End Get
    End Property

    Public ReadOnly Property NIndsPerPop(ByVal pop As Integer) As Integer
        Get
            Return mIndIDs(pop).Count
        End Get
    End Property

    Public ReadOnly Property IndIDs(ByVal pop As Integer, ByVal ind As Integer) As String
        Get
            Return mIndIDs(pop)(ind)
        End Get
    End Property

    Public ReadOnly Property Genotypes(ByVal pop As Integer, ByVal ind As Integer, ByVal locus As Integer, ByVal copy As Integer) As Integer
        Get
            Return mGenotypes(pop)(ind)(locus, copy)
        End Get
    End Property

    ''' <summary>
    ''' One scored allele copy of the sample at the locus, drawn at random, so alleles come out in
    ''' proportion to their counts.
    ''' </summary>
    Public Function RandomlySelectedAllele(ByVal pop As Integer, ByVal locus As Integer) As Integer
        Dim Scored As New List(Of Integer)
        For Each g As Integer(,) In mGenotypes(pop)
            For copy As Integer = 0 To 1
                If g(locus, copy) <> -1 Then Scored.Add(g(locus, copy))
            Next
        Next
        Return Scored(RandomNumbers.RandomInteger(0, Scored.Count - 1))
    End Function

    ''' <summary>
    ''' Line 1 is the title. The locus names follow, one a line or comma-separated, up to the
    ''' first POP line. Each POP line starts a sample, and each individual line is
    ''' "name , genotype genotype ...", each genotype two 2- or 3-digit allele codes, 00 or 000
    ''' for an unscored allele. Shows a message and returns False when the file can't be read.
    ''' </summary>
    Public Function ReadGENEPOPFile(ByVal strPath As String) As Boolean
        Dim Lines() As String = Nothing
        If Not FileProcedures.Files_ReadArrayFromFilePath(strPath, Lines) Then Return False
        Dim Codes As New List(Of List(Of String(,)))
        Dim LocusNames As New List(Of String)
        Dim n As Integer = 1
        Try
            Do While Lines(n).Trim.ToUpper <> "POP"
                For Each s As String In Lines(n).Split(","c)
                    If s.Trim <> "" Then LocusNames.Add(s.Trim)
                Next
                n += 1
            Loop
            For n = n To Lines.Length - 1
                Dim Line As String = Lines(n).Trim
                If Line.ToUpper = "POP" Then
                    mIndIDs.Add(New List(Of String))
                    Codes.Add(New List(Of String(,)))
                ElseIf Line <> "" Then
                    Dim Comma As Integer = Line.IndexOf(","c)
                    Dim Fields() As String = Line.Substring(Comma + 1).Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
                    If Comma < 0 Or Fields.Length <> LocusNames.Count Then Throw New FormatException("line " & (n + 1))
                    Dim Pairs(LocusNames.Count - 1, 1) As String
                    For L As Integer = 0 To Fields.Length - 1
                        Dim h As Integer = Fields(L).Length \ 2
                        If (h <> 2 And h <> 3) Or Fields(L).Length Mod 2 = 1 Or Not IsNumeric(Fields(L)) Then Throw New FormatException("line " & (n + 1))
                        Pairs(L, 0) = Fields(L).Substring(0, h)
                        Pairs(L, 1) = Fields(L).Substring(h)
                    Next
                    mIndIDs(mIndIDs.Count - 1).Add(Line.Substring(0, Comma).Trim)
                    Codes(Codes.Count - 1).Add(Pairs)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("Problem reading the GENEPOP file " & strPath & ": " & ex.Message, "", MessageBoxButtons.OK, MessageBoxIcon.Information)
            mIndIDs.Clear()
            Return False
        End Try

        ID = Lines(0)
        FileName = strPath
        mNLoci = LocusNames.Count
        mLocusIDs = LocusNames.ToArray
        ReDim mNAlleles(mNLoci - 1)
        Dim Alleles(mNLoci - 1) As List(Of String)
        For L As Integer = 0 To mNLoci - 1
            Alleles(L) = New List(Of String)
            For Each Sample As List(Of String(,)) In Codes
                For Each Pairs As String(,) In Sample
                    For copy As Integer = 0 To 1
                        If Val(Pairs(L, copy)) <> 0 And Not Alleles(L).Contains(Pairs(L, copy)) Then Alleles(L).Add(Pairs(L, copy))
                    Next
                Next
            Next
            Alleles(L).Sort(Function(a, b) Val(a).CompareTo(Val(b)))
            mNAlleles(L) = Alleles(L).Count
            If mNAlleles(L) > mMaxNAlleles Then mMaxNAlleles = mNAlleles(L)
        Next

        ReDim mAlleleIDs(mNLoci - 1, mMaxNAlleles - 1)
        For L As Integer = 0 To mNLoci - 1
            For a As Integer = 0 To mNAlleles(L) - 1
                mAlleleIDs(L, a) = Alleles(L)(a)
            Next
        Next
        ' An unscored code is in no allele list, so its index is -1.
        For Each Sample As List(Of String(,)) In Codes
            Dim Inds As New List(Of Integer(,))
            For Each Pairs As String(,) In Sample
                Dim g(mNLoci - 1, 1) As Integer
                For L As Integer = 0 To mNLoci - 1
                    For copy As Integer = 0 To 1
                        g(L, copy) = Alleles(L).IndexOf(Pairs(L, copy))
                    Next
                Next
                Inds.Add(g)
            Next
            mGenotypes.Add(Inds)
        Next
        Return True
    End Function

End Class
