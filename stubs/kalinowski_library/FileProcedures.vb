' Stands in for the outside library kalinowski_library, which cannot be had here: only the members that Mykiss calls.

Public Module FileProcedures

    ''' <summary>
    ''' The file chosen in an open dialog, or "" on cancel.
    ''' </summary>
    Public Function Files_GetFileNameToOpen(ByVal strFilter As String, ByVal strTitle As String) As String
        Return FileNameFromDialog(New OpenFileDialog, strFilter, strTitle)
    End Function

    ''' <summary>
    ''' The file chosen in a save dialog, or "" on cancel. The dialog asks before an existing file
    ''' is replaced, so that file is removed: Files_WriteToFile then starts it anew.
    ''' </summary>
    Public Function Files_GetFileNameToSaveAs(ByVal strFilter As String, ByVal strTitle As String) As String
        Dim strFile As String = FileNameFromDialog(New SaveFileDialog, strFilter, strTitle)
        If strFile <> "" Then File.Delete(strFile)
        Return strFile
    End Function

    Private Function FileNameFromDialog(ByVal dlg As FileDialog, ByVal strFilter As String, ByVal strTitle As String) As String
        dlg.Filter = strFilter
        dlg.Title = strTitle
        If dlg.ShowDialog() = DialogResult.OK Then Return dlg.FileName
        Return ""
    End Function

    ''' <summary>
    ''' Appends the text to the file, creating it when it does not exist.
    ''' </summary>
    Public Sub Files_WriteToFile(ByVal strPath As String, ByVal strText As String)
        File.AppendAllText(strPath, strText)
    End Sub

    ''' <summary>
    ''' The file's lines. Shows a message and returns False when it can't be read.
    ''' </summary>
    Public Function Files_ReadArrayFromFilePath(ByVal strPath As String, ByRef strLines() As String) As Boolean
        Try
            strLines = File.ReadAllLines(strPath)
            Return True
        Catch ex As Exception
            MessageBox.Show("Unable to read " & strPath & ": " & ex.Message, "", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End Try
    End Function

    Private ReadOnly Property DesktopLog() As String
        Get
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), "log.txt")
        End Get
    End Property

    Public Sub ClearDesktopLog()
        File.Delete(DesktopLog)
    End Sub

    Public Sub WriteToDesktopLog(ByVal strText As String)
        Files_WriteToFile(DesktopLog, strText)
    End Sub

End Module
