Imports kalinowski_library
Imports kalinowski_library.Strings
Imports kalinowski_library.FileProcedures
Imports kalinowski_library.Sorting

''' <summary>
''' Holds one parent–offspring data set: sampled adult females, sampled adult males and
''' offspring. Each genotype is stored as (individual, locus, allele 0 or 1), with -1 for an
''' unscored allele. Adults are numbered 0 to N-1, and the index N stands for an unsampled
''' parent. ID lists, MatingArray, transition arrays, reproductive-success matrices and RS
''' vectors all have N+1 entries per sex. Genotype arrays stop at N-1, so any code that reads
''' genotypes must handle index N separately.
''' </summary>
Public Class CParentsOffspring
    Inherits kalinowski_library.CGenotypeData

    Public Simulated As Boolean = False

    'for fitness model... move out later
    Private K0 As Integer
    Private K1 As Integer
    Private K2 As Integer


    Private CategoriesMales() As Integer
    Private CategoriesFemales() As Integer

    Private PhenotypesLinearFemales(,) As Double
    Private PhenotypesLinearMales(,) As Double
    Private PhenotypesQuadraticFemales(,) As Double
    Private PhenotypesQuadraticMales(,) As Double

    ''' <summary>
    ''' When True, the fitness model gets a leading parameter for the share of offspring from
    ''' unsampled dams.
    ''' </summary>
    Private blnMissingParents As Boolean

    Private CategoryFemales() As Integer
    Private CategoryMales() As Integer
    Private mFilePath As String

    ''' <summary>
    ''' Indexed (dam, sire), with bounds 0 to NAdultFemalesSampled and 0 to NAdultMalesSampled.
    ''' The last index on each side is the unsampled parent.
    ''' </summary>
    Public MatingArray(,) As Boolean
    Dim mMaxL_IndIDs As Integer
    Dim mMaxL_AdultIDs As Integer
    Dim mMaxL_OffspringIDs As Integer
    Public NeIBD As Double
    Public NeVarRS As Double

    'demographic data
    Public RSMales() As Double
    ''' <summary>
    ''' Share of all offspring per parent from a simulation. The last entry is the unknown
    ''' parent, and the entries sum to 1.
    ''' </summary>
    Public RSFemales() As Double
    Private mFemaleIDS() As String
    Private mMaleIDs() As String
    Private mOffspringIDs() As String

    Private mAlleleFrequenciesRM As Double(,)
    Private mNOffspring As Integer
    Private mNStocks As Integer

    Public NAdultMalesSampled As Integer
    Public NAdultFemalesSampled As Integer
    Public NMalesPerStock() As Integer
    Public NFemalesPerStock() As Integer
    Public MaxNMalesPerStock As Integer
    Public MaxNFemalesPerStock As Integer

    'Genotypes as read from the file
    Public mGenotypesFemales(,,) As Integer
    Public mGenotypesMales(,,) As Integer

    'genotypes as simulated with error
    Public GenotypesLatentMales(,,) As Integer
    Public GenotypesLatentFemales(,,) As Integer
    Public GenotypesLatentOffspring(,,) As Integer

    'Genotypes as simulated with observation errors, or are as they were read from a file
    Public GenotypesOffspring(,,) As Integer
    Public MaleStockIDs() As Integer
    Public FemaleStockIDs() As Integer

    'corresponds to the father of i and mother of i
    Public SireIndID() As Integer
    Public DamIndID() As Integer

    ''' <summary>
    ''' Global adult index of each simulated offspring's sire. NAdultMalesSampled marks an
    ''' unknown sire.
    ''' </summary>
    Public OffspringSires() As Integer
    Public OffspringDams() As Integer
    Public OffspringDamStocks() As Integer
    Public OffspringSireStocks() As Integer

    'for simulation studies
    Public RSCrossesActual() As Double
    Public RSEstimated() As Double
    Public RSActual() As Double

    Public FitnessMalesParametric() As Double
    Public FitnessFemalesParametric() As Double

    Public ReadOnly Property GenotypesMales() As Integer(,,)
        Get
            Return mGenotypesMales
        End Get
    End Property

    Public ReadOnly Property GenotypesFemales() As Integer(,,)
        Get
            Return mGenotypesFemales
        End Get
    End Property

    Public ReadOnly Property FilePath() As String
        Get
            ' Visual Basic treats Nothing as equal to "", so an unset path also shows
            ' "<None>".
            If mFilePath = "" Then
                FilePath = "<None>"
            Else
                FilePath = mFilePath
            End If
        End Get
    End Property

    Public ReadOnly Property NStocks() As Integer
        Get
            Return mNStocks
        End Get

    End Property

    Public ReadOnly Property NOffspring() As Integer
        Get
            Return mNOffspring
        End Get
    End Property

    Public ReadOnly Property FemaleIDs() As String()
        Get
            ' Built once, when no IDs were loaded: F1 to Fn, then "Unk" at index n.
            If mFemaleIDS Is Nothing Then

                'populate mFemaleIDS()
                ReDim mFemaleIDS(NAdultFemalesSampled)
                Dim i As Integer
                For i = 0 To NAdultFemalesSampled - 1
                    mFemaleIDS(i) = "F" & (i + 1)
                Next i

                mFemaleIDS(NAdultFemalesSampled) = "Unk"
            End If

            Return mFemaleIDS
        End Get
    End Property

    ''' <summary>
    ''' Default offspring IDs are O1 to On. There is no unknown entry, so the array has exactly
    ''' NOffspring items.
    ''' </summary>
    Public ReadOnly Property OffspringIDs() As String()
        Get
            If mOffspringIDs Is Nothing Then
                'create default ids
                ReDim mOffspringIDs(0 To NOffspring - 1)
                Dim i As Integer
                For i = 0 To NOffspring - 1
                    mOffspringIDs(i) = "O" & (i + 1)
                Next i

            End If

            Return mOffspringIDs
        End Get
    End Property
    Public ReadOnly Property MaleIDs() As String()
        Get
            If mMaleIDs Is Nothing Then
                'create default ids
                ReDim mMaleIDs(NAdultMalesSampled)
                Dim i As Integer
                For i = 0 To NAdultMalesSampled - 1
                    mMaleIDs(i) = "M" & (i + 1)
                Next i

                ' "Unk" sits at index NAdultMalesSampled, matching the unknown column of
                ' MatingArray and T.
                mMaleIDs(NAdultMalesSampled) = "Unk"
            End If

            Return mMaleIDs
        End Get
    End Property

    ''' <summary>
    ''' Reads the allowed matings. The first line is skipped. Each later line is a female ID
    ''' followed by the males she may have mated with, separated by spaces or tabs. "UNK" names
    ''' the unsampled parent on either side, and "ANY" allows every male, including the unknown
    ''' one. Afterwards only the listed pairs are allowed. Adult IDs must already be loaded,
    ''' because lookups use the stored ID arrays directly. On any problem a message is shown and
    ''' False is returned, leaving the array partly filled.
    ''' </summary>
    Public Function OpenMatingArrayFile(ByVal strpath As String) As Boolean

        Dim strFileDat() As String = Nothing
        If Not (Files_ReadArrayFromFilePath(strpath, strFileDat)) Then
            OpenMatingArrayFile = False
            Exit Function
        End If

        'open mating array
        ReDim MatingArray(0 To NAdultFemalesSampled, 0 To NAdultMalesSampled)
        Dim i As Integer
        Dim j As Integer
        ' Start from no allowed pairs.
        For i = 0 To NAdultFemalesSampled
            For j = 0 To NAdultMalesSampled
                MatingArray(i, j) = False
            Next
        Next

        Dim p As Integer
        Dim MaleIndex As Integer

        For i = 1 To UBound(strFileDat)
            Try
                Dim strLine As String
                strLine = strFileDat(i)
                Dim Array() As String
                ' Consecutive separators produce empty tokens, which are skipped below.
                Array = strLine.Split(New Char() {" "c, ControlChars.Tab})
                Dim strFemale As String
                strFemale = Array(0)

                ' "UNK" is matched exactly, so only the uppercase form selects the unknown
                ' female.
                If strFemale = "UNK" Then
                    p = NAdultFemalesSampled
                Else
                    'find the corresponding female IND
                    p = System.Array.IndexOf(mFemaleIDS, strFemale)

                    If p = -1 Then
                        MessageBox.Show("Problem reading female '" & strFemale & "'.", "Trying to open MATING file.", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        OpenMatingArrayFile = False
                        Exit Function
                    End If
                End If

                Dim q As Integer
                For q = 1 To Array.Length - 1
                    Dim strMale As String
                    strMale = Array(q)
                    strMale = strMale.Trim(New Char() {" "c, ControlChars.Tab})

                    If strMale = "" Then
                        'do nothing
                    Else
                        ' "ANY" is matched in any case, unlike "UNK".
                        If strMale.ToUpper = "ANY" Then
                            Dim r As Integer
                            For r = 0 To NAdultMalesSampled
                                MatingArray(p, r) = True
                            Next
                        ElseIf strMale = "UNK" Then
                            MaleIndex = NAdultMalesSampled
                        Else
                            MaleIndex = System.Array.IndexOf(mMaleIDs, strMale)

                            If MaleIndex = -1 Then
                                MessageBox.Show("Problem reading male " & strMale, "Trying to open MATING file.", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                OpenMatingArrayFile = False
                                Exit Function
                            End If
                        End If

                        MatingArray(p, MaleIndex) = True
                    End If
                Next

            Catch
                ' Reports the 1-based line number in the file.
                MessageBox.Show("Problem reading line " & (i + 1), "Trying to open MATING file.", MessageBoxButtons.OK, MessageBoxIcon.Information)
                OpenMatingArrayFile = False
                Exit Function
            End Try
        Next

        OpenMatingArrayFile = True
    End Function

    ''' <summary>
    ''' Negative log-likelihood of the offspring for given relative stock fitnesses. w holds
    ''' NStocks - 1 values: w(0) is stock 1's fitness, and stock 0 is fixed at 1. Returns 1e99
    ''' for any non-positive fitness and +Infinity when an offspring has zero likelihood. Each
    ''' adult's stock is read from MaleStockIDs and FemaleStockIDs.
    ''' </summary>
    Function LogLikelihoodRelativeFitness_MatingPairs(ByVal w() As Double) As Double

        're: Hoyle and Ellis 1974
        'w[0] is the fitness of the stock containing the most female breeders. This is assumed to have a relative fitness of 1

        'rev 7-12-06. modified to estimate the fitness of stock[0] as 1

        Dim strLine As String
        Dim temp As Double = 0
        Dim LogL As Double = 0

        'catch negative values
        Dim i As Integer
        For i = 0 To NStocks - 2
            If w(i) <= 0 Then
                ' Fitness must be positive. The penalty steers both minimizers away without a
                ' full evaluation.
                Return 1.0E+99
            End If
        Next

        Dim ld() As Double
        ReDim ld(0 To NStocks - 1)

        Dim p() As Double
        ReDim p(0 To NStocks - 1)

        'fitness of each stock
        Dim wstocks() As Double
        ReDim wstocks(0 To NStocks - 1)
        wstocks(0) = 1
        For i = 1 To NStocks - 1
            wstocks(i) = w(i - 1)
        Next

        'adjusts for the differences in the number of females bred from each stock
        'norm to 1 to correct for differences in the number of females bred
        Dim normW As Double = 0
        ' Each stock's female share is its fitness times its number of females, normalized to
        ' 1. Example: 10 and 5 females with fitness 1 and 2 give normW = 20 and shares of 0.5
        ' and 0.5.
        For i = 0 To NStocks - 1
            normW = normW + wstocks(i) * NFemalesPerStock(i)
        Next
        For i = 0 To NStocks - 1
            ld(i) = wstocks(i) * NFemalesPerStock(i) / normW
        Next

        'now adjust for the SR of each stock (differences in number of males bred)
        normW = 0
        ' The same normalization for males, using NMalesPerStock.
        For i = 0 To NStocks - 1
            normW = normW + wstocks(i) * NMalesPerStock(i)
        Next
        For i = 0 To NStocks - 1
            p(i) = wstocks(i) * NMalesPerStock(i) / normW
        Next

        ' calculates P_ija, which is the transmission probability for the i'th offspring of the j'th mother to mate
        '   with the k'th father.

        'look for the offspring produced from a pair of parents, and retrieve the genotypes

        'mother of j
        Dim Mj As Integer
        'father of j
        Dim Fj As Integer
        Dim Mg1 As Integer
        Dim Mg2 As Integer
        Dim Fg1 As Integer
        Dim Fg2 As Integer
        Dim j As Integer
        Dim k As Integer
        Dim locus As Integer
        Dim offspring_k As Integer

        'loop   '   for each offspring
        For offspring_k = 0 To NOffspring - 1
            temp = 0
            'loop   '   for each potential mating pair
            For Fj = 0 To NAdultMalesSampled - 1
                For Mj = 0 To NAdultFemalesSampled - 1
                    ' k and j are the stocks of this sire and dam.
                    k = MaleStockIDs(Fj)
                    j = FemaleStockIDs(Mj)
                    Dim pmk As Double
                    pmk = p(k) / NMalesPerStock(k)

                    Dim qjm As Double
                    qjm = ld(j) / NFemalesPerStock(j)

                    Dim Pjkm As Double = 1
                    'loop   '   for each locus
                    For locus = 0 To NLoci - 1
                        Mg1 = GenotypesMales(Fj, locus, 0)
                        Mg2 = GenotypesMales(Fj, locus, 1)
                        Fg1 = GenotypesFemales(Mj, locus, 0)
                        Fg2 = GenotypesFemales(Mj, locus, 1)
                        Dim OffspringA As Integer = GenotypesOffspring(offspring_k, locus, 0)
                        Dim OffspringB As Integer = GenotypesOffspring(offspring_k, locus, 1)

                        Pjkm = Pjkm * RelatednessCalculations.TransmissionProbability(Fg1, Fg2, Mg1, Mg2, OffspringA, OffspringB)


                        ' A zero at one locus makes the whole product zero, so the remaining
                        ' loci are skipped.
                        If Pjkm = 0 Then Exit For

                    Next   '   for each locus

                    temp = temp + pmk * qjm * Pjkm

                Next
            Next    '   for each potential mating pair

            ' Math.Log(0) is -Infinity. The loop exits after adding it, so the returned value
            ' is +Infinity.
            LogL = LogL + Math.Log(temp)
            If temp = 0 Then Exit For
        Next    '   for each offspring


        LogLikelihoodRelativeFitness_MatingPairs = -LogL
    End Function


    ''' <summary>
    ''' Runs the simplex fit and passes back the first two coefficients: Parameters(0) as
    ''' MissingFemales and Parameters(1) as beta. The model must therefore have at least two
    ''' coefficients.
    ''' </summary>
    Public Function EstimateFitnessModelParameters(ByRef MissingFemales As Double, ByRef beta As Double) As Boolean

        'estimates from slopes.csv (Excel) file
        '183847475670.6 -2*loglikelihood  Ntrials: 151
        '7/20/06
        '                       Est         Stdev       t-score     CD
        '200307  Missing Females    0.141959    0.028259    5.023746    0.65
        ' beta    0.020655    0.014935    1.383107    0.15
        ' k(1)    2.587688    0.716878    3.609063    0.44
        'k(1)    -3.08242    1.517347    -2.0314 0.20
        'k(2)    4.568219    1.203438    3.795875    0.47
        'k(2)    -3.18861    1.453025    -2.19454    0.22

        Dim Parameters As Double()
        Parameters = EstimateFitnessModelParameters_DownhillSimplex()
        MissingFemales = Parameters(0)
        beta = Parameters(1)
        Return True

    End Function
    ''' <summary>
    ''' Negative log-likelihood of the offspring under the female fitness model. Each sampled
    ''' dam's share is exp(theta) normalized over dams, with theta built from category, linear
    ''' and quadratic phenotypes. pii_i is the share of offspring from unsampled dams. K0, K1,
    ''' K2 and the phenotype arrays must be set first. Parameters must hold the layout counted
    ''' in EstimateFitnessModelParameters_DownhillSimplex.
    ''' </summary>
    Public Function LogLikelihoodFitnessModel_Females(ByRef Parameters As Double()) As Double

        Dim a() As Double
        ReDim a(0 To K0 - 1)

        Dim alpha() As Double
        ReDim alpha(0 To K1 - 1)

        Dim beta() As Double
        Dim gamma() As Double
        ReDim beta(0 To K2 - 1)
        ReDim gamma(0 To K2 - 1)


        Dim pi As Double
        Dim pii_i As Double

        Dim offA As Integer
        Dim offB As Integer
        Dim pjka As Double
        Dim pkb As Double
        Dim p As Double
        Dim locus As Integer

        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim theta As Double
        Dim PofO As Double

        'gives Parameters(0) a starting point for the array offsets
        Dim offset As Integer
        ' CInt(True) is -1 in Visual Basic, so offset is 1 when the leading missing-parent
        ' parameter is present and 0 otherwise.
        offset = Math.Abs(CInt(blnMissingParents))

        ' Without missing parents, pii_i stays 0 and all weight goes to the sampled dams.
        If blnMissingParents Then pii_i = Parameters(0)

        If K0 > 1 Then
            a(0) = 0
            For i = 1 To K0 - 1
                a(i) = Parameters(offset + i - 1)
            Next
        End If

        If K1 > 0 Then
            For j = 0 To K1 - 1
                alpha(j) = Parameters(offset + K0 - 1 + j)
            Next j
        End If

        If K2 > 0 Then
            For k = 0 To K2 - 1
                beta(k) = Parameters(offset + K0 - 1 + K1 + 2 * k)
                gamma(k) = Parameters(offset + K0 - 1 + K1 + 2 * k + 1)
            Next
        End If

        ' Parameters(0) is a proportion, so values outside [0, 1] return 1e99 and the simplex
        ' turns back.
        If pii_i < 0 Then
            Return 1.0E+99
        ElseIf pii_i > 1 Then
            Return 1.0E+99
        End If

        Dim Prf() As Double
        ReDim Prf(0 To NAdultFemalesSampled - 1)
        Dim sumPrf As Double = 0

        'eq 7
        'first part of the sum
        For i = 0 To NAdultFemalesSampled - 1

            theta = 0

            'add all of the conditional parts of the lin equation
            If K0 > 1 Then theta = theta + a(CategoryFemales(i))
            If K1 > 0 Then
                'for the continuous variables
                For j = 0 To K1 - 1
                    theta = theta + alpha(j) * PhenotypesLinearFemales(i, j)
                Next
            End If
            If K2 > 0 Then
                For k = 0 To K2 - 1
                    theta = theta + beta(k) * PhenotypesQuadraticFemales(i, k)
                    theta = theta + gamma(k) * PhenotypesQuadraticFemales(i, k) ^ 2
                Next
            End If

            ' Normalizing exp(theta) over dams gives each dam's share. Example: theta values
            ' of 0 and ln 2 give 1 and 2, so the shares are 1/3 and 2/3. With pii_i = 0.1
            ' these become 0.3 and 0.6.
            Prf(i) = Math.Exp(theta)
            sumPrf = sumPrf + Prf(i)
        Next

        Dim logPofO As Double
        Dim Pjk As Double
        Dim PoC_ijk As Double
        Dim pAk As Double
        Dim pAl As Double
        Dim Mg1 As Integer
        Dim Mg2 As Integer
        Dim Fg1 As Integer
        Dim Fg2 As Integer

        'second part of the sum
        'go through every combination of parentage triplets
        For k = 0 To NOffspring - 1
            ' PofO is this offspring's likelihood, summed over the sampled dams weighted by
            ' their shares. After the dam loop, the unsampled-dam term weighted by pii_i is
            ' added.
            PofO = 0
            'loop through every possible parental combination that consists of one unknown parent
            For i = 0 To NAdultFemalesSampled - 1

                '=================================
                'six term

                PoC_ijk = (1 - pii_i) * Prf(i) / sumPrf

                'loop for each locus
                'multiply P(offspring | C_ij) across loci
                Pjk = 1

                ' The product over loci stops as soon as one locus gives 0.
                For locus = 0 To NLoci - 1

                    Fg1 = mGenotypesFemales(i, locus, 0)
                    Fg2 = mGenotypesFemales(i, locus, 1)
                    offA = GenotypesOffspring(k, locus, 0)
                    offB = GenotypesOffspring(k, locus, 1)

                    ' The unknown sire's side uses the smoothed population frequencies of the
                    ' offspring's two alleles.
                    pAk = mAlleleFrequenciesRM(locus, offA)
                    pAl = mAlleleFrequenciesRM(locus, offB)

                    Pjk = Pjk * RelatednessCalculations.TransmissionProbability_OneParentUnknown(Fg1, Fg2, offA, offB, pAk, pAl)

                    If Pjk = 0 Then Exit For

                Next locus   'loops for locus

                PofO = PofO + PoC_ijk * Pjk

            Next
            '=================================
            'five term
            'add the first part of the summation
            'model form

            pjka = 1

            For locus = 0 To NLoci - 1
                Err.Raise(9999)
                If pjka = 0 Then Err.Raise(9999)
            Next

            Dim suma As Double
            suma = pii_i * pjka

            PofO = PofO + suma

            ' The mixture is a probability, so it is expected in (0, 1]. A value of 0 here
            ' would make the log below -Infinity.
            System.Diagnostics.Debug.Assert(PofO > 0 And PofO <= 1)

            logPofO = logPofO + Math.Log(PofO)
        Next

        ' Negated so that the simplex, which minimizes, maximizes the likelihood.
        Return -logPofO
    End Function

    ''' <summary>
    ''' Probability of observing genotype (B1, B2) when the latent genotype is (A1, A2), given
    ''' error rates e1 and e2 and K alleles at the locus. The order within each pair does not
    ''' matter. All alleles must be non-negative.
    ''' </summary>
    Public Shared Function PObsGenotypeFromLatent_Wang(ByVal A1 As Integer, ByVal A2 As Integer, ByVal B1 As Integer, ByVal B2 As Integer, ByVal K As Integer, ByVal e1 As Double, ByVal e2 As Double) As Double

        '(modified from PObsGenotypeFromLatent () to allow multiallelic loci).
        'function calculates the probability of observing genotype (B1,B2), given that
        'latent genotype (Al,A2)
        'K is the number of alleles at the locus

        'A: latent genotype
        'B: observed genotype

        'according to Wang, 2004, there are 6 possibilities for "PObsGenotypeFromLatent". These correspond to the following if statements.
        '1: the latent genotype is heterozygous, and the observed is also heterozygous w/ both alleles in the same position
        '2: the latent genotype is heterozygous, and the observed is homozygous
        '3: the latent genotype is heterozygous, and the observed is heterozygous w/ a different allele from the latent genotype
        '4: the latent genotype is homozygous, and the observed is also homozygous
        '5: the latent genotype is homozygous, and the observed is heterozygous
        '6: the latent genotype is homozygous, and the observed is heterozygous. for this choice, there are twice the number of ways that this
        '        can happen

        Dim kdifferent As Integer
        Dim e As Double
        Dim Temp As Double
        Dim T1 As Double
        Dim T2 As Double

        'put alleles in numerical order
        If A1 > A2 Then SwapIntegers(A1, A2)
        ' With both pairs in ascending order, comparing first with first and second with
        ' second is enough; 5/3 and 3/5 are the same genotype.
        If B1 > B2 Then SwapIntegers(B1, B2)

        'gives a value of 1 if the observed genotype is homozygous
        If B1 = B2 Then
            ' kdifferent is 1 for a homozygous observed genotype, which halves the number of
            ' ways (2 - kdifferent) an unrelated genotype can be produced.
            kdifferent = 1
        Else
            kdifferent = 0
        End If

        'calculates the error rates
        T1 = e1 / (1 + e1)
        ' T1 = e1 / (1 + e1) and T2 = e2 / (K - 1). With e1 = e2 = 0.01 and K = 5, they are
        ' about 0.0099 and 0.0025. K must be at least 2, or T2 divides by zero.
        T2 = e2 / (K - 1)

        System.Diagnostics.Debug.Assert(A1 >= 0)
        System.Diagnostics.Debug.Assert(A2 >= 0)
        System.Diagnostics.Debug.Assert(B1 >= 0)
        System.Diagnostics.Debug.Assert(B2 >= 0)

        If A1 <> A2 Then
            If B1 = A1 And B2 = A2 Then
                ' Heterozygous latent genotype observed unchanged. With the rates above this
                ' is about 0.9608.
                Temp = ((1 - e2) ^ 2) + (T2 ^ 2) - 2 * T1 * ((1 - e2 - T2) ^ 2)
                System.Diagnostics.Debug.Assert(Temp >= 0 And Temp <= 1)
                PObsGenotypeFromLatent_Wang = Temp
            ElseIf B1 = B2 And (B1 = A1 Or B1 = A2) Then
                ' Heterozygous latent genotype observed as homozygous for one of its own
                ' alleles.
                Temp = T2 * (1 - e2) + T1 * ((1 - e2 - T2) ^ 2)
                System.Diagnostics.Debug.Assert(Temp >= 0 And Temp <= 1)
                PObsGenotypeFromLatent_Wang = Temp
            ElseIf B1 <> A1 And B1 <> A2 And B2 <> A1 And B2 <> A2 Then
                ' No allele shared: there are two orderings when the observed genotype is
                ' heterozygous and one when it is homozygous.
                Temp = (2 - kdifferent) * (T2 ^ 2)
                System.Diagnostics.Debug.Assert(Temp >= 0 And Temp <= 1)
                PObsGenotypeFromLatent_Wang = Temp
            Else
                ' Exactly one allele shared, with the other replaced by a third allele.
                Temp = T2 * (1 - e2 + T2)
                System.Diagnostics.Debug.Assert(Temp >= 0 And Temp <= 1)
                PObsGenotypeFromLatent_Wang = Temp
            End If
        ElseIf A1 = A2 Then
            If B1 = B2 And B1 = A1 Then
                ' Homozygous latent genotype observed unchanged. With e2 = 0.01 this is
                ' 0.9801.
                Temp = (1 - e2) ^ 2
                System.Diagnostics.Debug.Assert(Temp >= 0 And Temp <= 1)
                PObsGenotypeFromLatent_Wang = Temp
            ElseIf (B1 = A1 And B2 <> A1) Or (B2 = A1 And B1 <> A1) Then
                ' One copy changed: either position can carry the new allele.
                Temp = 2 * T2 * (1 - e2)
                System.Diagnostics.Debug.Assert(Temp >= 0 And Temp <= 1)
                PObsGenotypeFromLatent_Wang = Temp
            ElseIf B1 <> A1 And B2 <> A1 Then
                Temp = (2 - kdifferent) * (T2 ^ 2)
                System.Diagnostics.Debug.Assert(Temp >= 0 And Temp <= 1)
                PObsGenotypeFromLatent_Wang = Temp
            Else
                Err.Raise(9999)
            End If
        End If

    End Function
    Public Function EstimateRelativeFitness_Exclusion() As Double()
        'performs a tally of the number of offspring that can not be produced by any dam/sire pairing

        Dim TripletPossible As Boolean
        Dim ExcludedPairs(,,) As Boolean
        ReDim ExcludedPairs(0 To NAdultMalesSampled, 0 To NAdultFemalesSampled, 0 To NOffspring - 1)

        ' for each offspring
        ' for each male
        ' for each female
        ' sets up ExcludedPairs(,,) so that the array tells us which
        'pairs of parents can not be the parents of the offspring individual (True), considering only coding loci
        Dim offs As Integer
        Dim Mg1 As Integer
        Dim Mg2 As Integer
        Dim Fg1 As Integer
        Dim Fg2 As Integer
        Dim Offa As Integer
        Dim Offb As Integer

        Dim i As Integer
        Dim k As Integer
        Dim j As Integer

        For k = 0 To NAdultMalesSampled - 1
            For j = 0 To NAdultFemalesSampled - 1
                For offs = 0 To NOffspring - 1

                    ExcludedPairs(k, j, offs) = False

                    For i = 0 To NLoci - 1
                        Fg1 = GenotypesFemales(j, i, 0)
                        Fg2 = GenotypesFemales(j, i, 1)
                        Mg1 = GenotypesMales(k, i, 0)
                        Mg2 = GenotypesMales(k, i, 1)
                        Offa = GenotypesOffspring(offs, i, 0)
                        Offb = GenotypesOffspring(offs, i, 1)

                        TripletPossible = RelatednessCalculations.ParentageTripletPossible(Fg1, Fg2, Offa, Offb, Mg1, Mg2)

                        If TripletPossible = False Then
                            ExcludedPairs(k, j, offs) = True
                            Exit For
                        End If
                    Next i
                Next offs
            Next j
        Next k

        'for the stock with the largest number of dams, loop through each offspring. if there is no reduced male pool of an alternate stock that
        'that could possibly have mated with the mother of i and produced the offspring individual, then the stock at i gets a one.
        Dim TempNMales As Integer
        Dim female As Boolean
        Dim StockI As Integer
        Dim Stock As Integer
        Dim TempStockOfMale As Integer
        Dim AlternateMalePoolExists As Boolean


        Dim ExclusiveOffsp(0 To NStocks - 1) As Double


        For offs = 0 To NOffspring - 1
            TempNMales = 0
            For j = 0 To NAdultFemalesSampled - 1
                female = False
                For k = 0 To NAdultMalesSampled - 1
                    If ExcludedPairs(k, j, offs) = False Then
                        female = True
                        StockI = FemaleStockIDs(j)
                        Exit For
                    End If
                Next
                If female Then TempNMales = TempNMales + 1
                If female Then Exit For
            Next
            If TempNMales = 1 Then
                ExclusiveOffsp(StockI) = ExclusiveOffsp(StockI) + 1
            End If

            TempNMales = 0
            For Stock = 0 To NStocks - 1
                For k = 0 To NMalesPerStock(Stock) - 1
                    AlternateMalePoolExists = False
                    For j = 0 To NAdultFemalesSampled - 1
                        If ExcludedPairs(MaleIndex(Stock, k), j, offs) = False Then
                            AlternateMalePoolExists = True
                            TempStockOfMale = Stock
                            Exit For
                        End If
                    Next
                    If AlternateMalePoolExists Then TempNMales = TempNMales + 1
                    If AlternateMalePoolExists Then Exit For
                Next
            Next
            If TempNMales = 1 Then
                ExclusiveOffsp(TempStockOfMale) = ExclusiveOffsp(TempStockOfMale) + 1
            End If

        Next

        ' Each tally is divided by stock 0's tally before that tally is set to 1. Stock 0
        ' needs a nonzero tally, or the ratios become infinite or NaN.
        For Stock = 1 To NStocks - 1
            'this* gives us the proportional change in the number of individuals based on exclusive matches.
            ExclusiveOffsp(Stock) = ExclusiveOffsp(Stock) / ExclusiveOffsp(0)

            'this converts the relative fitness of the stock with the most females to 0, into differences
            '(delta w) relative tot he stock w/ the most females, which is 1.
        Next Stock
        ExclusiveOffsp(0) = 1

        Return ExclusiveOffsp

    End Function
    ''' <summary>
    ''' Uses the true dam and sire stocks recorded by a simulation. Each offspring counts once
    ''' for its dam's stock and once for its sire's stock, an unknown parent (stock -1) for
    ''' none, and the counts are then divided by stock 0's count. Example: 40 for stock 0 and
    ''' 20 for stock 1 give 1 and 0.5. Stock 0 needs at least one count.
    ''' </summary>
    Public Function EstimateRelativeFitness_PerfectParentageAssignment() As Double()
        'minor modification... fitness of stock with most females = 1

        Dim w As Double()
        ReDim w(0 To NStocks - 1)

        'sums the total number of offspring produced by each brood stock
        Dim DamStock As Integer
        Dim SireStock As Integer
        Dim offs As Integer

        For offs = 0 To NOffspring - 1
            DamStock = OffspringDamStocks(offs)
            SireStock = OffspringSireStocks(offs)
            If DamStock >= 0 Then w(DamStock) = w(DamStock) + 1
            If SireStock >= 0 Then w(SireStock) = w(SireStock) + 1
        Next

        'convert to relative
        For DamStock = 1 To mNStocks - 1
            ' w(0) is still the raw count here. It is set to 1 only after this loop, so the
            ' order of these steps matters.
            w(DamStock) = w(DamStock) / w(0)
        Next DamStock

        w(0) = 1

        Return w

    End Function

    ''' <summary>
    ''' Relative fitness of every stock, with stock 0 fixed at 1. Two stocks use the
    ''' one-dimensional search; more stocks use the simplex. The result always holds NStocks
    ''' values.
    ''' </summary>
    Public Function EstimateRelativeFitness_ML() As Double()

        Dim w As Double()
        ReDim w(0 To NStocks - 1)
        Dim wOther As Double()


        If NStocks = 2 Then
            w(0) = 1
            w(1) = EstimateRelativeFitness_ML_2Stocks()
        Else
            w(0) = 1
            wOther = EstimateRelativeFitness_ML_3PlusStocks()
            Dim i As Integer
            For i = 1 To NStocks - 1
                w(i) = wOther(i - 1)
            Next
        End If
        Return w

    End Function

    ''' <summary>
    ''' Golden-section search for stock 1's relative fitness between 1e-8 and 9999, with stock 0
    ''' fixed at 1. It assumes the negative log-likelihood has a single minimum on that
    ''' interval.
    ''' </summary>
    Public Function EstimateRelativeFitness_ML_2Stocks() As Double

        Dim x() As Double    'dimensions: Nstocks-1
        ReDim x(0 To 0)
        Dim ax As Double     'minimum starting bound
        Dim bx As Double     'max
        Dim cx As Double
        ax = 9999
        bx = 1
        Const SCarat As Double = 0.00000001
        Const TNY As Double = 0.001
        ' cx = 1 - G, about 0.382, is the share by which each new interior point splits the
        ' larger section.
        Const G As Double = 0.61803399
        cx = 1 - G
        Dim fcx As Double
        Dim fbx As Double
        Dim fax As Double
        Dim x3 As Double
        Dim x0 As Double
        Dim x1 As Double
        Dim x2 As Double

        x0 = ax
        x3 = SCarat
        ' With bx = 1, the section toward 9999 is the larger one. So x2 = 1 and x1 = 1 +
        ' 0.382·9998, about 3820. The bracket is [1e-8, 9999] with interior points 1 and about
        ' 3820.
        If (Math.Abs(SCarat - bx) > Math.Abs(bx - ax)) Then
            x1 = bx
            x2 = bx + cx * (SCarat - bx)
        Else
            x2 = bx
            x1 = bx - cx * (bx - ax)
        End If
        x(0) = x1
        fax = LogLikelihoodRelativeFitness_MatingPairs(x)
        x(0) = x2
        fbx = LogLikelihoodRelativeFitness_MatingPairs(x)

        'loops until the minimum value is found. [ax x1 x2 x3] brackets the minimum
        Do While (Math.Abs(x3 - x0) > (TNY * (Math.Abs(x1) + Math.Abs(x2)) + 1.0E-10))
            ' Keeps four ordered points x0, x1, x2 and x3, where fax belongs to x1 and fbx to
            ' x2. Each pass discards the side beyond the worse interior point and evaluates
            ' one new point. The loop stops when the bracket width is at most 0.001·(|x1| +
            ' |x2|) + 1e-10.
            If fbx < fax Then
                x0 = x1
                x1 = x2
                x2 = G * x1 + cx * x3
                fax = fbx
                x(0) = x2
                fbx = LogLikelihoodRelativeFitness_MatingPairs(x)
            Else
                x3 = x2
                x2 = x1
                x1 = G * x2 + cx * x0
                fbx = fax
                x(0) = x1
                fax = LogLikelihoodRelativeFitness_MatingPairs(x)
            End If
        Loop

        ' Returns whichever interior point scored lower.
        If (fax < fbx) Then
            Return x1
        Else
            Return x2
        End If

    End Function

    ''' <summary>
    ''' Downhill simplex over the NStocks - 1 free relative fitnesses, minimizing
    ''' LogLikelihoodRelativeFitness_MatingPairs; stock 0 is fixed at 1. The starting simplex is
    ''' random, so repeated runs can return slightly different values. x is set only on the two
    ''' exits of the loop, both times to the best vertex.
    ''' </summary>
    Public Function EstimateRelativeFitness_ML_3PlusStocks() As Double()
        'models ML estimates of w in Downhill Simplex code p.451

        Dim x() As Double  'dimensions: Nstocks-1

        Dim yb As Double
        Dim x_psum() As Double
        Dim x_temp() As Double
        Dim f_temp As Double
        Dim i As Integer
        Dim j As Integer
        Dim nextlo As Integer
        Dim iterations As Integer
        Dim nitems As Integer
        Dim nvars As Integer
        Dim lo As Integer
        Dim hi As Integer

        ' Dimensions
        nvars = NStocks - 1
        ' nitems = nvars + 1 vertices. For example, 3 stocks give 3 vertices in 2 dimensions.
        nitems = nvars + 1

        hi = 5000

        Const FTOL As Double = 0.000001

        Dim p(0 To nitems - 1, 0 To nvars - 1) As Double
        Dim psum() As Double
        Dim y As Double
        Dim y_try As Double
        Dim y_save As Double
        Dim y_try_save As Double
        Dim y_try2 As Double

        '
        ' Initialization
        '
        Dim y_i(0 To nvars - 1) As Double
        Dim y_j(0 To nitems - 1) As Double
        x_temp = New Double(nvars - 1) {}

        For i = 0 To nitems - 1
            For j = 0 To nvars - 1
                ' Random starting coordinates scaled by 2. Any non-positive coordinate gets
                ' 1e99 from the likelihood.
                p(i, j) = RandomNumbers.RandomDouble * 2
            Next
        Next

        '
        ' First evaluation
        '
        For i = 0 To nitems - 1
            For j = 0 To nvars - 1
                y_i(j) = p(i, j)
            Next
            y_j(i) = LogLikelihoodRelativeFitness_MatingPairs(y_i)
        Next

        '
        ' Main cycle
        '
        psum = NumericalRecipes.GET_PSUM(p, nvars, nitems)
        iterations = 0
        Do

            '
            ' Determine which point is the lowest (best), highest (worst) and next-highest
            ' by looping over the points in the simplex.
            '
            hi = 0
            If y_j(1) > y_j(2) Then
                nextlo = 1
                lo = 0
            Else
                nextlo = 0
                lo = 1
            End If
            For i = 0 To nitems - 1
                ' As in the other simplex routines, hi ends on the lowest value and lo on the
                ' highest.
                If y_j(i) <= y_j(hi) Then hi = i
                If y_j(i) > y_j(lo) Then
                    nextlo = lo
                    lo = i
                Else
                    If y_j(i) > y_j(nextlo) And i <> lo Then nextlo = i
                End If
            Next

            '
            ' Test for convergence
            '
            Dim rtol As Double
            rtol = 2.0 * Math.Abs(y_j(hi) - y_j(lo)) / (Math.Abs(y_j(lo)) + Math.Abs(y_j(hi) + 1.0E-10))
            If rtol < FTOL Then
                For j = 0 To nvars - 1
                    y_i(j) = p(hi, j)
                Next
                x = y_i
                Exit Do
            End If

            'numiterations set to smallest integer value
            If (iterations > 5000) Then
                For j = 0 To nvars - 1
                    y_i(j) = p(hi, j)
                Next
                x = y_i
                Exit Do
            End If
            iterations = iterations + 2
            '
            ' First extrapolate by a factor =-1 through the face of the simplex across from
            ' the worst point, i.e., reflect the simplex from the worst point.
            Dim fac As Double = -1
            Dim fac1 As Double
            Dim fac2 As Double
            fac1 = (1 - fac) / nvars
            fac2 = fac1 - fac
            For j = 0 To nvars - 1
                x_temp(j) = psum(j) * fac1 - p(lo, j) * fac2

            Next
            For i = 0 To nvars
                For j = 0 To nvars - 1
                    If (x_temp(j) = p(i, j)) Then
                        x_temp(j) = x_temp(j) * ((0.5 - RandomNumbers.RandomDouble) * 0.00000001)
                    End If
                Next
            Next
            y_try = LogLikelihoodRelativeFitness_MatingPairs(x_temp)

            'If the point at x_temp is better than the worst point of the simplex, then
            'replace the worst point with x_temp
            If (y_try < y_j(lo)) Then
                y_j(lo) = y_try
                For j = 0 To nvars - 1
                    'go to the next point
                    psum(j) = psum(j) + (x_temp(j) - p(lo, j))
                    p(lo, j) = x_temp(j)
                Next
            End If

            'if the point at x_temp is at least as good as the best point of the simplex
            If (y_try <= y_j(hi)) Then
                '
                ' Try additional extrapolation by factor 2
                '
                fac = 2
                fac1 = (1 - fac) / nvars
                fac2 = fac1 - fac
                For j = 0 To nvars - 1
                    x_temp(j) = psum(j) * fac1 - p(lo, j) * fac2
                Next


                For i = 0 To nvars
                    For j = 0 To nvars - 1
                        If (x_temp(j) = p(i, j)) Then
                            x_temp(j) = x_temp(j) * ((0.5 - RandomNumbers.RandomDouble) * 0.00000001)
                        End If
                    Next
                Next


                y_try2 = LogLikelihoodRelativeFitness_MatingPairs(x_temp)

                If (y_try2 < y_j(lo)) Then
                    '
                    ' The last extrapolation is better, prepare to go to the next cycle
                    '
                    y_j(lo) = y_try2
                    For j = 0 To nvars - 1
                        psum(j) = psum(j) + (x_temp(j) - p(lo, j))
                        p(lo, j) = x_temp(j)

                    Next
                End If
            ElseIf (y_try >= y_j(nextlo)) Then
                '
                ' The reflected point is worse than the second highest, so look for an intermediate
                ' lower point, i.e., do a one-dimensional contraction
                '
                y_save = y_j(lo)
                fac = 0.5
                fac1 = (1 - fac) / nvars
                fac2 = fac1 - fac
                For j = 0 To nvars - 1
                    x_temp(j) = psum(j) * fac1 - p(lo, j) * fac2
                Next

                For i = 0 To nvars
                    For j = 0 To nvars - 1
                        If (x_temp(j) = p(i, j)) Then
                            x_temp(j) = x_temp(j) * ((0.5 - RandomNumbers.RandomDouble) * 0.00000001)
                        End If
                    Next
                Next

                y_try_save = LogLikelihoodRelativeFitness_MatingPairs(x_temp)
                If (y_try_save < y_j(lo)) Then
                    y_j(lo) = y_try_save
                    For j = 0 To nvars - 1
                        psum(j) = psum(j) + (x_temp(j) - p(lo, j))
                        p(lo, j) = x_temp(j)
                    Next
                End If
                If (y_try_save >= y_save) Then
                    ' Can't seem to improve the value by extrapolation, contract
                    ' around the best point
                    '
                    For i = 0 To nitems - 1
                        If (i <> hi) Then
                            For j = 0 To nvars - 1
                                psum(j) = 0.5 * (p(i, j) + p(hi, j))
                                p(i, j) = psum(j)
                            Next
                            y_j(i) = LogLikelihoodRelativeFitness_MatingPairs(psum)
                        End If
                    Next
                    iterations = iterations + nvars
                    psum = NumericalRecipes.GET_PSUM(p, nvars, nitems)
                End If
            Else
                ' Reflection -> Improvement
                '
                ' When reflection works, we have two tries more
                '
                iterations = iterations - 1
            End If

        Loop

        Return x

        'x is the relative fitness vector

    End Function
    ''' <summary>
    ''' Downhill simplex over all coefficients of the female fitness model, minimizing
    ''' LogLikelihoodFitnessModel_Females. The cycle is the same as in
    ''' EstimateErrorRatesWang_DownhillSimplex: reflect, expand and contract, with hi as the
    ''' best vertex.
    ''' </summary>
    Public Function EstimateFitnessModelParameters_DownhillSimplex() As Double()

        Dim a() As Double    'dimensions: K0 - 1
        Dim alpha() As Double       'dimensions: K1
        Dim beta() As Double   'dimensions: K2
        Dim gamma() As Double   'dimensions: K2


        Dim yb As Double
        Dim x_psum() As Double
        Dim errors(,) As Double
        Dim x_temp() As Double
        Dim f_temp As Double
        Dim i As Integer
        Dim j As Integer
        Dim nextlo As Integer
        Dim iterations As Integer
        Dim nitems As Integer
        Dim nvars As Integer
        Dim lo As Integer
        Dim hi As Integer

        Dim Parameters As Double()

        Dim CategoricalPredictorVarNames As String()

        Dim ContinuousPredictorVarNames As String()

        'L is the total number of coefficients in the model that are estimated
        Dim L As Integer = 1 + (K0 - 1) + K1 + 2 * K2

        ' Dimensions
        nvars = L
        ' nvars = L = 1 + (K0 - 1) + K1 + 2·K2. That is the leading missing-parent share, one
        ' coefficient per category beyond the first, one per linear phenotype and two per
        ' quadratic phenotype. The single-stock simulation sets K0 = 1, K1 = 1 and K2 = 0,
        ' giving 2.
        nitems = nvars + 1

        hi = 5000

        Const FTOL As Double = 0.000001

        Dim p(0 To nitems - 1, 0 To nvars - 1) As Double
        Dim psum() As Double
        Dim y As Double
        Dim y_try As Double
        Dim y_save As Double
        Dim y_try_save As Double
        Dim y_try2 As Double

        '
        ' Initialization
        '
        Dim y_i(0 To nvars - 1) As Double
        Dim y_j(0 To nitems - 1) As Double
        x_temp = New Double(nvars - 1) {}
        For j = 0 To nvars - 1
            ' Vertex 0 sits near the origin, so its first coordinate is a valid proportion.
            ' Vertex 1 writes indices 0 and 1, so nvars must be at least 2.
            p(0, j) = 0.00001
        Next
        p(1, 0) = 0.1
        p(1, 1) = 1
        For i = 2 To nitems - 1
            For j = 0 To nvars - 1
                p(i, j) = RandomNumbers.RandomDouble / 2
            Next
        Next
        '
        ' First evaluation
        '
        For i = 0 To nitems - 1
            For j = 0 To nvars - 1
                y_i(j) = p(i, j)
            Next
            y_j(i) = LogLikelihoodFitnessModel_Females(y_i)
        Next

        '
        ' Main cycle
        '
        psum = NumericalRecipes.GET_PSUM(p, nvars, nitems)
        iterations = 0
        Do

            '
            ' Determine which point is the lowest (best), highest (worst) and next-highest
            ' by looping over the points in the simplex.
            '
            hi = 0
            If y_j(1) > y_j(2) Then
                nextlo = 1
                lo = 0
            Else
                nextlo = 0
                lo = 1
            End If
            For i = 0 To nitems - 1
                If y_j(i) <= y_j(hi) Then hi = i
                If y_j(i) > y_j(lo) Then
                    nextlo = lo
                    lo = i
                Else
                    If y_j(i) > y_j(nextlo) And i <> lo Then nextlo = i
                End If
            Next

            '
            ' Test for convergence
            '
            Dim rtol As Double
            rtol = 2.0 * Math.Abs(y_j(hi) - y_j(lo)) / (Math.Abs(y_j(lo)) + Math.Abs(y_j(hi) + 1.0E-10))
            If rtol < FTOL Then
                For j = 0 To nvars - 1
                    y_i(j) = p(hi, j)
                Next
                Parameters = y_i
                Exit Do
            End If

            'numiterations set to smallest integer value
            If (iterations > 5000) Then
                For j = 0 To nvars - 1
                    y_i(j) = p(hi, j)
                Next
                Parameters = y_i
                Exit Do
            End If
            iterations = iterations + 2
            '
            ' First extrapolate by a factor =-1 through the face of the simplex across from
            ' the worst point, i.e., reflect the simplex from the worst point.
            Dim fac As Double = -1
            Dim fac1 As Double
            Dim fac2 As Double
            fac1 = (1 - fac) / nvars
            fac2 = fac1 - fac
            For j = 0 To nvars - 1
                x_temp(j) = psum(j) * fac1 - p(lo, j) * fac2

            Next
            For i = 0 To nvars
                For j = 0 To nvars - 1
                    If (x_temp(j) = p(i, j)) Then
                        x_temp(j) = x_temp(j) * ((0.5 - RandomNumbers.RandomDouble) * 0.00000001)
                    End If
                Next
            Next
            y_try = LogLikelihoodFitnessModel_Females(x_temp)

            'If the point at x_temp is better than the worst point of the simplex, then
            'replace the worst point with x_temp
            If (y_try < y_j(lo)) Then
                y_j(lo) = y_try
                For j = 0 To nvars - 1
                    'go to the next point
                    psum(j) = psum(j) + (x_temp(j) - p(lo, j))
                    p(lo, j) = x_temp(j)
                Next
            End If

            'if the point at x_temp is at least as good as the best point of the simplex
            If (y_try <= y_j(hi)) Then
                '
                ' Try additional extrapolation by factor 2
                '
                fac = 2
                fac1 = (1 - fac) / nvars
                fac2 = fac1 - fac
                For j = 0 To nvars - 1
                    x_temp(j) = psum(j) * fac1 - p(lo, j) * fac2
                Next


                For i = 0 To nvars
                    For j = 0 To nvars - 1
                        If (x_temp(j) = p(i, j)) Then
                            x_temp(j) = x_temp(j) * ((0.5 - RandomNumbers.RandomDouble) * 0.00000001)
                        End If
                    Next
                Next


                y_try2 = LogLikelihoodFitnessModel_Females(x_temp)

                If (y_try2 < y_j(lo)) Then
                    '
                    ' The last extrapolation is better, prepare to go to the next cycle
                    '
                    y_j(lo) = y_try2
                    For j = 0 To nvars - 1
                        psum(j) = psum(j) + (x_temp(j) - p(lo, j))
                        p(lo, j) = x_temp(j)

                    Next
                End If
            ElseIf (y_try >= y_j(nextlo)) Then
                '
                ' The reflected point is worse than the second highest, so look for an intermediate
                ' lower point, i.e., do a one-dimensional contraction
                '
                y_save = y_j(lo)
                fac = 0.5
                fac1 = (1 - fac) / nvars
                fac2 = fac1 - fac
                For j = 0 To nvars - 1
                    x_temp(j) = psum(j) * fac1 - p(lo, j) * fac2
                Next

                For i = 0 To nvars
                    For j = 0 To nvars - 1
                        If (x_temp(j) = p(i, j)) Then
                            x_temp(j) = x_temp(j) * ((0.5 - RandomNumbers.RandomDouble) * 0.00000001)
                        End If
                    Next
                Next

                y_try_save = LogLikelihoodFitnessModel_Females(x_temp)
                If (y_try_save < y_j(lo)) Then
                    y_j(lo) = y_try_save
                    For j = 0 To nvars - 1
                        psum(j) = psum(j) + (x_temp(j) - p(lo, j))
                        p(lo, j) = x_temp(j)
                    Next
                End If
                If (y_try_save >= y_save) Then
                    ' Can't seem to improve the value by extrapolation, contract
                    ' around the best point
                    '
                    For i = 0 To nitems - 1
                        If (i <> hi) Then
                            For j = 0 To nvars - 1
                                psum(j) = 0.5 * (p(i, j) + p(hi, j))
                                p(i, j) = psum(j)
                            Next
                            y_j(i) = LogLikelihoodFitnessModel_Females(psum)
                        End If
                    Next
                    iterations = iterations + nvars
                    psum = NumericalRecipes.GET_PSUM(p, nvars, nitems)
                End If
            Else
                ' Reflection -> Improvement
                '
                ' When reflection works, we have two tries more
                '
                iterations = iterations - 1
            End If

        Loop

        Return Parameters

    End Function
    ''' <summary>
    ''' Estimates the two error rates by minimizing LogLikelihoodErrorRates_Wang with a downhill
    ''' simplex over (e1, e2). Every evaluation rebuilds the full transition array and reruns
    ''' the reproductive-success EM, so each step costs as much as one complete analysis.
    ''' Results are written to e1 and e2 on both exits of the loop. An empty strOutFile turns
    ''' off the trace file.
    ''' </summary>
    Public Sub EstimateErrorRatesWang_DownhillSimplex(ByRef e1 As Double, ByRef e2 As Double, Optional ByVal strOutFile As String = "")
        '**FOR A TUTORIAL ON THE DOWNHILL SIMPLEX METHOD OF MINIMIZAITON, SEE WILLIAM PRESS et al's book:
        ' NUMERICAL RECIPES IN C

        'used to maximize the LikelihoodErrorRates_Wang () function, using E1 and E2 as variables.
        'we want to maximize the likelihood of the model of errors,
        'where we want to calculate the parameters E1 and E2.

        'E1 is inferred by making comparisons with non-blocking genotypes
        'E2 is inferred by making comparisons with blocking genotypes

        Dim w() As Double

        Dim yb As Double
        Dim x_psum() As Double
        Dim x_temp() As Double
        Dim f_temp As Double
        Dim i As Integer
        Dim j As Integer
        Dim nextlo As Integer
        Dim iterations As Integer
        Dim nitems As Integer
        Dim nvars As Integer
        Dim lo As Integer
        Dim hi As Integer
        ' Dimensions
        nvars = 2
        nitems = nvars + 1

        hi = 5000

        Const FTOL As Double = 0.000001

        Dim p(0 To nitems - 1, 0 To nvars - 1) As Double
        Dim psum() As Double
        Dim y As Double
        Dim y_try As Double
        Dim y_save As Double
        Dim y_try_save As Double
        Dim y_try2 As Double

        '
        ' Initialization
        '
        Dim y_i(0 To nvars - 1) As Double
        Dim y_j(0 To nitems - 1) As Double
        x_temp = New Double(nvars - 1) {}

        ' Starting simplex of three points with small rates. Trial points with a negative rate
        ' get 1e99 from the likelihood.
        p(0, 0) = 0.001
        p(0, 1) = 0.001
        p(1, 0) = 0.01
        p(1, 1) = 0.005
        p(2, 0) = 0.005
        p(2, 1) = 0.01

        If strOutFile <> "" Then
            Files_WriteToFile(strOutFile, vbTab & vbTab & "Best estimates" & vbNewLine)
            Files_WriteToFile(strOutFile, "LogLikelihood" & vbTab & "e1".PadRight(8) & Space(4) & "e2" & vbNewLine)
            Files_WriteToFile(strOutFile, "------------------------------------" & vbNewLine)
        End If

        '
        ' First evaluation
        '
        For i = 0 To nitems - 1
            For j = 0 To nvars - 1
                y_i(j) = p(i, j)
            Next
            ' Three evaluations here, each a full T rebuild plus EM.
            y_j(i) = LogLikelihoodErrorRates_Wang(y_i)
        Next

        '
        ' Main cycle
        '
        psum = NumericalRecipes.GET_PSUM(p, nvars, nitems)
        iterations = 0
        Do

            '
            ' Determine which point is the lowest (best), highest (worst) and next-highest
            ' by looping over the points in the simplex.
            '
            hi = 0
            If y_j(1) > y_j(2) Then
                nextlo = 1
                lo = 0
            Else
                nextlo = 0
                lo = 1
            End If
            For i = 0 To nitems - 1
                ' After this loop, hi is the index of the smallest value (the best vertex) and
                ' lo the index of the largest (the worst). nextlo is the vertex compared against
                ' as second-worst. The routine minimizes, so p(hi) is the point returned on
                ' exit.
                If y_j(i) <= y_j(hi) Then hi = i
                If y_j(i) > y_j(lo) Then
                    nextlo = lo
                    lo = i
                Else
                    If y_j(i) > y_j(nextlo) And i <> lo Then nextlo = i
                End If
            Next

            '
            ' Test for convergence
            '
            Dim rtol As Double
            ' Relative spread between the best and worst vertex. Example: values of 100.0 and
            ' 100.00005 give 2 x 0.00005 / 200 = 5e-7. That is below FTOL = 1e-6, so the
            ' search stops.
            rtol = 2.0 * Math.Abs(y_j(hi) - y_j(lo)) / (Math.Abs(y_j(lo)) + Math.Abs(y_j(hi) + 1.0E-10))
            If rtol < FTOL Then
                For j = 0 To nvars - 1
                    y_i(j) = p(hi, j)
                Next
                e1 = y_i(0)
                e2 = y_i(1)
                Exit Do
            End If

            'numiterations set to smallest integer value
            If (iterations > 5000) Then
                For j = 0 To nvars - 1
                    y_i(j) = p(hi, j)
                Next
                e1 = y_i(0)
                e2 = y_i(1)
                Exit Do
            End If
            ' Each cycle adds 2 to the count, and a cycle that ends after reflection alone
            ' takes 1 back. A shrink adds nvars. The 5000 cap therefore allows roughly 2500 to
            ' 5000 cycles.
            iterations = iterations + 2
            '
            ' First extrapolate by a factor =-1 through the face of the simplex across from
            ' the worst point, i.e., reflect the simplex from the worst point.
            Dim fac As Double = -1
            Dim fac1 As Double
            Dim fac2 As Double
            ' fac1 and fac2 place the trial point on the line from the worst vertex through
            ' the centroid of the others. With nvars = 2 and fac = -1 they are 1 and 2, so x
            ' = psum - 2·p(lo) = a + b - w. This is the worst vertex w reflected through the
            ' midpoint of the other two vertices, a and b.
            fac1 = (1 - fac) / nvars
            fac2 = fac1 - fac
            For j = 0 To nvars - 1
                x_temp(j) = psum(j) * fac1 - p(lo, j) * fac2

            Next
            For i = 0 To nvars
                For j = 0 To nvars - 1
                    If (x_temp(j) = p(i, j)) Then
                        x_temp(j) = x_temp(j) * ((0.5 - RandomNumbers.RandomDouble) * 0.00000001)
                    End If
                Next
            Next
            y_try = LogLikelihoodErrorRates_Wang(x_temp)

            'If the point at x_temp is better than the worst point of the simplex, then
            'replace the worst point with x_temp
            If (y_try < y_j(lo)) Then
                y_j(lo) = y_try
                For j = 0 To nvars - 1
                    'go to the next point
                    psum(j) = psum(j) + (x_temp(j) - p(lo, j))
                    p(lo, j) = x_temp(j)
                Next
            End If

            'if the point at x_temp is at least as good as the best point of the simplex
            If (y_try <= y_j(hi)) Then
                '
                ' Try additional extrapolation by factor 2
                '
                fac = 2
                ' With fac = 2 and nvars = 2 the factors are -0.5 and -2.5. p(lo) normally
                ' holds the reflected point r at this stage, so x = 2r - c, where c is the
                ' midpoint of the other two vertices. The new point lies twice as far from c
                ' as r does.
                fac1 = (1 - fac) / nvars
                fac2 = fac1 - fac
                For j = 0 To nvars - 1
                    x_temp(j) = psum(j) * fac1 - p(lo, j) * fac2
                Next


                For i = 0 To nvars
                    For j = 0 To nvars - 1
                        If (x_temp(j) = p(i, j)) Then
                            x_temp(j) = x_temp(j) * ((0.5 - RandomNumbers.RandomDouble) * 0.00000001)
                        End If
                    Next
                Next


                y_try2 = LogLikelihoodErrorRates_Wang(x_temp)

                If (y_try2 < y_j(lo)) Then
                    '
                    ' The last extrapolation is better, prepare to go to the next cycle
                    '
                    y_j(lo) = y_try2
                    For j = 0 To nvars - 1
                        psum(j) = psum(j) + (x_temp(j) - p(lo, j))
                        p(lo, j) = x_temp(j)

                    Next
                End If
            ElseIf (y_try >= y_j(nextlo)) Then
                '
                ' The reflected point is worse than the second highest, so look for an intermediate
                ' lower point, i.e., do a one-dimensional contraction
                '
                y_save = y_j(lo)
                fac = 0.5
                ' With fac = 0.5 and nvars = 2 the factors are 0.25 and -0.25. This gives x
                ' = (c + p(lo)) / 2, halfway between the current worst vertex and the midpoint
                ' of the other two.
                fac1 = (1 - fac) / nvars
                fac2 = fac1 - fac
                For j = 0 To nvars - 1
                    x_temp(j) = psum(j) * fac1 - p(lo, j) * fac2
                Next

                For i = 0 To nvars
                    For j = 0 To nvars - 1
                        If (x_temp(j) = p(i, j)) Then
                            x_temp(j) = x_temp(j) * ((0.5 - RandomNumbers.RandomDouble) * 0.00000001)
                        End If
                    Next
                Next

                y_try_save = LogLikelihoodErrorRates_Wang(x_temp)
                If (y_try_save < y_j(lo)) Then
                    y_j(lo) = y_try_save
                    For j = 0 To nvars - 1
                        psum(j) = psum(j) + (x_temp(j) - p(lo, j))
                        p(lo, j) = x_temp(j)
                    Next
                End If
                If (y_try_save >= y_save) Then
                    ' Can't seem to improve the value by extrapolation, contract
                    ' around the best point
                    '
                    For i = 0 To nitems - 1
                        If (i <> hi) Then
                            For j = 0 To nvars - 1
                                psum(j) = 0.5 * (p(i, j) + p(hi, j))
                                p(i, j) = psum(j)
                            Next
                            y_j(i) = LogLikelihoodErrorRates_Wang(psum)
                        End If
                    Next
                    iterations = iterations + nvars
                    psum = NumericalRecipes.GET_PSUM(p, nvars, nitems)
                End If
            Else
                ' Reflection -> Improvement
                '
                ' When reflection works, we have two tries more
                '
                iterations = iterations - 1
            End If

            'write to file
            If strOutFile <> "" Then
                ' Writes one line per cycle: the current best negative log-likelihood and its
                ' e1 and e2.
                Files_WriteToFile(strOutFile, Format(y_j(hi), "0.0000".PadRight(12)) & vbTab & Format(p(hi, 0), "0.000000") & Space(4) & Format(p(hi, 1), "0.000000") & vbNewLine)
            End If
        Loop
    End Sub
    ''' <summary>
    ''' Simulates the dam and sire of each offspring. A stock is drawn with probability
    ''' proportional to WStocks, then an individual within the stock from per-stock Dirichlet
    ''' weights whose concentration comes from NeToN. With probability m, a parent is unknown
    ''' instead. Every stock gets mmNFemalesPerStock females and the same number of males. Fills
    ''' the adults' stock IDs, OffspringDams and OffspringSires with global indices (N for
    ''' unknown), their stocks (-1 for unknown), the offspring IDs and the RS shares.
    ''' </summary>
    Public Sub SimulateParentage_RUG(ByVal mmNFemalesPerStock As Integer, ByVal WStocks() As Double, ByVal mmNOffspring As Integer, ByVal NeToN As Double, ByVal m As Double)
        'variance in family size following random union of gametes
        'NeToN: the Ne / N ratio (Ne is the effective and N is the total number of adults)
        'm: the percent of missing Dam and Sire individuals

        Dim Dam As Integer
        Dim SireStock As Integer
        Dim DamStock As Integer
        Dim Sire As Integer
        Dim SumFitness As Double = 0
        Dim offs As Integer, drwd As Integer, drws As Integer, i As Integer
        Dim Prob As Double, theta_k As Double, alpha_ki As Double, NTotal As Double, Ne As Double
        Dim theta_j() As Double, alpha_all()() As Double
        Dim pd() As Double, ps()() As Double
        Dim DamName As String = "", SireName As String = ""

        mNStocks = WStocks.Length
        NAdultMalesSampled = NStocks * mmNFemalesPerStock
        NAdultFemalesSampled = NStocks * mmNFemalesPerStock
        mNOffspring = mmNOffspring
        MaxNMalesPerStock = mmNFemalesPerStock
        MaxNFemalesPerStock = mmNFemalesPerStock

        ReDim NFemalesPerStock(0 To NStocks - 1)
        ReDim NMalesPerStock(0 To NStocks - 1)
        Dim j As Integer
        For j = 0 To NStocks - 1
            NFemalesPerStock(j) = mmNFemalesPerStock
            NMalesPerStock(j) = mmNFemalesPerStock
        Next j
        ' Adults are numbered stock by stock, as FemaleIndex and MaleIndex count them.
        ReDim FemaleStockIDs(0 To NAdultFemalesSampled - 1)
        ReDim MaleStockIDs(0 To NAdultMalesSampled - 1)
        For i = 0 To NAdultFemalesSampled - 1
            FemaleStockIDs(i) = i \ mmNFemalesPerStock
            MaleStockIDs(i) = i \ mmNFemalesPerStock
        Next i

        ReDim pd(0 To mNStocks - 1)
        For drws = 0 To mNStocks - 1
            SumFitness = SumFitness + WStocks(drws)
        Next drws
        ' Example: WStocks of {1, 0.5} give stock probabilities of 2/3 and 1/3, shared by dams
        ' and sires.
        For drws = 0 To mNStocks - 1
            pd(drws) = WStocks(drws) / SumFitness
        Next

        NTotal = mmNFemalesPerStock
        Ne = NeToN * NTotal
        ReDim theta_j(0 To mmNFemalesPerStock - 1)
        For drwd = 0 To (mmNFemalesPerStock - 1)
            ' The same value for every individual. Example: N = 10 and NeToN = 0.5 give
            ' Ne = 5, theta_k = 19 / 5 - 1 = 2.8 and theta_j = 2 / 1.8, about 1.11. A
            ' lower NeToN raises theta_k, lowers the concentration and makes weights more
            ' uneven. theta_j is positive only while theta_k > 1, that is, while NeToN < (2N -
            ' 1) / (2N), which is 0.95 for N = 10.
            theta_k = ((2 * NTotal - 1) / Ne) - 1
            theta_j(drwd) = 2 / (theta_k - 1)
        Next

        'within-stock distributions of the sires and of the dams
        ReDim ps(0 To mNStocks - 1), alpha_all(0 To mNStocks - 1)
        For drwd = 0 To mNStocks - 1
            ' Dams and sires of each stock get independent weight vectors.
            ps(drwd) = RandomNumbers.RandomNumbersDirichlet(theta_j)
            alpha_all(drwd) = RandomNumbers.RandomNumbersDirichlet(theta_j)
        Next

        ReDim OffspringDams(0 To mmNOffspring - 1)
        ReDim OffspringSires(0 To mmNOffspring - 1)
        ReDim OffspringDamStocks(0 To mmNOffspring - 1)
        ReDim OffspringSireStocks(0 To mmNOffspring - 1)
        ReDim RSMales(0 To NAdultMalesSampled)
        ReDim RSFemales(0 To NAdultFemalesSampled)
        ReDim mOffspringIDs(0 To mmNOffspring - 1)

        For offs = 0 To mmNOffspring - 1
            ' m is compared with a random draw, so it acts as a fraction; dam and sire are
            ' each made unknown independently.
            If (RandomNumbers.RandomDouble > m) Then
                'pick a random stock
                DamStock = RandomNumbers.RandomNumberDistribution(pd)

                'pick a random dam from the random stock
                Dam = RandomNumbers.RandomNumberDistribution(alpha_all(DamStock))

                ' Converts the within-stock draw to a global female index.
                Dam = FemaleIndex(DamStock, Dam)

                DamName = "F" & Dam + 1
            Else
                ' Index N is the unknown-dam slot, matching the "Unk" entry of FemaleIDs. An
                ' unknown dam has no stock.
                Dam = NAdultFemalesSampled  'this corresponds to Unk
                DamName = "Unk"
                DamStock = -1
            End If

            If (RandomNumbers.RandomDouble > m) Then
                'used for calculating stock-specific reproductive success
                'pick a random stock
                SireStock = RandomNumbers.RandomNumberDistribution(pd)
                'pick a random Sire from the random stock
                Sire = RandomNumbers.RandomNumberDistribution(ps(SireStock))

                Sire = MaleIndex(SireStock, Sire)

                SireName = "M" & Sire + 1
            Else
                Sire = NAdultMalesSampled  'this corresponds to Unknown
                SireName = "Unk"
                SireStock = -1
            End If

            'determine the total number of males and females produced by the crosses
            OffspringDamStocks(offs) = DamStock
            OffspringSireStocks(offs) = SireStock

            OffspringDams(offs) = Dam
            OffspringSires(offs) = Sire

            ' Example: "F3xUnk".
            mOffspringIDs(offs) = DamName & "x" & SireName

            'counter for total number of offspring produced
            RSMales(Sire) = RSMales(Sire) + 1
            RSFemales(Dam) = RSFemales(Dam) + 1
        Next offs

        For Dam = 0 To NAdultFemalesSampled
            ' Counts become shares of all offspring, unknown entry included.
            RSFemales(Dam) = RSFemales(Dam) / NOffspring
        Next Dam

        For Sire = 0 To NAdultMalesSampled
            RSMales(Sire) = RSMales(Sire) / NOffspring
        Next Sire


    End Sub
    ''' <summary>
    ''' Simulates one stock with unsampled adults. Total adults = sampled / (1 - PMissing), and
    ''' indices at or above the sampled count are unsampled. Each adult's fitness is exp of a
    ''' standard normal phenotype. Each female gets one mate drawn by male fitness, and each
    ''' offspring's dam is drawn by female fitness, so offspring of one dam are full sibs. Sets
    ''' K0 = 1, K1 = 1, K2 = 0 and blnMissingParents = True for the two-parameter fitness model.
    ''' </summary>
    Public Sub SimulateParentage_SalmonidModel_SingleStock(ByVal mmNFemalesSampled As Integer, ByVal mmNMalesSampled As Integer, ByVal mmNOffspring As Integer, ByVal PMissing As Double, ByVal BLinear As Double)
        K0 = 1
        K1 = 1
        K2 = 0

        Dim Dam As Integer
        Dim Sire As Integer
        Dim SumFitness As Double = 0
        Dim offs As Integer, drws As Integer, i As Integer
        Dim NTotalFemales As Integer
        Dim NTotalMales As Integer
        Dim pd() As Double
        Dim ps() As Double
        Dim Mates() As Integer
        Dim DamName As String = ""
        Dim SireName As String = ""

        'total number of adults, including those that were not sampled
        NTotalFemales = CInt(mmNFemalesSampled / (1 - PMissing))
        ' CInt rounds halves to even: 50 sampled with PMissing = 0.2 gives 62.5, stored as 62.
        ' PMissing must be below 1.
        NTotalMales = CInt(mmNMalesSampled / (1 - PMissing))

        ReDim mFemaleIDS(0 To mmNFemalesSampled)
        ReDim mMaleIDs(0 To mmNMalesSampled)
        For i = 0 To mmNFemalesSampled - 1
            mFemaleIDS(i) = "F" & (i + 1)
        Next i
        For i = 0 To mmNMalesSampled - 1
            mMaleIDs(i) = "M" & (i + 1)
        Next

        ' The unknown-parent slot sits at the sampled count.
        mFemaleIDS(mmNFemalesSampled) = "UNK"
        mMaleIDs(mmNMalesSampled) = "UNK"

        'draw fitness from a normal distribution
        'I use a additive effect of Linear phenotype determining whether or not individual is a breeder
        Dim ind As Integer, phenotype As Double
        SumFitness = 0
        ReDim FitnessFemalesParametric(0 To NTotalFemales - 1)
        ReDim PhenotypesLinearFemales(0 To NTotalFemales - 1, 0 To 0)
        For ind = 0 To NTotalFemales - 1
            phenotype = RandomNumbers.RandomNumberNormal(0, 1)
            PhenotypesLinearFemales(ind, 0) = phenotype
            ' Fitness is the exponential of the stored phenotype, the same link the fitness
            ' model uses.
            FitnessFemalesParametric(ind) = Math.Exp(phenotype)
            SumFitness = SumFitness + FitnessFemalesParametric(ind)
        Next

        ReDim pd(0 To NTotalFemales - 1)
        For drws = 0 To NTotalFemales - 1
            pd(drws) = FitnessFemalesParametric(drws) / SumFitness
        Next

        SumFitness = 0
        ReDim FitnessMalesParametric(0 To NTotalMales - 1)
        ReDim PhenotypesLinearMales(0 To NTotalMales - 1, 0 To 0)
        For ind = 0 To NTotalMales - 1
            phenotype = RandomNumbers.RandomNumberNormal(0, 1)
            PhenotypesLinearMales(ind, 0) = phenotype
            FitnessMalesParametric(ind) = Math.Exp(phenotype)
            SumFitness = SumFitness + FitnessMalesParametric(ind)
        Next

        ReDim ps(0 To NTotalMales - 1)
        For drws = 0 To NTotalMales - 1
            ps(drws) = FitnessMalesParametric(drws) / SumFitness
        Next

        'each female mates with a single male
        ReDim Mates(0 To NTotalFemales - 1)

        For drws = 0 To NTotalFemales - 1
            ' A male can be drawn for several females, and some males get none.
            Mates(drws) = RandomNumbers.RandomNumberDistribution(ps)
        Next

        ReDim OffspringDams(0 To mmNOffspring - 1)
        ReDim OffspringSires(0 To mmNOffspring - 1)
        ReDim OffspringDamStocks(0 To mmNOffspring - 1)
        ReDim OffspringSireStocks(0 To mmNOffspring - 1)
        ReDim RSMales(0 To mmNMalesSampled)
        ReDim RSFemales(0 To mmNFemalesSampled)
        ReDim mOffspringIDs(0 To mmNOffspring - 1)


        For offs = 0 To mmNOffspring - 1
            'pick a random dam, weighted by fitness
            Dam = RandomNumbers.RandomNumberDistribution(pd)
            If Dam <= (mmNFemalesSampled - 1) Then
                DamName = "F" & (Dam + 1)
            Else
                DamName = "Unk"
            End If

            'the sire is the mate of the dam
            Sire = Mates(Dam)
            If Sire <= (mmNMalesSampled - 1) Then
                SireName = "M" & (Sire + 1)
            Else
                SireName = "Unk"
            End If

            'IndividualID starts at zero
            If Dam > (mmNFemalesSampled - 1) Then Dam = mmNFemalesSampled 'Unk
            ' Every unsampled parent collapses onto the one unknown index.
            If Sire > (mmNMalesSampled - 1) Then Sire = mmNMalesSampled 'Unk

            OffspringDams(offs) = Dam
            OffspringSires(offs) = Sire

            ' Example: "7__F3xUnk" for offspring 7.
            mOffspringIDs(offs) = offs + 1 & "__" & DamName & "x" & SireName

            'counter for total number of offspring produced
            RSMales(Sire) = RSMales(Sire) + 1
            RSFemales(Dam) = RSFemales(Dam) + 1
        Next offs

        For Dam = 0 To mmNFemalesSampled
            RSFemales(Dam) = RSFemales(Dam) / mmNOffspring
        Next Dam

        For Sire = 0 To mmNMalesSampled
            RSMales(Sire) = RSMales(Sire) / mmNOffspring
        Next Sire


        With Me
            .mNStocks = 1
            .NAdultMalesSampled = mmNMalesSampled
            .NAdultFemalesSampled = mmNFemalesSampled
            .mNOffspring = mmNOffspring
            .MaxNMalesPerStock = mmNFemalesSampled
            .MaxNFemalesPerStock = mmNFemalesSampled
            .mNOffspring = mmNOffspring
            ' Turns on the leading missing-parent parameter in
            ' LogLikelihoodFitnessModel_Females.
            .blnMissingParents = True
            .Simulated = True
        End With

        ' As in an opened file, every pair may mate until a MATING file says otherwise.
        ReDim MatingArray(0 To mmNFemalesSampled, 0 To mmNMalesSampled)
        For Dam = 0 To mmNFemalesSampled
            For Sire = 0 To mmNMalesSampled
                MatingArray(Dam, Sire) = True
            Next
        Next

    End Sub
    ''' <summary>
    ''' Converts a stock and a within-stock position into one index, in stock order. Example: 10
    ''' males in each of 3 stocks, stock 2, position 4 gives 24. NMalesPerStock must be filled
    ''' for every stock before this one.
    ''' </summary>
    Public Function MaleIndex(ByVal stock As Integer, ByVal ind As Integer) As Integer
        'returns the number that corresponds to the number of total adults (males and females), given a male of a stock

        Dim count As Integer
        Dim i As Integer

        For i = 0 To stock - 1
            count = count + NMalesPerStock(i)
        Next

        MaleIndex = count + ind
    End Function
    ''' <summary>
    ''' Same conversion for females, using NFemalesPerStock.
    ''' </summary>
    Public Function FemaleIndex(ByVal stock As Integer, ByVal ind As Integer) As Integer
        'returns the number that corresponds to the number of total adults (males and females), given a female j of a stock

        Dim count As Integer
        Dim i As Integer

        For i = 0 To stock - 1
            count = count + NFemalesPerStock(i)
        Next

        FemaleIndex = count + ind
    End Function
    ''' <summary>
    ''' Draws adult genotypes from the allele pools of a GENEPOP file, then offspring genotypes
    ''' from the simulated parents. A parentage simulation must run first, to set the adult
    ''' counts, the offspring count, OffspringDams and OffspringSires. Females draw from sample
    ''' 0. Males draw from sample 1 when the file has more than one sample, otherwise from
    ''' sample 0. Returns False after a message when there are more than three samples.
    ''' </summary>
    Public Function SimulateGenotypesOfAdults_GENEPOP(ByVal GENEPOP As kalinowski_library.CGENEPOPGenotypes) As Boolean
        'creates genotypes given a GENEPOP file
        'population 3 is the adult population, 1 offspring population
        'adult females sampled corresponds to the number in population 1
        'offspring population corresponds to 2
        If GENEPOP.NPops > 3 Then
            MessageBox.Show("This simulation simulates genotypes from a GENEPOP file, having 1, 2, or 3 populations. This file appears to have " & GENEPOP.NPops & " populations.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Function
        End If

        With Me
            .mNLoci = GENEPOP.NLoci
            .mLocusIDs = GENEPOP.LocusIDs
            .mNAlleles = GENEPOP.NAlleles
            .mMaxNAlleles = GENEPOP.MaxNAlleles
            .AlleleIDs = GENEPOP.AlleleIDs
            .ID = "Genotypes simulated from " & GENEPOP.FileName
        End With

        Dim inda As Integer
        Dim locusa As Integer
        Dim indc As Integer
        Dim locusc As Integer
        Dim pop As Integer

        'creates mFemaleIDS and GenotypesFemale prototypes
        ReDim mFemaleIDS(NAdultFemalesSampled)
        ReDim mGenotypesFemales(0 To NAdultFemalesSampled - 1, 0 To mNLoci - 1, 0 To 1)
        For inda = 0 To NAdultFemalesSampled - 1
            mFemaleIDS(inda) = "F" & (inda + 1)
            For locusa = 0 To mNLoci - 1
                GenotypesFemales(inda, locusa, 0) = GENEPOP.RandomlySelectedAllele(0, locusa)
                GenotypesFemales(inda, locusa, 1) = GENEPOP.RandomlySelectedAllele(0, locusa)
            Next locusa
        Next inda
        mFemaleIDS(NAdultFemalesSampled) = "Unk"

        ReDim mMaleIDs(NAdultMalesSampled)
        ReDim mGenotypesMales(0 To NAdultMalesSampled - 1, 0 To mNLoci - 1, 0 To 1)
        For indc = 0 To NAdultMalesSampled - 1
            mMaleIDs(indc) = "M" & (indc + 1)
            For locusc = 0 To mNLoci - 1
                If GENEPOP.NPops = 1 Then
                    GenotypesMales(indc, locusc, 0) = GENEPOP.RandomlySelectedAllele(0, locusc)
                    GenotypesMales(indc, locusc, 1) = GENEPOP.RandomlySelectedAllele(0, locusc)
                Else
                    GenotypesMales(indc, locusc, 0) = GENEPOP.RandomlySelectedAllele(1, locusc)
                    GenotypesMales(indc, locusc, 1) = GENEPOP.RandomlySelectedAllele(1, locusc)
                End If
            Next locusc
        Next indc
        mMaleIDs(NAdultMalesSampled) = "Unk"

        Dim indexSire As Integer
        Dim indexDam As Integer
        Dim offs As Integer
        Dim a As Integer

        ReDim GenotypesOffspring(0 To mNOffspring - 1, 0 To mNLoci - 1, 0 To 1)
        For offs = 0 To mNOffspring - 1
            indexDam = OffspringDams(offs)
            indexSire = OffspringSires(offs)
            If indexDam < NAdultFemalesSampled Then
                For a = 0 To NLoci - 1
                    ' Allele slot 0 comes from the dam, one of her two alleles at random; slot
                    ' 1 comes from the sire.
                    GenotypesOffspring(offs, a, 0) = GenotypesFemales(indexDam, a, RandomNumbers.Random01)
                Next 'a
            Else
                ' An unknown dam's allele is drawn from sample 0.
                pop = 0
                For a = 0 To NLoci - 1
                    GenotypesOffspring(offs, a, 0) = GENEPOP.RandomlySelectedAllele(pop, a)
                Next a
            End If
            If indexSire < NAdultMalesSampled Then
                For a = 0 To NLoci - 1
                    GenotypesOffspring(offs, a, 1) = GenotypesMales(indexSire, a, RandomNumbers.Random01)
                Next 'a
            Else
                ' An unknown sire's allele comes from the males' sample when the file has one.
                If GENEPOP.NPops > 1 Then
                    pop = 1
                Else
                    pop = 0
                End If
                For a = 0 To NLoci - 1
                    GenotypesOffspring(offs, a, 1) = GENEPOP.RandomlySelectedAllele(pop, a)
                Next 'a

            End If
        Next

        Return True
    End Function
    ''' <summary>
    ''' Fractional-assignment estimate using EM over separate dam weights FofK and sire weights
    ''' MofK. Each offspring's posterior is split over all sampled pairs; the weights are then
    ''' summed by stock and scaled to stock 0. Unknown parents are not included. Requires
    ''' FemaleStockIDs and MaleStockIDs, and at least one pair with nonzero likelihood for each
    ''' offspring.
    ''' </summary>
    Public Function EstimateRelativeFitness_FractionalAssignment() As Double()


        'The relative fitness of the parent stocks is calculated
        'based on the "fractional assignment" approach (DeBarba et al. 2005)

        'the stock with the most females is assumed to have a fitness of 1

        Dim w() As Double

        'used for calculating the expectation-maximation algorithm
        Dim UijkNew(,,) As Double
        ReDim UijkNew(0 To NAdultFemalesSampled - 1, 0 To NAdultMalesSampled - 1, 0 To NOffspring - 1)
        Dim Posterior(,,) As Double
        ReDim Posterior(0 To NAdultFemalesSampled - 1, 0 To NAdultMalesSampled - 1, 0 To NOffspring - 1)

        Dim FemaleSum As Double
        Dim MaleSum As Double

        Dim FofK() As Double
        Dim MofK() As Double


        ReDim MofK(0 To NAdultMalesSampled - 1)
        ReDim FofK(0 To NAdultFemalesSampled - 1)
        ReDim w(0 To NStocks - 1)

        Dim Mg1 As Integer
        Dim Mg2 As Integer
        Dim Fg1 As Integer
        Dim Fg2 As Integer
        Dim Offa As Integer
        Dim Offb As Integer

        Dim SumAllLikelihood As Double  'used to normalize the likelihood of each male

        'used to test for convergence
        Dim TempMw As Double

        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim locus As Integer
        Dim iterations As Integer

        For j = 0 To NAdultFemalesSampled - 1
            For k = 0 To NAdultMalesSampled - 1
                For i = 0 To NOffspring - 1  'set-up the numerator
                    UijkNew(j, k, i) = 1
                    For locus = 0 To NLoci - 1 'for this parentage triplet, include the probability of occurrence for each locus
                        Fg1 = GenotypesFemales(j, locus, 0)
                        Fg2 = GenotypesFemales(j, locus, 1)
                        Mg1 = GenotypesMales(k, locus, 0)
                        Mg2 = GenotypesMales(k, locus, 1)
                        Offa = GenotypesOffspring(i, locus, 0)
                        Offb = GenotypesOffspring(i, locus, 1)

                        UijkNew(j, k, i) = UijkNew(j, k, i) * RelatednessCalculations.TransmissionProbability(Fg1, Fg2, Mg1, Mg2, Offa, Offb)
                    Next locus

                Next 'i

            Next k
        Next j

        For j = 0 To NAdultFemalesSampled - 1 'set-up the denominator
            ' Starts with equal weights of 1 / N for each sex.
            FofK(j) = 1 / NAdultFemalesSampled
        Next j
        For k = 0 To NAdultMalesSampled - 1
            MofK(k) = 1 / NAdultMalesSampled
        Next k
        'use the Expectation-maximization algorithm to iteratively calculate likelihoods using the new likelihoods
        Do  'loops until converged
            iterations = iterations + 1
            For i = 0 To NOffspring - 1
                SumAllLikelihood = 0

                For j = 0 To NAdultFemalesSampled - 1
                    For k = 0 To NAdultMalesSampled - 1
                        SumAllLikelihood = SumAllLikelihood + FofK(j) * MofK(k) * UijkNew(j, k, i)
                    Next k
                Next j 'SumAllLikelihood() is used as the denominator for individual i normalizes the likelihoods
                ' of each possible pair of parents
                For j = 0 To NAdultFemalesSampled - 1
                    For k = 0 To NAdultMalesSampled - 1
                        ' Posterior of pair (j, k) for offspring i. Across all pairs these sum
                        ' to 1 for every offspring.
                        Posterior(j, k, i) = FofK(j) * MofK(k) * UijkNew(j, k, i) / SumAllLikelihood
                    Next k
                Next j
            Next i

            'the average likelihood of each dam n is calculated, using Posterior()
            TempMw = 0

            For j = 0 To NAdultFemalesSampled - 1
                FemaleSum = FofK(j)
                FofK(j) = 0
                For k = 0 To NAdultMalesSampled - 1 'looks for the next value of Fj and Mj
                    For i = 0 To NOffspring - 1
                        FofK(j) = FofK(j) + Posterior(j, k, i)
                    Next i
                Next k

                ' Average posterior over offspring. The dam weights therefore sum to 1, as do
                ' the sire weights.
                FofK(j) = FofK(j) / NOffspring

                ' TempMw adds up the absolute change of every dam and sire weight, and the
                ' loop runs while this total exceeds 0.01.
                TempMw = TempMw + Math.Abs(FemaleSum - FofK(j))
            Next
            For k = 0 To NAdultMalesSampled - 1
                MaleSum = MofK(k)
                MofK(k) = 0
                For j = 0 To NAdultFemalesSampled - 1
                    For i = 0 To NOffspring - 1
                        MofK(k) = MofK(k) + Posterior(j, k, i)
                    Next i
                Next j
                MofK(k) = MofK(k) / NOffspring
                TempMw = TempMw + Math.Abs(MaleSum - MofK(k))
            Next

        Loop While TempMw > 0.01   'keep going if the difference of likelihoods is greater than this

        'sums the number of males and females of a stock

        Dim DamStock As Integer
        Dim SireStock As Integer

        For j = 0 To NAdultFemalesSampled - 1
            'calculates the stock-specific likelihoods
            DamStock = FemaleStockIDs(j)
            'calculates the average likelihood of each female
            w(DamStock) = w(DamStock) + FofK(j)
        Next

        For j = 0 To NAdultMalesSampled - 1
            'calculates the average likelihood of each Male
            SireStock = MaleStockIDs(j)
            w(SireStock) = w(SireStock) + MofK(j)
        Next
        ' w(0) is saved before being set to 1, because it is the divisor for the other stocks.
        TempMw = w(0)
        w(0) = 1
        For i = 1 To NStocks - 1  'renormalize
            w(i) = w(i) / TempMw
        Next i

        Return w

    End Function

    ''' <summary>
    ''' Flattens the (F+1) x (M+1) matrix, unknown row and column included, into three parallel
    ''' lists. All three are reordered by the index HeapSortIndex returns for R_Families, so
    ''' each position still names the dam, sire and value of one pair. Example: 2 females and 3
    ''' males give 3 x 4 = 12 entries.
    ''' </summary>
    Sub SortRSIntoList(ByRef r(,) As Double, ByRef R_Families() As Double, ByRef Males_Families() As Integer, ByRef Females_Families() As Integer)
        'sorts by using an Index. not original order
        'converts from a two-dimensional array into a one-dimensional list of form R(Pair_index_listed_by_heapsort)=rij()

        Dim index As Integer
        Dim i As Integer
        Dim j As Integer

        'used for the HeapSortIndex() function
        Dim intIndex() As Integer
        'Used as a temporary array to sort the krs()
        Dim tempKRS() As Double

        ReDim R_Families(0 To (NAdultMalesSampled + 1) * (NAdultFemalesSampled + 1) - 1)
        ReDim Males_Families(0 To (NAdultMalesSampled + 1) * (NAdultFemalesSampled + 1) - 1)
        ReDim Females_Families(0 To (NAdultMalesSampled + 1) * (NAdultFemalesSampled + 1) - 1)

        'index = number of families

        '    index = number that specifies family in the list
        '    k-index = index that specifies the row
        '    m-index =     "          "        " column
        '
        'Form Look-up Table of families and r(k,l)
        '(Puts rkl and the parents of r(k,l) in a list)

        index = 0
        For i = 0 To NAdultFemalesSampled
            For j = 0 To NAdultMalesSampled
                'family takes values of 1 to (K+1)*(L+1)
                R_Families(index) = r(i, j)
                Females_Families(index) = i
                Males_Families(index) = j
                index = index + 1
            Next
        Next

        intIndex = HeapSortIndex(R_Families, True)

        'the following code is for the sorting of the
        'the arrays Males_Families() and Females_Families() based on rfamily()
        'this is necessary because these arrays are initially sorted based on index, but
        'R_Families is not

        ReDim tempKRS(0 To R_Families.Length - 1)
        ' The copy is needed because R_Families is overwritten in place while its original
        ' order is still being read.
        System.Array.Copy(R_Families, tempKRS, R_Families.Length)
        For i = 0 To (NAdultMalesSampled + 1) * (NAdultFemalesSampled + 1) - 1
            R_Families(i) = tempKRS(intIndex(i))
        Next

        'for the females element
        System.Array.Copy(Females_Families, tempKRS, Females_Families.Length)
        ' tempKRS is reused for the integer lists. The values are whole numbers and come back
        ' unchanged.
        For i = 0 To (NAdultMalesSampled + 1) * (NAdultFemalesSampled + 1) - 1
            Females_Families(i) = tempKRS(intIndex(i))
        Next
        System.Array.Copy(Males_Families, tempKRS, Males_Families.Length)
        For i = 0 To (NAdultMalesSampled + 1) * (NAdultFemalesSampled + 1) - 1
            Males_Families(i) = tempKRS(intIndex(i))
        Next

    End Sub
    ''' <summary>
    ''' Row and column sums of r, including the unknown parent. rfemales(i) totals dam i over
    ''' all sires, and rmales(j) totals sire j over all dams. Both arrays are freshly sized, so
    ''' they start at 0. If r sums to 1, each result also sums to 1.
    ''' </summary>
    Public Sub CalculateIndRS(ByRef r(,) As Double, ByRef rfemales() As Double, ByRef rmales() As Double)

        'used to record the maximsize likelihood estimate of the relative reproductive success for calculating the Effective population
        'size under this selection regime
        'Calculates r+j and rk+, where r+j is the relative reproductive success of the jth dam, and
        '    rk+ is the relative reproductive success of the kth male.
        'this assumes that no mate selection occurs.
        ReDim rfemales(0 To NAdultFemalesSampled)
        ReDim rmales(0 To NAdultMalesSampled)

        Dim i As Integer
        Dim j As Integer

        For i = 0 To NAdultFemalesSampled
            For j = 0 To NAdultMalesSampled
                rfemales(i) = rfemales(i) + r(i, j)
                rmales(j) = rmales(j) + r(i, j)
            Next
        Next
    End Sub
    ''' <summary>
    ''' Equal weight on every allowed pair, unknown row and column included. Example: 3 females
    ''' and 2 males with every pair allowed give 4 x 3 = 12 cells of 1/12 each. With no allowed
    ''' pair, the matrix stays all 0. MatingArray must be set.
    ''' </summary>
    Public Function ReproductiveSuccess_StartingValues() As Double(,)

        Dim R(,) As Double
        Dim NumMatedFemales As Integer
        Dim NMatedMales As Integer
        Dim TotalMatedParents As Integer
        Dim i As Integer
        Dim j As Integer
        ReDim R(0 To NAdultFemalesSampled, 0 To NAdultMalesSampled)

        For i = 0 To NAdultFemalesSampled
            For j = 0 To NAdultMalesSampled
                If MatingArray(i, j) = True Then
                    TotalMatedParents = TotalMatedParents + 1
                End If
            Next
        Next

        For i = 0 To NAdultFemalesSampled
            For j = 0 To NAdultMalesSampled
                If MatingArray(i, j) = True Then
                    R(i, j) = 1 / TotalMatedParents
                End If
            Next
        Next

        Return R

    End Function
    ''' <summary>
    ''' Expectation-maximization over the matrix R(dam, sire), including the unknown-parent row
    ''' and column. In each round, w(m) is the total likelihood of offspring m under the current
    ''' R. Each pair then receives its posterior share R*T/w of every offspring, averaged over
    ''' all offspring. Starting from an R that sums to 1, every round keeps the sum at 1. A pair
    ''' with R = 0, such as one not allowed by MatingArray, stays at 0. Each offspring needs at
    ''' least one pair with R*T above 0, because w(m) is used as a divisor.
    ''' </summary>
    Public Sub EstimateReproductiveSuccess_ML_MissingParents(ByVal T(,,) As Double, ByRef R(,) As Double, Optional ByRef lblDelta As Label = Nothing)
        'follows from the expectation-maximization algorithm presented in DeBarba et al. 2005



        'Input Data:
        'The array T(i,j,k), which corresponds to the probability of offspring k given the
        'j and i is supplied

        'Output data:
        'the maximum Likelihood relative reproductive success of the i^th female and
        'j^th male is supplied in R(i,j)

        Dim iterations As Integer
        Dim r_temp(,) As Double
        ReDim r_temp(0 To NAdultFemalesSampled, 0 To NAdultMalesSampled)
        Dim w(0 To NOffspring - 1) As Double

        ' Starts with equal weight on every allowed pair, so MatingArray must already be set.
        R = ReproductiveSuccess_StartingValues()

        Dim i As Integer, j As Integer, k As Integer, m As Integer
        Dim delta As Double

        Do
            iterations = iterations + 1

            'w is the relative fitness of the kth offspring, given the parents
            For m = 0 To NOffspring - 1
                w(m) = 0
                For i = 0 To NAdultFemalesSampled
                    For j = 0 To NAdultMalesSampled
                        w(m) += R(i, j) * T(i, j, m)
                    Next
                Next
                ' w(m) is a weighted average of T values with weights summing to 1. It
                ' therefore lies in [0, 1] whenever they do, and a value outside that range
                ' raises error 9999.
                If w(m) < 0 Then Err.Raise(9999)
                If w(m) > 1 Then Err.Raise(9999)
            Next

            delta = 0
            For k = 0 To NOffspring - 1
                For i = 0 To NAdultFemalesSampled
                    For j = 0 To NAdultMalesSampled
                        'gives the female ID and the male ID
                        r_temp(i, j) += R(i, j) * T(i, j, k) / w(k)
                    Next
                Next
            Next

            For i = 0 To NAdultFemalesSampled
                For j = 0 To NAdultMalesSampled 'add the denominator (total number of offspring) and calculate the difference between
                    ' Dividing by NOffspring turns the summed posterior shares into the new R.
                    ' Example: a pair that takes 0.5 of one offspring and all of another,
                    ' among 10 offspring, gets 1.5 / 10 = 0.15.
                    r_temp(i, j) /= NOffspring
                    delta = delta + Math.Abs(r_temp(i, j) - R(i, j))
                Next
            Next

            For i = 0 To NAdultFemalesSampled
                For j = 0 To NAdultMalesSampled
                    R(i, j) = r_temp(i, j)
                    ' r_temp is accumulated with +=, so it must be zeroed before the next
                    ' round.
                    r_temp(i, j) = 0
                Next
            Next
            ' Stops when the total absolute change over all cells is exactly 0. Otherwise the
            ' loop condition stops it once the change is at most 1e-6.
            If delta = 0 Then Exit Do

            If Not lblDelta Is Nothing Then
                lblDelta.Text = "Estimating reproductive success. Delta = " & Format(delta, "0.000000")
                lblDelta.Update()
            End If

        Loop While delta > 0.000001

    End Sub

    ''' <summary>
    ''' For each offspring, male l's share is the sum over dams (unknown dam included) of r·T,
    ''' divided by the offspring's total likelihood. The male with the largest share is chosen,
    ''' and ties keep the lower index. The index NAdultMalesSampled means an unsampled sire. If
    ''' the total is 0, every share is NaN, and the estimate stays at male 0 with confidence 0.
    ''' </summary>
    Public Sub EstimatePaternity(ByVal T(,,) As Double, ByVal r(,) As Double, ByRef FathersEst() As Int32, ByRef Confidence() As Double)

        ReDim FathersEst(0 To NOffspring - 1)
        ReDim Confidence(0 To NOffspring - 1)

        Dim PofAji(,) As Double
        ReDim PofAji(0 To NOffspring - 1, 0 To NAdultMalesSampled)

        Dim stock As Integer
        Dim temp As Double
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim l As Integer

        For i = 0 To NOffspring - 1
            temp = 0
            For j = 0 To NAdultFemalesSampled
                For k = 0 To NAdultMalesSampled
                    temp += r(j, k) * T(j, k, i)
                Next
            Next
            For l = 0 To NAdultMalesSampled
                For j = 0 To NAdultFemalesSampled
                    PofAji(i, l) += r(j, l) * T(j, l, i)
                Next j
                PofAji(i, l) = PofAji(i, l) / temp

                ' Confidence starts at 0, so a male with a zero share never replaces the
                ' default.
                If PofAji(i, l) > Confidence(i) Then
                    Confidence(i) = PofAji(i, l)
                    FathersEst(i) = l
                End If
            Next
        Next i

    End Sub
    ''' <summary>
    ''' Same as EstimatePaternity with the roles of dam and sire swapped. The index
    ''' NAdultFemalesSampled means an unsampled dam.
    ''' </summary>
    Public Sub EstimateMaternity(ByVal T(,,) As Double, ByVal r(,) As Double, ByRef MothersEst() As Int32, ByRef Confidence() As Double)

        ReDim MothersEst(0 To NOffspring - 1)
        ReDim Confidence(0 To NOffspring - 1)

        Dim PofAji(,) As Double
        ReDim PofAji(0 To NOffspring - 1, 0 To NAdultFemalesSampled)

        Dim stock As Integer
        Dim temp As Double
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim l As Integer

        For i = 0 To NOffspring - 1
            temp = 0
            For j = 0 To NAdultFemalesSampled
                For k = 0 To NAdultMalesSampled
                    temp += r(j, k) * T(j, k, i)
                Next
            Next
            For l = 0 To NAdultFemalesSampled
                For j = 0 To NAdultMalesSampled
                    PofAji(i, l) += r(l, j) * T(l, j, i)
                Next j
                PofAji(i, l) = PofAji(i, l) / temp

                If PofAji(i, l) > Confidence(i) Then
                    Confidence(i) = PofAji(i, l)
                    MothersEst(i) = l
                End If
            Next
        Next i

    End Sub
    ''' <summary>
    ''' Fills T(dam, sire, offspring) with the probability of each offspring's genotypes given a
    ''' candidate pair. This covers every pair, including the unsampled-parent index N on either
    ''' side. There are four passes: both parents sampled, dam sampled with sire unknown, sire
    ''' sampled with dam unknown, and both unknown. A pair ruled out by MatingArray gets 0 in
    ''' every pass. When e1 + e2 is above 0 the error model is used; with both at 0, the exact
    ''' transmission and Hardy-Weinberg probabilities are used.
    ''' </summary>
    Public Sub CalculateTransitionProbabilities_WangErrors(ByVal e1 As Double, ByVal e2 As Double, ByRef T(,,) As Double, Optional ByRef PBar As ProgressBar = Nothing, Optional ByRef RSForm As Form = Nothing)


        Dim matingsPossible As Integer = NAdultFemalesSampled
        Dim matingsPossible_M As Integer = NAdultMalesSampled

        Try
            ' The array holds (NAdultFemalesSampled+1) x (NAdultMalesSampled+1) x NOffspring
            ' doubles. For example, 100 females, 100 males and 1000 offspring need about 81.6
            ' MB. A failed allocation shows a message, and End then stops the whole
            ' application, not only this call.
            ReDim T(0 To NAdultFemalesSampled, 0 To NAdultMalesSampled, 0 To NOffspring - 1)
        Catch
            MessageBox.Show("Out of memory!")
            End
        End Try

        'calculates the Likelihood of a transition_matrix P for each mating pair for all families
        Dim A As Integer
        Dim B As Integer
        Dim pAi As Double
        Dim pAj As Double
        Dim pAm As Double
        Dim pAn As Double
        Dim pAk As Double
        Dim pAl As Double

        Dim i As Integer, j As Integer
        Dim k As Integer, m As Integer, q As Integer
        Dim LocusIndex As Integer 'LocusIndex is used to keep track of loci that are not scored
        Dim loctemp As Double

        If Not PBar Is Nothing Then
            PBar.Minimum = 0
            PBar.Maximum = (NAdultFemalesSampled + 1) * (NAdultMalesSampled + 1)
            PBar.Update()
            RSForm.Update()
        End If

        ' Without a mating file every pair is allowed, including pairs with one or both
        ' parents unknown. The array is kept on the object, so later calls see the same
        ' allowed pairs.
        If MatingArray Is Nothing Then
            ReDim MatingArray(0 To NAdultFemalesSampled, 0 To NAdultMalesSampled)
            For q = 0 To NAdultFemalesSampled
                For k = 0 To NAdultMalesSampled
                    'sets all stock-female pairs as possible
                    MatingArray(q, k) = True
                Next k
            Next q
        End If

        ' These loops stop at N-1 on both sides. The unknown-parent row and column are filled
        ' by the three passes below.
        For q = 0 To NAdultFemalesSampled - 1
            For k = 0 To NAdultMalesSampled - 1
                For m = 0 To NOffspring - 1
                    'set the likelihood to zero if the stock-female cannot possibly mate with the stock-male
                    If MatingArray(q, k) = False Then
                        T(q, k, m) = 0
                    Else
                        T(q, k, m) = 1

                        ' An adult whose ID equals the offspring's ID is the same individual,
                        ' so it cannot be that offspring's parent.
                        If MaleIDs(k) = OffspringIDs(m) Then
                            T(q, k, m) = 0
                        ElseIf FemaleIDs(q) = OffspringIDs(m) Then
                            T(q, k, m) = 0
                        Else

                            LocusIndex = 0
                            For i = 0 To NLoci - 1
                                Dim locStates As Integer = mNAlleles(i)

                                'each row is used to represent a locus
                                'skip to the next locus if the female has not been amplified
                                A = mGenotypesFemales(q, i, 0)
                                ' Any -1 allele in the dam, sire or offspring drops the whole
                                ' locus for this triplet. A dropped locus is not counted in
                                ' LocusIndex.
                                If A = -1 Then GoTo next_locus  'the locus has not been amplified. if either allele is a -1, then the locus has not been amplified
                                B = mGenotypesFemales(q, i, 1)
                                If B = -1 Then GoTo next_locus

                                'skip this locus if a parent has not been amplified
                                If GenotypesMales(k, i, 0) = -1 Then GoTo next_locus
                                If GenotypesMales(k, i, 1) = -1 Then GoTo next_locus
                                If GenotypesOffspring(m, i, 0) = -1 Then GoTo next_locus
                                If GenotypesOffspring(m, i, 1) = -1 Then GoTo next_locus

                                LocusIndex = LocusIndex + 1
                                pAi = AlleleFrequenciesRM(i, A)
                                pAj = AlleleFrequenciesRM(i, B)
                                pAm = AlleleFrequenciesRM(i, GenotypesMales(k, i, 0))
                                pAn = AlleleFrequenciesRM(i, GenotypesMales(k, i, 1))
                                pAk = AlleleFrequenciesRM(i, GenotypesOffspring(m, i, 0))
                                pAl = AlleleFrequenciesRM(i, GenotypesOffspring(m, i, 1))

                                If e1 + e2 > 0 Then
                                    'calculate the probability of genotypes A and B transmitting genotypes G and H
                                    loctemp = TransmissionProbability_WangErrors(A, B, GenotypesMales(k, i, 0), GenotypesMales(k, i, 1), GenotypesOffspring(m, i, 0), GenotypesOffspring(m, i, 1), pAi, _
                                        pAj, pAm, pAn, pAk, pAl, e1, e2, locStates)
                                Else
                                    loctemp = RelatednessCalculations.TransmissionProbability(A, B, mGenotypesMales(k, i, 0), mGenotypesMales(k, i, 1), GenotypesOffspring(m, i, 0), GenotypesOffspring(m, i, 1))
                                End If

                                ' One locus with probability 0 excludes the pair, so the
                                ' remaining loci are not evaluated.
                                If loctemp = 0 Then
                                    'go to the next pair of parents
                                    T(q, k, m) = 0
                                    Exit For
                                Else
                                    'normal procedure. Multiply the probabilities of Offspring m resulting from mating pair q,k, for
                                    'this locus, i, with the probabilities resulting from other loci
                                    T(q, k, m) = T(q, k, m) * loctemp
                                End If
next_locus:
                            Next i

                            '5-10-06 changed. the reproductive success was found to be too low
                            'RS is lower when reproductive success is split across unsampled alleles.
                            If LocusIndex < NLoci Then
                                ' Rescales a product over LocusIndex scored loci to NLoci
                                ' loci, so triplets with missing data stay comparable with
                                ' fully scored ones. Example: with 10 loci, 8 scored and a
                                ' product of 1e-6, the result is (1e-6)^(10/8), about 3.2e-8.
                                ' A product of 0 stays 0.
                                T(q, k, m) = T(q, k, m) ^ (NLoci / LocusIndex)
                            End If

                            'displays a progress bar
                            Application.DoEvents()
                        End If
                    End If   'MatingArray(q,k) = false
                Next m
                If Not PBar Is Nothing Then
                    PBar.Increment(1)
                    RSForm.Update()
                End If
            Next k
        Next q

        'for each offspring, calculate the transition probabilities for when the dam is known but the sire is unknown
        'this corresponds to sq(m) = 1.

        For q = 0 To NAdultFemalesSampled - 1
            'calculate transition probabilities for unknown father given dam of known genotype
            'sq(m) = 0

            k = NAdultMalesSampled
            ' Column N is the unknown sire. The paternal side comes from allele frequencies
            ' instead of a genotype, and only the dam and offspring need scored alleles.
            For m = 0 To NOffspring - 1
                'set the likelihood to zero if the stock-female cannot possibly mate with the stock-male
                If MatingArray(q, k) = False Then
                    T(q, k, m) = 0
                Else
                    T(q, k, m) = 1

                    'set the female contribution at this locus
                    'calculate the likelihood due to the male at this locus
                    LocusIndex = 0
                    For i = 0 To NLoci - 1
                        Dim locStates As Integer = mNAlleles(i)
                        'each row is used to represent a locus
                        'skip to the next locus if the female has not been amplified
                        A = mGenotypesFemales(q, i, 0)
                        If A = -1 Then GoTo female_next_locus  'the locus has not been amplified. if either allele is a -1, then the locus has not been amplified
                        B = mGenotypesFemales(q, i, 1)
                        If B = -1 Then GoTo female_next_locus

                        'skip this locus if a parent has not been amplified
                        If GenotypesOffspring(m, i, 0) = -1 Then GoTo female_next_locus
                        If GenotypesOffspring(m, i, 1) = -1 Then GoTo female_next_locus

                        LocusIndex = LocusIndex + 1
                        pAi = AlleleFrequenciesRM(i, A)
                        pAj = AlleleFrequenciesRM(i, B)
                        pAk = AlleleFrequenciesRM(i, GenotypesOffspring(m, i, 0))
                        pAl = AlleleFrequenciesRM(i, GenotypesOffspring(m, i, 1))

                        If e1 + e2 > 0 Then
                            'calculate the probability of genotypes A and B transmitting genotype A_k (the male) and genotype A_l(the offspring)
                            loctemp = TransmissionProbability_OneParentUnknown_WangErrors(A, B, GenotypesOffspring(m, i, 0), GenotypesOffspring(m, i, 1), pAi, pAj, pAk, pAl, e1, e2, locStates)
                        Else
                            loctemp = RelatednessCalculations.TransmissionProbability_OneParentUnknown(A, B, GenotypesOffspring(m, i, 0), GenotypesOffspring(m, i, 1), pAk, pAl)
                        End If

                        If loctemp = 0 Then
                            'go to the next pair of parents
                            T(q, k, m) = 0
                            Exit For
                        Else
                            'normal procedure. Multiply the probabilities of Offspring m resulting from mating pair q,k, for
                            'this locus, i, with the probabilities resulting from other loci
                            T(q, k, m) = T(q, k, m) * loctemp
                        End If
female_next_locus:
                    Next i

                    If LocusIndex < NLoci Then
                        T(q, k, m) = T(q, k, m) ^ (NLoci / LocusIndex)
                    End If

                    'shows the progress bar
                    Application.DoEvents()
                End If
            Next m
            If Not PBar Is Nothing Then
                PBar.Increment(1)
                RSForm.Update()
                Application.DoEvents()
            End If
        Next q

        'for each offspring, calculate the transition probabilities for when the dam is unknown and the sire is known

        For k = 0 To NAdultMalesSampled - 1
            'calculate transition probabilities for unknown mother given known father of known genotype

            q = NAdultFemalesSampled
            ' Row N is the unknown dam. The same calculation is made with the sire's genotype
            ' in place of the dam's.
            For m = 0 To NOffspring - 1

                'set the likelihood to zero if the stock-female cannot possibly mate with the stock-male
                If MatingArray(q, k) = False Then
                    T(q, k, m) = 0
                Else
                    T(q, k, m) = 1

                    'calculate the likelihood due to the male at this locus
                    LocusIndex = 0
                    For i = 0 To NLoci - 1
                        Dim locStates As Integer = mNAlleles(i)
                        'each row is used to represent a locus
                        'skip to the next locus if the male has not been amplified
                        A = mGenotypesMales(k, i, 0)
                        If A = -1 Then GoTo male_next_locus  'the locus has not been amplified. if either allele is a -1, then the locus has not been amplified
                        B = mGenotypesMales(k, i, 1)
                        If B = -1 Then GoTo male_next_locus

                        'skip this locus if a parent has not been amplified
                        If GenotypesOffspring(m, i, 0) = -1 Then GoTo male_next_locus
                        If GenotypesOffspring(m, i, 1) = -1 Then GoTo male_next_locus

                        LocusIndex = LocusIndex + 1
                        pAm = AlleleFrequenciesRM(i, A)
                        pAn = AlleleFrequenciesRM(i, B)
                        pAk = AlleleFrequenciesRM(i, GenotypesOffspring(m, i, 0))
                        pAl = AlleleFrequenciesRM(i, GenotypesOffspring(m, i, 1))

                        If e1 + e2 > 0 Then
                            'calculate the probability of genotypes A and B transmitting genotypes A_j (the dam) and A_l(the offspring)
                            loctemp = TransmissionProbability_OneParentUnknown_WangErrors(A, B, GenotypesOffspring(m, i, 0), GenotypesOffspring(m, i, 1), pAm, pAn, pAk, pAl, e1, e2, locStates)
                        Else
                            loctemp = RelatednessCalculations.TransmissionProbability_OneParentUnknown(A, B, GenotypesOffspring(m, i, 0), GenotypesOffspring(m, i, 1), pAk, pAl)
                        End If

                        If loctemp = 0 Then
                            'go to the next pair of parents
                            T(q, k, m) = 0
                            Exit For
                        Else
                            'normal procedure. Multiply the probabilities of Offspring m resulting from mating pair q,k, for
                            'this locus, i, with the probabilities resulting from other loci
                            T(q, k, m) = T(q, k, m) * loctemp
                        End If
male_next_locus:
                    Next i

                    If LocusIndex < NLoci Then
                        T(q, k, m) = T(q, k, m) ^ (NLoci / LocusIndex)
                    End If

                    'shows the progress bar
                    Application.DoEvents()
                End If
            Next m

            If Not PBar Is Nothing Then
                PBar.Increment(1)
                RSForm.Update()
                Application.DoEvents()
            End If
        Next k

        'the indices used for the unknown parents is Stock + 1 (ie the dam index is 1 greater than the greatest possible dam index
        'since the index starts at zero).


        'for each offspring, calculate the transition probabilities for when both parents are not known.
        'this corresponds to sijm = 0, sk(m) = 0

        For m = 0 To NOffspring - 1

            'set the likelihood to zero if the stock-female cannot possibly mate with the stock-male
            If MatingArray(NAdultFemalesSampled, NAdultMalesSampled) = False Then
                T(NAdultFemalesSampled, NAdultMalesSampled, m) = 0
            Else

                ' With both parents unknown, each scored locus contributes the offspring's
                ' Hardy-Weinberg genotype probability. This pass has no zero check and no
                ' early exit.
                T(NAdultFemalesSampled, NAdultMalesSampled, m) = 1

                LocusIndex = 0
                For i = 0 To NLoci - 1
                    Dim locStates As Integer = mNAlleles(i)
                    'each row is used to represent a locus

                    'skip this locus if the offspring has not been amplified
                    If GenotypesOffspring(m, i, 0) = -1 Then GoTo offspring_next_locus
                    If GenotypesOffspring(m, i, 1) = -1 Then GoTo offspring_next_locus

                    LocusIndex = LocusIndex + 1
                    pAk = AlleleFrequenciesRM(i, GenotypesOffspring(m, i, 0))
                    pAl = AlleleFrequenciesRM(i, GenotypesOffspring(m, i, 1))

                    'returns only the probability as a function of p-A(k) and p-A(l)
                    If e1 + e2 > 0 Then
                        loctemp = HWProbability_WangErrors(GenotypesOffspring(m, i, 0), GenotypesOffspring(m, i, 1), pAk, pAl, e1, e2, locStates)
                    Else
                        loctemp = HWProbability(GenotypesOffspring(m, i, 0), GenotypesOffspring(m, i, 1), pAk, pAl)
                    End If

                    T(NAdultFemalesSampled, NAdultMalesSampled, m) = T(NAdultFemalesSampled, NAdultMalesSampled, m) * loctemp

offspring_next_locus:
                Next i

                If LocusIndex < NLoci Then
                    T(NAdultFemalesSampled, NAdultMalesSampled, m) = T(NAdultFemalesSampled, NAdultMalesSampled, m) ^ (NLoci / LocusIndex)
                End If

                'shows the progress bar
                Application.DoEvents()
            End If
        Next m
    End Sub

    ''' <summary>
    ''' Likelihood of one offspring given one sampled dam and one sampled sire, using the same
    ''' locus rules as CalculateTransitionProbabilities_WangErrors. Dam and Sire must be below
    ''' the sampled counts, because their genotypes are read directly. MatingArray must already
    ''' exist.
    ''' </summary>
    Public Function TransitionProbabilityForTriplet_WangErrors(ByVal Dam As Integer, ByVal Sire As Integer, ByVal Offspring As Integer, ByVal e1 As Double, ByVal e2 As Double) As Double

        Dim A As Integer
        Dim B As Integer
        Dim pAi As Double
        Dim pAj As Double
        Dim pAm As Double
        Dim pAn As Double
        Dim pAk As Double
        Dim pAl As Double

        Dim LocusIndex As Integer
        Dim loctemp As Double
        Dim TotalTransitionPr As Double

        If MatingArray(Dam, Sire) = False Then
            TransitionProbabilityForTriplet_WangErrors = 0
            Exit Function
        Else

            TotalTransitionPr = 1
            LocusIndex = 0
            Dim locus As Integer
            Dim locStates As Integer

            For locus = 0 To NLoci - 1
                locStates = mNAlleles(locus)
                'each row is used to represent a locus
                'skip to the next locus if the female has not been amplified
                A = mGenotypesFemales(Dam, locus, 0)
                If A = -1 Then GoTo next_locus  'the locus has not been amplified. if either allele is a -1, then the locus has not been amplified
                B = mGenotypesFemales(Dam, locus, 1)
                If B = -1 Then GoTo next_locus

                'skip this locus if a parent has not been amplified
                If mGenotypesMales(Sire, locus, 0) = -1 Then GoTo next_locus
                If mGenotypesMales(Sire, locus, 1) = -1 Then GoTo next_locus
                If GenotypesOffspring(Offspring, locus, 0) = -1 Then GoTo next_locus
                If GenotypesOffspring(Offspring, locus, 1) = -1 Then GoTo next_locus


                LocusIndex = LocusIndex + 1
                pAi = AlleleFrequenciesRM(locus, A)
                pAj = AlleleFrequenciesRM(locus, B)
                pAm = AlleleFrequenciesRM(locus, mGenotypesMales(Sire, locus, 0))
                pAn = AlleleFrequenciesRM(locus, mGenotypesMales(Sire, locus, 1))
                pAk = AlleleFrequenciesRM(locus, GenotypesOffspring(Offspring, locus, 0))
                pAl = AlleleFrequenciesRM(locus, GenotypesOffspring(Offspring, locus, 1))

                ' A locus with one allele carries no parentage information. It contributes 1
                ' but still counts as scored.
                If locStates = 1 Then
                    loctemp = 1
                ElseIf e1 + e2 > 0 Then
                    loctemp = TransmissionProbability_WangErrors(A, B, GenotypesMales(Sire, locus, 0), GenotypesMales(Sire, locus, 1), GenotypesOffspring(Offspring, locus, 0), _
                        GenotypesOffspring(Offspring, locus, 1), pAi, pAj, pAm, pAn, pAk, pAl, e1, e2, locStates)
                Else
                    loctemp = RelatednessCalculations.TransmissionProbability(A, B, mGenotypesMales(Sire, locus, 0), mGenotypesMales(Sire, locus, 1), GenotypesOffspring(Offspring, locus, 0), GenotypesOffspring(Offspring, locus, 1))
                End If

                If loctemp = 0 Then
                    'go to the next pair of parents
                    TotalTransitionPr = 0
                    ' Once the product is 0, the remaining loci are skipped; the rescaling
                    ' below leaves 0 unchanged.
                    GoTo triplet_exit
                Else
                    TotalTransitionPr = TotalTransitionPr * loctemp
                End If
next_locus:
            Next locus
triplet_exit:

            If LocusIndex < NLoci Then
                ' Same rescaling to NLoci loci as in the full transition array.
                TotalTransitionPr = TotalTransitionPr ^ (NLoci / LocusIndex)
            End If

            TransitionProbabilityForTriplet_WangErrors = TotalTransitionPr

        End If
    End Function

    ''' <summary>
    ''' Loads a parent–offspring data set from a GENEPOP file with exactly three samples, read
    ''' in the order adult females, adult males, offspring. Adds "Unk" after the adult IDs and
    ''' allows every mating. Replaces the loci, alleles, IDs and genotypes held by this object.
    ''' Returns False for any other number of samples.
    ''' </summary>
    Public Function OpenGENEPOPFile(ByVal strGenepopFile As String) As Boolean

        'reads the offspring genotypes


        Dim GENEPOP As New CGENEPOPGenotypes
        GENEPOP.ReadGENEPOPFile(strGenepopFile)
        mFilePath = strGenepopFile

        'the GENEPOP file should contain three subpopulations
        'pop 1: corresponds to the adult females (presumable mothers) of the brood population
        'pop 2: corresponds to the adult males (presumable fathers) of the brood population
        'pop 3: corresponds to the offspring

        If GENEPOP.NPops <> 3 Then
            MessageBox.Show("Parent\Offspring files in GENEPOP format must have three samples: Adult males, Adult females, and Offspring." & vbNewLine & vbNewLine & "This file appears to have " & GENEPOP.NPops & " samples.", "", _
            MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If

        Dim NLoci As Integer
        Dim NMales As Integer
        Dim NFemales As Integer
        Dim NOffspring As Integer
        NLoci = GENEPOP.NLoci
        NFemales = GENEPOP.NIndsPerPop(0)
        NMales = GENEPOP.NIndsPerPop(1)
        NOffspring = GENEPOP.NIndsPerPop(2)

        'read adult IDs
        Dim MaleIDs() As String
        Dim FemaleIDs() As String
        Dim OffspringIDs() As String

        Dim strID As String
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer

        ReDim FemaleIDs(0 To NFemales)
        For j = 0 To NFemales - 1
            strID = GENEPOP.IndIDs(0, j)
            ' IDs are compared elsewhere by exact match, against mating files and against
            ' offspring IDs. Tabs, spaces and commas are therefore removed here.
            strID = Strings_StringWithoutJunk(strID, "TAB", "SPACE", "COMMA", "", "", "")
            FemaleIDs(j) = strID
        Next j
        FemaleIDs(NFemales) = "Unk"

        ReDim MaleIDs(0 To NMales)
        For k = 0 To NMales - 1
            strID = GENEPOP.IndIDs(1, k)
            strID = Strings_StringWithoutJunk(strID, "TAB", "SPACE", "COMMA", "", "", "")
            MaleIDs(k) = strID
        Next k
        MaleIDs(NMales) = "Unk"

        ReDim OffspringIDs(0 To NOffspring - 1)
        For i = 0 To NOffspring - 1
            strID = GENEPOP.IndIDs(2, i)
            strID = Strings_StringWithoutJunk(strID, "TAB", "SPACE", "COMMA", "", "", "")
            OffspringIDs(i) = strID
        Next i

        'reads initial values to the array and copies the data
        Dim inda As Integer
        Dim locusa As Integer
        Dim indc As Integer
        Dim locusc As Integer
        Dim offspring As Integer
        Dim locus As Integer

        'creates GenotypesFemale prototypes
        ReDim mGenotypesFemales(0 To NFemales - 1, 0 To NLoci - 1, 0 To 1)
        For inda = 0 To NFemales - 1
            For locusa = 0 To NLoci - 1
                GenotypesFemales(inda, locusa, 0) = GENEPOP.Genotypes(0, inda, locusa, 0)
                GenotypesFemales(inda, locusa, 1) = GENEPOP.Genotypes(0, inda, locusa, 1)
            Next locusa
        Next inda

        ReDim mGenotypesMales(0 To NMales - 1, 0 To NLoci - 1, 0 To 1)
        For indc = 0 To NMales - 1
            For locusc = 0 To NLoci - 1
                GenotypesMales(indc, locusc, 0) = GENEPOP.Genotypes(1, indc, locusc, 0)
                GenotypesMales(indc, locusc, 1) = GENEPOP.Genotypes(1, indc, locusc, 1)
            Next locusc
        Next indc

        ReDim GenotypesOffspring(0 To NOffspring - 1, 0 To NLoci - 1, 0 To 1)
        For offspring = 0 To NOffspring - 1
            For locus = 0 To NLoci - 1
                GenotypesOffspring(offspring, locus, 0) = GENEPOP.Genotypes(2, offspring, locus, 0)
                GenotypesOffspring(offspring, locus, 1) = GENEPOP.Genotypes(2, offspring, locus, 1)
            Next locus
        Next offspring

        'neither parent is missing from above
        'assumes that all possible parents can mate
        ReDim MatingArray(0 To NFemales, 0 To NMales)
        Dim f As Integer
        Dim m As Integer
        ' Replaces any earlier mating array with one that allows all pairs, unknown parents
        ' included. OpenMatingArrayFile can narrow it afterwards.
        For f = 0 To NFemales
            For m = 0 To NMales
                MatingArray(f, m) = True
            Next
        Next

        'these are used to fill in initial values for the arrays used to store data in the CParentOffspring class
        With Me
            ' The locals above shadow the base-class names, so the object's own fields are all
            ' written here.
            .ID = GENEPOP.ID
            .mNLoci = GENEPOP.NLoci
            .mLocusIDs = GENEPOP.LocusIDs
            .mAlleleIDs = GENEPOP.AlleleIDs
            .mNAlleles = GENEPOP.NAlleles
            .mMaxNAlleles = GENEPOP.MaxNAlleles
            .NAdultMalesSampled = NMales
            .NAdultFemalesSampled = NFemales
            .mNOffspring = NOffspring
            .mMaleIDs = MaleIDs
            .mFemaleIDS = FemaleIDs
            .mOffspringIDs = OffspringIDs
            ' Values cached from earlier data are worked out again for this file.
            .mAlleleFrequenciesRM = Nothing
            .mMaxL_IndIDs = 0
            .mMaxL_AdultIDs = 0
            .mMaxL_OffspringIDs = 0
        End With

        Return True

    End Function

    ''' <summary>
    ''' Negative log-likelihood of all offspring for error rates e(0) and e(1). T is rebuilt for
    ''' these rates and R is re-estimated by EM. Each offspring then contributes the log of its
    ''' summed R·T over all pairs, unknown parents included. Lower is better, which matches the
    ''' minimizer.
    ''' </summary>
    Public Function LogLikelihoodErrorRates_Wang(ByVal e() As Double) As Double
        'used to maximize the LikelihoodErrorRates_Wang () function, using E1 and E2 as variables.
        'we want to maximize the likelihood of the model of errors,
        'where we want to calculate the parameters E1 and E2.

        'E1 is inferred by making comparisons with non-blocking genotypes
        'E2 is inferred by making comparisons with blocking genotypes

        Dim E1 As Double = e(0)
        Dim E2 As Double = e(1)

        'temp: used for the error term
        Dim temp As Double

        'the sum of the array T
        Dim TempT As Double

        Dim T(,,) As Double  'relationship
        Dim r(,) As Double    'stock specific and absolute reproductive success
        Dim rfemale() As Double
        Dim rmale() As Double

        'catch negative values
        If E1 < 0 Then
            ' A negative rate gets 1e99 so the simplex moves away from it without the costly
            ' evaluation.
            Return 1.0E+99
        End If
        If E2 < 0 Then
            Return 1.0E+99
        End If

        T = Nothing
        r = Nothing

        Dim i As Integer, j As Integer, k As Integer

        CalculateTransitionProbabilities_WangErrors(E1, E2, T)

        EstimateReproductiveSuccess_ML_MissingParents(T, r)

        'Sum (k=1 to L,j=1 to N){ r(j,k) * T(j,k,i) }
        For i = 0 To NOffspring - 1
            TempT = 0
            For j = 0 To NAdultFemalesSampled
                For k = 0 To NAdultMalesSampled
                    TempT = TempT + r(j, k) * T(j, k, i)
                Next
            Next
            ' An offspring with zero total likelihood raises error 9999 instead of producing
            ' an infinite value.
            If TempT = 0 Then Err.Raise(9999)
            temp = temp + Math.Log(TempT)
        Next

        Return -temp

    End Function
    ''' <summary>
    ''' Adds genotyping error to every stored genotype. The pre-error genotype, sorted, is kept
    ''' in the Latent arrays, and the error-bearing one replaces it in the main arrays. Calling
    ''' again treats the altered genotypes as the new latent ones. All alleles must be scored,
    ''' because the error model asserts non-negative alleles.
    ''' </summary>
    Public Sub SimulateGenotypingError_Wang(ByVal e1 As Double, ByVal e2 As Double)

        ReDim GenotypesLatentFemales(0 To NAdultFemalesSampled - 1, 0 To NLoci - 1, 0 To 1)
        ReDim GenotypesLatentMales(0 To NAdultMalesSampled - 1, 0 To NLoci - 1, 0 To 1)
        ReDim GenotypesLatentOffspring(0 To NOffspring - 1, 0 To NLoci - 1, 0 To 1)

        Dim Female1 As Integer
        Dim Female2 As Integer
        Dim Male1 As Integer
        Dim Male2 As Integer
        Dim offspring As Integer
        Dim locusA1 As Integer
        Dim locusA2 As Integer
        Dim rand As Double
        Dim Temp As Double
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim l As Integer

        For i = 0 To NAdultFemalesSampled - 1
            For j = 0 To NLoci - 1
                'local values that represent these genotypes
                Female1 = GenotypesFemales(i, j, 0)
                Female2 = GenotypesFemales(i, j, 1)

                'rearrange alleles so that the variables F1 and F2 are from smallest to largest
                If Female1 > Female2 Then
                    SwapIntegers(Female1, Female2)
                End If

                ' Latent alleles are stored in ascending order, and the star marks in
                ' GenotypesToString compare against this order.
                GenotypesLatentFemales(i, j, 0) = Female1
                GenotypesLatentFemales(i, j, 1) = Female2

                rand = RandomNumbers.RandomDouble
                Temp = PObsGenotypeFromLatent_Wang(Female1, Female2, Female1, Female2, NAlleles(j), e1, e2)

                ' Keeps the genotype unchanged with the probability that it is observed
                ' unchanged.
                If rand < Temp Then  'if p < pii
                    'if the probaiblity of latent genotype A being not transformed into an observational
                    GenotypesFemales(i, j, 0) = Female1
                    GenotypesFemales(i, j, 1) = Female2
                Else
                    Dim h As Double

                    ' Inverse-CDF draw: the probabilities of other genotypes (k ≤ l) are added
                    ' to the unchanged probability until the running total passes rand.
                    ' Example: with an unchanged probability of 0.96 and rand = 0.97, the
                    ' first genotype that lifts the total above 0.97 is chosen.
                    h = Temp
                    For k = 0 To NAlleles(j) - 1
                        For l = k To NAlleles(j) - 1
                            ' Skips the latent genotype, which is already counted in h. Both
                            ' pairs are in ascending order, so comparing allele by allele is
                            ' enough.
                            If k <> Female1 Or l <> Female2 Then
                                'tally the total probabilities of observing each genotype
                                'given the latent, until h > rand
                                h = h + PObsGenotypeFromLatent_Wang(Female1, Female2, k, l, NAlleles(j), e1, e2)
                                ' Allows rounding slightly above 1.
                                Debug.Assert((h <= 1.000001))
                                If h > rand Then
                                    GenotypesFemales(i, j, 0) = k
                                    GenotypesFemales(i, j, 1) = l
                                    GoTo female_next_locus
                                End If
                            End If
                        Next
                    Next
                    ' Reached only when the probabilities summed to less than rand.
                    Err.Raise(9999)
                End If
female_next_locus:
            Next
        Next

        For i = 0 To NAdultMalesSampled - 1
            For j = 0 To NLoci - 1
                Male1 = GenotypesMales(i, j, 0)
                Male2 = GenotypesMales(i, j, 1)

                'rearrange alleles so that the variables M1 and M2 are from smallest to largest
                If Male1 > Male2 Then
                    SwapIntegers(Male1, Male2)
                End If

                GenotypesLatentMales(i, j, 0) = Male1
                GenotypesLatentMales(i, j, 1) = Male2

                rand = RandomNumbers.RandomDouble
                Temp = PObsGenotypeFromLatent_Wang(Male1, Male2, Male1, Male2, NAlleles(j), e1, e2)

                If rand < Temp Then  'if p < pii
                    'if the probaiblity of latent genotype A being not transformed into an observational
                    GenotypesMales(i, j, 0) = Male1
                    GenotypesMales(i, j, 1) = Male2
                Else
                    Dim h As Double

                    h = Temp
                    For k = 0 To NAlleles(j) - 1
                        For l = k To NAlleles(j) - 1
                            If k <> Male1 Or l <> Male2 Then
                                'tally the total probabilities of observing each genotype
                                'given the latent, until h > rand
                                h = h + PObsGenotypeFromLatent_Wang(Male1, Male2, k, l, NAlleles(j), e1, e2)
                                If h > rand Then
                                    GenotypesMales(i, j, 0) = k
                                    GenotypesMales(i, j, 1) = l
                                    GoTo male_next_locus
                                End If
                            End If
                        Next
                    Next
                    Err.Raise(9999)
                End If
male_next_locus:
            Next
        Next

        For offspring = 0 To NOffspring - 1
            For j = 0 To NLoci - 1
                'local values that represent these genotypes
                locusA1 = GenotypesOffspring(offspring, j, 0)
                locusA2 = GenotypesOffspring(offspring, j, 1)

                'rearrange alleles so that the variables A1 and A2 are from smallest to largest
                If locusA1 > locusA2 Then
                    SwapIntegers(locusA1, locusA2)
                End If

                GenotypesLatentOffspring(offspring, j, 0) = locusA1
                GenotypesLatentOffspring(offspring, j, 1) = locusA2

                rand = RandomNumbers.RandomDouble
                Temp = PObsGenotypeFromLatent_Wang(locusA1, locusA2, locusA1, locusA2, NAlleles(j), e1, e2)

                If rand < Temp Then  'if p < pii
                    'if the probaiblity of latent genotype A being not transformed into an observational
                    GenotypesOffspring(offspring, j, 0) = locusA1
                    GenotypesOffspring(offspring, j, 1) = locusA2
                Else
                    Dim h As Double

                    h = Temp
                    For k = 0 To NAlleles(j) - 1
                        For l = k To NAlleles(j) - 1
                            If k <> locusA1 Or l <> locusA2 Then
                                'tally the total probabilities of observing each genotype
                                'given the latent, until h > rand
                                h = h + PObsGenotypeFromLatent_Wang(locusA1, locusA2, k, l, NAlleles(j), e1, e2)
                                If h > rand Then
                                    GenotypesOffspring(offspring, j, 0) = k
                                    GenotypesOffspring(offspring, j, 1) = l
                                    GoTo offspring_next_locus
                                End If
                            End If
                        Next
                    Next
                    Err.Raise(9999)
                End If
offspring_next_locus:
            Next
        Next

    End Sub
    Public Function ExclusionProbabilitiesToString() As String
        Dim locus As Integer
        Dim StringTemp As New Text.StringBuilder
        Dim PTemp As Double
        Dim Ptotal As Double = 1

        For locus = 0 To NLoci - 1
            PTemp = PExclusionParents_Locus(locus)
            ' The combined exclusion is 1 minus the product of per-locus non-exclusion.
            ' Example: 0.5 and 0.6 give 1 - 0.5·0.4 = 0.8.
            Ptotal = Ptotal * (1 - PTemp)
            StringTemp.Append(LocusIDs(locus) & "    " & Format(PTemp, "0.0000") & vbNewLine)
        Next

        Ptotal = 1 - Ptotal
        StringTemp.AppendLine()
        StringTemp.Append("All Loci    " & Format(Ptotal, "0.0000"))

        Return StringTemp.ToString
    End Function

    ''' <summary>
    ''' Single-parent exclusion probability at one locus, from the smoothed allele frequencies.
    ''' A locus with one allele gives 0. Example: two alleles at 0.5 give 2·(0.25·0.25) +
    ''' 2·0.25·0 = 0.125.
    ''' </summary>
    Public Function PExclusionParent_Locus(ByVal locus As Integer) As Double
        Dim p As Double
        Dim q As Double
        Dim pA As Integer
        Dim pB As Integer

        If mNAlleles(locus) = 1 Then Return 0

        For pA = 0 To mNAlleles(locus) - 1
            p = AlleleFrequenciesRM(locus, pA)

            PExclusionParent_Locus += p ^ 2 * (1 - p) ^ 2
        Next

        For pA = 0 To mNAlleles(locus) - 1
            p = AlleleFrequenciesRM(locus, pA)

            For pB = pA + 1 To mNAlleles(locus) - 1
                q = AlleleFrequenciesRM(locus, pB)
                PExclusionParent_Locus += 2 * p * q * (1 - p - q) ^ 2

            Next
        Next
    End Function
    ''' <summary>
    ''' Parent-pair exclusion at one locus, from the sums of p^2 to p^6. Example: two alleles at
    ''' 0.5 give 0.28125.
    ''' </summary>
    Public Function PExclusionParents_Locus(ByVal locus As Integer) As Double
        Dim p As Double
        Dim p0 As Double
        Dim p1 As Double
        Dim p2 As Double
        Dim p3 As Double
        Dim p4 As Double
        Dim pA As Integer

        If mNAlleles(locus) = 1 Then Return 0

        For pA = 0 To mNAlleles(locus) - 1
            p = AlleleFrequenciesRM(locus, pA)
            p0 = p0 + p ^ 2
            p1 = p1 + p ^ 3
            p2 = p2 + p ^ 4
            p3 = p3 + p ^ 5
            p4 = p4 + p ^ 6
        Next

        PExclusionParents_Locus = 1 + 4 * p2 - 4 * p3 - 3 * p4 - 8 * p0 ^ 2 + 8 * p0 * p1 + 2 * p1 ^ 2

    End Function

    ''' <summary>
    ''' For each offspring, lists up to 10 sampled pairs with the fewest loci that fail the
    ''' parentage-triplet check. Pairs with the same mismatch count appear in dam, then sire
    ''' order. A pair that is the offspring itself, or not allowed by MatingArray, gets NLoci
    ''' mismatches, so it comes last; it can still appear when fewer than 10 pairs rank ahead of
    ''' it. When fewer than 10 pairs exist, the unused slots stay 0. MatingArray must be set.
    ''' </summary>
    Public Sub FindParentPairsWithFewestMismatches(ByRef Mothers(,) As Integer, ByRef Fathers(,) As Integer, ByRef Mismatches(,) As Integer, ByRef TransitionProbabilities(,) As Double)

        ReDim Mothers(0 To NOffspring - 1, 0 To 9) '(0 to 9) because the top 10 mismatches are used
        ReDim Fathers(0 To NOffspring - 1, 0 To 9)
        ReDim Mismatches(0 To NOffspring - 1, 0 To 9)
        ReDim TransitionProbabilities(0 To NOffspring - 1, 0 To 9)


        Dim smallesti As Integer
        Dim smallestj As Integer
        Dim smallestk As Integer

        Dim FirstTriplet As Boolean

        Dim m As Integer
        Dim ImproperPairings(,) As Integer
        Dim locus As Integer
        Dim Mg1 As Integer
        Dim Mg2 As Integer
        Dim Fg1 As Integer
        Dim Fg2 As Integer
        Dim offA As Integer
        Dim offB As Integer
        Dim sum As Integer
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer

        'for each offspring
        For i = 0 To NOffspring - 1

            ' A fresh count array for each offspring.
            ReDim ImproperPairings(0 To NAdultFemalesSampled - 1, 0 To NAdultMalesSampled - 1)

            ' for each potential mother
            For j = 0 To NAdultFemalesSampled - 1
                ' for each potential father
                For k = 0 To NAdultMalesSampled - 1
                    ' for each loci
                    For locus = 0 To NLoci - 1
                        Fg1 = GenotypesFemales(j, locus, 0)
                        Fg2 = GenotypesFemales(j, locus, 1)
                        Mg1 = GenotypesMales(k, locus, 0)
                        Mg2 = GenotypesMales(k, locus, 1)
                        offA = GenotypesOffspring(i, locus, 0)
                        offB = GenotypesOffspring(i, locus, 1)

                        If Not RelatednessCalculations.ParentageTripletPossible(Fg1, Fg2, offA, offB, Mg1, Mg2) Then
                            ImproperPairings(j, k) = ImproperPairings(j, k) + 1
                        End If
                    Next locus
                    'beginning of modification: March 25 2007 to exclude individuals that are in the genotype

                    If FemaleIDs(j) = OffspringIDs(i) Then ImproperPairings(j, k) = NLoci

                    If MaleIDs(k) = OffspringIDs(i) Then ImproperPairings(j, k) = NLoci
                    'end of modification

                    If Not MatingArray(j, k) Then
                        ImproperPairings(j, k) = NLoci
                    End If


                Next k
            Next j

            'the pairs with the fewest mismatches are listed first, up to ten pairs
            sum = 0
            For m = 0 To NLoci
                For j = 0 To NAdultFemalesSampled - 1
                    For k = 0 To NAdultMalesSampled - 1
                        If ImproperPairings(j, k) = m Then
                            Mothers(i, sum) = j
                            Fathers(i, sum) = k
                            Mismatches(i, sum) = m
                            ' The listed likelihood uses fixed rates e1 = 0.01 and e2 = 0.005.
                            TransitionProbabilities(i, sum) = TransitionProbabilityForTriplet_WangErrors(j, k, i, 0.01, 0.005)
                            sum = sum + 1
                            ' Once ten pairs are found, the scan moves to the next offspring.
                            If sum = 10 Then GoTo found_pairs
                        End If
                    Next k
                Next j
            Next m
found_pairs:
        Next i
    End Sub

    ''' <summary>
    ''' Ranks every sampled female for each offspring by the number of loci at which she cannot
    ''' be a parent; a female with the offspring's ID gets NLoci. Each row is then reordered by
    ''' mismatch count using HeapSortIndex.
    ''' </summary>
    Public Sub FindMothersWithFewestMismatches(ByRef Mothers(,) As Integer, ByRef Mismatches(,) As Integer)

        ReDim Mothers(0 To (NOffspring - 1), 0 To (NAdultFemalesSampled - 1)) 'mothers(i,j) means that the offspring i with the jth rank, by including only mothers w/ relationship to i
        ReDim Mismatches(0 To (NOffspring - 1), 0 To (NAdultFemalesSampled - 1))

        Dim ImproperPairings As Integer

        Dim FirstTriplet As Boolean

        Dim locus As Integer
        Dim Mg1 As Integer
        Dim Mg2 As Integer
        Dim Fg1 As Integer
        Dim Fg2 As Integer
        Dim offA As Integer
        Dim offB As Integer

        Dim i As Integer
        Dim j As Integer
        Dim k As Integer

        'for each offspring
        For i = 0 To (NOffspring - 1)
            For j = 0 To (NAdultFemalesSampled - 1)

                ImproperPairings = 0
                For locus = 0 To NLoci - 1

                    Fg1 = mGenotypesFemales(j, locus, 0)
                    Fg2 = mGenotypesFemales(j, locus, 1)
                    offA = GenotypesOffspring(i, locus, 0)
                    offB = GenotypesOffspring(i, locus, 1)

                    If Not RelatednessCalculations.ParentagePairPossible(Fg1, Fg2, offA, offB) Then
                        ImproperPairings = ImproperPairings + 1
                    End If
                Next locus

                ' Records the female index before sorting reorders the row.
                Mothers(i, j) = j
                'beginning of modification: March 25 2007 to exclude individuals that are in the genotype
                If OffspringIDs(i) = FemaleIDs(j) Then ImproperPairings = NLoci
                'end of modification
                Mismatches(i, j) = ImproperPairings

            Next j

            Dim TempMothers(), TempMismatches() As Int32
            Dim tempInt() As Int32
            ReDim TempMothers(0 To NAdultFemalesSampled - 1)
            ReDim TempMismatches(0 To NAdultFemalesSampled - 1)
            'sort in increasing order
            For j = 0 To NAdultFemalesSampled - 1
                TempMothers(j) = Mothers(i, j)
                TempMismatches(j) = Mismatches(i, j)
            Next
            tempInt = HeapSortIndex(TempMismatches, False)
            For j = 0 To NAdultFemalesSampled - 1
                Mothers(i, j) = TempMothers(tempInt(j))
                Mismatches(i, j) = TempMismatches(tempInt(j))
            Next

        Next i
    End Sub

    ''' <summary>
    ''' Same as FindMothersWithFewestMismatches, but for males. A locus with any unscored allele
    ''' in the male or offspring is skipped and never counts as a mismatch.
    ''' </summary>
    Public Sub FindFathersWithFewestMismatches(ByRef Fathers(,) As Integer, ByRef Mismatches(,) As Integer)

        'Returns the excluded levels

        ReDim Fathers(0 To (NOffspring - 1), 0 To (NAdultMalesSampled - 1)) 'Fathers(i,j) means that the offspring i with the jth rank, by including only fathers w/ relationship to i
        ReDim Mismatches(0 To (NOffspring - 1), 0 To (NAdultMalesSampled - 1))

        Dim ImproperPairings As Integer

        Dim FirstTriplet As Boolean

        Dim locus As Integer
        Dim Mg1 As Integer
        Dim Mg2 As Integer
        Dim Fg1 As Integer
        Dim Fg2 As Integer
        Dim offA As Integer
        Dim offB As Integer

        Dim i As Integer
        Dim j As Integer
        Dim k As Integer

        'for each offspring
        For i = 0 To (NOffspring - 1)
            For j = 0 To (NAdultMalesSampled - 1)
                ImproperPairings = 0
                For locus = 0 To (NLoci - 1)

                    Mg1 = mGenotypesMales(j, locus, 0)
                    If Mg1 = -1 Then GoTo next_locus

                    Mg2 = mGenotypesMales(j, locus, 1)
                    If Mg2 = -1 Then GoTo next_locus

                    offA = GenotypesOffspring(i, locus, 0)
                    If offA = -1 Then GoTo next_locus

                    offB = GenotypesOffspring(i, locus, 1)
                    If offB = -1 Then GoTo next_locus

                    If Not RelatednessCalculations.ParentagePairPossible(Mg1, Mg2, offA, offB) Then
                        ImproperPairings = ImproperPairings + 1
                    End If
next_locus:
                Next locus

                Fathers(i, j) = j

                'beginning of modification: March 25 2007 to exclude individuals that are in the genotype
                If MaleIDs(j) = OffspringIDs(i) Then ImproperPairings = NLoci
                'end of modification

                Mismatches(i, j) = ImproperPairings

            Next j

            Dim TempFathers(), TempMismatches() As Integer
            Dim tempInt As Integer()
            ReDim TempFathers(0 To NAdultMalesSampled - 1)
            ReDim TempMismatches(0 To NAdultMalesSampled - 1)
            'sort in increasing order
            For j = 0 To NAdultMalesSampled - 1
                TempFathers(j) = Fathers(i, j)
                TempMismatches(j) = Mismatches(i, j)
            Next j
            tempInt = HeapSortIndex(TempMismatches, False)
            For j = 0 To NAdultMalesSampled - 1
                Fathers(i, j) = TempFathers(tempInt(j))
                Mismatches(i, j) = TempMismatches(tempInt(j))
            Next j
        Next i
    End Sub

    ''' <summary>
    ''' Longest ID among sampled adults and offspring, computed once. A stored 0 means not yet
    ''' computed, so later ID changes do not update it. The unknown-parent entries are not
    ''' included. Female IDs are read from the stored array, which must already be set.
    ''' </summary>
    Public ReadOnly Property MaxL_IndIDs() As Integer
        Get
            Dim i As Integer

            If mMaxL_IndIDs = 0 Then

                'find mMaxL_IndIDs
                For i = 0 To NAdultFemalesSampled - 1
                    Dim L As Integer
                    L = mFemaleIDS(i).Length
                    If L > mMaxL_IndIDs Then mMaxL_IndIDs = L
                Next

                For i = 0 To NAdultMalesSampled - 1
                    Dim L As Integer
                    L = MaleIDs(i).Length
                    If L > mMaxL_IndIDs Then mMaxL_IndIDs = L
                Next

                For i = 0 To NOffspring - 1
                    Dim L As Integer
                    L = OffspringIDs(i).Length
                    If L > mMaxL_IndIDs Then mMaxL_IndIDs = L
                Next

            End If

            Return mMaxL_IndIDs

        End Get
    End Property

    ''' <summary>
    ''' Same rule, for adults only.
    ''' </summary>
    Public ReadOnly Property MaxL_AdultIDs() As Integer
        Get

            Dim i As Integer
            Dim L As Integer

            If mMaxL_AdultIDs = 0 Then

                For i = 0 To NAdultFemalesSampled - 1
                    L = FemaleIDs(i).Length
                    If L > mMaxL_AdultIDs Then mMaxL_AdultIDs = L
                Next

                For i = 0 To NAdultMalesSampled - 1
                    L = MaleIDs(i).Length
                    If L > mMaxL_AdultIDs Then mMaxL_AdultIDs = L
                Next
            End If

            Return mMaxL_AdultIDs

        End Get
    End Property

    Public ReadOnly Property MaxL_OffspringIDs() As Integer
        Get

            Dim i As Integer
            Dim L As Integer

            If mMaxL_OffspringIDs = 0 Then

                For i = 0 To NOffspring - 1
                    L = OffspringIDs(i).Length
                    If L > mMaxL_OffspringIDs Then mMaxL_OffspringIDs = L
                Next

            End If

            Return mMaxL_OffspringIDs

        End Get
    End Property

    ''' <summary>
    ''' Writes three samples in the order females, males, offspring, which is the order
    ''' OpenGENEPOPFile reads. Each allele ID is left-padded with zeros to three characters (7
    ''' becomes 007, 12 becomes 012), and each genotype is written as six characters. A longer
    ''' allele ID raises error 9999. An unscored allele is written as GENEPOP's missing code,
    ''' 000.
    ''' </summary>
    Public Sub WriteDataAsGENEPOPFile(ByVal strPath As String)

        Dim i, j, k As Integer
        Dim a, b As Integer
        Dim allele1, allele2, p1, p2 As String

        Dim strb As New System.Text.StringBuilder

        ' An empty ID gets a placeholder title line.
        If ID = "" Then
            strb.Append("<GENEPOP file>" & vbNewLine)
        Else
            strb.Append(ID & vbNewLine)
        End If

        For j = 0 To NLoci - 1
            strb.Append(LocusIDs(j))
            If j < NLoci - 1 Then strb.Append(", ")
        Next

        strb.AppendLine()
        strb.Append("POP" & vbNewLine)

        For i = 0 To NAdultFemalesSampled - 1

            ' IDs are padded to a common width, then a comma separates the name from the
            ' genotypes.
            strb.Append(FemaleIDs(i).PadRight(MaxL_IndIDs) & "," & Space(4))

            For j = 0 To NLoci - 1

                a = GenotypesFemales(i, j, 0)
                b = GenotypesFemales(i, j, 1)

                If a = -1 Then allele1 = "0" Else allele1 = AlleleIDs(j, a)
                If b = -1 Then allele2 = "0" Else allele2 = AlleleIDs(j, b)

                Select Case allele1.Length - 1
                    Case 0
                        allele1 = "00" & allele1
                    Case 1
                        allele1 = "0" & allele1
                    Case 2
                        'do nothing
                    Case Else
                        Err.Raise(9999)
                End Select
                Select Case allele2.Length - 1
                    Case 0
                        allele2 = "00" & allele2
                    Case 1
                        allele2 = "0" & allele2
                    Case 2
                        'do nothing
                    Case Else
                        Err.Raise(9999)
                End Select

                strb.Append(allele1 & allele2 & Space(3))

            Next j

            ' No line break after the last individual; the break before the next "POP" line is
            ' added after the loop.
            If i < NAdultFemalesSampled - 1 Then strb.AppendLine()
        Next

        strb.AppendLine()
        strb.Append("POP" & vbNewLine)

        For i = 0 To NAdultMalesSampled - 1

            strb.Append(MaleIDs(i).PadRight(MaxL_IndIDs) & "," & Space(4))

            For j = 0 To NLoci - 1

                a = GenotypesMales(i, j, 0)
                b = GenotypesMales(i, j, 1)

                If a = -1 Then allele1 = "0" Else allele1 = AlleleIDs(j, a)
                If b = -1 Then allele2 = "0" Else allele2 = AlleleIDs(j, b)

                Select Case allele1.Length - 1
                    Case 0
                        allele1 = "00" & allele1
                    Case 1
                        allele1 = "0" & allele1
                    Case 2
                        'do nothing
                    Case Else
                        Err.Raise(9999)
                End Select
                Select Case allele2.Length - 1
                    Case 0
                        allele2 = "00" & allele2
                    Case 1
                        allele2 = "0" & allele2
                    Case 2
                        'do nothing
                    Case Else
                        Err.Raise(9999)
                End Select

                strb.Append(allele1 & allele2 & Space(3))
            Next j

            If i < NAdultMalesSampled - 1 Then strb.AppendLine()
        Next

        strb.AppendLine()
        strb.Append("POP" & vbNewLine)

        For i = 0 To NOffspring - 1

            strb.Append(OffspringIDs(i).PadRight(MaxL_IndIDs) & "," & Space(4))

            For j = 0 To NLoci - 1
                a = GenotypesOffspring(i, j, 0)
                b = GenotypesOffspring(i, j, 1)

                If a = -1 Then allele1 = "0" Else allele1 = AlleleIDs(j, a)
                If b = -1 Then allele2 = "0" Else allele2 = AlleleIDs(j, b)

                Select Case allele1.Length - 1
                    Case 0
                        allele1 = "00" & allele1
                    Case 1
                        allele1 = "0" & allele1
                    Case 2
                        'do nothing
                    Case Else
                        Err.Raise(9999)
                End Select

                Select Case allele2.Length - 1
                    Case 0
                        allele2 = "00" & allele2
                    Case 1
                        allele2 = "0" & allele2
                    Case 2
                        'do nothing
                    Case Else
                        Err.Raise(9999)
                End Select

                strb.Append(allele1 & allele2 & Space(3))

            Next j

            If i < NOffspring - 1 Then strb.AppendLine()
        Next

        Files_WriteToFile(strPath, strb.ToString)

    End Sub

    ''' <summary>
    ''' Computed on first access and then returned unchanged, so the frequencies reflect the
    ''' adult genotypes present at that moment. Offspring genotypes are never counted. Only
    ''' adults with both alleles scored at a locus contribute, two allele copies each.
    ''' </summary>
    Public ReadOnly Property AlleleFrequenciesRM() As Double(,)
        Get
            Dim i As Integer
            Dim j As Integer
            Dim a As Integer
            Dim b As Integer
            Dim p As Double
            Dim NInds As Integer
            Dim count As Integer
            Dim SumFrequencies As Double
            Dim temp As Double
            Dim test As Boolean


            If mAlleleFrequenciesRM Is Nothing Then
                ReDim mAlleleFrequenciesRM(0 To NLoci - 1, 0 To MaxNAlleles - 1)

                'make a copy of the required array in row-column format
                For i = 0 To NLoci - 1
                    'NInds: the number of alleles sampled at this locus
                    NInds = 0

                    'Allele frequency
                    For j = 0 To NAdultFemalesSampled - 1
                        a = GenotypesFemales(j, i, 0)
                        b = GenotypesFemales(j, i, 1)

                        ' A -1 in either allele skips this adult at this locus, so the number
                        ' of scored copies can differ between loci.
                        If a = -1 Then
                            'no data was recorded for this individual
                        ElseIf b = -1 Then
                            'no data was recorded for this individual
                        Else
                            NInds = NInds + 2
                            mAlleleFrequenciesRM(i, a) = mAlleleFrequenciesRM(i, a) + 1
                            mAlleleFrequenciesRM(i, b) = mAlleleFrequenciesRM(i, b) + 1
                        End If
                    Next j

                    'count the alleles of the males
                    For j = 0 To NAdultMalesSampled - 1
                        a = GenotypesMales(j, i, 0)
                        b = GenotypesMales(j, i, 1)

                        If a = -1 Then
                            'no data was recorded for this individual
                        ElseIf b = -1 Then
                            'no data was recorded for this individual
                        Else
                            NInds = NInds + 2
                            mAlleleFrequenciesRM(i, a) = mAlleleFrequenciesRM(i, a) + 1
                            mAlleleFrequenciesRM(i, b) = mAlleleFrequenciesRM(i, b) + 1
                        End If
                    Next j
                    For j = 0 To NAlleles(i) - 1
                        count = CInt(mAlleleFrequenciesRM(i, j))

                        ' Each count gets 1/NAlleles added and the total gets 1, so the
                        ' frequencies still sum to 1 and no allele below NAlleles ends at
                        ' zero. Example: 4 alleles, 20 scored copies and an allele seen 5
                        ' times give (5 + 0.25) / 21 = 0.25. An unseen allele gives 0.25 / 21,
                        ' about 0.0119. With no scored adult every allele gets 1/NAlleles.
                        mAlleleFrequenciesRM(i, j) = (count + (1 / NAlleles(i))) / (NInds + 1)
                    Next j
                Next i
            End If

            Return mAlleleFrequenciesRM

        End Get
    End Property

    ''' <summary>
    ''' Log10 Hardy-Weinberg probability of each offspring's genotypes, summed over scored loci
    ''' and scaled to NLoci loci.
    ''' </summary>
    Public Function HWProbabilitiesForOffspring(ByVal e1 As Double, ByVal e2 As Double) As Double()

        Dim Temp() As Double
        ReDim Temp(0 To NOffspring - 1)
        Dim pHW As Double
        Dim pAi As Double
        Dim pAj As Double
        Dim A As Integer
        Dim B As Integer
        Dim locStates As Integer
        Dim i As Integer
        Dim locus As Integer
        Dim offs As Integer
        Dim LocusIndex As Integer
        Dim pAk As Double
        Dim pAl As Double

        For offs = 0 To NOffspring - 1
            LocusIndex = 0
            For locus = 0 To NLoci - 1
                locStates = NAlleles(locus)

                A = GenotypesOffspring(offs, locus, 0)
                If A = -1 Then GoTo next_locus
                B = GenotypesOffspring(offs, locus, 1)
                If B = -1 Then GoTo next_locus

                LocusIndex = LocusIndex + 1
                pAk = AlleleFrequenciesRM(locus, A)
                pAl = AlleleFrequenciesRM(locus, B)
                pHW = 0
                If e1 + e2 > 0 Then
                    'calculate the probability of genotype A/B under Hardy-Weinberg, allowing for errors
                    pHW = HWProbability_WangErrors(A, B, pAk, pAl, e1, e2, locStates)
                Else
                    pHW = HWProbability(A, B, pAk, pAl)
                End If
                Temp(offs) = Temp(offs) + Math.Log10(pHW)

next_locus:
            Next
            If LocusIndex < NLoci Then
                ' The same rescaling as the transition probabilities, in log form. Example: 10
                ' loci with 8 scored, summing to -12, give -15.
                Temp(offs) = NLoci * (Temp(offs) / LocusIndex)
            End If
        Next

        Return Temp
    End Function


    Public Function AlleleFrequenciesToString() As String
        Dim strb As String = ""
        Dim i As Integer
        Dim j As Integer
        Dim p As Double
        Dim a As Integer
        Dim b As Integer

        For i = 0 To NLoci - 1

            strb = strb & LocusIDs(i) & vbNewLine

            For j = 0 To mNAlleles(i) - 1

                strb = strb & mAlleleIDs(i, j) & vbTab
                p = AlleleFrequenciesRM(i, j)
                If p = 0 Then strb = strb & "-" & vbNewLine
                If p > 0 Then strb = strb & Format(p, "0.00") & vbNewLine

            Next
            If i < NLoci - 1 Then strb = strb & vbNewLine
        Next

        Return strb

    End Function

    ''' <summary>
    ''' Text listing of all genotypes, with "???" for an unscored allele. When simulated errors
    ''' exist, an allele that differs from its latent value gets a "*". The star goes before the
    ''' first allele and after the second, so the padding keeps columns aligned.
    ''' </summary>
    Public Function GenotypesToString() As String
        Dim a As Integer
        Dim b As Integer
        Dim blnShowLatent As Boolean

        Dim strb As New Text.StringBuilder

        Dim allele1 As String
        Dim allele2 As String

        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim p As Double
        Dim test As Boolean
        Dim locStates As Integer

        ' Decided from the female latent array only; the three latent arrays are created
        ' together.
        If GenotypesLatentFemales Is Nothing Then
            blnShowLatent = False
        Else
            blnShowLatent = True
        End If

        strb.Append(Now & vbNewLine)
        strb.Append(vbNewLine)
        strb.Append("ADULT FEMALES" & vbNewLine)

        For i = 0 To NAdultFemalesSampled - 1
            strb.Append(mFemaleIDS(i).PadRight(MaxL_IndIDs + 3) & vbTab)
            For j = 0 To NLoci - 1
                a = GenotypesFemales(i, j, 0)
                b = GenotypesFemales(i, j, 1)

                If a = -1 Then
                    allele1 = "???"
                Else
                    allele1 = mAlleleIDs(j, a)
                    If blnShowLatent Then
                        If GenotypesLatentFemales(i, j, 0) <> a Then
                            allele1 = "*" & allele1
                        End If
                    End If
                End If
                allele1 = allele1.PadLeft(4)

                If b = -1 Then
                    allele2 = "???"
                Else
                    allele2 = mAlleleIDs(j, b)
                    If blnShowLatent Then
                        If GenotypesLatentFemales(i, j, 1) <> b Then
                            allele2 = allele2 & "*"
                        End If
                    End If
                End If
                allele2 = allele2.PadRight(4)

                strb.Append(allele1 & "/" & allele2)
                If j < NLoci - 1 Then strb.Append(Space(2))
            Next
            strb.AppendLine()
        Next

        strb.AppendLine()
        strb.AppendLine()
        strb.Append("ADULT MALES" & vbNewLine)

        For i = 0 To NAdultMalesSampled - 1
            strb.Append(MaleIDs(i).PadRight(MaxL_IndIDs + 3) & vbTab)
            For j = 0 To NLoci - 1
                a = GenotypesMales(i, j, 0)
                b = GenotypesMales(i, j, 1)

                If a = -1 Then
                    allele1 = "???"
                Else
                    allele1 = mAlleleIDs(j, a)
                    If blnShowLatent Then
                        If GenotypesLatentMales(i, j, 0) <> a Then
                            allele1 = "*" & allele1
                        End If
                    End If
                End If
                allele1 = allele1.PadLeft(4)

                If b = -1 Then
                    allele2 = "???"
                Else
                    allele2 = mAlleleIDs(j, b)
                    If blnShowLatent Then
                        If GenotypesLatentMales(i, j, 1) <> b Then
                            allele2 = allele2 & "*"
                        End If
                    End If
                End If
                allele2 = allele2.PadRight(4)

                strb.Append(allele1 & "/" & allele2)
                If j < NLoci - 1 Then strb.Append(Space(2))
            Next
            strb.AppendLine()
        Next

        strb.AppendLine()
        strb.AppendLine()
        strb.Append("OFFSPRING" & vbNewLine)
        For i = 0 To NOffspring - 1
            strb.Append(mOffspringIDs(i).PadRight(MaxL_IndIDs + 3) & vbTab)
            For j = 0 To NLoci - 1
                a = GenotypesOffspring(i, j, 0)
                b = GenotypesOffspring(i, j, 1)

                If a = -1 Then
                    allele1 = "???"
                Else
                    allele1 = mAlleleIDs(j, a)
                    If blnShowLatent Then
                        If GenotypesLatentOffspring(i, j, 0) <> a Then
                            allele1 = "*" & allele1
                        End If
                    End If
                End If
                allele1 = allele1.PadLeft(4)

                If b = -1 Then
                    allele2 = "???"
                Else
                    allele2 = mAlleleIDs(j, b)
                    If blnShowLatent Then
                        If GenotypesLatentOffspring(i, j, 1) <> b Then
                            allele2 = allele2 & "*"
                        End If
                    End If
                End If
                allele2 = allele2.PadRight(4)

                strb.Append(allele1 & "/" & allele2)
                If j < NLoci - 1 Then strb.Append(Space(2))
            Next
            If i < NOffspring - 1 Then strb.AppendLine()
        Next

        Return strb.ToString()
    End Function

    ''' <summary>
    ''' Lists only the first linear phenotype, and only for sampled females.
    ''' </summary>
    Public Function PhenotypesToString() As String
        Dim strb As New Text.StringBuilder
        Dim i As Integer
        For i = 0 To NAdultFemalesSampled - 1
            strb.Append(FemaleIDs(i) & vbTab & Format(PhenotypesLinearFemales(i, 0), "0.0000") & vbNewLine)
        Next

        Return strb.ToString
    End Function

    Public Function NAllelesToString() As String
        Dim i As Integer
        Dim str As String

        ' The header column width is taken from the first padded locus ID, so at least one
        ' locus is needed.
        str = "Locus".PadRight(LocusIDsPadded(0).Length) & vbTab & "NAlleles" & vbNewLine

        For i = 0 To NLoci - 1
            str = str & LocusIDsPadded(i) & vbTab & mNAlleles(i)
            If i < NLoci - 1 Then str = str & vbNewLine
        Next

        Return str

    End Function


End Class
