' The analysis code calls Application.DoEvents, which under Mono takes the X events that a form
' test on another thread waits for: the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The data files that the tests ship, in data/.
''' </summary>
Public Module TestData

    Public Function DataFile(ByVal name As String) As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", name)
    End Function

    Public Function OpenTestData() As CParentsOffspring
        Dim mData As New CParentsOffspring()
        Assert.True(mData.OpenGENEPOPFile(DataFile("parents.txt")))
        Return mData
    End Function

End Module

''' <summary>
''' While it lives, answers the modal dialogs that a command opens: a file dialog gets strFile in
''' its name box, then each dialog takes its default button.
''' </summary>
Public Class DialogAnswerer
    Implements IDisposable

    Private WithEvents tmrAnswer As New Timer With {.Interval = 100, .Enabled = True}
    Private ReadOnly strFile As String

    Public Sub New(Optional ByVal strFile As String = "")
        Me.strFile = strFile
    End Sub

    Private Sub tmrAnswer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrAnswer.Tick
        For Each frm As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            If Not frm.Modal OrElse frm.AcceptButton Is Nothing Then Continue For
            Dim cmbName As ComboBox = frm.Controls.OfType(Of ComboBox)().FirstOrDefault(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
            If cmbName IsNot Nothing Then cmbName.Text = strFile
            frm.AcceptButton.PerformClick()
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        tmrAnswer.Dispose()
    End Sub

End Class
