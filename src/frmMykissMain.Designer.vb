<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMykissMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.OpenGENEPOPToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.OpenMATINGFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CloseDataToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem
        Me.CopyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.WriteOutputToTextFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ViewAlleleFrequenciesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.OutputCurrentDataAsGENEPOPParentOffspringFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.SimulateDataFromRealAlleleFrequenciesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AnalysisToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.EstimatePairwiseReproductiveSucessToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuFindParentPairsWithFewMismatches = New System.Windows.Forms.ToolStripMenuItem
        Me.FindParentsWithLeastMismatchesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.EstimateGenotypingErrorRatesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TestOffspringForMembershipInTheSamePopulationAsAdultsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.RichTextBox1 = New System.Windows.Forms.RichTextBox
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.RichTextBox2 = New System.Windows.Forms.RichTextBox
        Me.tabsMykiss = New System.Windows.Forms.TabControl
        Me.tabInput = New System.Windows.Forms.TabPage
        Me.rtbInput = New System.Windows.Forms.RichTextBox
        Me.tabOutput = New System.Windows.Forms.TabPage
        Me.rtbOutput = New System.Windows.Forms.RichTextBox
        Me.rtbOutputxxx = New System.Windows.Forms.RichTextBox
        Me.pbarMykiss = New System.Windows.Forms.ProgressBar
        Me.lblStatus = New System.Windows.Forms.Label
        Me.MenuStrip1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.tabsMykiss.SuspendLayout()
        Me.tabInput.SuspendLayout()
        Me.tabOutput.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.ToolStripMenuItem2, Me.ToolsToolStripMenuItem, Me.ToolStripMenuItem1, Me.AnalysisToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(792, 24)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenGENEPOPToolStripMenuItem, Me.OpenMATINGFileToolStripMenuItem, Me.CloseDataToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(35, 20)
        Me.FileToolStripMenuItem.Text = "File"
        '
        'OpenGENEPOPToolStripMenuItem
        '
        Me.OpenGENEPOPToolStripMenuItem.Name = "OpenGENEPOPToolStripMenuItem"
        Me.OpenGENEPOPToolStripMenuItem.Size = New System.Drawing.Size(297, 22)
        Me.OpenGENEPOPToolStripMenuItem.Text = "Open GENEPOP file of parents and offspring"
        '
        'OpenMATINGFileToolStripMenuItem
        '
        Me.OpenMATINGFileToolStripMenuItem.Name = "OpenMATINGFileToolStripMenuItem"
        Me.OpenMATINGFileToolStripMenuItem.Size = New System.Drawing.Size(297, 22)
        Me.OpenMATINGFileToolStripMenuItem.Text = "Open MATING file"
        '
        'CloseDataToolStripMenuItem
        '
        Me.CloseDataToolStripMenuItem.Name = "CloseDataToolStripMenuItem"
        Me.CloseDataToolStripMenuItem.Size = New System.Drawing.Size(297, 22)
        Me.CloseDataToolStripMenuItem.Text = "Close"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CopyToolStripMenuItem, Me.WriteOutputToTextFileToolStripMenuItem})
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(37, 20)
        Me.ToolStripMenuItem2.Text = "Edit"
        '
        'CopyToolStripMenuItem
        '
        Me.CopyToolStripMenuItem.Name = "CopyToolStripMenuItem"
        Me.CopyToolStripMenuItem.Size = New System.Drawing.Size(235, 22)
        Me.CopyToolStripMenuItem.Text = "Copy selected text to clipboard"
        '
        'WriteOutputToTextFileToolStripMenuItem
        '
        Me.WriteOutputToTextFileToolStripMenuItem.Name = "WriteOutputToTextFileToolStripMenuItem"
        Me.WriteOutputToTextFileToolStripMenuItem.Size = New System.Drawing.Size(235, 22)
        Me.WriteOutputToTextFileToolStripMenuItem.Text = "Write output to text file"
        '
        'ToolsToolStripMenuItem
        '
        Me.ToolsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ViewAlleleFrequenciesToolStripMenuItem, Me.OutputCurrentDataAsGENEPOPParentOffspringFileToolStripMenuItem})
        Me.ToolsToolStripMenuItem.Name = "ToolsToolStripMenuItem"
        Me.ToolsToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
        Me.ToolsToolStripMenuItem.Text = "Tools"
        '
        'ViewAlleleFrequenciesToolStripMenuItem
        '
        Me.ViewAlleleFrequenciesToolStripMenuItem.Name = "ViewAlleleFrequenciesToolStripMenuItem"
        Me.ViewAlleleFrequenciesToolStripMenuItem.Size = New System.Drawing.Size(346, 22)
        Me.ViewAlleleFrequenciesToolStripMenuItem.Text = "View allele frequencies"
        '
        'OutputCurrentDataAsGENEPOPParentOffspringFileToolStripMenuItem
        '
        Me.OutputCurrentDataAsGENEPOPParentOffspringFileToolStripMenuItem.Name = "OutputCurrentDataAsGENEPOPParentOffspringFileToolStripMenuItem"
        Me.OutputCurrentDataAsGENEPOPParentOffspringFileToolStripMenuItem.Size = New System.Drawing.Size(346, 22)
        Me.OutputCurrentDataAsGENEPOPParentOffspringFileToolStripMenuItem.Text = "Output current data as GENEPOP Parent/Offspring file"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SimulateDataFromRealAlleleFrequenciesToolStripMenuItem})
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(67, 20)
        Me.ToolStripMenuItem1.Text = "Simulation"
        '
        'SimulateDataFromRealAlleleFrequenciesToolStripMenuItem
        '
        Me.SimulateDataFromRealAlleleFrequenciesToolStripMenuItem.Name = "SimulateDataFromRealAlleleFrequenciesToolStripMenuItem"
        Me.SimulateDataFromRealAlleleFrequenciesToolStripMenuItem.Size = New System.Drawing.Size(338, 22)
        Me.SimulateDataFromRealAlleleFrequenciesToolStripMenuItem.Text = "Simulate data from allele frequencies in GENEPOP file"
        '
        'AnalysisToolStripMenuItem
        '
        Me.AnalysisToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EstimatePairwiseReproductiveSucessToolStripMenuItem, Me.ToolStripSeparator2, Me.MenuFindParentPairsWithFewMismatches, Me.FindParentsWithLeastMismatchesToolStripMenuItem, Me.ToolStripSeparator1, Me.EstimateGenotypingErrorRatesToolStripMenuItem, Me.TestOffspringForMembershipInTheSamePopulationAsAdultsToolStripMenuItem})
        Me.AnalysisToolStripMenuItem.Name = "AnalysisToolStripMenuItem"
        Me.AnalysisToolStripMenuItem.Size = New System.Drawing.Size(58, 20)
        Me.AnalysisToolStripMenuItem.Text = "Analysis"
        '
        'EstimatePairwiseReproductiveSucessToolStripMenuItem
        '
        Me.EstimatePairwiseReproductiveSucessToolStripMenuItem.Name = "EstimatePairwiseReproductiveSucessToolStripMenuItem"
        Me.EstimatePairwiseReproductiveSucessToolStripMenuItem.Size = New System.Drawing.Size(424, 22)
        Me.EstimatePairwiseReproductiveSucessToolStripMenuItem.Text = "Estimate REPRODUCTIVE SUCCESS using maximum likelihood"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(421, 6)
        '
        'MenuFindParentPairsWithFewMismatches
        '
        Me.MenuFindParentPairsWithFewMismatches.Name = "MenuFindParentPairsWithFewMismatches"
        Me.MenuFindParentPairsWithFewMismatches.Size = New System.Drawing.Size(424, 22)
        Me.MenuFindParentPairsWithFewMismatches.Text = "Find PARENT PAIRS with fewest mismatches"
        '
        'FindParentsWithLeastMismatchesToolStripMenuItem
        '
        Me.FindParentsWithLeastMismatchesToolStripMenuItem.Name = "FindParentsWithLeastMismatchesToolStripMenuItem"
        Me.FindParentsWithLeastMismatchesToolStripMenuItem.Size = New System.Drawing.Size(424, 22)
        Me.FindParentsWithLeastMismatchesToolStripMenuItem.Text = "Find PARENTS with fewest mismatches (each sex analyzed separately)"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(421, 6)
        '
        'EstimateGenotypingErrorRatesToolStripMenuItem
        '
        Me.EstimateGenotypingErrorRatesToolStripMenuItem.Name = "EstimateGenotypingErrorRatesToolStripMenuItem"
        Me.EstimateGenotypingErrorRatesToolStripMenuItem.Size = New System.Drawing.Size(424, 22)
        Me.EstimateGenotypingErrorRatesToolStripMenuItem.Text = "Estimate genotyping error rates from parent/offspring data"
        '
        'TestOffspringForMembershipInTheSamePopulationAsAdultsToolStripMenuItem
        '
        Me.TestOffspringForMembershipInTheSamePopulationAsAdultsToolStripMenuItem.Name = "TestOffspringForMembershipInTheSamePopulationAsAdultsToolStripMenuItem"
        Me.TestOffspringForMembershipInTheSamePopulationAsAdultsToolStripMenuItem.Size = New System.Drawing.Size(424, 22)
        Me.TestOffspringForMembershipInTheSamePopulationAsAdultsToolStripMenuItem.Text = "Calculate Hardy-Weinberg probabilites for offspring genotypes"
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.RichTextBox1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(742, 484)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "xxx"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'RichTextBox1
        '
        Me.RichTextBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RichTextBox1.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RichTextBox1.Location = New System.Drawing.Point(0, 0)
        Me.RichTextBox1.Name = "RichTextBox1"
        Me.RichTextBox1.Size = New System.Drawing.Size(742, 484)
        Me.RichTextBox1.TabIndex = 0
        Me.RichTextBox1.Text = ""
        Me.RichTextBox1.WordWrap = False
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.RichTextBox2)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(742, 484)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "222"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'RichTextBox2
        '
        Me.RichTextBox2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RichTextBox2.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RichTextBox2.Location = New System.Drawing.Point(0, 0)
        Me.RichTextBox2.Name = "RichTextBox2"
        Me.RichTextBox2.Size = New System.Drawing.Size(742, 484)
        Me.RichTextBox2.TabIndex = 1
        Me.RichTextBox2.Text = ""
        '
        'tabsMykiss
        '
        Me.tabsMykiss.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabsMykiss.Controls.Add(Me.tabInput)
        Me.tabsMykiss.Controls.Add(Me.tabOutput)
        Me.tabsMykiss.Location = New System.Drawing.Point(20, 27)
        Me.tabsMykiss.Name = "tabsMykiss"
        Me.tabsMykiss.SelectedIndex = 0
        Me.tabsMykiss.Size = New System.Drawing.Size(750, 510)
        Me.tabsMykiss.TabIndex = 2
        Me.tabsMykiss.TabStop = False
        '
        'tabInput
        '
        Me.tabInput.Controls.Add(Me.rtbInput)
        Me.tabInput.Location = New System.Drawing.Point(4, 22)
        Me.tabInput.Name = "tabInput"
        Me.tabInput.Size = New System.Drawing.Size(742, 484)
        Me.tabInput.TabIndex = 0
        Me.tabInput.Text = "Input"
        Me.tabInput.UseVisualStyleBackColor = True
        '
        'rtbInput
        '
        Me.rtbInput.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtbInput.EnableAutoDragDrop = True
        Me.rtbInput.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rtbInput.Location = New System.Drawing.Point(0, 0)
        Me.rtbInput.Name = "rtbInput"
        Me.rtbInput.Size = New System.Drawing.Size(742, 484)
        Me.rtbInput.TabIndex = 0
        Me.rtbInput.Text = ""
        Me.rtbInput.WordWrap = False
        '
        'tabOutput
        '
        Me.tabOutput.Controls.Add(Me.rtbOutput)
        Me.tabOutput.Controls.Add(Me.rtbOutputxxx)
        Me.tabOutput.Location = New System.Drawing.Point(4, 22)
        Me.tabOutput.Name = "tabOutput"
        Me.tabOutput.Size = New System.Drawing.Size(742, 484)
        Me.tabOutput.TabIndex = 1
        Me.tabOutput.Text = "Output"
        Me.tabOutput.UseVisualStyleBackColor = True
        '
        'rtbOutput
        '
        Me.rtbOutput.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtbOutput.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rtbOutput.Location = New System.Drawing.Point(0, 0)
        Me.rtbOutput.Name = "rtbOutput"
        Me.rtbOutput.Size = New System.Drawing.Size(742, 484)
        Me.rtbOutput.TabIndex = 2
        Me.rtbOutput.TabStop = False
        Me.rtbOutput.Text = ""
        Me.rtbOutput.WordWrap = False
        '
        'rtbOutputxxx
        '
        Me.rtbOutputxxx.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtbOutputxxx.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rtbOutputxxx.Location = New System.Drawing.Point(0, 0)
        Me.rtbOutputxxx.Name = "rtbOutputxxx"
        Me.rtbOutputxxx.Size = New System.Drawing.Size(742, 484)
        Me.rtbOutputxxx.TabIndex = 1
        Me.rtbOutputxxx.Text = ""
        '
        'pbarMykiss
        '
        Me.pbarMykiss.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbarMykiss.Location = New System.Drawing.Point(256, 552)
        Me.pbarMykiss.Name = "pbarMykiss"
        Me.pbarMykiss.Size = New System.Drawing.Size(514, 10)
        Me.pbarMykiss.TabIndex = 3
        '
        'lblStatus
        '
        Me.lblStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Location = New System.Drawing.Point(22, 552)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(39, 13)
        Me.lblStatus.TabIndex = 4
        Me.lblStatus.Text = "Label1"
        '
        'frmMykissMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(792, 573)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.pbarMykiss)
        Me.Controls.Add(Me.tabsMykiss)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "frmMykissMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Mykiss - Software for estimating reproductive success from genetic data"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.tabsMykiss.ResumeLayout(False)
        Me.tabInput.ResumeLayout(False)
        Me.tabOutput.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents ToolsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AnalysisToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EstimatePairwiseReproductiveSucessToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ViewAlleleFrequenciesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CopyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents RichTextBox1 As System.Windows.Forms.RichTextBox
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents RichTextBox2 As System.Windows.Forms.RichTextBox
    Friend WithEvents tabsMykiss As System.Windows.Forms.TabControl
    Friend WithEvents tabOutput As System.Windows.Forms.TabPage
    Friend WithEvents rtbOutput As System.Windows.Forms.RichTextBox
    Friend WithEvents rtbOutputxxx As System.Windows.Forms.RichTextBox
    Friend WithEvents EstimateGenotypingErrorRatesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SimulateDataFromRealAlleleFrequenciesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pbarMykiss As System.Windows.Forms.ProgressBar
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents OutputCurrentDataAsGENEPOPParentOffspringFileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FindParentsWithLeastMismatchesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenGENEPOPToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CloseDataToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tabInput As System.Windows.Forms.TabPage
    Friend WithEvents rtbInput As System.Windows.Forms.RichTextBox
    Friend WithEvents WriteOutputToTextFileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuFindParentPairsWithFewMismatches As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TestOffspringForMembershipInTheSamePopulationAsAdultsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenMATINGFileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
