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
