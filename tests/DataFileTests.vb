''' <summary>
''' File jobs of the main window: open GENEPOP, view allele frequencies, output as GENEPOP, open
''' MATING file.
''' </summary>
Public Class DataFileTests

    <Fact>
    Public Sub OpenGENEPOPFile_ReadsFemalesMalesAndOffspring()
        Dim mData As CParentsOffspring = OpenTestData()

        Assert.Equal("Test parents and offspring", mData.ID)
        Assert.Equal(3, mData.NLoci)
        ' Four adults of each sex are sampled, but FemaleIDs has five entries, the last one, Unk,
        ' filling the unsampled-parent slot.
        Assert.Equal(4, mData.NAdultFemalesSampled)
        Assert.Equal(4, mData.NAdultMalesSampled)
        Assert.Equal(6, mData.NOffspring)
        Assert.Equal({"F1", "F2", "F3", "F4", "Unk"}, mData.FemaleIDs)
        Assert.Equal("M4", mData.MaleIDs(3))
        Assert.Equal("O6", mData.OffspringIDs(5))
        ' O6's first Omy3 copy is allele 150, and its second is unscored, stored as -1.
        Assert.Equal("150", mData.AlleleIDs(2, mData.GenotypesOffspring(5, 2, 0)))
        Assert.Equal(-1, mData.GenotypesOffspring(5, 2, 1))
        ' The genotype text contains ??? for these data, which include unscored alleles.
        Assert.Contains("???", mData.GenotypesToString())
    End Sub

    <Fact>
    Public Sub AlleleFrequenciesToString_HeadsLociByNameWithAdultFrequencies()
        Dim s As String = OpenTestData().AlleleFrequenciesToString()

        ' Allele 100 is one of 16 adult copies at Omy1, which has 17 alleles in all:
        ' (1 + 1/17) / (16 + 1) = 0.062.
        Assert.StartsWith("Omy1" & vbNewLine & "100" & vbTab & "0.06" & vbNewLine, s)
        ' Omy3 begins a line of its own, so each locus heads its own block.
        Assert.Contains(vbNewLine & "Omy3" & vbNewLine, s)
    End Sub

    <Fact>
    Public Sub WriteDataAsGENEPOPFile_WritesWhatOpensAgain()
        Dim mData As CParentsOffspring = OpenTestData()
        Dim sFile As String = Path.GetTempFileName()
        ' The data are written out, then read back with OpenGENEPOPFile, and the IDs and genotypes
        ' must match.
        mData.WriteDataAsGENEPOPFile(sFile)

        Dim Reread As New CParentsOffspring()
        Assert.True(Reread.OpenGENEPOPFile(sFile))
        File.Delete(sFile)
        Assert.Equal({"Omy1", "Omy2", "Omy3"}, Reread.LocusIDs)
        Assert.Equal(mData.FemaleIDs, Reread.FemaleIDs)
        Assert.Equal(mData.MaleIDs, Reread.MaleIDs)
        Assert.Equal(mData.OffspringIDs, Reread.OffspringIDs)
        ' Genotypes are compared as allele names, not indices, so the check holds even if the two
        ' reads number the alleles differently.
        Assert.Equal(Alleles(mData.GenotypesFemales, mData), Alleles(Reread.GenotypesFemales, Reread))
        Assert.Equal(Alleles(mData.GenotypesMales, mData), Alleles(Reread.GenotypesMales, Reread))
        Assert.Equal(Alleles(mData.GenotypesOffspring, mData), Alleles(Reread.GenotypesOffspring, Reread))
        ' The unscored allele survives the round trip as -1.
        Assert.Equal(-1, Reread.GenotypesOffspring(5, 2, 1))
    End Sub

    ''' <summary>
    ''' Flattens genotypes into allele names, individual by individual, locus by locus and copy by
    ''' copy, with ? for an unscored allele.
    ''' </summary>
    Private Shared Function Alleles(ByVal g(,,) As Integer, ByVal mData As CParentsOffspring) As List(Of String)
        Dim IDs As New List(Of String)
        For i As Integer = 0 To g.GetUpperBound(0)
            For L As Integer = 0 To mData.NLoci - 1
                For c As Integer = 0 To 1
                    IDs.Add(If(g(i, L, c) = -1, "?", mData.AlleleIDs(L, g(i, L, c))))
                Next
            Next
        Next
        Return IDs
    End Function

    <Fact>
    Public Sub OpenMatingArrayFile_AllowsOnlyTheListedPairs()
        Dim mData As CParentsOffspring = OpenTestData()
        Assert.True(mData.OpenMatingArrayFile(DataFile("mating.txt")))

        ' F1 with M1; F2 with any male, the unknown one included; the unknown female with M3.
        For f As Integer = 0 To 4
            For m As Integer = 0 To 4
                ' For example, pair 1, 4 (F2 with the unknown male) is allowed, while pair 0, 1 is
                ' not.
                Dim Allowed As Boolean = (f = 0 And m = 0) Or f = 1 Or (f = 4 And m = 2)
                ' Comparing the expected and actual flags lets the message name the failing pair.
                Assert.True(Allowed = mData.MatingArray(f, m), "pair " & f & ", " & m)
            Next
        Next
    End Sub

End Class
