Namespace NucParse.FileHandling
    ''' <summary>
    ''' The program's file dialogs. A cancelled dialog returns ""; a SaveAs over an existing file
    ''' asks first, and Cancel there returns "Cancel".
    ''' </summary>
    Public Module FileAccessClass

        ''' <summary>
        ''' SaveAs has no case of its own below: it, and any value other than Open or Directory,
        ''' reaches the save dialog branch.
        ''' </summary>
        Public Enum FileJob
            Open
            SaveAs
            Directory
        End Enum

        ''' <summary>
        ''' Save jobs through this overload check for an existing file; Open and Directory behave
        ''' the same through both public entry points.
        ''' </summary>
        Public Function FileString(ByVal Job As FileJob, ByVal Title As String, ByVal Filter As String) As String
            Return FileString(Job, Title, Filter, True)
        End Function

        ''' <summary>
        ''' As FileString, but an existing file is not questioned: the caller appends to it.
        ''' </summary>
        Public Function FileStringAppend(ByVal Job As FileJob, ByVal Title As String, ByVal Filter As String) As String
            Return FileString(Job, Title, Filter, False)
        End Function

        ''' <summary>
        ''' Each dialog sits in a Using block, so it is disposed even when a branch returns early.
        ''' </summary>
        Private Function FileString(ByVal Job As FileJob, ByVal Title As String, ByVal Filter As String, ByVal bAskOverwrite As Boolean) As String
            Select Case Job
                Case FileJob.Directory
                    ' Filter names the folder to start in, where there is one.
                    Using fbd As New FolderBrowserDialog
                        fbd.Description = Title
                        ' An empty or missing folder leaves SelectedPath unset, so the dialog
                        ' opens at its default.
                        If Filter <> "" AndAlso IO.Directory.Exists(Filter) Then fbd.SelectedPath = Filter
                        If fbd.ShowDialog() <> DialogResult.OK Then Return ""
                        Return fbd.SelectedPath
                    End Using
                Case FileJob.Open
                    Using ofd As New OpenFileDialog
                        ofd.Title = Title
                        ofd.Filter = Filter
                        If ofd.ShowDialog() <> DialogResult.OK Then Return ""
                        Return ofd.FileName
                    End Using
                Case Else
                    Using sfd As New SaveFileDialog
                        sfd.Title = Title
                        sfd.Filter = Filter
                        ' The dialog's own overwrite prompt is off, so the MsgBox below is the
                        ' only question, and FileStringAppend gets none.
                        sfd.OverwritePrompt = False
                        If sfd.ShowDialog() <> DialogResult.OK Then Return ""
                        If bAskOverwrite AndAlso IO.File.Exists(sfd.FileName) Then
                            Select Case MsgBox("Do you want to overwrite this file?", MsgBoxStyle.YesNoCancel, "File exists.")
                                Case MsgBoxResult.No
                                    ' No opens a fresh save dialog through a recursive call with
                                    ' the same arguments; its result, including "" or "Cancel",
                                    ' becomes this call's result.
                                    Return FileString(Job, Title, Filter, bAskOverwrite)
                                Case MsgBoxResult.Cancel
                                    Return "Cancel"
                            End Select
                        End If
                        ' Reached on Yes, when the file does not exist, or when bAskOverwrite is
                        ' False.
                        Return sfd.FileName
                    End Using
            End Select
        End Function
    End Module
End Namespace
