' Computes probabilities of observed genotypes at one locus for parent–offspring trios and for
' single parent–offspring pairs, where an observed genotype may differ from the latent one through
' two rates, e1 and e2, passed to CParentsOffspring.PObsGenotypeFromLatent_Wang. Each probability
' is a sum over latent genotypes, weighted by Hardy–Weinberg genotype frequencies. The
' transmission functions then divide by HWProbability_WangErrors for each observed parent, so they
' depend on it for their denominators. The unsuffixed versions shrink the allele list to the
' observed alleles plus one pooled entry numbered k that holds the leftover frequency, while the
' _Slow versions loop over all k alleles using a frequency table indexed by locus and allele. A
' few small helpers for minimums, string lengths and rounding to multiples of six sit alongside.
Imports kalinowski_library

Module Temp

    ''' <summary>
    ''' Returns the smallest argument. With no arguments it returns 0, the default of min, because
    ''' the seed from a(0) is skipped. Example: (5, 3, 8) seeds min with 5, then 3 replaces it,
    ''' giving 3.
    ''' </summary>
    Public Function MinimumInteger(ByVal ParamArray a() As Integer) As Integer

        Dim min As Integer
        ' Seeding with the first element instead of 0 keeps all-positive inputs from returning 0.
        If a.Length > 0 Then min = a(0)

        For Each i As Integer In a
            If i < min Then min = i
        Next i

        Return min

    End Function

    ''' <summary>
    ''' Sums over every pair of latent dam and sire genotypes built from a short allele list. Each
    ''' term multiplies the HW frequency of each genotype, the weight of each parent's observation
    ''' given that genotype, and the average offspring-observation weight over the allele
    ''' combinations the parents can pass on. Dividing by both parents' marginal weights conditions
    ''' the result on the observed parents. The function-name variable is the accumulator and starts
    ''' at 0. FDamObs*, FSireObs* and FOffObs* are the population frequencies of the matching
    ''' observed alleles.
    ''' </summary>
    Function TransmissionProbability_WangErrors(ByVal DamObs1 As Integer, ByVal DamObs2 As Integer, ByVal SireObs1 As Integer, ByVal SireObs2 As Integer, ByVal OffObs1 As Integer, ByVal OffObs2 As Integer, ByVal FDamObs1 As Double, ByVal FDamObs2 As Double, ByVal FSireObs1 As Double, ByVal FSireObs2 As Double, ByVal FOffObs1 As Double, ByVal FOffObs2 As Double, ByVal e1 As Double, ByVal e2 As Double, ByVal k As Integer) As Double

        Debug.Assert(DamObs1 >= 0 And DamObs1 < k)
        Debug.Assert(DamObs2 >= 0 And DamObs2 < k)
        Debug.Assert(SireObs1 >= 0 And SireObs1 < k)
        Debug.Assert(SireObs1 >= 0 And SireObs1 < k)
        Debug.Assert(FDamObs1 >= 0 And FDamObs1 <= 1)
        Debug.Assert(FDamObs2 >= 0 And FDamObs2 <= 1)
        Debug.Assert(FSireObs1 >= 0 And FSireObs1 <= 1)
        Debug.Assert(FSireObs1 >= 0 And FSireObs1 <= 1)
        Debug.Assert(e1 >= 0 And e1 <= 1)
        Debug.Assert(e2 >= 0 And e2 <= 1)

        ' ---- INITIALIZE ---- '
        Dim i As Integer
        Dim AlleleIsListed As Boolean

        ' Get names of possible alleles in dam's alleles.  These are the observed alleles plus the alleles "already present" which is taken to be allele k.  We represent alleles as number between 0 and the total number of alleles at the locus, k, minus one.
        Dim DamAlleles(3) As Integer
        ' Upper bound 3 gives four slots, enough for two dam alleles plus two offspring alleles
        ' when all four differ; the later ReDim adds a fifth slot for the pooled allele k.
        Dim DamAlleleFreqs(3) As Double
        Dim n_dam_alleles As Integer

        ' Get names of possible alleles in sire's alleles.
        Dim SireAlleles(3) As Integer
        Dim SireAlleleFreqs(3) As Double
        Dim n_sire_alleles As Integer

        ' ---- FORM LIST OF POSSIBLE DAM ALLELES, INCLUDING OTHER ALLELES PRESENT AT k MINUS ONE SITES, BUT NOT PRESENT AT THE LOCUS BEING CONSIDERED ---- '

        n_dam_alleles = 1
        ' n_dam_alleles counts filled slots: it starts at 1 for DamObs1, and each append
        ' increments it first, then writes at index n-1.
        DamAlleles(0) = DamObs1
        DamAlleleFreqs(0) = FDamObs1

        ' A homozygous dam adds no second entry, so the list holds only distinct allele numbers,
        ' which the genotype loops rely on to visit each genotype once.
        If DamObs1 <> DamObs2 Then
            n_dam_alleles += 1
            DamAlleles(n_dam_alleles - 1) = DamObs2
            DamAlleleFreqs(n_dam_alleles - 1) = FDamObs2
        End If

        AlleleIsListed = False
        For i = 0 To n_dam_alleles - 1
            ' For a listed allele, the dam-side frequency is kept and FOffObs1 is not used.
            If OffObs1 = DamAlleles(i) Then AlleleIsListed = True : Exit For
        Next i

        ' An offspring allele not already listed is appended so that latent dam genotypes
        ' containing it are enumerated; its frequency comes from the offspring-side argument.
        If Not AlleleIsListed Then
            n_dam_alleles += 1
            DamAlleles(n_dam_alleles - 1) = OffObs1
            DamAlleleFreqs(n_dam_alleles - 1) = FOffObs1
        End If

        ' The second offspring allele is checked against the list including any allele just
        ' appended, so a homozygous offspring adds at most one entry.
        AlleleIsListed = False
        For i = 0 To n_dam_alleles - 1
            If OffObs2 = DamAlleles(i) Then AlleleIsListed = True : Exit For
        Next i

        If Not AlleleIsListed Then
            n_dam_alleles += 1
            DamAlleles(n_dam_alleles - 1) = OffObs2
            DamAlleleFreqs(n_dam_alleles - 1) = FOffObs2
        End If

        ' Resizing to upper bound n_dam_alleles keeps entries 0 to n-1 and adds slot n for the
        ' pooled allele, trimming unused slots when fewer than four were filled. Example: dam
        ' (2,5), offspring (5,7), k=10 gives [2,5,7] and then [2,5,7,10].
        ReDim Preserve DamAlleles(n_dam_alleles), DamAlleleFreqs(n_dam_alleles)

        DamAlleles(n_dam_alleles) = k
        ' The pooled entry gets 1 minus the listed frequencies, so all entries sum to 1; the
        ' listed frequencies must sum to at most 1 for it to stay non-negative. Example: 0.1, 0.2
        ' and 0.05 leave 0.65.
        DamAlleleFreqs(n_dam_alleles) = 1.0#
        For i = 0 To n_dam_alleles - 1
            DamAlleleFreqs(n_dam_alleles) -= DamAlleleFreqs(i)
        Next i

        ' ---- FORM LIST OF POSSIBLE SIRE ALLELES, INCLUDING OTHER ALLELES PRESENT AT k MINUS ONE SITES, BUT NOT PRESENT AT THE LOCUS BEING CONSIDERED ---- '

        n_sire_alleles = 1
        ' Built the same way as the dam list, so the sire's latent genotypes can also contain the
        ' offspring's alleles and the pooled allele k.
        SireAlleles(0) = SireObs1
        SireAlleleFreqs(0) = FSireObs1

        If SireObs1 <> SireObs2 Then
            n_sire_alleles += 1
            SireAlleles(n_sire_alleles - 1) = SireObs2
            SireAlleleFreqs(n_sire_alleles - 1) = FSireObs2
        End If

        AlleleIsListed = False

        For i = 0 To n_sire_alleles - 1
            If OffObs1 = SireAlleles(i) Then AlleleIsListed = True : Exit For
        Next i

        If Not AlleleIsListed Then
            n_sire_alleles += 1
            SireAlleles(n_sire_alleles - 1) = OffObs1
            SireAlleleFreqs(n_sire_alleles - 1) = FOffObs1
        End If

        AlleleIsListed = False
        For i = 0 To n_sire_alleles - 1
            If OffObs2 = SireAlleles(i) Then AlleleIsListed = True : Exit For
        Next i

        If Not AlleleIsListed Then
            n_sire_alleles += 1
            SireAlleles(n_sire_alleles - 1) = OffObs2
            SireAlleleFreqs(n_sire_alleles - 1) = FOffObs2
        End If

        ReDim Preserve SireAlleles(n_sire_alleles), SireAlleleFreqs(n_sire_alleles)

        SireAlleles(n_sire_alleles) = k
        SireAlleleFreqs(n_sire_alleles) = 1.0#
        For i = 0 To n_sire_alleles - 1
            SireAlleleFreqs(n_sire_alleles) -= SireAlleleFreqs(i)
        Next i

        ' ---- LOOP OVER GENOTYPES IN POPULATION AND SUM ---- '

        Dim prob_dam, prob_sire, pop_prob, pop_freq As Double
        Dim prob_latent_dam, prob_latent_sire, prob_latent_off As Double
        Dim i1, i2, i3, i4 As Integer
        Dim dam_allele_1, dam_allele_2, sire_allele_1, sire_allele_2 As Integer
        Dim dam_allele_1_freq, dam_allele_2_freq, sire_allele_1_freq, sire_allele_2_freq As Double

        ' Both loops run to n_dam_alleles inclusive, covering the pooled entry, and i2 starts at
        ' i1 so each unordered genotype is visited once: four entries give 4*5/2 = 10 dam
        ' genotypes.
        For i1 = 0 To n_dam_alleles
            dam_allele_1 = DamAlleles(i1)
            dam_allele_1_freq = DamAlleleFreqs(i1)
            For i2 = i1 To n_dam_alleles
                dam_allele_2 = DamAlleles(i2)
                dam_allele_2_freq = DamAlleleFreqs(i2)
                ' Homozygous genotypes get p^2 and heterozygous ones 2pq; with p=0.1 and q=0.2
                ' these are 0.01 and 0.04. Comparing allele numbers matches comparing indices
                ' because the list has no duplicates.
                If dam_allele_1 = dam_allele_2 Then
                    pop_freq = dam_allele_1_freq ^ 2
                Else
                    pop_freq = 2.0# * dam_allele_1_freq * dam_allele_2_freq
                End If
                ' Computed once per dam genotype, outside the sire loops, since it depends only on
                ' the dam's latent and observed alleles.
                prob_latent_dam = CParentsOffspring.PObsGenotypeFromLatent_Wang(dam_allele_1, dam_allele_2, DamObs1, DamObs2, k, e1, e2)

                For i3 = 0 To n_sire_alleles
                    sire_allele_1 = SireAlleles(i3)
                    sire_allele_1_freq = SireAlleleFreqs(i3)
                    For i4 = i3 To n_sire_alleles
                        sire_allele_2 = SireAlleles(i4)
                        sire_allele_2_freq = SireAlleleFreqs(i4)
                        ' pop_prob is the sire's HW genotype frequency, formed the same way as
                        ' pop_freq for the dam.
                        If sire_allele_1 = sire_allele_2 Then
                            pop_prob = sire_allele_1_freq ^ 2
                        Else
                            pop_prob = 2.0# * sire_allele_1_freq * sire_allele_2_freq
                        End If
                        prob_latent_sire = CParentsOffspring.PObsGenotypeFromLatent_Wang(sire_allele_1, sire_allele_2, SireObs1, SireObs2, k, e1, e2)
                        ' Each parent passes either allele with probability one half, so each of
                        ' the four dam–sire allele pairings gets 0.25 and the offspring weight is
                        ' their average.
                        prob_latent_off = 0.25# * CParentsOffspring.PObsGenotypeFromLatent_Wang(dam_allele_1, sire_allele_1, OffObs1, OffObs2, k, e1, e2) + 0.25# * CParentsOffspring.PObsGenotypeFromLatent_Wang(dam_allele_1, sire_allele_2, OffObs1, OffObs2, k, e1, e2) + 0.25# * CParentsOffspring.PObsGenotypeFromLatent_Wang(dam_allele_2, sire_allele_1, OffObs1, OffObs2, k, e1, e2) + 0.25# * CParentsOffspring.PObsGenotypeFromLatent_Wang(dam_allele_2, sire_allele_2, OffObs1, OffObs2, k, e1, e2)
                        ' Each term is dam frequency × dam observation weight × sire frequency ×
                        ' sire observation weight × offspring weight.
                        TransmissionProbability_WangErrors += pop_freq * prob_latent_dam * (pop_prob * prob_latent_sire) * prob_latent_off
                    Next i4
                Next i3
            Next i2
        Next i1

        ' The denominators use the same pooled construction for each parent alone, without the
        ' offspring alleles; HWProbability_WangErrors asserts a result above 0, which keeps the
        ' division defined.
        prob_sire = HWProbability_WangErrors(SireObs1, SireObs2, FSireObs1, FSireObs2, e1, e2, k)
        prob_dam = HWProbability_WangErrors(DamObs1, DamObs2, FDamObs1, FDamObs2, e1, e2, k)

        ' Dividing the joint sum by the product of the two parents' marginal weights conditions it
        ' on the parents' observations.
        TransmissionProbability_WangErrors /= (prob_sire * prob_dam)

        Debug.Assert(TransmissionProbability_WangErrors >= 0 And TransmissionProbability_WangErrors <= 1)

    End Function

    ''' <summary>
    ''' Computes the same kind of sum as TransmissionProbability_WangErrors without pooling: both
    ''' parents range over every latent genotype of alleles 0 to k-1, with frequencies read from
    ''' f(locus, allele). That gives (k(k+1)/2)^2 genotype pairs with four offspring calls each; for
    ''' k=10 that is 55*55 = 3025 pairs. The denominators still come from the pooled
    ''' HWProbability_WangErrors.
    ''' </summary>
    Function TransmissionProbability_WangErrors_Slow(ByVal DamObs1 As Integer, ByVal DamObs2 As Integer, ByVal SireObs1 As Integer, ByVal SireObs2 As Integer, ByVal OffObs1 As Integer, ByVal OffObs2 As Integer, ByVal f(,) As Double, ByVal locus As Integer, ByVal e1 As Double, ByVal e2 As Double, ByVal k As Integer) As Double

        Debug.Assert(DamObs1 >= 0 And DamObs1 < k)
        Debug.Assert(DamObs2 >= 0 And DamObs2 < k)
        Debug.Assert(SireObs1 >= 0 And SireObs1 < k)
        Debug.Assert(SireObs1 >= 0 And SireObs1 < k)
        Debug.Assert(e1 >= 0.0# And e1 <= 1.0#)
        Debug.Assert(e2 >= 0.0# And e2 <= 1.0#)

        Dim i1, i2, i3, i4 As Integer
        Dim freq1, freq2, freq3, freq4 As Double
        Dim dam_freq_1, dam_freq_2 As Double
        Dim latent_freq_1, latent_freq_2 As Double
        Dim pop_freq, prob_dam, prob_latent_dam, pop_prob, prob_latent_sire, prob_off, prob_sire As Double

        ' freq1 to freq4 are read only for the denominators at the end.
        freq1 = f(locus, SireObs1)
        freq2 = f(locus, SireObs2)
        freq3 = f(locus, DamObs1)
        freq4 = f(locus, DamObs2)

        ' ---- LOOP OVER GENOTYPES IN POPULATION AND SUM ---- '
        For i1 = 0 To k - 1
            dam_freq_1 = f(locus, i1)
            For i2 = i1 To k - 1
                dam_freq_2 = f(locus, i2)
                ' Indices double as allele numbers here, so i1 = i2 means a homozygous latent
                ' genotype.
                If i1 = i2 Then pop_freq = dam_freq_1 ^ 2 Else pop_freq = 2.0# * dam_freq_1 * dam_freq_2
                prob_latent_dam = CParentsOffspring.PObsGenotypeFromLatent_Wang(i1, i2, DamObs1, DamObs2, k, e1, e2)
                For i3 = 0 To k - 1
                    latent_freq_1 = f(locus, i3)
                    For i4 = i3 To k - 1
                        latent_freq_2 = f(locus, i4)
                        If i3 = i4 Then pop_prob = latent_freq_1 ^ 2 Else pop_prob = 2.0# * latent_freq_1 * latent_freq_2
                        prob_latent_sire = CParentsOffspring.PObsGenotypeFromLatent_Wang(i3, i4, SireObs1, SireObs2, k, e1, e2)
                        ' The same 0.25-weighted average over the four allele pairings as in the
                        ' pooled version, using indices as alleles.
                        prob_off = 0.25# * CParentsOffspring.PObsGenotypeFromLatent_Wang(i1, i3, OffObs1, OffObs2, k, e1, e2) + 0.25# * CParentsOffspring.PObsGenotypeFromLatent_Wang(i1, i4, OffObs1, OffObs2, k, e1, e2) + 0.25# * CParentsOffspring.PObsGenotypeFromLatent_Wang(i2, i3, OffObs1, OffObs2, k, e1, e2) + 0.25# * CParentsOffspring.PObsGenotypeFromLatent_Wang(i2, i4, OffObs1, OffObs2, k, e1, e2)
                        TransmissionProbability_WangErrors_Slow += pop_freq * prob_latent_dam * (pop_prob * prob_latent_sire) * prob_off
                    Next i4
                Next i3
            Next i2
        Next i1

        prob_sire = HWProbability_WangErrors(SireObs1, SireObs2, freq1, freq2, e1, e2, k)
        prob_dam = HWProbability_WangErrors(DamObs1, DamObs2, freq3, freq4, e1, e2, k)
        TransmissionProbability_WangErrors_Slow /= (prob_sire * prob_dam)

        Debug.Assert(TransmissionProbability_WangErrors_Slow >= 0 And TransmissionProbability_WangErrors_Slow <= 1)

    End Function

    ''' <summary>
    ''' Handles one known parent with the other parent unobserved. The known parent's latent
    ''' genotype is summed over as in the trio case, while the allele from the unknown parent is
    ''' drawn from a short list weighted by population frequency instead of from a modeled genotype.
    ''' The sum is divided only by the known parent's marginal weight.
    ''' </summary>
    Function TransmissionProbability_OneParentUnknown_WangErrors(ByVal ParentObs1 As Integer, ByVal ParentObs2 As Integer, ByVal OffObs1 As Integer, ByVal OffObs2 As Integer, ByVal FParentObs1 As Double, ByVal FParentObs2 As Double, ByVal FOffObs1 As Double, ByVal FOffObs2 As Double, ByVal e1 As Double, ByVal e2 As Double, ByVal k As Integer) As Double

        Debug.Assert(ParentObs1 >= 0)
        Debug.Assert(ParentObs2 >= 0)
        Debug.Assert(FParentObs1 >= 0 And FParentObs1 <= 1)
        Debug.Assert(FParentObs2 >= 0 And FParentObs2 <= 1)
        Debug.Assert(FOffObs1 >= 0 And FOffObs1 <= 1)
        Debug.Assert(FOffObs2 >= 0 And FOffObs2 <= 1)
        Debug.Assert(e1 >= 0 And e1 <= 1)
        Debug.Assert(e2 >= 0 And e2 <= 1)

        Dim i As Integer
        Dim AlleleIsListed As Boolean

        ' The possible alleles in the "unknown parent" are the other alleles.  Other
        ' alleles are modeled as an "already present" allele whose name is k.
        Dim ParentAlleles(3) As Integer
        Dim ParentAlleleFreqs(3) As Double
        Dim n_parent_alleles As Integer

        ' ---- FORM LIST OF POSSIBLE PARENT ALLELES, INCLUDING OTHER ALLELES PRESENT ON k MINUS ONE SITES, BUT NOT PRESENT AT THE LOCUS BEING CONSIDERED ---- '

        n_parent_alleles = 1
        ' The known parent's list is built like the dam list: observed alleles, then offspring
        ' alleles not yet listed, then the pooled allele k with the leftover frequency.
        ParentAlleles(0) = ParentObs1
        ParentAlleleFreqs(0) = FParentObs1

        If ParentObs1 <> ParentObs2 Then
            n_parent_alleles += 1
            ParentAlleles(1) = ParentObs2
            ParentAlleleFreqs(1) = FParentObs2
        End If

        AlleleIsListed = False
        For i = 0 To n_parent_alleles - 1
            If OffObs1 = ParentAlleles(i) Then AlleleIsListed = True : Exit For
        Next i

        If Not AlleleIsListed Then
            n_parent_alleles += 1
            ParentAlleles(n_parent_alleles - 1) = OffObs1
            ParentAlleleFreqs(n_parent_alleles - 1) = FOffObs1
        End If

        AlleleIsListed = False
        For i = 0 To n_parent_alleles - 1
            If OffObs2 = ParentAlleles(i) Then AlleleIsListed = True : Exit For
        Next i

        If Not AlleleIsListed Then
            n_parent_alleles += 1
            ParentAlleles(n_parent_alleles - 1) = OffObs2
            ParentAlleleFreqs(n_parent_alleles - 1) = FOffObs2
        End If

        ReDim Preserve ParentAlleles(n_parent_alleles), ParentAlleleFreqs(n_parent_alleles)

        ParentAlleles(n_parent_alleles) = k
        ParentAlleleFreqs(n_parent_alleles) = 1.0#
        For i = 0 To n_parent_alleles - 1
            ParentAlleleFreqs(n_parent_alleles) -= ParentAlleleFreqs(i)
        Next i

        ' ---- FORM LIST OF POSSIBLE OFFSPRING ALLELES ---- '

        Dim n_off_alleles As Integer
        Dim OffAlleles() As Integer
        Dim OffAlleleProbs() As Double

        ' The unknown parent's allele can be one of the offspring's observed alleles or the pooled
        ' allele k; n_off_alleles is the upper index, not the count. A homozygous offspring with
        ' FOffObs1 = 0.3 gives [OffObs1, k] with [0.3, 0.7]; a heterozygous one with 0.3 and 0.1
        ' gives [OffObs1, OffObs2, k] with [0.3, 0.1, 0.6].
        If OffObs1 = OffObs2 Then
            ReDim OffAlleles(1) : ReDim OffAlleleProbs(1)
            n_off_alleles = 1
            OffAlleles(0) = OffObs1 : OffAlleles(1) = k
            OffAlleleProbs(0) = FOffObs1 : OffAlleleProbs(1) = 1.0# - FOffObs1
        Else
            ReDim OffAlleles(2) : ReDim OffAlleleProbs(2)
            n_off_alleles = 2
            OffAlleles(0) = OffObs1 : OffAlleles(1) = OffObs2 : OffAlleles(2) = k
            OffAlleleProbs(0) = FOffObs1 : OffAlleleProbs(1) = FOffObs2 : OffAlleleProbs(2) = 1.0# - FOffObs1 - FOffObs2
        End If

        ' ---- LOOP OVER GENOTYPES IN POPULATION AND SUM ---- '

        Dim i1, i2, i3 As Integer
        Dim ParentAllele1, ParentAllele2, OffAllele As Integer
        Dim ParentAlleleFreq1, ParentAlleleFreq2, OffAlleleProb As Double
        Dim prob_latent_parent, prob_parent, pop_freq, prob_unknown_parent As Double

        ' This is a single pass over the unordered latent genotypes of the known parent, inclusive
        ' of the pooled entry.
        For i1 = 0 To n_parent_alleles
            ParentAllele1 = ParentAlleles(i1)
            ParentAlleleFreq1 = ParentAlleleFreqs(i1)
            For i2 = i1 To n_parent_alleles
                ParentAllele2 = ParentAlleles(i2)
                ParentAlleleFreq2 = ParentAlleleFreqs(i2)
                If ParentAllele1 = ParentAllele2 Then
                    pop_freq = ParentAlleleFreq1 ^ 2.0#
                Else
                    pop_freq = 2.0# * ParentAlleleFreq1 * ParentAlleleFreq2
                End If
                prob_latent_parent = CParentsOffspring.PObsGenotypeFromLatent_Wang(ParentAllele1, ParentAllele2, ParentObs1, ParentObs2, k, e1, e2)
                For i3 = 0 To n_off_alleles
                    OffAllele = OffAlleles(i3)
                    OffAlleleProb = OffAlleleProbs(i3)
                    ' The known parent passes either latent allele with probability one half, each
                    ' paired with the unknown parent's allele OffAllele.
                    prob_unknown_parent = 0.5# * CParentsOffspring.PObsGenotypeFromLatent_Wang(ParentAllele1, OffAllele, OffObs1, OffObs2, k, e1, e2) + 0.5# * CParentsOffspring.PObsGenotypeFromLatent_Wang(ParentAllele2, OffAllele, OffObs1, OffObs2, k, e1, e2)
                    ' Each term weights the pair by the parent's genotype frequency, its
                    ' observation weight and the probability OffAlleleProb of the unknown parent's
                    ' allele.
                    TransmissionProbability_OneParentUnknown_WangErrors += pop_freq * prob_latent_parent * OffAlleleProb * prob_unknown_parent
                Next i3
            Next i2
        Next i1

        prob_parent = HWProbability_WangErrors(ParentObs1, ParentObs2, FParentObs1, FParentObs2, e1, e2, k)

        ' Only the known parent's marginal is divided out, since the unknown parent enters through
        ' OffAlleleProbs, which sum to 1 by construction.
        TransmissionProbability_OneParentUnknown_WangErrors /= prob_parent

        Debug.Assert(TransmissionProbability_OneParentUnknown_WangErrors >= 0 And TransmissionProbability_OneParentUnknown_WangErrors <= 1)

    End Function

    ''' <summary>
    ''' The body repeats TransmissionProbability_OneParentUnknown_WangErrors step for step, so it
    ''' gives the same result; see that function for how the allele lists and weights are formed.
    ''' </summary>
    Function TransmissionProbability_OneParentUnknown_WangErrors_Medium(ByVal ParentObs1 As Integer, ByVal ParentObs2 As Integer, ByVal OffObs1 As Integer, ByVal OffObs2 As Integer, ByVal FParentObs1 As Double, ByVal FParentObs2 As Double, ByVal FOffObs1 As Double, ByVal FOffObs2 As Double, ByVal e1 As Double, ByVal e2 As Double, ByVal k As Integer) As Double

        Debug.Assert(ParentObs1 >= 0)
        Debug.Assert(ParentObs2 >= 0)
        Debug.Assert(FParentObs1 >= 0 And FParentObs1 <= 1)
        Debug.Assert(FParentObs2 >= 0 And FParentObs2 <= 1)
        Debug.Assert(FOffObs1 >= 0 And FOffObs1 <= 1)
        Debug.Assert(FOffObs2 >= 0 And FOffObs2 <= 1)
        Debug.Assert(e1 >= 0 And e1 <= 1)
        Debug.Assert(e2 >= 0 And e2 <= 1)

        Dim i As Integer
        Dim AlleleIsListed As Boolean

        ' The possible alleles in the "unknown parent" are the other alleles.  Other
        ' alleles are modeled as an "already present" allele whose name is k.
        Dim ParentAlleles(3) As Integer
        Dim ParentAlleleFreqs(3) As Double
        Dim n_parent_alleles As Integer

        ' ---- FORM LIST OF POSSIBLE PARENT ALLELES, INCLUDING OTHER ALLELES PRESENT ON k MINUS ONE SITES, BUT NOT PRESENT AT THE LOCUS BEING CONSIDERED ---- '

        n_parent_alleles = 1
        ParentAlleles(0) = ParentObs1
        ParentAlleleFreqs(0) = FParentObs1

        If ParentObs1 <> ParentObs2 Then
            n_parent_alleles += 1
            ParentAlleles(1) = ParentObs2
            ParentAlleleFreqs(1) = FParentObs2
        End If

        AlleleIsListed = False
        For i = 0 To n_parent_alleles - 1
            If OffObs1 = ParentAlleles(i) Then AlleleIsListed = True : Exit For
        Next i

        If Not AlleleIsListed Then
            n_parent_alleles += 1
            ParentAlleles(n_parent_alleles - 1) = OffObs1
            ParentAlleleFreqs(n_parent_alleles - 1) = FOffObs1
        End If

        AlleleIsListed = False
        For i = 0 To n_parent_alleles - 1
            If OffObs2 = ParentAlleles(i) Then AlleleIsListed = True : Exit For
        Next i

        If Not AlleleIsListed Then
            n_parent_alleles += 1
            ParentAlleles(n_parent_alleles - 1) = OffObs2
            ParentAlleleFreqs(n_parent_alleles - 1) = FOffObs2
        End If

        ReDim Preserve ParentAlleles(n_parent_alleles), ParentAlleleFreqs(n_parent_alleles)

        ParentAlleles(n_parent_alleles) = k
        ParentAlleleFreqs(n_parent_alleles) = 1.0#
        For i = 0 To n_parent_alleles - 1
            ParentAlleleFreqs(n_parent_alleles) -= ParentAlleleFreqs(i)
        Next i

        ' ---- FORM LIST OF POSSIBLE OFFSPRING ALLELES ---- '

        Dim n_off_alleles As Integer
        Dim OffAlleles() As Integer
        Dim OffAlleleProbs() As Double

        ' As in the unsuffixed version, the upper index is 1 for a homozygous offspring and 2 for
        ' a heterozygous one, with k always last.
        If OffObs1 = OffObs2 Then
            ReDim OffAlleles(1) : ReDim OffAlleleProbs(1)
            n_off_alleles = 1
            OffAlleles(0) = OffObs1 : OffAlleles(1) = k
            OffAlleleProbs(0) = FOffObs1 : OffAlleleProbs(1) = 1.0# - FOffObs1
        Else
            ReDim OffAlleles(2) : ReDim OffAlleleProbs(2)
            n_off_alleles = 2
            OffAlleles(0) = OffObs1 : OffAlleles(1) = OffObs2 : OffAlleles(2) = k
            OffAlleleProbs(0) = FOffObs1 : OffAlleleProbs(1) = FOffObs2 : OffAlleleProbs(2) = 1.0# - FOffObs1 - FOffObs2
        End If

        ' ---- LOOP OVER GENOTYPES IN POPULATION AND SUM ---- '

        Dim i1, i2, i3 As Integer
        Dim ParentAllele1, ParentAllele2, OffAllele As Integer
        Dim ParentAlleleFreq1, ParentAlleleFreq2, OffAlleleProb As Double
        Dim prob_latent_parent, prob_parent, pop_freq, prob_unknown_parent As Double

        For i1 = 0 To n_parent_alleles
            ParentAllele1 = ParentAlleles(i1)
            ParentAlleleFreq1 = ParentAlleleFreqs(i1)
            For i2 = i1 To n_parent_alleles
                ParentAllele2 = ParentAlleles(i2)
                ParentAlleleFreq2 = ParentAlleleFreqs(i2)
                If ParentAllele1 = ParentAllele2 Then
                    pop_freq = ParentAlleleFreq1 ^ 2.0#
                Else
                    pop_freq = 2.0# * ParentAlleleFreq1 * ParentAlleleFreq2
                End If
                prob_latent_parent = CParentsOffspring.PObsGenotypeFromLatent_Wang(ParentAllele1, ParentAllele2, ParentObs1, ParentObs2, k, e1, e2)
                For i3 = 0 To n_off_alleles
                    OffAllele = OffAlleles(i3)
                    OffAlleleProb = OffAlleleProbs(i3)
                    prob_unknown_parent = 0.5# * CParentsOffspring.PObsGenotypeFromLatent_Wang(ParentAllele1, OffAllele, OffObs1, OffObs2, k, e1, e2) + 0.5# * CParentsOffspring.PObsGenotypeFromLatent_Wang(ParentAllele2, OffAllele, OffObs1, OffObs2, k, e1, e2)
                    TransmissionProbability_OneParentUnknown_WangErrors_Medium += pop_freq * prob_latent_parent * OffAlleleProb * prob_unknown_parent
                Next i3
            Next i2
        Next i1

        prob_parent = HWProbability_WangErrors(ParentObs1, ParentObs2, FParentObs1, FParentObs2, e1, e2, k)

        TransmissionProbability_OneParentUnknown_WangErrors_Medium /= prob_parent

        Debug.Assert(TransmissionProbability_OneParentUnknown_WangErrors_Medium >= 0 And TransmissionProbability_OneParentUnknown_WangErrors_Medium <= 1)

    End Function

    ''' <summary>
    ''' Rounds N up to the next multiple of 6 and leaves multiples unchanged: 12 gives 12, 13 gives
    ''' 18 and 0 gives 0. N / 6 is floating-point division, so the test checks whether the quotient
    ''' has no fractional part.
    ''' </summary>
    Public Function LengthOfStringAndTab(ByVal N As Integer) As Integer
        If N / 6 = Int(N / 6) Then
            Return N
        Else
            ' Int floors the quotient before one is added; for N = 13, Int(2.1667) = 2, giving 3 *
            ' 6 = 18.
            Return (CInt(Int(N / 6)) + 1) * 6
        End If
    End Function

    ''' <summary>
    ''' Returns the length of the longest string, or 0 when none are passed, since the function-name
    ''' variable starts at 0 and is only ever raised.
    ''' </summary>
    Public Function MaxLString(ByVal ParamArray Strings() As String) As Integer
        Dim s As String
        For Each s In Strings
            If s.Length > MaxLString Then MaxLString = s.Length
        Next s
    End Function

    ''' <summary>
    ''' Full-enumeration counterpart of TransmissionProbability_OneParentUnknown_WangErrors. The
    ''' known parent ranges over every latent genotype of alleles 0 to k-1, and the unknown parent's
    ''' allele ranges over every allele i4, each weighted by f(locus, ·). That gives k(k+1)/2 × k
    ''' terms, 550 for k=10. The denominator comes from the pooled HWProbability_WangErrors.
    ''' </summary>
    Function TransmissionProbability_OneParentUnknown_WangErrors_Slow(ByVal ParentObs1 As Integer, ByVal ParentObs2 As Integer, ByVal OffObs1 As Integer, ByVal OffObs2 As Integer, ByVal f(,) As Double, ByVal locus As Integer, ByVal e1 As Double, ByVal e2 As Double, ByVal k As Integer) As Double

        Debug.Assert(ParentObs1 >= 0)
        Debug.Assert(ParentObs2 >= 0)
        Debug.Assert(e1 >= 0 And e1 <= 1)
        Debug.Assert(e2 >= 0 And e2 <= 1)

        ' ---- LOOP OVER LATENT PARENT ALLELES AND SUM ---- '

        Dim freq1, freq2, prob_parent, freq3 As Double
        freq1 = f(locus, ParentObs1)
        freq2 = f(locus, ParentObs2)

        Dim WangGenotypePool(k - 1, k - 1, k - 1) As Double ' pre-calculate the Wang pool genotype
        Dim latent_freq_1, latent_freq_2 As Double
        Dim pooled_prob_latent_parents, prob_off_given_parents, prob_latent_parent As Double
        Dim i2, i3, i4 As Integer

        For i2 = 0 To k - 1
            latent_freq_1 = f(locus, i2)
            For i3 = i2 To k - 1
                latent_freq_2 = f(locus, i3)
                If i2 = i3 Then
                    pooled_prob_latent_parents = latent_freq_1 ^ 2.0#
                Else
                    pooled_prob_latent_parents = 2.0# * latent_freq_1 * latent_freq_2
                End If
                prob_latent_parent = CParentsOffspring.PObsGenotypeFromLatent_Wang(i2, i3, ParentObs1, ParentObs2, k, e1, e2)
                For i4 = 0 To k - 1
                    freq3 = f(locus, i4)
                    ' Each of the known parent's latent alleles i2 and i3 gets one half, paired
                    ' with allele i4.
                    prob_off_given_parents = 0.5# * CParentsOffspring.PObsGenotypeFromLatent_Wang(i2, i4, OffObs1, OffObs2, k, e1, e2) + 0.5# * CParentsOffspring.PObsGenotypeFromLatent_Wang(i3, i4, OffObs1, OffObs2, k, e1, e2)
                    WangGenotypePool(i2, i3, i4) = prob_off_given_parents
                    ' freq3 weights the unknown parent's allele i4 by its population frequency.
                    TransmissionProbability_OneParentUnknown_WangErrors_Slow += pooled_prob_latent_parents * prob_latent_parent * freq3 * prob_off_given_parents
                Next i4
            Next i3
        Next i2

        prob_parent = HWProbability_WangErrors(ParentObs1, ParentObs2, freq1, freq2, e1, e2, k)
        TransmissionProbability_OneParentUnknown_WangErrors_Slow /= prob_parent

        Debug.Assert(TransmissionProbability_OneParentUnknown_WangErrors_Slow >= 0 And TransmissionProbability_OneParentUnknown_WangErrors_Slow <= 1)

    End Function

    ''' <summary>
    ''' Sums the HW frequency of each latent genotype built from the observed alleles plus the
    ''' pooled allele k, times the weight of seeing A1Obs/A2Obs given that genotype. The result is
    ''' the marginal weight that the transmission functions divide by. f1 and f2 are the observed
    ''' alleles' frequencies; f2 is not used when the genotype is homozygous.
    ''' </summary>
    Function HWProbability_WangErrors(ByVal A1Obs As Integer, ByVal A2Obs As Integer, ByVal f1 As Double, ByVal f2 As Double, ByVal e1 As Double, ByVal e2 As Double, ByVal k As Integer) As Double

        ' ---- FORM LIST OF POSSIBLE DAM ALLELES, INCLUDING OTHER ALLELES PRESENT ON
        ' ---- k MINUS ONE SITES, BUT NOT PRESENT AT THE LOCUS BEING CONSIDERED ---- '
        Dim n_alleles As Integer
        Dim Alleles() As Integer
        Dim AlleleFreqs() As Double

        ' Homozygous example with f1 = 0.2: entries [A1Obs, k] with [0.2, 0.8] give genotype
        ' weights 0.04, 0.32 and 0.64, which sum to 1 before observation weights are applied.
        If A1Obs = A2Obs Then
            n_alleles = 1
            ReDim Alleles(1) : ReDim AlleleFreqs(1)
            Alleles(0) = A1Obs : Alleles(1) = k
            AlleleFreqs(0) = f1 : AlleleFreqs(1) = 1.0# - f1
        Else
            n_alleles = 2
            ReDim Alleles(2) : ReDim AlleleFreqs(2)
            Alleles(0) = A1Obs : Alleles(1) = A2Obs : Alleles(2) = k
            ' The pooled entry gets 1 - f1 - f2, so f1 + f2 must be at most 1 for its weight to
            ' stay non-negative.
            AlleleFreqs(0) = f1 : AlleleFreqs(1) = f2 : AlleleFreqs(2) = 1.0# - f1 - f2
        End If

        ' ---- LOOP OVER GENOTYPES IN POPULATION AND SUM ---- '
        Dim i1, i2 As Integer
        Dim Allele1, Allele2 As Integer
        Dim AlleleFreq1, AlleleFreq2, pop_freq As Double

        ' n_alleles is the upper index, so both loops include the pooled entry at index n_alleles.
        For i1 = 0 To n_alleles
            Allele1 = Alleles(i1)
            AlleleFreq1 = AlleleFreqs(i1)
            For i2 = i1 To n_alleles
                Allele2 = Alleles(i2)
                AlleleFreq2 = AlleleFreqs(i2)
                If Allele1 = Allele2 Then
                    pop_freq = AlleleFreq1 ^ 2
                Else
                    pop_freq = 2.0# * AlleleFreq1 * AlleleFreq2
                End If
                HWProbability_WangErrors += pop_freq * CParentsOffspring.PObsGenotypeFromLatent_Wang(Allele1, Allele2, A1Obs, A2Obs, k, e1, e2)
            Next i2
        Next i1

        Debug.Assert(HWProbability_WangErrors > 0 And HWProbability_WangErrors <= 1)

    End Function

    ''' <summary>
    ''' Full-enumeration counterpart of HWProbability_WangErrors: it sums over every latent genotype
    ''' of alleles 0 to k-1 with frequencies from Freqs(locus, ·), so it needs all k frequencies for
    ''' the locus rather than just the two observed ones.
    ''' </summary>
    Function HWProbability_WangErrors_Slow(ByVal A1Obs As Integer, ByVal A2Obs As Integer, ByVal locus As Integer, ByVal Freqs(,) As Double, ByVal e1 As Double, ByVal e2 As Double, ByVal k As Integer) As Double

        ' ---- LOOP OVER PARENT ALLELES AND SUM ---- '
        Dim i1, i2 As Integer
        Dim freq1, freq2, pop_freq As Double

        For i1 = 0 To k - 1
            freq1 = Freqs(locus, i1)
            For i2 = i1 To k - 1
                freq2 = Freqs(locus, i2)
                If i1 = i2 Then
                    pop_freq = freq1 ^ 2.0#
                Else
                    pop_freq = 2.0# * freq1 * freq2
                End If
                HWProbability_WangErrors_Slow += pop_freq * CParentsOffspring.PObsGenotypeFromLatent_Wang(i1, i2, A1Obs, A2Obs, k, e1, e2)
            Next i2
        Next i1

        Debug.Assert(HWProbability_WangErrors_Slow > 0 And HWProbability_WangErrors_Slow <= 1)

    End Function

    Function HWProbability(ByVal A1Obs As Integer, ByVal A2Obs As Integer, ByVal f1 As Double, ByVal f2 As Double) As Double
        ' Returns the **HW** probability of observing a genotype consisting of the two observed alleles specified, given their observed frequencies.
        If A1Obs = A2Obs Then
            ' Heterozygous genotypes count both allele orders, hence the factor 2 below. f1 = 0.3
            ' and f2 = 0.1 give 0.06, while a homozygote with f1 = 0.3 gives 0.09 and ignores f2.
            HWProbability = f1 ^ 2
        Else
            HWProbability = 2.0# * f1 * f2
        End If
    End Function

End Module
