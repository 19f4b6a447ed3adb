''' <summary>
''' File > Close and Edit > Copy selected text, through the main window itself (shown under Xvfb).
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
            frm.ActiveControl = frm.rtbOutput
            frm.rtbOutput.Select(3, 2)

            frm.CopyToolStripMenuItem.PerformClick()
            Assert.Equal("M1", Clipboard.GetText())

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
            Dim sLines As String = String.Join(vbCrLf, Enumerable.Repeat(frm.mData.GenotypesToString(), 20))
            frm.rtbInput.Text = sLines
            frm.rtbOutput.Text = sLines
            frm.tabsMykiss.SelectedTab = frm.tabInput
            frm.ActiveControl = frm.rtbInput
            frm.rtbInput.SelectAll()
            frm.rtbInput.ScrollToCaret()

            frm.CloseDataToolStripMenuItem.PerformClick()
            Assert.Equal("", frm.rtbInput.Text)
            Assert.Equal("", frm.rtbOutput.Text)
        End Using
    End Sub

End Class
