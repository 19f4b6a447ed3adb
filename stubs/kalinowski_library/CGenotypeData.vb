' Stands in for the outside library kalinowski_library, which cannot be had here: only the members that Mykiss calls.

''' <summary>
''' Loci, alleles and the data set's ID shared by the genotype classes. Allele IDs are indexed
''' (locus, allele), allele indices running 0 to NAlleles(locus) - 1.
''' </summary>
Public Class CGenotypeData

    Public ID As String
    Protected mNLoci As Integer
    Protected mAlleleIDs(,) As String
    Protected mNAlleles() As Integer
    Protected mMaxNAlleles As Integer
    Protected mLocusIDs() As String

    Public ReadOnly Property NLoci() As Integer
        Get
            Return mNLoci
        End Get
    End Property

    Public Property AlleleIDs() As String(,)
        Get
            Return mAlleleIDs
        End Get
        Set(ByVal value As String(,))
            mAlleleIDs = value
        End Set
    End Property

    Public ReadOnly Property NAlleles() As Integer()
        Get
            Return mNAlleles
        End Get
    End Property

    Public ReadOnly Property MaxNAlleles() As Integer
        Get
            Return mMaxNAlleles
        End Get
    End Property

    ''' <summary>
    ''' Locus1, Locus2, ... when no names were set.
    ''' </summary>
    Public ReadOnly Property LocusIDs() As String()
        Get
            If mLocusIDs Is Nothing Then
                ReDim mLocusIDs(mNLoci - 1)
                For i As Integer = 0 To mNLoci - 1
                    mLocusIDs(i) = "Locus" & i + 1
                Next
            End If
            Return mLocusIDs
        End Get
    End Property

    Public ReadOnly Property LocusIDsPadded() As String()
        Get
            Dim Width As Integer = 0
            For Each s As String In LocusIDs
                If s.Length > Width Then Width = s.Length
            Next
            Dim Padded(mNLoci - 1) As String
            For i As Integer = 0 To mNLoci - 1
                Padded(i) = LocusIDs(i).PadRight(Width)
            Next
            Return Padded
        End Get
    End Property

    Public ReadOnly Property MaxL_AlleleIDs() As Integer
        Get
            Dim L As Integer = 0
            For i As Integer = 0 To mNLoci - 1
                For j As Integer = 0 To mNAlleles(i) - 1
                    If mAlleleIDs(i, j).Length > L Then L = mAlleleIDs(i, j).Length
                Next
            Next
            Return L
        End Get
    End Property

End Class
