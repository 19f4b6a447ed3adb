' Stands in for the outside library kalinowski_library, which cannot be had here: only the members that Mykiss calls.

Public Module Strings

    ''' <summary>
    ''' s without each kind of character named: "TAB", "SPACE" or "COMMA"; "" names none.
    ''' </summary>
    Public Function Strings_StringWithoutJunk(ByVal s As String, ByVal ParamArray Kinds() As String) As String
        For Each Kind As String In Kinds
            Select Case Kind
                Case "TAB" : s = s.Replace(ControlChars.Tab, "")
                Case "SPACE" : s = s.Replace(" ", "")
                Case "COMMA" : s = s.Replace(",", "")
            End Select
        Next
        Return s
    End Function

End Module
