''' <summary>
''' Reads six simulation settings from text boxes, checks each in turn and stores them in public
''' fields for the caller. The caller shows the form, then reads the fields after it closes. blnOK
''' is True only if every value passed, because the first bad value shows a message and keeps the
''' form open.
''' </summary>
Public Class frmSimulationEmpiricalData

    Public NMales As Integer
    Public NFemales As Integer
    Public NOffspring As Integer
    Public PMissing As Double
    Public e1 As Double 'allelic dropout error rate
    Public e2 As Double 'Misscoring rate
    ''' <summary>
    ''' Set True only after all six checks pass. Cancel, closing the window or a failed check leave
    ''' it False, though fields read before the failure may already hold new values.
    ''' </summary>
    Public blnOK As Boolean

    Private Sub frmSimulationEmpiricalData_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Reset on each load so a reused form does not report an earlier acceptance.
        blnOK = False
    End Sub
    ''' <summary>
    ''' Err.Raise(9999) throws into the local Catch, so an out-of-range number is reported the same
    ''' way as unreadable text. CInt rounds decimals to the nearest even integer, so "2.5" gives 2
    ''' and "3.5" gives 4.
    ''' </summary>
    Private Sub cmbOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbOK.Click

        Try
            NMales = CInt(txtNMales.Text)
            If NMales < 1 Then
                Err.Raise(9999)
            End If
        Catch ex As Exception
            MessageBox.Show("There was a problem reading the number of fathers.", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            txtNMales.Select()
            Exit Sub
        End Try

        Try
            NFemales = CInt(txtNFemales.Text)
            If NFemales < 1 Then
                Err.Raise(9999)
            End If
        Catch ex As Exception
            MessageBox.Show("There was a problem reading the number of mothers.", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            Exit Sub
        End Try

        Try
            NOffspring = CInt(txtNOffspring.Text)
            If NOffspring < 1 Then
                Err.Raise(9999)
            End If
        Catch ex As Exception
            MessageBox.Show("There was a problem reading the number of offspring.", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            txtNOffspring.Select()
            Exit Sub
        End Try

        Try
            PMissing = CDbl(txtPMissing.Text)
            ' A proportion below 1: the simulation divides the sampled adults by 1 - PMissing.
            If PMissing < 0 Then
                Err.Raise(9999)
            End If

            ' Exactly 1 is rejected because it would make 1 - PMissing zero.
            If PMissing >= 1 Then
                Err.Raise(9999)
            End If
        Catch ex As Exception
            MessageBox.Show("There was a problem reading the proportion of adults that were not sampled.", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            txtPMissing.Select()
            Exit Sub
        End Try

        Try
            e1 = CDbl(txtEDropout.Text)
            If e1 < 0 Then
                Err.Raise(9999)
            End If

            ' The dropout rate may be anywhere from 0 to 1, both ends included.
            If e1 > 1 Then
                Err.Raise(9999)
            End If
        Catch ex As Exception
            MessageBox.Show("There was a problem reading the dropout rate.", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            txtEDropout.Select()
            Exit Sub
        End Try

        Try
            e2 = CDbl(txtEMisscore.Text)
            If e2 < 0 Then
                Err.Raise(9999)
            End If

            ' The misscoring rate is capped at 0.5, both ends included.
            If e2 > 0.5 Then
                Err.Raise(9999)
            End If
        Catch ex As Exception
            MessageBox.Show("There was a problem reading the misscoring rate", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            txtEMisscore.Select()
            Exit Sub
        End Try


        blnOK = True
        Me.Close()

    End Sub
    Private Sub cmbCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbCancel.Click
        Me.Close()
    End Sub
End Class
