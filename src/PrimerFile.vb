''' <summary>
''' Dialog that collects a reference sequence file path and a conversion direction, which the caller
''' reads through sReference and GtoA after it closes. The bR and bC flags record whether a file and
''' a direction have been chosen. OK becomes enabled only once both are set, whichever comes first.
''' </summary>
Public Class PrimerFile
    Private sRef As String
    Private bC As Boolean
    Private bR As Boolean
    Private bGtoA As Boolean
    ReadOnly Property sReference() As String
        Get
            Return sRef
        End Get
    End Property
    ReadOnly Property GtoA() As Boolean
        Get
            Return bGtoA
        End Get
    End Property
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnRef_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRef.Click
        Dim s As String = FileAccessClass.FileString(FileAccessClass.FileJob.Open, "Select reference sequence", "CpG island sequence (*.txt)|*.txt")
        ' A blank result or "Cancel" keeps any earlier selection.
        If s = "" Or s = "Cancel" Then Exit Sub
        sRef = s
        ' Shows only the file name: with no separator, LastIndexOf gives -1, so the substring
        ' starts at 0.
        Label1.Text = "Select a text file that contains the CpG island sequence as it is found in the genome." & ControlChars.CrLf & sRef.Substring(sRef.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1)
        bR = True
        If bC = True Then OK_Button.Enabled = True
    End Sub

    ''' <summary>
    ''' Both radio buttons share this handler, so GtoA is true only when rbodGtodA is checked.
    ''' </summary>
    Private Sub rbod1tod2_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbodCtodT.CheckedChanged, rbodGtodA.CheckedChanged
        bGtoA = rbodGtodA.Checked
        bC = True
        If bR = True Then OK_Button.Enabled = True
    End Sub
End Class
