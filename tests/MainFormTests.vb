''' <summary>
''' File > Close, Edit > Copy selected text, Edit > Write output to text file and the simulation's
''' dialog, through the windows themselves (shown under Xvfb).
''' </summary>
Public Class MainFormTests

    <Fact>
    Public Sub CloseAndCopy_ThroughTheMenu()
        Using frm As New frmMykissMain
            frm.Show()
            frm.mData = OpenTestData()
            frm.rtbInput.Text = "genotypes"
            frm.rtbOutput.Text = "F1 M1 O1"
            frm.tabsMykiss.SelectedTab = frm.tabOutput
            ' The output box gets the focus, so Copy takes its selection.
            frm.ActiveControl = frm.rtbOutput
            ' Starting at index 3 and taking two characters of F1 M1 O1 selects M1.
            frm.rtbOutput.Select(3, 2)

            frm.CopyToolStripMenuItem.PerformClick()
            Assert.Equal("M1", Clipboard.GetText())

            ' Closing must drop the data, empty both boxes and leave the form not busy.
            frm.CloseDataToolStripMenuItem.PerformClick()
            Assert.Null(frm.mData)
            Assert.Equal("", frm.rtbInput.Text)
            Assert.Equal("", frm.rtbOutput.Text)
            Assert.False(frm.Busy)
        End Using
    End Sub

    <Fact>
    Public Sub Close_AfterTheFocusedTextIsSelectedAndScrolledToTheEnd()
        Using frm As New frmMykissMain
            frm.Show()
            frm.mData = OpenTestData()
            ' Twenty copies of the genotype text, joined by line breaks, give a long text that can
            ' be scrolled.
            Dim sLines As String = String.Join(vbCrLf, Enumerable.Repeat(frm.mData.GenotypesToString(), 20))
            frm.rtbInput.Text = sLines
            frm.rtbOutput.Text = sLines
            frm.tabsMykiss.SelectedTab = frm.tabInput
            frm.ActiveControl = frm.rtbInput
            ' Close must empty both boxes even when the focused text is all selected and scrolled
            ' to its end.
            frm.rtbInput.SelectAll()
            frm.rtbInput.ScrollToCaret()

            frm.CloseDataToolStripMenuItem.PerformClick()
            Assert.Equal("", frm.rtbInput.Text)
            Assert.Equal("", frm.rtbOutput.Text)
        End Using
    End Sub

    <Fact>
    Public Sub WriteOutput_ReportsAFileThatCannotBeWrittenAndStaysReady()
        ' GetRandomFileName creates no file, so the file read at the end exists only through the
        ' second write.
        Dim sFile As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Using frm As New frmMykissMain
            frm.Show()
            frm.rtbOutput.Text = "F1 M1 O1"

            ' Nothing can be written under /proc, whoever runs the tests.
            Using New DialogAnswerer("/proc/mykiss-output.txt")
                frm.WriteOutputToTextFileToolStripMenuItem.PerformClick()
            End Using
            ' After the failed write the form must not be left busy, so the next write goes ahead.
            Assert.False(frm.Busy)

            Using New DialogAnswerer(sFile)
                frm.WriteOutputToTextFileToolStripMenuItem.PerformClick()
            End Using
        End Using
        ' Trim lets surrounding whitespace in the written file pass.
        Assert.Equal("F1 M1 O1", File.ReadAllText(sFile).Trim())
        File.Delete(sFile)
    End Sub

    <Fact>
    Public Sub SimulationDialog_AcceptsOnlyAProportionUnsampledBelowOne()
        Using frm As New frmSimulationEmpiricalData, Answerer As New DialogAnswerer
            frm.Show()
            ' -0.1 lies below zero and 1 is not below one, so both must leave blnOK False, and 0.1
            ' is then accepted.
            For Each strPMissing As String In {"-0.1", "1"}
                frm.txtPMissing.Text = strPMissing
                frm.cmbOK.PerformClick()
                Assert.False(frm.blnOK, strPMissing)
            Next

            frm.txtPMissing.Text = "0.1"
            frm.cmbOK.PerformClick()
            Assert.True(frm.blnOK)
        End Using
    End Sub

End Class
