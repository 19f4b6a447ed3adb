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
