#Region "Namespaces"

#Region "Class: CSimulatedGenotypes"

Public Class CSimulatedGenotypesUniform

#Region "Class variables"

    Private mNLoci As Integer
    Private mNInds As Integer
    Private mLocusIDs() As String
    Private mIndIDs() As String
    Private mNAlleles() As Integer
    Private mAlleleIDs(,) As String
    Private mAlleleFrequencies(,) As Double
    Private mAlleleCounts(,) As Integer
    ''' <summary>
    ''' Indexed (individual, locus, copy), where copy is 0 or 1 for the two alleles of a diploid
    ''' genotype.
    ''' </summary>
    Private mGenotypes(,,) As Integer
    Private mMaxNAlleles As Integer
    Private mSampleSizes() As Integer
#End Region

#Region "Properties"

    Public ReadOnly Property NLoci() As Integer
        Get
            Return mNLoci
        End Get
    End Property

    Public ReadOnly Property LocusIDs() As String()
        Get
            ' Default names are built only when no simulation has set them. SimulateGenotypes
            ' replaces them with "Locus-n".
            If mLocusIDs Is Nothing Then
                ReDim mLocusIDs(mNLoci - 1)
                For i As Integer = 0 To mNLoci - 1
                    mLocusIDs(i) = "Locus" & i + 1
                Next
            End If
            Return mLocusIDs
        End Get
    End Property

    Public ReadOnly Property Genotypes() As Integer(,,)
        Get
            Return mGenotypes
        End Get
    End Property

    Public ReadOnly Property AlleleCounts() As Integer(,)
        Get
            Return mAlleleCounts
        End Get
    End Property

    Public ReadOnly Property SampleSizes() As Integer()
        Get
            Return mSampleSizes
        End Get
    End Property


    Public ReadOnly Property AlleleFrequencies() As Double(,)
        Get
            Return mAlleleFrequencies
        End Get
    End Property

    Public ReadOnly Property IndIDs() As String()
        Get
            Return mIndIDs
        End Get
    End Property

    Public ReadOnly Property AlleleIDs() As String(,)
        Get
            Return mAlleleIDs
        End Get
    End Property

    Public ReadOnly Property MaxNAlleles() As Integer
        Get
            Return mMaxNAlleles
        End Get
    End Property

    Public ReadOnly Property NAlleles() As Integer()
        Get
            Return mNAlleles
        End Get
    End Property


    ''' <summary>
    ''' a function that takes a locus and returns a randomly chosen allele (not specific to an
    ''' individual).
    ''' </summary>
    ''' <param name="locus">locus number for which we wish to return a randomly chosen allele
    ''' </param>
    ''' <returns>An integer containing the randomly chosen allele for that locsus</returns>
    ''' <remarks></remarks>
    Public Function RandomlySelectedAllele(ByVal locus As Integer) As Integer
        ' Draws from the alleles present in the sample, so each allele comes out in proportion to
        ' its count. The result is the renumbered index, and SimulateGenotypes must have run
        ' first.
        Dim i As Integer

        'select a random individual
        i = kalinowski_library.RandomNumbers.RandomInteger(0, mNInds - 1)
        'return one of its two alleles at random:
        Return mGenotypes(i, locus, kalinowski_library.RandomNumbers.Random01)

    End Function
#End Region

    ''' <summary>
    ''' Always returns True. Only alleles actually drawn are counted, so a locus may end with fewer
    ''' than mmNAlleles alleles.
    ''' </summary>
    Public Function SimulateGenotypes(ByVal mmNLoci As Integer, ByVal mmNInds As Integer, ByVal mmNAlleles As Integer) As Boolean

        'this simulates a random population. All alleles have the same frequency (1/N) in the 
        'original, unadulterated population, and are randomly selected in an IID manner to 
        'fill up the genotypes. Note that this will necessarily result in Hardy-Weinberg disequilibrium,
        'which would be interesting to test
        Dim tempAlleleFreqs() As Double
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim genotypeChanger() As Integer
        Dim a As Integer, b As Integer

        mNLoci = mmNLoci
        mNInds = mmNInds
        mMaxNAlleles = 0

        ReDim tempAlleleFreqs(mmNAlleles - 1)
        'memory space for genotypes
        ReDim mGenotypes(mNInds - 1, mNLoci - 1, 1)
        ' Fresh zeroed counts, which the += 1 tallying below relies on.
        ReDim mNAlleles(mNLoci - 1)
        ReDim mIndIDs(mNInds - 1)
        ' Reallocated before the property is read, so the getter returns this array instead of
        ' building default names.
        ReDim mLocusIDs(mNLoci - 1)
        For i = 0 To mNInds - 1
            IndIDs(i) = "Ind-" & i + 1
        Next
        For i = 0 To mNLoci - 1
            LocusIDs(i) = "Locus-" & i + 1
        Next

        'first, set up the temporary set of allele frequencies (all equal, of course)
        For k = 0 To mmNAlleles - 1
            tempAlleleFreqs(k) = 1.0 / mmNAlleles
        Next

        For i = 0 To mNLoci - 1
            For j = 0 To mNInds - 1
                mGenotypes(j, i, 0) = kalinowski_library.RandomNumbers.RandomNumberDistribution(tempAlleleFreqs)
                mGenotypes(j, i, 1) = kalinowski_library.RandomNumbers.RandomNumberDistribution(tempAlleleFreqs)
            Next
            '2007-04-10: now, renumber them with integers between 0 and Nalleles-1, in
            'the order of occurrence. Note that this shouldn't change the frequency measures.
            Dim genotypeChangerSeen() As Boolean
            ' Reset for each locus so every locus is renumbered on its own. The raw draw indexes
            ' these arrays, so it must fall in 0 to mmNAlleles-1.
            ReDim genotypeChanger(mmNAlleles - 1)
            ReDim genotypeChangerSeen(mmNAlleles - 1)
            For j = 0 To mNInds - 1
                a = mGenotypes(j, i, 0)
                b = mGenotypes(j, i, 1)
                ' A first appearance gets the next free number, copy 0 before copy 1. Example: raw
                ' draws (3,1),(1,4) become (0,1),(1,2) and mNAlleles is 3.
                If genotypeChangerSeen(a) = False Then
                    genotypeChangerSeen(a) = True
                    mNAlleles(i) += 1
                    genotypeChanger(a) = mNAlleles(i) - 1
                End If
                If genotypeChangerSeen(b) = False Then
                    genotypeChangerSeen(b) = True
                    mNAlleles(i) += 1
                    genotypeChanger(b) = mNAlleles(i) - 1
                End If
                'change the alleles if needs be:
                mGenotypes(j, i, 0) = genotypeChanger(a)
                mGenotypes(j, i, 1) = genotypeChanger(b)
            Next j

            If mNAlleles(i) > mMaxNAlleles Then
                mMaxNAlleles = mNAlleles(i)
            End If
        Next

        ' Sized by the largest locus, so entries past mNAlleles(i) stay zero.
        ReDim mAlleleCounts(mNLoci - 1, mMaxNAlleles - 1)
        ReDim mAlleleFrequencies(mNLoci - 1, mMaxNAlleles - 1)

        'set up the allele counts
        For i = 0 To mNLoci - 1
            For j = 0 To mNInds - 1
                a = mGenotypes(j, i, 0)
                b = mGenotypes(j, i, 1)
                mAlleleCounts(i, a) += 1
                mAlleleCounts(i, b) += 1
            Next
        Next

        For i = 0 To mNLoci - 1
            For j = 0 To mNAlleles(i) - 1
                ' Two copies per individual. Example: 10 copies among 20 individuals gives 10/40 =
                ' 0.25.
                mAlleleFrequencies(i, j) = mAlleleCounts(i, j) / (2 * mNInds)
            Next
        Next
        Return True
    End Function

End Class
#End Region
#End Region
