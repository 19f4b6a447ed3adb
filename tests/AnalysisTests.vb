''' <summary>
''' Simulation and analysis jobs of the main window, through the CParentsOffspring calls its
''' handlers make. In parents.txt offspring O1 to O3 are F1xM1, F2xM2 and F3xM3, O4 is F4xM4 with
''' a misscored allele at Omy3, O5 has mother F1 and an unsampled father, and O6 (F1xM2) has an
''' unscored allele at Omy3; F3 has one at Omy2.
''' </summary>
Public Class AnalysisTests

    ' The error-rate dialog's defaults.
    Private Const e1 As Double = 0.01
    Private Const e2 As Double = 0.005

    ''' <summary>
    ''' Simulates 5 sampled females, 6 sampled males and 40 offspring from the parents file, then
    ''' checks that every offspring's alleles can have come from its recorded dam and sire.
    ''' </summary>
    <Fact>
    Public Sub SimulateData_OffspringCarryAnAlleleOfEachRecordedParent()
        Dim GP As New kalinowski_library.CGENEPOPGenotypes
        Assert.True(GP.ReadGENEPOPFile(DataFile("parents.txt")))
        Dim mData As New CParentsOffspring
        ' The three simulation steps run in this order: parentage, adult genotypes, then
        ' genotyping error; zero is passed for both error arguments because the check below
        ' expects exact Mendelian inheritance.
        mData.SimulateParentage_SalmonidModel_SingleStock(5, 6, 40, 0.1, 1.0)
        mData.SimulateGenotypesOfAdults_GENEPOP(GP)
        mData.SimulateGenotypingError_Wang(0, 0)

        Assert.Equal(5, mData.NAdultFemalesSampled)
        Assert.Equal(6, mData.NAdultMalesSampled)
        Assert.Equal(40, mData.NOffspring)
        Assert.Equal(3, mData.NLoci)
        ' The pair search runs on simulated data as on an opened file.
        Dim Females(,) As Integer = Nothing, Males(,) As Integer = Nothing
        Dim MM(,) As Integer = Nothing, PT(,) As Double = Nothing
        mData.FindParentPairsWithFewestMismatches(Females, Males, MM, PT)
        For O As Integer = 0 To 39
            Dim Dam As Integer = mData.OffspringDams(O)
            Dim Sire As Integer = mData.OffspringSires(O)
            ' A dam index of 5 or a sire index of 6, one past the sampled adults, marks an
            ' unsampled parent; when both parents were sampled, the best pair must show no
            ' mismatch.
            If Dam < 5 And Sire < 6 Then Assert.Equal(0, MM(O, 0))
            For L As Integer = 0 To 2
                Dim o1 As Integer = mData.GenotypesOffspring(O, L, 0)
                Dim o2 As Integer = mData.GenotypesOffspring(O, L, 1)
                Dim FromDam1 As Boolean = Dam = 5 OrElse Carries(mData.GenotypesFemales, Dam, L, o1)
                Dim FromDam2 As Boolean = Dam = 5 OrElse Carries(mData.GenotypesFemales, Dam, L, o2)
                Dim FromSire1 As Boolean = Sire = 6 OrElse Carries(mData.GenotypesMales, Sire, L, o1)
                Dim FromSire2 As Boolean = Sire = 6 OrElse Carries(mData.GenotypesMales, Sire, L, o2)
                ' Either offspring allele may be the maternal one, so both assignments are tried,
                ' and an unsampled parent can have passed any allele.
                Assert.True((FromDam1 And FromSire2) Or (FromDam2 And FromSire1), "offspring " & O & ", locus " & L)
            Next
        Next
    End Sub

    ''' <summary>
    ''' True when individual ind has allele a at locus L; an unscored allele (-1) never counts as
    ''' carried.
    ''' </summary>
    Private Shared Function Carries(ByVal g(,,) As Integer, ByVal ind As Integer, ByVal L As Integer, ByVal a As Integer) As Boolean
        Return a >= 0 And (g(ind, L, 0) = a Or g(ind, L, 1) = a)
    End Function

    <Fact>
    Public Sub EstimateReproductiveSuccess_AssignsTheTrueParents()
        Dim mData As CParentsOffspring = OpenTestData()
        Dim TPed(,,) As Double = Nothing
        Dim RSPed(,) As Double = Nothing
        ' The transition probabilities at the dialog's default error rates feed the
        ' reproductive-success estimate, and both arrays then feed paternity and maternity, so the
        ' calls must run in this order.
        mData.CalculateTransitionProbabilities_WangErrors(e1, e2, TPed)
        mData.EstimateReproductiveSuccess_ML_MissingParents(TPed, RSPed)
        Dim Fathers() As Integer = Nothing, PFathers() As Double = Nothing
        Dim Mothers() As Integer = Nothing, PMothers() As Double = Nothing
        mData.EstimatePaternity(TPed, RSPed, Fathers, PFathers)
        mData.EstimateMaternity(TPed, RSPed, Mothers, PMothers)
        Dim IRSFemale() As Double = Nothing, IRSMale() As Double = Nothing
        mData.CalculateIndRS(RSPed, IRSFemale, IRSMale)

        ' O1 to O3 have parents with the same index as the offspring.
        For O As Integer = 0 To 2
            Assert.Equal(O, Mothers(O))
            Assert.Equal(O, Fathers(O))
        Next
        ' O5's mother is F1 (index 0), and its father goes to index 4, one past the four sampled
        ' males, the unsampled-parent slot.
        Assert.Equal(0, Mothers(4))
        Assert.Equal(4, Fathers(4))
        ' The individual reproductive successes of each sex add to one, to six decimal places.
        Assert.Equal(1.0, IRSFemale.Sum(), 6)
        Assert.Equal(1.0, IRSMale.Sum(), 6)
    End Sub

    <Fact>
    Public Sub FindParentPairsWithFewestMismatches_ListsTheTruePairFirst()
        Dim mData As CParentsOffspring = OpenTestData()
        Dim Females(,) As Integer = Nothing, Males(,) As Integer = Nothing
        Dim MM(,) As Integer = Nothing, PT(,) As Double = Nothing
        mData.FindParentPairsWithFewestMismatches(Females, Males, MM, PT)

        For O As Integer = 0 To 2
            ' Column 0 holds the pair with the fewest mismatches: for O1 to O3 this is the true
            ' parents with none, and the pair in column 1 has at least one.
            Assert.Equal({O, O, 0}, {Females(O, 0), Males(O, 0), MM(O, 0)})
            Assert.True(MM(O, 1) > 0)
        Next
        ' O4's misscored Omy3 allele leaves its true pair F4xM4 with one mismatch; for O1 the best
        ' pair also has the higher value in PT.
        Assert.Equal({3, 3, 1}, {Females(3, 0), Males(3, 0), MM(3, 0)})
        Assert.True(PT(0, 0) > PT(0, 1))
    End Sub

    <Fact>
    Public Sub FindParentsWithFewestMismatches_SortsEachSexByMismatches()
        Dim mData As CParentsOffspring = OpenTestData()
        Dim Mothers(,) As Integer = Nothing, MMMothers(,) As Integer = Nothing
        Dim Fathers(,) As Integer = Nothing, MMFathers(,) As Integer = Nothing
        mData.FindMothersWithFewestMismatches(Mothers, MMMothers)
        mData.FindFathersWithFewestMismatches(Fathers, MMFathers)

        For O As Integer = 0 To 5
            ' Mismatch counts along each row must not decrease over the first four columns.
            For a As Integer = 1 To 3
                Assert.True(MMMothers(O, a - 1) <= MMMothers(O, a))
                Assert.True(MMFathers(O, a - 1) <= MMFathers(O, a))
            Next
        Next
        Assert.Equal({2, 0}, {Mothers(2, 0), MMMothers(2, 0)})
        Assert.Equal({2, 0}, {Fathers(2, 0), MMFathers(2, 0)})
        ' O5's father was not sampled: every male mismatches at all three loci.
        Assert.Equal(3, MMFathers(4, 0))
        ' O6's unscored allele at Omy3 leaves M2 unexcluded.
        Assert.Equal({1, 0}, {Fathers(5, 0), MMFathers(5, 0)})
    End Sub

    <Fact>
    Public Sub EstimateErrorRates_EndsWithinTheDialogBoundsAndTracesEachCycle()
        Dim mData As CParentsOffspring = OpenTestData()
        ' GetTempFileName creates an empty file, so the lines read back are only the estimate's
        ' trace.
        Dim sFile As String = Path.GetTempFileName()
        Dim r1, r2 As Double
        mData.EstimateErrorRatesWang_DownhillSimplex(r1, r2, sFile)
        Dim Lines() As String = File.ReadAllLines(sFile)
        File.Delete(sFile)

        ' Each rate ends within its dialog bound: 0 to 1 for the first, 0 to 0.5 for the second.
        Assert.InRange(r1, 0.0, 1.0)
        Assert.InRange(r2, 0.0, 0.5)
        Assert.StartsWith("LogLikelihood", Lines(1))
        Assert.True(Lines.Length > 3)
        For Each Line As String In Lines.Skip(3)
            ' From the fourth line on, each line is one cycle: a number, optional spaces, a tab,
            ' then two rates to six decimals four spaces apart, as in 12, a tab, 0.010000, four
            ' spaces, 0.005000.
            Assert.Matches("^[0-9.]+ *\t[0-9]\.[0-9]{6} {4}[0-9]\.[0-9]{6}$", Line)
        Next
    End Sub

    <Fact>
    Public Sub HWProbabilitiesForOffspring_IsLog10OfTheHardyWeinbergProbability()
        Dim mData As CParentsOffspring = OpenTestData()
        Dim HWP() As Double = mData.HWProbabilitiesForOffspring(0, 0)
        Dim f(,) As Double = mData.AlleleFrequenciesRM

        ' O1 is heterozygous at each locus: 2pq.
        Dim Expected As Double = 0
        For L As Integer = 0 To 2
            ' Log10 of 2pq, summed over loci: with frequencies 0.2 and 0.1, a locus adds
            ' log10(0.04), about -1.398.
            Expected += Math.Log10(2 * f(L, mData.GenotypesOffspring(0, L, 0)) * f(L, mData.GenotypesOffspring(0, L, 1)))
        Next
        Assert.Equal(Expected, HWP(0), 9)

        ' O6 is scored at two loci; their sum is scaled to three.
        Dim TwoLoci As Double = 0
        For L As Integer = 0 To 1
            TwoLoci += Math.Log10(2 * f(L, mData.GenotypesOffspring(5, L, 0)) * f(L, mData.GenotypesOffspring(5, L, 1)))
        Next
        ' Being scored at two of the three loci scales the sum by 3/2, so a two-locus sum of -2.4
        ' becomes -3.6.
        Assert.Equal(TwoLoci * 3 / 2, HWP(5), 9)
    End Sub

End Class
