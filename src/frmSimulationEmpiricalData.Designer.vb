<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSimulationEmpiricalData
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
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.txtNMales = New System.Windows.Forms.TextBox
        Me.txtEDropout = New System.Windows.Forms.TextBox
        Me.txtEMisscore = New System.Windows.Forms.TextBox
        Me.txtPMissing = New System.Windows.Forms.TextBox
        Me.txtNOffspring = New System.Windows.Forms.TextBox
        Me.txtNFemales = New System.Windows.Forms.TextBox
        Me.cmbOK = New System.Windows.Forms.Button
        Me.cmbCancel = New System.Windows.Forms.Button
        Me.Label5 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(43, 112)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(112, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Number of adult males"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(43, 148)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(121, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Number of adult females"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(43, 184)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(99, 13)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Number of offspring"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(43, 220)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(159, 13)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Proportion of parents unsampled"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(43, 256)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(184, 13)
        Me.Label6.TabIndex = 5
        Me.Label6.Text = " Rate of allelic dropout (per genotype)"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(43, 292)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(192, 13)
        Me.Label7.TabIndex = 6
        Me.Label7.Text = "Rate of genotype misscoring (per allele)"
        '
        'txtNMales
        '
        Me.txtNMales.Location = New System.Drawing.Point(359, 109)
        Me.txtNMales.Name = "txtNMales"
        Me.txtNMales.Size = New System.Drawing.Size(93, 20)
        Me.txtNMales.TabIndex = 1
        Me.txtNMales.Text = "10"
        '
        'txtEDropout
        '
        Me.txtEDropout.Location = New System.Drawing.Point(359, 253)
        Me.txtEDropout.Name = "txtEDropout"
        Me.txtEDropout.Size = New System.Drawing.Size(93, 20)
        Me.txtEDropout.TabIndex = 6
        Me.txtEDropout.Text = "0.01"
        '
        'txtEMisscore
        '
        Me.txtEMisscore.Location = New System.Drawing.Point(359, 289)
        Me.txtEMisscore.Name = "txtEMisscore"
        Me.txtEMisscore.Size = New System.Drawing.Size(93, 20)
        Me.txtEMisscore.TabIndex = 7
        Me.txtEMisscore.Text = "0.005"
        '
        'txtPMissing
        '
        Me.txtPMissing.Location = New System.Drawing.Point(359, 217)
        Me.txtPMissing.Name = "txtPMissing"
        Me.txtPMissing.Size = New System.Drawing.Size(93, 20)
        Me.txtPMissing.TabIndex = 4
        Me.txtPMissing.Text = "0.1"
        '
        'txtNOffspring
        '
        Me.txtNOffspring.Location = New System.Drawing.Point(359, 181)
        Me.txtNOffspring.Name = "txtNOffspring"
        Me.txtNOffspring.Size = New System.Drawing.Size(93, 20)
        Me.txtNOffspring.TabIndex = 3
        Me.txtNOffspring.Text = "100"
        '
        'txtNFemales
        '
        Me.txtNFemales.Location = New System.Drawing.Point(359, 145)
        Me.txtNFemales.Name = "txtNFemales"
        Me.txtNFemales.Size = New System.Drawing.Size(93, 20)
        Me.txtNFemales.TabIndex = 2
        Me.txtNFemales.Text = "10"
        '
        'cmbOK
        '
        Me.cmbOK.Location = New System.Drawing.Point(502, 15)
        Me.cmbOK.Name = "cmbOK"
        Me.cmbOK.Size = New System.Drawing.Size(70, 35)
        Me.cmbOK.TabIndex = 15
        Me.cmbOK.Text = "OK"
        Me.cmbOK.UseVisualStyleBackColor = True
        '
        'cmbCancel
        '
        Me.cmbCancel.Location = New System.Drawing.Point(502, 67)
        Me.cmbCancel.Name = "cmbCancel"
        Me.cmbCancel.Size = New System.Drawing.Size(70, 35)
        Me.cmbCancel.TabIndex = 16
        Me.cmbCancel.Text = "Cancel"
        Me.cmbCancel.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(43, 67)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(205, 13)
        Me.Label5.TabIndex = 17
        Me.Label5.Text = "Please fill in the parameters below."
        '
        'frmSimulationEmpiricalData
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(597, 362)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.cmbCancel)
        Me.Controls.Add(Me.cmbOK)
        Me.Controls.Add(Me.txtNFemales)
        Me.Controls.Add(Me.txtNOffspring)
        Me.Controls.Add(Me.txtPMissing)
        Me.Controls.Add(Me.txtEMisscore)
        Me.Controls.Add(Me.txtEDropout)
        Me.Controls.Add(Me.txtNMales)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Name = "frmSimulationEmpiricalData"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Parameters for simulation"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtNMales As System.Windows.Forms.TextBox
    Friend WithEvents txtEDropout As System.Windows.Forms.TextBox
    Friend WithEvents txtEMisscore As System.Windows.Forms.TextBox
    Friend WithEvents txtPMissing As System.Windows.Forms.TextBox
    Friend WithEvents txtNOffspring As System.Windows.Forms.TextBox
    Friend WithEvents txtNFemales As System.Windows.Forms.TextBox
    Friend WithEvents cmbOK As System.Windows.Forms.Button
    Friend WithEvents cmbCancel As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
End Class
