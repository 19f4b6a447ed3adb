''' <summary>
''' Reads a dropout rate and a misscoring rate from two text boxes and reports through OK whether
''' the caller may use e1 and e2. OK is reset on load and set True only once both values parse
''' within range; a rejected entry keeps the form open with OK False.
''' </summary>
Public Class frmErrorRatesWang
    Public e1 As Double ' allelic dropout rate
    Public e2 As Double ' misscoring rate
    Public OK As Boolean

    Private Sub frmErrorRatesWang_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        OK = False
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        OK = False
        Me.Close()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            e1 = CDbl(txtE1.Text)
            ' Out-of-range values raise an error so the Catch treats them like unparseable text;
            ' e1 must lie from 0 to 1.
            If e1 < 0 Then Err.Raise(9999)
            If e1 > 1 Then Err.Raise(9999)
        Catch ex As Exception
            MessageBox.Show("There was a problem reading the dropout rate (e1).", "MYKISS", MessageBoxButtons.OK, MessageBoxIcon.Information)
            txtE1.Select()
            Exit Sub
        End Try

        Try
            e2 = CDbl(txtE2.Text)
            If e2 < 0 Then Err.Raise(9999)
            ' The misscoring rate is capped at 0.5, not 1.
            If e2 > 0.5 Then Err.Raise(9999)
        Catch ex As Exception
            MessageBox.Show("There was a problem reading the misscoring rate (e2)", "MYKISS", MessageBoxButtons.OK, MessageBoxIcon.Information)
            txtE2.Select()
            Exit Sub
        End Try

        OK = True
        Me.Close()

    End Sub
End Class
