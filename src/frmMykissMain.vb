' Drives a Windows Forms front end for parentage analysis of parents and offspring held in one
' shared CParentsOffspring object, mData, which is created by opening a GENEPOP file or by
' simulation and discarded by closing the data. Most menu handlers check and set the shared Busy
' flag, verify that mData exists, gather inputs through dialogs, call mData for the computation,
' then format the results with StringBuilders into the input or output rich text box and, for
' several analyses, into a text file. The likelihood analysis must compute transition
' probabilities first, then the reproductive-success estimate, then the paternity, maternity and
' per-adult summaries, since each later step reads arrays filled by the earlier ones. The mismatch
' analyses rank candidate parents by counts of loci whose genotypes are inconsistent with
' parentage, and mark those loci with angle brackets.
Imports kalinowski_library

''' <summary>
''' Main window. Its handlers share state only through mData and Busy, so a new handler that reads
''' mData should follow the same guard, check and release pattern.
''' </summary>
Public Class frmMykissMain
    ''' <summary>
    ''' Current data set. It is Nothing until a GENEPOP file is opened or data are simulated, and
    ''' closing the data sets it back to Nothing. Parent indices run from 0 to the sampled count
    ''' inclusive, and the reports below treat the index equal to NAdultFemalesSampled or
    ''' NAdultMalesSampled as a parent whose genotype is neither printed nor compared.
    ''' </summary>
    Public mData As CParentsOffspring = Nothing
    ''' <summary>
    ''' Re-entrancy guard for menu commands. A handler that finds it True beeps and returns;
    ''' otherwise it sets it True. Each exit path of such a handler must reset it to False, or every
    ''' later guarded command will only beep.
    ''' </summary>
    Public Busy As Boolean = False

    ''' <summary>
    ''' Simulation that writes 1000 values to the desktop log. For each replicate it gives 100
    ''' parents lognormal fitness, draws 200 parent assignments in proportion to fitness, and
    ''' converts the variance of the per-parent offspring counts into a value Ne. The log is cleared
    ''' once before the loop, so it holds only this run.
    ''' </summary>
    Private Sub FindRegressionCoeffientsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim SD As Double = 1
        Dim Fitness() As Double
        Dim NParents As Integer = 100
        Dim NOffspring() As Integer
        Dim Parent As Integer
        Dim PFitness() As Double
        Dim SumFitness As Double
        ' All four per-parent arrays are indexed 0 to NParents - 1. Z gets its size at declaration
        ' and the others get the same bounds by ReDim.
        Dim Z(NParents - 1) As Double
        ReDim Fitness(NParents - 1)
        ReDim PFitness(NParents - 1)
        ReDim NOffspring(NParents - 1)

        FileProcedures.ClearDesktopLog()

        Dim Ne As Double
        Dim V As Double
        For Rep As Integer = 1 To 1000
            SumFitness = 0
            For I As Integer = 0 To NParents - 1
                ' Z is a standard normal draw, so Fitness = exp(SD * Z) is lognormal. With SD = 1,
                ' Z = 0 gives 1 and Z = 1 gives about 2.718. SumFitness was reset above, so each
                ' replicate normalizes by its own total.
                Z(I) = RandomNumbers.RandomNumberNormal(0, 1)
                Fitness(I) = Math.Exp(SD * Z(I))
                SumFitness += Fitness(I)
            Next
            For J As Integer = 0 To NParents - 1
                ' Normalizing makes PFitness sum to 1, so it can serve as a discrete distribution
                ' over parent indices. For example, fitnesses 1, 1 and 2 become 0.25, 0.25 and
                ' 0.5.
                PFitness(J) = Fitness(J) / SumFitness
            Next

            ' ReDim without Preserve reallocates a zero-filled array, which resets every parent's
            ' count between replicates. Without it the counts would accumulate across all 1000
            ' replicates.
            ReDim NOffspring(NParents - 1)
            ' The loop makes 2 * NParents draws, 200 here, so the mean count per parent is exactly
            ' 2 whatever the fitness values are.
            For K As Integer = 0 To 2 * NParents - 1
                ' The returned value indexes NOffspring, so it must lie in 0 to NParents - 1.
                Parent = RandomNumbers.RandomNumberDistribution(PFitness)
                NOffspring(Parent) += 1
            Next

            V = Statistics.Variance(NOffspring, True)
            ' With NParents = 100 the numerator is 199. A variance of 2 gives 199 / (1 + 1) =
            ' 99.5, and a larger variance shrinks the result; for example, V = 6 gives 199 / 4 =
            ' 49.75.
            Ne = (NParents * 2 - 1) / (1 + V / 2)
            ' Writes one line per replicate, 1000 lines in total, after the log was cleared above.
            FileProcedures.WriteToDesktopLog(Ne & vbCrLf)
        Next
    End Sub

    ''' <summary>
    ''' Initial form state. Randomize seeds the Visual Basic random-number generator from the system
    ''' timer. The status label and progress bar start blank and hidden, and are shown only while
    ''' transition probabilities are being computed.
    ''' </summary>
    Private Sub frmRSMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Randomize()
        lblStatus.Text = ""
        pbarMykiss.Visible = False
        Me.Update()
    End Sub

    ''' <summary>
    ''' Flow: guard, ask for e1 and e2, ask for an output path, compute TPed, estimate RSPed from
    ''' TPed, derive the best mother and father per offspring and per-adult reproductive success,
    ''' then write a summary to rtbOutput and per-offspring genotypes to the chosen file. Cancelling
    ''' either dialog returns before any computation, with Busy cleared.
    ''' </summary>
    Private Sub EstimatePairwiseReproductiveSucessToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EstimatePairwiseReproductiveSucessToolStripMenuItem.Click
        'DESCRIPTION -> Calculates the ML estimate of RS using known genotypes of the parents and offspring.

        'DATA -> This uses the existing mData object, which must have been loaded using GENEPOP data for parents and offspring

        'METHODS -> 
        '   TPed is the probability of transitions for EVERY combination of parent and offspring. 
        '   These transition probabilites are calculated for a GIVEN e1 and e2 (asks the user for these)

        If Busy = True Then
            ' Re-entry while another command runs only beeps. Busy is left alone here because it
            ' belongs to the running command.
            Beep()
            Exit Sub
        Else : Busy = True
        End If

        ' Every later call dereferences mData, so this check must come before them. Busy is
        ' released because the method exits early.
        If mData Is Nothing Then
            MessageBox.Show("You need to open some data first.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Busy = False
            Exit Sub
        End If

        Me.Update()

        'DATA
        Dim TPed(,,) As Double = Nothing 'The probability of transitions for EVERY combination of parent and offspring. These transition probabilites are calculated for a GIVEN e1 and e2. It is an (nadultfemales x nadultmales x noffspring)
        Dim WPed(,) As Double = Nothing 'W(i,j) is the posterior distribution for every trial parent pairs (breeding adult) for any given offspring. Array is (nadultfemales x nadultmales)
        Dim PPed(,) As Double = Nothing 'P(i,j) is the prior probabilities that  any given pair was observed to reproduce.(sums to one for each offspring)
        Dim RSPed(,) As Double = Nothing 'RS(i,j) is the expected reproductive success for each potential parent pair

        Dim RSED() As Double = Nothing 'This is the expected reproductive success

        Dim frmEst As New frmErrorRatesWang
        frmEst.ShowDialog()
        ' In a single-line If, both statements after Then are conditional, so Busy is cleared only
        ' on the cancel path before returning.
        If frmEst.OK = False Then Busy = False : Exit Sub
        Dim e1 As Double = frmEst.e1
        Dim e2 As Double = frmEst.e2

        '********************************************************************
        'Create an output file?
        Dim sFile As String = kalinowski_library.FileProcedures.Files_GetFileNameToSaveAs("Text file | *.txt", "Name of output file?")
        ' An empty name is taken as a cancelled dialog, and the analysis is abandoned before the
        ' slow steps.
        If sFile = "" Then Busy = False : Exit Sub
        '********************************************************************

        Me.Update()

        ' The progress bar is reset to 0 and shown before the call because the call receives it to
        ' report progress. Me.Update repaints the form so the label is visible while the
        ' computation runs on this thread.
        lblStatus.Text = "Calculating transition probabilites"
        pbarMykiss.Value = 0
        pbarMykiss.Visible = True
        Me.Update()

        ' Fills TPed, which is passed in as Nothing, for every female, male and offspring index at
        ' the chosen e1 and e2. Every later step in this method reads TPed, so this call must run
        ' first.
        Call mData.CalculateTransitionProbabilities_WangErrors(e1, e2, TPed, Me.pbarMykiss, Me)

        pbarMykiss.Visible = False
        Me.Update()
        '*************************************************************************************************************


        '************************************************************************************************************************
        'CALCULATE THE EXPECTED REPRODUCTIVE SUCCESS
        Call mData.EstimateReproductiveSuccess_ML_MissingParents(TPed, RSPed, Me.lblStatus)

        lblStatus.Text = ""
        Me.Update()
        '************************************************************************************************************************

        '*******************************************************************************************************************************
        'REPORTS

        'Find Most likely paternity for each offspring
        Dim MaleCandidates() As Integer = Nothing
        Dim MaxMProbs() As Double = Nothing
        ' Returns, for each offspring index, the chosen male index and its probability in two
        ' parallel arrays. The genotype report below allows the chosen index to equal
        ' NAdultMalesSampled and then prints no genotype for that male.
        mData.EstimatePaternity(TPed, RSPed, MaleCandidates, MaxMProbs)

        'Find Most likely maternity for each offspring
        Dim FemaleCandidates() As Integer = Nothing
        Dim MaxFProbs() As Double = Nothing
        ' Works like paternity but for females: FemaleCandidates(O) and MaxFProbs(O) belong to the
        ' same offspring.
        mData.EstimateMaternity(TPed, RSPed, FemaleCandidates, MaxFProbs)

        Dim IRSFemale() As Double = Nothing
        Dim IRSMale() As Double = Nothing
        ' Summarizes RSPed per adult. The report below reads indices 0 to the sampled count
        ' inclusive, so both arrays need that extra final entry.
        mData.CalculateIndRS(RSPed, IRSFemale, IRSMale)
        '*******************************************************************************************************************************


        '*******************************************************************************************************************************
        'INPUT/OUTPUT

        Dim s As New System.Text.StringBuilder
        Dim sM As New System.Text.StringBuilder

        '*******************************************************************************************************************************
        'Output of data to ENGINE and TEXTWINDOW
        With sM
            .Append("MYKISS Output" & vbCrLf)
            .Append(Now & vbCrLf)
            .AppendLine()
            .Append("Data ID = " & mData.ID & vbCrLf)
            .Append("Data File = " & mData.FilePath & vbCrLf)
            .AppendLine()
            .Append("NLoci = " & mData.NLoci & vbCrLf)
            .Append("NFemales = " & mData.NAdultFemalesSampled & vbCrLf)
            .Append("NMales = " & mData.NAdultMalesSampled & vbCrLf)
            .Append("NOffspring = " & mData.NOffspring & vbCrLf)
            .AppendLine()
            ' The percent format multiplies by 100 and keeps up to four decimals; for example,
            ' 0.01 prints as 1% and 0.0125 as 1.25%.
            .Append("e1 = " & Format(e1, "0.####%") & vbCrLf)
            .Append("e2 = " & Format(e2, "0.####%") & vbCrLf)
            .AppendLine()
            .AppendLine()
        End With
        ' The header is copied into s before the file-location notice is appended, so the notice
        ' appears only on screen and never in the file.
        s.Append(sM.ToString) 'To the main output stringbuilder
        'To the output textbox
        With sM
            .Append("The genotypes for all offspring and assigned parents have been written to " & sFile & vbCrLf)
            .AppendLine()
            .AppendLine()
            .AppendLine()
        End With
        '*******************************************************************************************************************************


        '*******************************************************************************************************************************
        'Output of RS to the output textbox
        sM.Append("FEMALE".PadRight(mData.MaxL_IndIDs) & vbTab & "NOffspring" & vbCrLf)
        ' The bound is inclusive, so the last row is the extra female index after the sampled
        ' ones, and FemaleIDs must contain that entry.
        For N As Integer = 0 To mData.NAdultFemalesSampled
            ' IRSFemale is multiplied by the offspring count so the column reads as numbers of
            ' offspring; for example, 0.05 with 40 offspring prints 2.0.
            sM.Append(mData.FemaleIDs(N).PadRight(mData.MaxL_IndIDs) & vbTab & Format(IRSFemale(N) * mData.NOffspring, "0.0") & vbCrLf)
        Next
        sM.AppendLine()
        sM.AppendLine()
        sM.Append("MALES".PadRight(mData.MaxL_IndIDs) & vbTab & "NOffspring" & vbCrLf)
        ' The bound is inclusive as for females, so MaleIDs and IRSMale need an entry at
        ' NAdultMalesSampled.
        For M As Integer = 0 To mData.NAdultMalesSampled
            sM.Append(mData.MaleIDs(M).PadRight(mData.MaxL_IndIDs) & vbTab & Format(IRSMale(M) * mData.NOffspring, "0.0") & vbCrLf)
        Next
        '*******************************************************************************************************************************

        '*******************************************************************************************************************************
        'Output the most likely parents of each offspring

        Dim NChars As Integer = mData.MaxL_IndIDs
        ' The offspring column is at least as wide as its 9-character header, so IDs of at most 6
        ' characters still get 9.
        If NChars < "Offspring".Length Then NChars = "Offspring".Length
        If mData.Simulated = True Then
            NChars += 1 ' These extra characters are just to add an asterisk before the individual's ID to show inconsistencies with parentage when simulations are used
        End If

        With sM
            .AppendLine()
            .AppendLine()
            ' Header columns are offspring, mother, probability, father, probability and log10 of
            ' TPed. The double tabs after each PROB. match the double tabs written in the rows
            ' below.
            .Append("OFFSPRING".PadRight(NChars))
            .Append(vbTab)
            .Append("MOTHER".PadRight(mData.MaxL_IndIDs))
            .Append(vbTab)
            .Append("PROB. ")
            .Append(vbTab)
            .Append(vbTab)
            .Append("FATHER".PadRight(mData.MaxL_IndIDs))
            .Append(vbTab)
            .Append("PROB. ")
            .Append(vbTab)
            .Append(vbTab)
            .Append("LOG10(T)")
            .AppendLine()
        End With

        ' Writes one row per offspring: the assigned mother with her probability, the assigned
        ' father with his probability, and log10 of TPed for that exact trio.
        For O As Integer = 0 To mData.NOffspring - 1
            Dim m As Integer = MaleCandidates(O)
            Dim f As Integer = FemaleCandidates(O)

            Dim sLine As String = mData.OffspringIDs(O).PadRight(NChars)
            sM.Append(sLine) : sLine = ""
            sM.Append(vbTab)

            ' The female ID is built separately so the simulation marker can be prefixed before
            ' padding.
            sLine = mData.FemaleIDs(f)

            ' In simulated data the true dam is known, so an asterisk flags an assigned mother who
            ' differs from it. The leading space for a correct assignment keeps IDs aligned with
            ' flagged ones, which is why NChars was widened by one.
            If mData.Simulated = True Then
                If mData.OffspringDams(O) <> f Then
                    sLine = "*" & sLine
                Else : sLine = " " & sLine
                End If
            End If

            sM.Append(sLine.PadRight(NChars)) : sLine = ""
            sM.Append(vbTab & Format(MaxFProbs(O), "0.0000"))
            sM.Append(vbTab)
            sM.Append(vbTab)

            sLine = mData.MaleIDs(m)

            If mData.Simulated = True Then
                ' Runs the same check for the sire: OffspringSires holds the simulated father
                ' index, compared against the assigned male index.
                If mData.OffspringSires(O) <> m Then
                    sLine = "*" & sLine
                Else : sLine = " " & sLine
                End If
            End If

            sM.Append(sLine.PadRight(NChars)) : sLine = ""
            sM.Append(vbTab & Format(MaxMProbs(O), "0.0000"))
            sM.Append(vbTab)
            sM.Append(vbTab)
            ' Reads the transition probability for the chosen mother, father and offspring. A zero
            ' probability would make Math.Log10 return negative infinity.
            sM.Append(Format(Math.Log10(TPed(f, m, O)), "0.00"))
            sM.AppendLine()

        Next

        ' Under Mono, replacing the text of a focused box whose whole text is selected and scrolled throws.
        Me.rtbOutput.DeselectAll()
        Me.rtbOutput.Text = sM.ToString
        Me.tabsMykiss.SelectedTab = Me.tabOutput

        '*******************************************************************************************************************************


        '*******************************************************************************************************************************
        'NEW ENGINE OUTPUT

        'Need the length of the longest AlleleIDs so that columns can all be the same width
        Dim NChar As Integer = mData.MaxL_AlleleIDs

        For N As Integer = 0 To mData.NOffspring - 1
            'Extract the most likely mother and father for this offspring
            Dim NFemale As Integer = FemaleCandidates(N)
            Dim NMale As Integer = MaleCandidates(N)

            'Relatedness triplet in which the offspring are excluded relative to the parents
            Dim ParentageImpossible(mData.NLoci - 1) As Boolean 'Returns true if the comparisons are impossible i.e. indicate a error given the offspring is unrelated to these parents

            ' Which check applies depends on whether each chosen parent is a sampled adult (index
            ' below the sampled count) or the extra index equal to it. Both sampled uses the
            ' triplet test, one sampled tests only that parent against the offspring, and neither
            ' sampled flags nothing. A locus flagged True gets angle brackets around the offspring
            ' genotype in the file.
            If NFemale < mData.NAdultFemalesSampled And NMale < mData.NAdultMalesSampled Then
                For L As Integer = 0 To mData.NLoci - 1
                    Dim A1 As Integer = mData.GenotypesOffspring(N, L, 0)
                    Dim A2 As Integer = mData.GenotypesOffspring(N, L, 1)
                    Dim Mom1 As Integer = mData.GenotypesFemales(NFemale, L, 0)
                    Dim Mom2 As Integer = mData.GenotypesFemales(NFemale, L, 1)
                    Dim Dad1 As Integer = mData.GenotypesMales(NMale, L, 0)
                    Dim Dad2 As Integer = mData.GenotypesMales(NMale, L, 1)
                    ' ParentageTripletPossible reports whether the offspring genotype at this
                    ' locus can arise from these two parents. It is negated so that True marks an
                    ' inconsistent locus.
                    ParentageImpossible(L) = Not RelatednessCalculations.ParentageTripletPossible(Mom1, Mom2, A1, A2, Dad1, Dad2)
                Next
            ElseIf NFemale < mData.NAdultFemalesSampled And NMale = mData.NAdultMalesSampled Then
                For L As Integer = 0 To mData.NLoci - 1
                    Dim A1 As Integer = mData.GenotypesOffspring(N, L, 0)
                    Dim A2 As Integer = mData.GenotypesOffspring(N, L, 1)
                    Dim Mom1 As Integer = mData.GenotypesFemales(NFemale, L, 0)
                    Dim Mom2 As Integer = mData.GenotypesFemales(NFemale, L, 1)
                    ParentageImpossible(L) = Not RelatednessCalculations.ParentagePairPossible(Mom1, Mom2, A1, A2)
                Next
            ElseIf NFemale = mData.NAdultFemalesSampled And NMale < mData.NAdultMalesSampled Then
                For L As Integer = 0 To mData.NLoci - 1
                    Dim A1 As Integer = mData.GenotypesOffspring(N, L, 0)
                    ' A missing offspring allele (-1) leaves the locus unflagged, because
                    ' ParentageImpossible starts False.
                    If A1 = -1 Then Continue For
                    Dim A2 As Integer = mData.GenotypesOffspring(N, L, 1)
                    If A2 = -1 Then Continue For
                    Dim Dad1 As Integer = mData.GenotypesMales(NMale, L, 0)
                    Dim Dad2 As Integer = mData.GenotypesMales(NMale, L, 1)
                    ' Mirrors the mother-only case, testing the father's genotype against the
                    ' offspring's.
                    ParentageImpossible(L) = Not RelatednessCalculations.ParentagePairPossible(Dad1, Dad2, A1, A2)
                Next
            ElseIf NFemale = mData.NAdultFemalesSampled And NMale = mData.NAdultMalesSampled Then
                For L As Integer = 0 To mData.NLoci - 1
                    ' With neither parent sampled there is nothing to compare, so no locus is
                    ' marked.
                    ParentageImpossible(L) = False
                Next
            End If

            'OFFSPRING and mother
            s.Append("Offspring") : s.Append(vbTab)
            s.Append(mData.OffspringIDs(N).PadRight(mData.MaxL_IndIDs)) : s.Append(vbTab)
            ' Prints log10 of TPed for the chosen pair and this offspring, followed by a space.
            s.Append(Format(Math.Log10(TPed(NFemale, NMale, N)), "0.00") & " ") : s.Append(vbTab)
            For L As Integer = 0 To mData.NLoci - 1
                Dim A1 As Integer = mData.GenotypesOffspring(N, L, 0)
                Dim A2 As Integer = mData.GenotypesOffspring(N, L, 1)
                Dim ID1, ID2 As String
                ' -1 is the missing-allele code. It is shown as ? rather than used as an AlleleIDs
                ' index, which would be out of range.
                If A1 = -1 Then ID1 = "?" Else ID1 = mData.AlleleIDs(L, A1)
                If A2 = -1 Then ID2 = "?" Else ID2 = mData.AlleleIDs(L, A2)
                If ParentageImpossible(L) = True Then ID1 = "<" & ID1 : ID2 = ID2 & ">"
                ' Each allele is padded to one more than the longest allele ID so bracketed and
                ' unbracketed loci line up. With 3-character IDs, 101 gets one leading space, <101
                ' fills the width exactly, and the right-hand allele is padded after it.
                ID1 = ID1.PadLeft(NChar + 1)
                ID2 = ID2.PadRight(NChar + 1)
                s.Append(ID1 & "," & ID2)
                If L < mData.NLoci - 1 Then s.Append(vbTab)
            Next
            s.AppendLine()
            ' The mother row carries her ID, the maternity probability from MaxFProbs, and then
            ' her genotype.
            s.Append("Mother   ") : s.Append(vbTab)
            Dim ID As String = mData.FemaleIDs(NFemale).PadRight(mData.MaxL_IndIDs)
            s.Append(ID) : ID = ""
            s.Append(vbTab)
            s.Append(Format(MaxFProbs(N), "0.0000"))
            s.Append(vbTab)
            ' Genotypes are printed only for a sampled female; for the extra index the row carries
            ' just the ID and probability.
            If NFemale < mData.NAdultFemalesSampled Then
                For L As Integer = 0 To mData.NLoci - 1
                    Dim A1 As Integer = mData.GenotypesFemales(NFemale, L, 0)
                    Dim A2 As Integer = mData.GenotypesFemales(NFemale, L, 1)
                    Dim ID1, ID2 As String
                    If A1 = -1 Then ID1 = "?" Else ID1 = mData.AlleleIDs(L, A1)
                    If A2 = -1 Then ID2 = "?" Else ID2 = mData.AlleleIDs(L, A2)
                    ID1 = ID1.PadLeft(NChar + 1)
                    ID2 = ID2.PadRight(NChar + 1)
                    s.Append(ID1 & "," & ID2)
                    If L < mData.NLoci - 1 Then s.Append(vbTab)
                Next
            End If
            s.AppendLine()
            ' The father row carries his ID, the paternity probability from MaxMProbs, and then
            ' his genotype.
            s.Append("Father   ") : s.Append(vbTab)
            ID = mData.MaleIDs(NMale).PadRight(mData.MaxL_IndIDs)
            s.Append(ID) : ID = ""
            s.Append(vbTab)
            s.Append(Format(MaxMProbs(N), "0.0000"))
            s.Append(vbTab)
            ' Genotypes are printed only for a sampled male, the same rule as for mothers.
            If NMale < mData.NAdultMalesSampled Then
                For L As Integer = 0 To mData.NLoci - 1
                    Dim A1 As Integer = mData.GenotypesMales(NMale, L, 0)
                    Dim A2 As Integer = mData.GenotypesMales(NMale, L, 1)
                    Dim ID1, ID2 As String
                    If A1 = -1 Then ID1 = "?" Else ID1 = mData.AlleleIDs(L, A1)
                    If A2 = -1 Then ID2 = "?" Else ID2 = mData.AlleleIDs(L, A2)
                    'Make sure that each of the column widths is the same length (within a given data set)
                    ID1 = ID1.PadLeft(NChar + 1)
                    ID2 = ID2.PadRight(NChar + 1)
                    s.Append(ID1 & "," & ID2)
                    If L < mData.NLoci - 1 Then s.Append(vbTab)
                Next
            End If
            s.AppendLine()
            s.AppendLine()
            s.AppendLine()
        Next

        'Output the enginedata all at once
        'Main output file
        FileProcedures.Files_WriteToFile(sFile, s.ToString)
        '*******************************************************************************************************************************

        Busy = False
        Exit Sub

    End Sub

    ''' <summary>
    ''' Shows mData's observed allele-frequency table in rtbOutput, replacing its text; no file is
    ''' written.
    ''' </summary>
    Private Sub ViewAlleleFrequenciesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ViewAlleleFrequenciesToolStripMenuItem.Click
        If Busy = True Then
            Beep()
            Exit Sub
        Else : Busy = True
        End If

        If mData Is Nothing Then
            MessageBox.Show("You need to open a data file first.", "ML-Relate", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Busy = False
            Exit Sub
        End If

        Dim sTxt As String = "Allele frequencies OBSERVED" & vbCrLf & vbCrLf
        sTxt &= mData.AlleleFrequenciesToString()

        Me.rtbOutput.DeselectAll()
        Me.rtbOutput.Text = sTxt
        Me.tabsMykiss.SelectedTab = Me.tabOutput
        Me.Update()

        Busy = False
    End Sub

    ''' <summary>
    ''' Copies the selected text of whichever control has focus to the clipboard.
    ''' </summary>
    Private Sub CopyToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyToolStripMenuItem.Click
        ' In this single-line If, Beep and Exit Sub run only when busy, and the Else branch sets
        ' the flag.
        If Busy = True Then Beep() : Exit Sub Else Busy = True

        Try
            ' Assigning ActiveControl to a RichTextBox variable is an implicit narrowing
            ' conversion. If the focused control is not a RichTextBox the cast throws, the empty
            ' Catch absorbs the exception, and nothing is copied.
            Dim rtb As RichTextBox = Me.ActiveControl
            Clipboard.SetDataObject(rtb.SelectedText)
        Catch

        End Try

        Busy = False
    End Sub
    ''' <summary>
    ''' Runs the downhill-simplex estimate of e1 and e2 and reports the result in a message box. The
    ''' call also receives sFile, the path the warning message describes as the progress file.
    ''' </summary>
    Private Sub EstimateGenotypingErrorRatesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EstimateGenotypingErrorRatesToolStripMenuItem.Click
        If Busy = True Then Beep() : Exit Sub Else Busy = True

        If mData Is Nothing Then
            MessageBox.Show("You need to open some data first.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Busy = False
            Exit Sub
        End If

        MessageBox.Show("This is a rather slow function. It is designed to run overnight or in the background while the user is doing other things. Output is to a text file that can be opened while the program is running in order to check on the progress of the program. See the user's manual for more details.", "MYKISS", MessageBoxButtons.OK, MessageBoxIcon.Information)

        'A FILE FOR THE OUTPUT
        Dim e1, e2 As Double
        Dim sFile As String
        ' Any exception from the save dialog abandons the command with Busy released.
        Try
            sFile = FileProcedures.Files_GetFileNameToSaveAs("Text file | *.txt", "Name of output file.")
            Me.Refresh()
        Catch ex As Exception
            Busy = False
            Exit Sub
        End Try

        If sFile = "" Then Busy = False : Exit Sub

        ' e1 and e2 are declared without values, so they stay 0 unless this call assigns them
        ' through its parameters. The message below shows whatever they hold afterwards.
        mData.EstimateErrorRatesWang_DownhillSimplex(e1, e2, sFile)

        MessageBox.Show("Done estimating error rates." & vbCrLf & vbCrLf & "e1 = " & Format(e1, "0.000000") & vbCrLf & "e2 = " & Format(e2, "0.000000"), "MYKISS", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Busy = False
    End Sub

    Private Sub OpenMatingCompatibilityFileToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        MsgBox("This function is not ready.")
    End Sub

    ''' <summary>
    ''' Replaces the current data with the contents of a GENEPOP file and lists the counts and
    ''' genotypes in the input box.
    ''' </summary>
    Private Sub OpenGENEPOPToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenGENEPOPToolStripMenuItem.Click
        If Busy = True Then Beep() : Exit Sub Else Busy = True

        'A GENOTYPE FILE TO READ
        Dim FileName As String = FileProcedures.Files_GetFileNameToOpen("Text Files | *.txt| All files | *.*", "Select GENEPOP file")
        If FileName = "" Then Busy = False : Exit Sub
        Me.Refresh()
        Me.Update()

        ' The previous data set is replaced before the read is attempted, so a failed read leaves
        ' mData as Nothing rather than restoring the old data.
        mData = New CParentsOffspring()
        'CALL THE FUNCTION TO READ IN THE DATA
        If mData.OpenGENEPOPFile(FileName) = False Then
            mData = Nothing
            Busy = False
            Exit Sub
        End If

        'Output info about the data
        Dim s As New System.Text.StringBuilder
        With s
            .Append("Parent / Offspring File" & vbCrLf & vbCrLf)
            .Append("Title = " & mData.ID & vbCrLf)
            .Append("Path =  " & mData.FilePath & vbCrLf)
            .AppendLine()
            .Append("NLoci = " & mData.NLoci & vbCrLf)
            .Append("NFemales = " & mData.NAdultFemalesSampled & vbCrLf)
            .Append("NMales = " & mData.NAdultMalesSampled & vbCrLf)
            .Append("NOffspring = " & mData.NOffspring & vbCrLf)
            .AppendLine()
            .AppendLine()
            .Append(mData.GenotypesToString)
        End With

        Me.rtbInput.DeselectAll()
        Me.rtbInput.Text = s.ToString
        Me.tabsMykiss.SelectedTab = Me.tabInput
        Me.Update()

        Busy = False
        Exit Sub
    End Sub

    ''' <summary>
    ''' Builds a simulated data set. Allele frequencies come from a GENEPOP file; sample sizes, the
    ''' missing-parent proportion and the error rates come from frmSimulationEmpiricalData. The
    ''' result replaces mData and is listed in the input box.
    ''' </summary>
    Private Sub SimulateDataFromRealAlleleFrequenciesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SimulateDataFromRealAlleleFrequenciesToolStripMenuItem.Click
        If Busy = True Then Beep() : Exit Sub Else Busy = True

        Dim GP As New CGENEPOPGenotypes
        Dim frmSim As New frmSimulationEmpiricalData

        Dim s As New System.Text.StringBuilder

        Dim sFile As String = FileProcedures.Files_GetFileNameToOpen("Text Files | *.txt| GENEPOP | *.", "Open a GENEPOP file. This file will provide alleles frequencies to simulate genotypes from.")
        If sFile = "" Then Busy = False : Exit Sub
        Me.Update()
        Me.Refresh()
        ' A failed read abandons the command before the simulation dialog appears, leaving mData
        ' untouched.
        If GP.ReadGENEPOPFile(sFile) = False Then Busy = False : Exit Sub

        'INITIAL SIMULATION OF GENOTYPES OF PARENTS
        frmSim.ShowDialog()
        ' Cancelling the dialog returns before mData is replaced, so the previous data survive.
        If frmSim.blnOK = False Then
            Busy = False : Exit Sub
        End If

        Dim NMales As Integer = frmSim.NMales
        Dim NFemales As Integer = frmSim.NFemales
        Dim NOffspring As Integer = frmSim.NOffspring
        Dim PMissing As Double = frmSim.PMissing
        Dim e1 As Double = frmSim.e1
        Dim e2 As Double = frmSim.e2

        mData = New CParentsOffspring
        With mData
            ' The pedigree is created first, then adult genotypes are drawn using GP, then errors
            ' at rates e1 and e2 are applied, so the error step acts on genotypes that already
            ' exist.
            .SimulateParentage_SalmonidModel_SingleStock(NFemales, NMales, NOffspring, PMissing, 1.0)
            .SimulateGenotypesOfAdults_GENEPOP(GP)
            .SimulateGenotypingError_Wang(e1, e2)
        End With

        With s
            .Append("SIMULATED Parent / Offspring genotypes" & vbCrLf & vbCrLf)
            .Append("Allele frequency file =  " & sFile & vbCrLf)
            .AppendLine()
            .Append("NLoci = " & mData.NLoci & vbCrLf)
            .Append("NFemales = " & mData.NAdultFemalesSampled & vbCrLf)
            .Append("NMales = " & mData.NAdultMalesSampled & vbCrLf)
            .Append("NOffspring = " & mData.NOffspring & vbCrLf)
            .Append("PMissingParents = " & Format(PMissing, "0.####%") & vbCrLf)
            .Append("e1 = " & Format(e1, "0.####%") & vbCrLf)
            .Append("e2 = " & Format(e2, "0.####%") & vbCrLf)
            .AppendLine()
            .AppendLine()
            .Append(mData.GenotypesToString())
            .AppendLine()
            .AppendLine()
            ' Ends the listing with a legend entry for the asterisk marker.
            .Append("*Genotyping error")
        End With

        Me.rtbInput.DeselectAll()
        Me.rtbInput.Text = s.ToString
        Me.tabsMykiss.SelectedTab = Me.tabInput
        Me.Update()

        Busy = False

    End Sub
    ''' <summary>
    ''' Replaces the rtbOutput text with mData's exclusion-probability summary.
    ''' </summary>
    Private Sub EstimateExclusionProbabilitiesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.rtbOutput.Text = mData.ExclusionProbabilitiesToString
    End Sub

    ''' <summary>
    ''' Writes the current data set to a GENEPOP-format file chosen by the user.
    ''' </summary>
    Private Sub OutputCurrentDataAsGENEPOPParentOffspringFileToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OutputCurrentDataAsGENEPOPParentOffspringFileToolStripMenuItem.Click
        If Busy = True Then Beep() : Exit Sub Else Busy = True

        If mData Is Nothing Then
            MessageBox.Show("There is no data open.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Busy = False
            Exit Sub
        End If

        Dim FileName As String = ""
        ' Only the dialog call sits inside the Try. An empty name from a cancelled dialog returns
        ' with Busy cleared.
        Try
            FileName = FileProcedures.Files_GetFileNameToSaveAs("Text Files | *.txt", "Name of GENEPOP file")
            If FileName = "" Then Busy = False : Exit Sub
        Catch

        End Try

        mData.WriteDataAsGENEPOPFile(FileName)

        Busy = False
    End Sub

    ''' <summary>
    ''' Drops the data set and empties both text boxes, so later analyses report that no data are
    ''' open.
    ''' </summary>
    Private Sub CloseDataToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseDataToolStripMenuItem.Click
        If Busy = True Then Beep() : Exit Sub Else Busy = True

        mData = Nothing
        Me.rtbInput.DeselectAll()
        Me.rtbInput.Text = ""
        Me.rtbOutput.DeselectAll()
        Me.rtbOutput.Text = ""
        Me.tabsMykiss.SelectedTab = Me.tabInput

        Busy = False
    End Sub

    ''' <summary>
    ''' Diagnostic that computes TPed and the pair RS values at fixed error rates, asks for one
    ''' offspring, and writes three female-by-male tables for it to the desktop log: transition
    ''' probabilities, RS values and their elementwise product.
    ''' </summary>
    Private Sub ViewTransitionMatrixForASpecificIndividualToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'DESCRIPTION -> This can be used to calculate the probability of a transition between a given offspring and all potential parents.

        'The matrices are written to the desktop log.
        'Numbering starts at 1.

        If Busy = True Then Beep() : Exit Sub Else Busy = True
        If mData Is Nothing Then
            MessageBox.Show("You need to open some data first.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Busy = False
            Exit Sub
        End If

        Me.Update()
        Dim TPed(,,) As Double = Nothing
        Dim PPed(,) As Double = Nothing
        Dim s As New System.Text.StringBuilder

        ' Uses fixed rates here instead of the frmErrorRatesWang dialog used by the main analysis.
        Dim e1 As Double = 0.01
        Dim e2 As Double = 0.005

        lblStatus.Text = "Calculating transition probabilites"
        pbarMykiss.Value = 0
        pbarMykiss.Visible = True
        Me.Update()

        ' Nothing is passed where the main analysis passes the form, while the progress bar is
        ' still supplied.
        Call mData.CalculateTransitionProbabilities_WangErrors(e1, e2, TPed, Me.pbarMykiss, Nothing)

        pbarMykiss.Visible = False
        Me.Update()
        '*************************************************************************************************************

        '************************************************************************************************************************
        'ESTIMATED VALUES
        '************************************************************************************************************************
        Call mData.EstimateReproductiveSuccess_ML_MissingParents(TPed, PPed, Me.lblStatus)

        lblStatus.Text = ""
        Me.Update()
        '************************************************************************************************************************
        Dim O As Integer = InputBox("What is the number (starting from #1) for the offspring?", "")
        O -= 1

        'Output T matrix
        s.Append("T matrix" & vbCrLf)
        s.Append(vbTab)
        ' Columns run over all male indices, including the extra one at NAdultMalesSampled,
        ' matching the row loops over females.
        For M As Integer = 0 To mData.NAdultMalesSampled
            s.Append(mData.MaleIDs(M) & vbTab)
        Next
        s.AppendLine()

        For F As Integer = 0 To mData.NAdultFemalesSampled
            s.Append(mData.FemaleIDs(F) & vbTab)
            For M As Integer = 0 To mData.NAdultMalesSampled
                ' The cell at row F, column M is TPed for the chosen offspring only.
                s.Append(TPed(F, M, O) & vbTab)
            Next
            s.AppendLine()
        Next

        'Output to desktoplog
        FileProcedures.ClearDesktopLog()
        FileProcedures.WriteToDesktopLog(s.ToString)
        s.AppendLine()
        s.AppendLine()

        'Output RS matrix
        s.Append("RS matrix" & vbCrLf)
        s.Append(vbTab)
        For M As Integer = 0 To mData.NAdultMalesSampled
            s.Append(mData.MaleIDs(M) & vbTab)
        Next
        s.AppendLine()

        For F As Integer = 0 To mData.NAdultFemalesSampled
            s.Append(mData.FemaleIDs(F) & vbTab)
            For M As Integer = 0 To mData.NAdultMalesSampled
                ' PPed is the pair array filled by EstimateReproductiveSuccess_ML_MissingParents,
                ' the same role RSPed plays in the main analysis.
                s.Append(PPed(F, M) & vbTab)
            Next
            s.AppendLine()
        Next

        'Output to desktoplog
        FileProcedures.ClearDesktopLog()
        FileProcedures.WriteToDesktopLog(s.ToString)
        s.AppendLine()
        s.AppendLine()

        'Output P matrix (T*RS)

        s.Append("P matrix" & vbCrLf)
        s.Append(vbTab)
        For M As Integer = 0 To mData.NAdultMalesSampled
            s.Append(mData.MaleIDs(M) & vbTab)
        Next
        s.AppendLine()

        For F As Integer = 0 To mData.NAdultFemalesSampled
            s.Append(mData.FemaleIDs(F) & vbTab)
            For M As Integer = 0 To mData.NAdultMalesSampled
                ' Each P cell is T times RS for that pair; for example, T = 0.002 and RS = 0.1
                ' give 0.0002.
                s.Append(TPed(F, M, O) * PPed(F, M) & vbTab)
            Next
            s.AppendLine()
        Next

        'Output to desktoplog
        FileProcedures.ClearDesktopLog()
        FileProcedures.WriteToDesktopLog(s.ToString)

        Busy = False
    End Sub

    ''' <summary>
    ''' Finds, for each offspring, up to ten female-male pairs with the fewest mismatched loci and
    ''' lists them on screen with mismatch counts and P(T). It writes the genotypes of the best pair
    ''' to a file, with mismatches bracketed.
    ''' </summary>
    Private Sub MenuFindParentPairsWithFewMismatches_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFindParentPairsWithFewMismatches.Click
        'DESCRIPTION -> Selects for each offspring, the fewest mismatches between it and each pair of parents.

        If Busy = True Then Beep() : Exit Sub Else Busy = True
        If mData Is Nothing Then
            MessageBox.Show("You need to open some data first.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Busy = False
            Exit Sub
        End If

        ' The output tab shows Running... and Refresh paints it at once, since the search below
        ' runs on this thread.
        Me.tabsMykiss.SelectedTab = Me.tabOutput
        Me.rtbOutput.DeselectAll()
        Me.rtbOutput.Text = "Running..."
        Me.Refresh()

        Dim MaxLOI As Integer = mData.MaxL_OffspringIDs
        Dim MaxLI As Integer = mData.MaxL_AdultIDs

        ' TPed here is two-dimensional, offspring by candidate rank, unlike the three-dimensional
        ' array of the likelihood analysis.
        Dim TPed(,) As Double = Nothing

        'Do an exhaustive search and find the number of mismatches
        Dim s As New System.Text.StringBuilder
        Dim sG As New System.Text.StringBuilder

        'This procedure depends on the size of the genotypes
        Dim Mismatches As Integer
        Try
            ' A blank or non-numeric answer makes the implicit conversion throw, and the Catch
            ' turns that into the default of 1. A value above NLoci is capped, so 20 with 12 loci
            ' becomes 12.
            Mismatches = InputBox("What is the maximum number of mismatches that you would like results for?" & vbCrLf & vbCrLf & "(Results will be restricted to 10 possible parent pairs.)", "MYKISS Mismatch Analysis", "")
            If Mismatches > mData.NLoci Then MessageBox.Show("There are only " & mData.NLoci & " loci in this data, so that value will be used.", "MYKISS Mismatch Analysis", MessageBoxButtons.OK, MessageBoxIcon.Information) : Mismatches = mData.NLoci
        Catch ex As Exception
            MessageBox.Show("MYKISS was unable to tell how many mismatches you wanted to use as a maximum so will use a default value of 1.", "MYKISS Mismatch analysis", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Mismatches = 1
        End Try

        '********************************************************************
        'Create an output file?
        Dim sFile As String = kalinowski_library.FileProcedures.Files_GetFileNameToSaveAs("Text file | *.txt", "Name of output file?")
        ' Cancelling the save dialog returns before the exhaustive search runs.
        If sFile = "" Then Busy = False : Exit Sub
        '********************************************************************

        Me.Update()

        Dim MostLikelyFemales(,) As Integer = Nothing
        Dim MostLikelyMales(,) As Integer = Nothing
        Dim MostLikelyNMisMatches(,) As Integer = Nothing

        ' TPed(O, T) is the P(T) value printed beside each candidate pair below.
        mData.FindParentPairsWithFewestMismatches(MostLikelyFemales, MostLikelyMales, MostLikelyNMisMatches, TPed)

        With s
            .Append("MYKISS Mismatch Identification of PARENT PAIRS" & vbCrLf)
            .Append(Now & vbCrLf)
            .AppendLine()
            .Append("Data = " & mData.ID & vbCrLf)
            .Append("File = " & mData.FilePath & vbCrLf)
            .AppendLine()
            .AppendLine()
            .Append("This output shows the parent pairs for each offspring that have the fewest mismatches." & vbCrLf)
            .AppendLine()
            .AppendLine()
            .AppendLine()
            .Append("The output below is TAB delimitted so that it can be neatly pasted into a spreadsheet." & vbCrLf)
            .AppendLine()
            .Append("Genotypes for the parents with the fewest mismatches have been output to " & sFile & vbCrLf)
            .AppendLine()
            .AppendLine()
            .AppendLine()
            .Append("OFFSPRING".PadRight(MaxLOI) & vbTab & vbTab & "Female".PadRight(MaxLI) & vbTab & "Male".PadRight(MaxLI) & vbTab & "MM" & vbTab & "P(T)" & vbTab & "etc." & vbCrLf)
            .AppendLine()
        End With

        For O As Integer = 0 To mData.NOffspring - 1
            Dim BestMM As Integer
            With s
                .Append(mData.OffspringIDs(O).PadRight(MaxLOI))
                .Append(vbTab)
                .Append(vbTab)
                ' Only ranks 0 to 9 are read, so each array row needs at least ten columns. The
                ' loop stops at the first rank whose count exceeds the limit, so it relies on
                ' counts rising with rank; for example, counts 0, 1, 3 with a limit of 1 list two
                ' pairs.
                For T As Integer = 0 To 9
                    BestMM = MostLikelyNMisMatches(O, T)
                    If BestMM > Mismatches Then Exit For
                    .Append(mData.FemaleIDs(MostLikelyFemales(O, T)).PadRight(MaxLI))
                    .Append(vbTab)
                    .Append(mData.MaleIDs(MostLikelyMales(O, T)).PadRight(MaxLI))
                    .Append(vbTab)
                    .Append(BestMM)
                    .Append(vbTab)
                    ' P(T) is printed to fourteen decimal places.
                    .Append(Format(TPed(O, T), "0.00000000000000"))
                    .Append(vbTab)
                    .Append(vbTab)
                Next
                .AppendLine()
            End With
        Next

        ' The widest allele ID gives every genotype column in the file the same width.
        Dim NAlleleChars_Longest As Integer = mData.MaxL_AlleleIDs
        With sG
            .Append("MYKISS Mismatch Identification of PARENT PAIRS" & vbCrLf)
            .Append(Now & vbCrLf)
            .AppendLine()
            .Append("Data = " & mData.ID & vbCrLf)
            .Append("File = " & mData.FilePath & vbCrLf)
            .AppendLine()
            .AppendLine()
            .Append("This output shows the parent pair with the fewest mismatches for each offspring." & vbCrLf)
            .AppendLine()
            .AppendLine()
            .Append("The output below is TAB delimitted so that it can be neatly pasted into a spreadsheet." & vbCrLf)
            .AppendLine()
            .AppendLine()
            .AppendLine()
            .Append("Mismatches are indicated by < >'s." & vbCrLf)
            .AppendLine()
            .AppendLine()
        End With

        'Here the results are reported for only the best parent pair

        For O As Integer = 0 To mData.NOffspring - 1
            ' Rank 0 is the best pair, and only it is written to the genotype file, whatever
            ' mismatch limit the user chose.
            Dim M As Integer = MostLikelyMales(O, 0)
            Dim F As Integer = MostLikelyFemales(O, 0)

            'Output genotypes
            sG.Append("Offspring")
            sG.Append(vbTab)
            sG.Append(mData.OffspringIDs(O).PadRight(mData.MaxL_IndIDs))
            sG.Append(vbTab)
            For L As Integer = 0 To mData.NLoci - 1
                Dim Offspring1 As Integer = mData.GenotypesOffspring(O, L, 0)
                Dim Offspring2 As Integer = mData.GenotypesOffspring(O, L, 1)

                Dim Mom1 As Integer = mData.GenotypesFemales(F, L, 0)
                Dim Mom2 As Integer = mData.GenotypesFemales(F, L, 1)

                Dim Dad1 As Integer = mData.GenotypesMales(M, L, 0)
                Dim Dad2 As Integer = mData.GenotypesMales(M, L, 1)

                Dim ID1 As String
                Dim ID2 As String

                If Offspring1 = -1 Then ID1 = "?" Else ID1 = mData.AlleleIDs(L, Offspring1)
                If Offspring2 = -1 Then ID2 = "?" Else ID2 = mData.AlleleIDs(L, Offspring2)

                ' The offspring locus is bracketed when its genotype cannot arise from this mother
                ' and father together.
                Dim Possible As Boolean = RelatednessCalculations.ParentageTripletPossible(Mom1, Mom2, Offspring1, Offspring2, Dad1, Dad2)

                Dim blnMismatch As Boolean
                If Possible = True Then blnMismatch = False Else blnMismatch = True

                If blnMismatch = True Then ID1 = "<" & ID1 : ID2 = ID2 & ">"

                ID1 = ID1.PadLeft(NAlleleChars_Longest + 1)
                ID2 = ID2.PadRight(NAlleleChars_Longest + 1)

                sG.Append(ID1 & "," & ID2)
                If L < mData.NLoci - 1 Then sG.Append(vbTab)
            Next
            sG.AppendLine()
            sG.Append("Mother   ")
            sG.Append(vbTab)
            Dim strID As String = mData.FemaleIDs(F).PadRight(mData.MaxL_IndIDs)
            sG.Append(strID)
            sG.Append(vbTab)
            ' A genotype is printed only for a sampled female index.
            If F < mData.NAdultFemalesSampled Then
                For L As Integer = 0 To mData.NLoci - 1
                    Dim Mom1 As Integer = mData.GenotypesFemales(F, L, 0)
                    Dim Mom2 As Integer = mData.GenotypesFemales(F, L, 1)
                    Dim ID1 As String
                    Dim ID2 As String
                    If Mom1 = -1 Then ID1 = "?" Else ID1 = mData.AlleleIDs(L, Mom1)
                    If Mom2 = -1 Then ID2 = "?" Else ID2 = mData.AlleleIDs(L, Mom2)
                    ID1 = ID1.PadLeft(NAlleleChars_Longest + 1)
                    ID2 = ID2.PadRight(NAlleleChars_Longest + 1)
                    sG.Append(ID1 & "," & ID2)
                    If L < mData.NLoci - 1 Then sG.Append(vbTab)
                Next
            End If
            sG.AppendLine()
            sG.Append("Father   ")
            sG.Append(vbTab)
            strID = mData.MaleIDs(M).PadRight(mData.MaxL_IndIDs)
            sG.Append(strID)
            sG.Append(vbTab)
            ' A genotype is printed only for a sampled male index.
            If M < mData.NAdultMalesSampled Then
                For L As Integer = 0 To mData.NLoci - 1
                    Dim Dad1 As Integer = mData.GenotypesMales(M, L, 0)
                    Dim Dad2 As Integer = mData.GenotypesMales(M, L, 1)
                    Dim ID1 As String
                    Dim ID2 As String
                    If Dad1 = -1 Then ID1 = "?" Else ID1 = mData.AlleleIDs(L, Dad1)
                    If Dad2 = -1 Then ID2 = "?" Else ID2 = mData.AlleleIDs(L, Dad2)
                    ID1 = ID1.PadLeft(NAlleleChars_Longest + 1)
                    ID2 = ID2.PadRight(NAlleleChars_Longest + 1)
                    sG.Append(ID1 & "," & ID2)
                    If L < mData.NLoci - 1 Then sG.Append(vbTab)
                Next
            End If
            sG.AppendLine()
            sG.AppendLine()
        Next

        Me.rtbOutput.DeselectAll()
        Me.rtbOutput.Text = s.ToString
        Me.tabsMykiss.SelectedTab = Me.tabOutput
        Me.Update()

        'Output results to text file
        FileProcedures.Files_WriteToFile(sFile, sG.ToString)

        Busy = False
    End Sub
    ''' <summary>
    ''' Unlike the pair analysis, ranks mothers and fathers independently for each offspring. The
    ''' screen shows every candidate within the limit, and the file shows their genotypes against
    ''' the offspring's, with mismatched loci bracketed.
    ''' </summary>
    Private Sub FindParentsWithLeastMismatchesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FindParentsWithLeastMismatchesToolStripMenuItem.Click
        'DESCRIPTION -> Selects for each offspring the potential mothers and fathers with the fewest mismatches (each sex separately).

        If Busy = True Then Beep() : Exit Sub Else Busy = True
        If mData Is Nothing Then
            MessageBox.Show("You need to open some data first.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Busy = False
            Exit Sub
        End If

        'Do an exhaustive search and find the number of mismatches
        Dim s As New System.Text.StringBuilder
        Dim sG As New System.Text.StringBuilder

        'This procedure depends on the size of the genotypes
        Dim Mismatches As Integer
        Try
            Mismatches = InputBox("What is the maximum number of mismatches that you would like results for?", "MYKISS Mismatch Analysis", "")
            If Mismatches > mData.NLoci Then MessageBox.Show("There are only " & mData.NLoci & " loci in this data, so that value will be used.", "MYKISS Mismatch Analysis", MessageBoxButtons.OK, MessageBoxIcon.Information) : Mismatches = mData.NLoci
        Catch ex As Exception
            MessageBox.Show("MYKISS was unable to tell how many mismatches you wanted to use as a maximum so will use a default value of 1.", "MYKISS Mismatch analysis", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Mismatches = 1
        End Try

        '********************************************************************
        'Create an output file?
        Dim sFile As String = FileProcedures.Files_GetFileNameToSaveAs("Text file | *.txt", "Name of output file?")
        If sFile = "" Then Busy = False : Exit Sub
        '********************************************************************

        Me.Update()

        'Mothers: indices of the females and their numbers of mismatches
        Dim MostLikelyFemales(,) As Integer = Nothing
        Dim MotherMismatches(,) As Integer = Nothing
        ' Both arrays are indexed by offspring and rank: MostLikelyFemales gives the female index
        ' at each rank, and MotherMismatches gives that female's count.
        mData.FindMothersWithFewestMismatches(MostLikelyFemales, MotherMismatches)

        'Fathers: indices of the males and their numbers of mismatches
        Dim FatherMismatches(,) As Integer = Nothing
        Dim MostLikelyMales(,) As Integer = Nothing
        mData.FindFathersWithFewestMismatches(MostLikelyMales, FatherMismatches)

        Dim NAlleleChars_Longest As Integer = mData.MaxL_AlleleIDs
        Dim MaxLI As Integer = mData.MaxL_AdultIDs
        Dim MaxLOI As Integer = mData.MaxL_OffspringIDs
        ' The offspring column is at least 9 characters wide, the length of its header.
        If MaxLOI < "Offspring".Length Then MaxLOI = "Offspring".Length
        With s
            .Append("MYKISS Mismatch Output" & vbCrLf)
            .Append(Now & vbCrLf)
            .AppendLine()
            .Append("Data = " & mData.ID & vbCrLf)
            .Append("File = " & mData.FilePath & vbCrLf)
            .AppendLine()
            .AppendLine()
            .Append("This output shows potential mothers and fathers for each offspring." & vbCrLf)
            .Append("Results are sorted by the number of mismatches (MM) between each offspring and potential parents." & vbCrLf)
            .Append("Potential mothers and fathers are found by seaching all adults for those with fewest mismatches." & vbCrLf)
            .Append("This is done for each sex separately, i.e. this is not a parent/pair analysis." & vbCrLf)
            .AppendLine()
            .AppendLine()
            .Append("The output below is TAB delimitted so that it can be neatly pasted into a spreadsheet." & vbCrLf)
            .Append("Genotypes for the best potential parent have been written to " & sFile & vbCrLf)
            .AppendLine()
            .AppendLine()
            .AppendLine()
        End With

        s.Append("POTENTIAL MOTHERS FOR EACH OFFSPRING" & vbCrLf)
        s.AppendLine()
        s.Append("OFFSPRING".PadRight(MaxLOI) & vbTab & "Female".PadRight(MaxLI) & vbTab & "MM" & vbTab & "etc." & vbCrLf)
        s.AppendLine()
        For O As Integer = 0 To mData.NOffspring - 1
            s.Append(mData.OffspringIDs(O).PadRight(MaxLOI))
            s.Append(vbTab)
            ' F here is a rank, not a female index; the female index is looked up in
            ' MostLikelyFemales. Listing stops at the first rank over the limit, so an offspring
            ' whose best mother already exceeds it shows no mothers.
            For F As Integer = 0 To mData.NAdultFemalesSampled - 1
                Dim MisM As Integer = MotherMismatches(O, F)
                If MisM > Mismatches Then Exit For
                Dim MisF As Integer = MostLikelyFemales(O, F)
                Dim Fs As String = mData.FemaleIDs(MisF).PadRight(MaxLI)
                s.Append(Fs & vbTab & MisM & vbTab)
            Next
            s.AppendLine()
        Next
        s.AppendLine()
        s.AppendLine()
        s.AppendLine()

        s.Append("POTENTIAL FATHERS FOR EACH OFFSPRING" & vbCrLf)
        s.AppendLine()
        s.Append("OFFSPRING".PadRight(MaxLOI) & vbTab & "Male".PadRight(MaxLI) & vbTab & "MM" & vbTab & "etc." & vbCrLf)
        s.AppendLine()
        For O As Integer = 0 To mData.NOffspring - 1
            s.Append(mData.OffspringIDs(O).PadRight(MaxLOI))
            s.Append(vbTab)
            ' This is the same rank-based loop for fathers, and MisF here holds a male index.
            For M As Integer = 0 To mData.NAdultMalesSampled - 1
                Dim MisM As Integer = FatherMismatches(O, M)
                If MisM > Mismatches Then Exit For
                Dim MisF As Integer = MostLikelyMales(O, M)
                Dim Fs As String = mData.MaleIDs(MisF).PadRight(MaxLI)
                s.Append(Fs & vbTab & MisM & vbTab)
            Next
            s.AppendLine()
        Next

        'Find the genotypes for the potential mothers and fathers

        With sG
            .Append("MYKISS Mismatch Output" & vbCrLf)
            .Append(Now & vbCrLf)
            .AppendLine()
            .Append("Data = " & mData.ID & vbCrLf)
            .Append("File = " & mData.FilePath & vbCrLf)
            .AppendLine()
            .AppendLine()
            .Append("This output shows three potential mothers and fathers for each offspring." & vbCrLf)
            .Append("Results are sorted by the number of mismatches (MM) between each offspring and each potential parent." & vbCrLf)
            .Append("Potential mothers and fathers are found by seaching all adults for those with fewest mismatches." & vbCrLf)
            .Append("This is done for each sex separately, i.e. this is not a parent/pair analysis." & vbCrLf)
            .AppendLine()
            .AppendLine()
            .Append("The output below is TAB delimitted so that it can be neatly pasted into a spreadsheet." & vbCrLf)
            .AppendLine()
            .AppendLine()
            .AppendLine()
        End With

        '*********************************************************************************************
        '*********************************************************************************************
        'REPORT MOTHERS
        '*********************************************************************************************
        '*********************************************************************************************
        With sG
            ' The columns are offspring ID, adult ID, mismatch count, then one genotype cell per
            ' locus.
            .Append("OFFSPRING".PadRight(MaxLI) & vbTab & "MOTHER".PadRight(MaxLI) & vbTab & "MM" & vbTab & "GENOTYPES <Brackets show mismatches>")
            .AppendLine()
            .AppendLine()
        End With
        For O As Integer = 0 To mData.NOffspring - 1
            Dim F As Integer
            Dim MID As String
            Dim MM As Integer
            Dim strFemaleID As String
            Dim Genotype As String

            MID = mData.OffspringIDs(O).PadRight(MaxLI)
            sG.Append(MID)
            sG.Append(vbTab)

            'REPORT OFFSPRING GENOTYPE
            sG.Append(Space(MaxLI))
            sG.Append(vbTab)

            sG.Append(" ")
            sG.Append(vbTab)
            For L As Integer = 0 To mData.NLoci - 1
                Dim Offspring1 As Integer = mData.GenotypesOffspring(O, L, 0)
                Dim Offspring2 As Integer = mData.GenotypesOffspring(O, L, 1)
                Dim ID1 As String
                Dim ID2 As String

                If Offspring1 = -1 Then ID1 = "?" Else ID1 = mData.AlleleIDs(L, Offspring1)
                If Offspring2 = -1 Then ID2 = "?" Else ID2 = mData.AlleleIDs(L, Offspring2)
                ' Offspring alleles get a space on each side, the same width as the brackets on
                ' adult rows.
                ID1 = " " & ID1
                ID2 = ID2 & " "

                Genotype = ID1 & "," & ID2
                ' Each genotype cell is padded to two allele widths plus three characters for the
                ' comma and the two bracket or space characters. With 3-character IDs that is 9,
                ' for example " 101,103 ".
                Genotype = Genotype.PadRight(2 * NAlleleChars_Longest + 3)
                sG.Append(Genotype)
                If L < mData.NLoci - 1 Then sG.Append(vbTab)
            Next
            sG.AppendLine()
            sG.AppendLine()

            ' a is the rank, and F becomes the female index at that rank.
            For a As Integer = 0 To mData.NAdultFemalesSampled - 1
                F = MostLikelyFemales(O, a)
                strFemaleID = mData.FemaleIDs(F).PadRight(MaxLI)
                MM = MotherMismatches(O, a)
                ' The block stops at the first candidate above the limit and appends one blank
                ' line.
                If MM > Mismatches Then sG.AppendLine() : Exit For

                'REPORT FEMALE GENOTYPE
                sG.Append(Space(MaxLOI))
                sG.Append(vbTab)
                sG.Append(strFemaleID)
                sG.Append(vbTab)
                sG.Append(MM)
                sG.Append(vbTab)

                If F < mData.NAdultFemalesSampled Then
                    For L As Integer = 0 To mData.NLoci - 1
                        Dim Offspring1 As Integer = mData.GenotypesOffspring(O, L, 0)
                        Dim Offspring2 As Integer = mData.GenotypesOffspring(O, L, 1)
                        Dim Mom1 As Integer = mData.GenotypesFemales(F, L, 0)
                        Dim Mom2 As Integer = mData.GenotypesFemales(F, L, 1)
                        Dim ID1 As String
                        Dim ID2 As String
                        If Mom1 = -1 Then ID1 = "?" Else ID1 = mData.AlleleIDs(L, Mom1)
                        If Mom2 = -1 Then ID2 = "?" Else ID2 = mData.AlleleIDs(L, Mom2)

                        ' The mother is tested against the offspring alone. An inconsistent locus
                        ' gets brackets, and a consistent one gets spaces of the same width.
                        Dim Possible As Boolean = RelatednessCalculations.ParentagePairPossible(Mom1, Mom2, Offspring1, Offspring2)

                        If Possible = False Then
                            ID1 = "<" & ID1
                            ID2 = ID2 & ">"
                        Else
                            ID1 = " " & ID1
                            ID2 = ID2 & " "
                        End If

                        'Make sure that each of the column widths is the same length (within a given data set)
                        Genotype = ID1 & "," & ID2
                        Genotype = Genotype.PadRight(2 * NAlleleChars_Longest + 3)
                        sG.Append(Genotype)
                        If L < mData.NLoci - 1 Then sG.Append(vbTab)
                    Next
                End If
                sG.AppendLine()
            Next
            sG.AppendLine()
            sG.AppendLine()
        Next

        '*********************************************************************************************
        '*********************************************************************************************
        'REPORT MALES
        '*********************************************************************************************
        '*********************************************************************************************
        With sG
            .AppendLine()
            .AppendLine()
            .Append("OFFSPRING".PadRight(MaxLI) & vbTab & "FATHER".PadRight(MaxLI) & vbTab & "MM" & vbTab & "GENOTYPES <Brackets show mismatches>")
            .AppendLine()
            .AppendLine()
        End With
        For O As Integer = 0 To mData.NOffspring - 1
            Dim M As Integer
            Dim MID As String
            Dim MM As Integer
            Dim strMaleID As String
            Dim Genotype As String

            MID = mData.OffspringIDs(O).PadRight(MaxLI)
            sG.Append(MID)
            sG.Append(vbTab)

            'REPORT OFFSPRING GENOTYPE
            sG.Append(Space(MaxLI))
            sG.Append(vbTab)
            sG.Append(" ")
            sG.Append(vbTab)
            For L As Integer = 0 To mData.NLoci - 1
                Dim Offspring1 As Integer = mData.GenotypesOffspring(O, L, 0)
                Dim Offspring2 As Integer = mData.GenotypesOffspring(O, L, 1)
                Dim ID1 As String
                Dim ID2 As String

                If Offspring1 = -1 Then ID1 = "?" Else ID1 = mData.AlleleIDs(L, Offspring1)
                If Offspring2 = -1 Then ID2 = "?" Else ID2 = mData.AlleleIDs(L, Offspring2)
                ID1 = " " & ID1
                ID2 = ID2 & " "

                Genotype = ID1 & "," & ID2
                Genotype = Genotype.PadRight(2 * NAlleleChars_Longest + 3)
                sG.Append(Genotype)
                If L < mData.NLoci - 1 Then sG.Append(vbTab)
            Next
            sG.AppendLine()
            sG.AppendLine()

            ' a is the rank, and M becomes the male index at that rank.
            For a As Integer = 0 To mData.NAdultMalesSampled - 1
                M = MostLikelyMales(O, a)
                strMaleID = mData.MaleIDs(M).PadRight(MaxLI)
                MM = FatherMismatches(O, a)
                If MM > Mismatches Then sG.AppendLine() : Exit For

                'REPORT MALE GENOTYPE
                sG.Append(Space(MaxLOI))
                sG.Append(vbTab)
                sG.Append(strMaleID)
                sG.Append(vbTab)
                sG.Append(MM)
                sG.Append(vbTab)

                If M < mData.NAdultMalesSampled Then
                    For L As Integer = 0 To mData.NLoci - 1
                        Dim Offspring1 As Integer = mData.GenotypesOffspring(O, L, 0)
                        Dim Offspring2 As Integer = mData.GenotypesOffspring(O, L, 1)

                        Dim Dad1 As Integer = mData.GenotypesMales(M, L, 0)
                        Dim Dad2 As Integer = mData.GenotypesMales(M, L, 1)


                        Dim ID1 As String
                        Dim ID2 As String

                        If Dad1 = -1 Then ID1 = "?" Else ID1 = mData.AlleleIDs(L, Dad1)
                        If Dad2 = -1 Then ID2 = "?" Else ID2 = mData.AlleleIDs(L, Dad2)

                        ' Applies the same single-parent test used for mothers.
                        Dim blnPossible As Boolean = RelatednessCalculations.ParentagePairPossible(Dad1, Dad2, Offspring1, Offspring2)

                        If blnPossible = False Then
                            ID1 = "<" & ID1
                            ID2 = ID2 & ">"
                        Else
                            ID1 = " " & ID1
                            ID2 = ID2 & " "
                        End If

                        'Make sure that each of the column widths is the same length (within a given data set)
                        Genotype = ID1 & "," & ID2
                        Genotype = Genotype.PadRight(2 * NAlleleChars_Longest + 3)
                        sG.Append(Genotype)
                        If L < mData.NLoci - 1 Then sG.Append(vbTab)
                    Next
                End If
                sG.AppendLine()
            Next
            sG.AppendLine()
            sG.AppendLine()
        Next

        Me.rtbOutput.DeselectAll()
        Me.rtbOutput.Text = s.ToString
        Me.tabsMykiss.SelectedTab = Me.tabOutput
        Me.Update()

        'Output results to text file
        FileProcedures.Files_WriteToFile(sFile, sG.ToString)

        Busy = False
    End Sub

    ''' <summary>
    ''' Saves the current rtbOutput text to a file; an empty box means no analysis has produced
    ''' output yet.
    ''' </summary>
    Private Sub WriteOutputToTextFileToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WriteOutputToTextFileToolStripMenuItem.Click
        If Busy = True Then Beep() : Exit Sub Else Busy = True

        If Me.rtbOutput.Text = "" Then
            MessageBox.Show("There is no output available. Run an analysis first.", "MYKISS", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Busy = False
            Exit Sub
        End If

        Dim sFile As String = FileProcedures.Files_GetFileNameToSaveAs("Text file | *.txt", "Name of output file?")
        If sFile = "" Then Busy = False : Exit Sub

        Me.Update()

        Try
            ' PlainText writes only the characters, without RTF formatting. A write failure is
            ' reported, and the command ends with Busy cleared.
            Me.rtbOutput.SaveFile(sFile, RichTextBoxStreamType.PlainText)
        Catch ex As Exception
            MessageBox.Show("MYKISS was unable to write the output to " & sFile & "." & vbCrLf & vbCrLf & ex.Message, "MYKISS", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Busy = False
            Exit Sub
        End Try

        MessageBox.Show("Done                  ", "MYKISS", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Busy = False
    End Sub

    ''' <summary>
    ''' Asks for e1 and e2, gets one value per offspring from HWProbabilitiesForOffspring, and lists
    ''' the values under a Log10 heading in the input box.
    ''' </summary>
    Private Sub TestOffspringForMembershipInTheSamePopulationAsAdultsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TestOffspringForMembershipInTheSamePopulationAsAdultsToolStripMenuItem.Click
        'DESCRIPTION -> This is used to find the multilocus Hardy-Weinberg probability for each offspring genotype. 
        'This is used to test whether or not the adults originated from the same population as the offspring.

        If Busy = True Then Beep() : Exit Sub Else Busy = True

        If mData Is Nothing Then
            MessageBox.Show("You need to open some data first.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Busy = False
            Exit Sub
        End If

        Dim frmError As New frmErrorRatesWang
        frmError.ShowDialog()
        If frmError.OK = False Then Busy = False : Exit Sub
        Dim e1 As Double = frmError.e1
        Dim e2 As Double = frmError.e2

        Me.Refresh()

        ' Returns one entry per offspring index. The values are printed as returned, with two
        ' decimals, under the Log10 heading.
        Dim HWP() As Double = mData.HWProbabilitiesForOffspring(e1, e2)

        Dim s As New System.Text.StringBuilder

        With s
            .Append("MYKISS Output" & vbCrLf)
            .Append(Now & vbCrLf)
            .AppendLine()
            .AppendLine()
            .Append("This function calculates the multilocus Hardy-Weinberg probability for all of the sampled offspring." & vbCrLf)
            .Append("Allele frequences are estimated from the adults, using the Rannala & Mountain (1997) method." & vbCrLf)
            .Append("This ensures that the estimated frequencies are all greater than zero." & vbCrLf)
            .Append("This function can be a useful way to identify offspring that do not belong to the same population as the parents." & vbCrLf)
            .Append("If there were offpring from a different population (than the adults), they would have exceptionally small genotype probabilites." & vbCrLf)
            .Append("Making a histogram of the Log10 probabilities would be a good way to check for this." & vbCrLf)
            .AppendLine()
            .AppendLine()
            .Append("Data ID = " & mData.ID & vbCrLf)
            .Append("Data File = " & mData.FilePath & vbCrLf)
            .AppendLine()
            .Append("NLoci = " & mData.NLoci & vbCrLf)
            .Append("NFemales = " & mData.NAdultFemalesSampled & vbCrLf)
            .Append("NMales = " & mData.NAdultMalesSampled & vbCrLf)
            .Append("NOffspring = " & mData.NOffspring & vbCrLf)
            .AppendLine()
            .Append("e1 = " & Format(e1, "0.####%") & vbCrLf)
            .Append("e2 = " & Format(e2, "0.####%") & vbCrLf)
            .AppendLine()
            .AppendLine()
        End With

        Dim NChars As Integer = mData.MaxL_IndIDs
        If NChars < "Offspring".Length Then NChars = "Offspring".Length

        s.Append("Offspring".PadRight(NChars) & vbTab & "Log10(HW Probability)" & vbCrLf)
        For N As Integer = 0 To mData.NOffspring - 1
            s.Append(mData.OffspringIDs(N).PadRight(NChars) & vbTab & Format(HWP(N), "0.00") & vbCrLf)
        Next

        ' This report replaces the genotype listing in rtbInput rather than writing to rtbOutput,
        ' so the save-output command does not include it.
        Me.rtbInput.DeselectAll()
        Me.rtbInput.Text = s.ToString
        Me.tabsMykiss.SelectedTab = Me.tabInput
        Me.Update()

        Busy = False
    End Sub

    ''' <summary>
    ''' Loads a mating-array file into the existing data set, which is why mData must already exist.
    ''' </summary>
    Private Sub OpenMATINGFileToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenMATINGFileToolStripMenuItem.Click
        If Busy = True Then Beep() : Exit Sub Else Busy = True

        If mData Is Nothing Then
            MessageBox.Show("You need to open some data first.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Busy = False
            Exit Sub
        End If

        'A MATING ARRAY FILE TO READ
        Dim FileName As String = FileProcedures.Files_GetFileNameToOpen("Text Files | *.txt| All files | *.*", "Name of Mating Array file")
        If FileName = "" Then Busy = False : Exit Sub
        Me.Refresh()
        Me.Update()

        'CALL THE FUNCTION TO READ IN THE DATA
        If mData.OpenMatingArrayFile(FileName) = False Then
            Busy = False
            Exit Sub
        Else
            MessageBox.Show("File opened successfully.", "MYKISS", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Busy = False
            Exit Sub
        End If
    End Sub

    Private Sub ToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem1.Click

    End Sub
End Class
