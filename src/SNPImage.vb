''' <summary>
''' A form that shows an image in picSnp, saves it as a bitmap through a save dialog, and opens a
''' context menu where the mouse is pressed. Each menu choice clicks the matching menu item on the
''' CpG form and then closes this form. FileString supplies the path for saving and returns the
''' string "Cancel" when the user backs out.
''' </summary>
Public Class SNPImage

    ''' <summary>
    ''' Answering No to the overwrite prompt calls FileString again, so the dialog reopens until the
    ''' user picks Yes, Cancel or a file that does not exist yet.
    ''' </summary>
    Public Function FileString(ByVal Title As String, ByVal Extension As String) As String

        'This subroutine will deliver a file name, or if cancel is pressed it will return nothing.
        With sfRawData
            .Title = Title
            .Filter = Extension
            If .ShowDialog() <> DialogResult.OK Then Return "Cancel"
            If System.IO.File.Exists(.FileName) Then
                Dim result As Microsoft.VisualBasic.MsgBoxResult = MsgBox("Do you want to overwrite this file?", MsgBoxStyle.YesNoCancel, "File exists.")
                If result = MsgBoxResult.Yes Then
                    Return .FileName
                ElseIf result = MsgBoxResult.No Then
                    Return FileString(Title, Extension)
                ElseIf result = MsgBoxResult.Cancel Then
                    Return "Cancel"
                End If
            Else
                Return .FileName
            End If
        End With
        Return Nothing
    End Function

    Private Sub picSnp_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSnp.MouseDown
        ' The handler never checks e.Button, so any mouse button opens the menu at the pointer.
        cmiEdit.Show(picSnp, e.X, e.Y)
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Dim sFileImage As String
        sFileImage = FileString("Save image as", "BMP file (*.bmp)|*.bmp")
        ' Both an empty result and the "Cancel" sentinel stop the save before the image is
        ' written.
        If sFileImage = "" Or sFileImage = "Cancel" Then Exit Sub
        Me.picSnp.Image.Save(sFileImage)
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub cmiCpG_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmiCpG.Click
        ' PerformClick runs CpG's own handler for this item, so the work happens on that form
        ' before this one closes.
        My.Forms.CpG.cmiCpG.PerformClick()
        Me.Close()
    End Sub

    Private Sub cmiTpG_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmiTpG.Click
        My.Forms.CpG.cmiTpG.PerformClick()
        Me.Close()
    End Sub

    Private Sub cmiCpA_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmiCpA.Click
        My.Forms.CpG.cmiCpA.PerformClick()
        Me.Close()
    End Sub

    Private Sub cmiOther_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmiOther.Click
        My.Forms.CpG.cmiOther.PerformClick()
        Me.Close()
    End Sub

    Private Sub cmiOriginal_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmiOriginal.Click
        My.Forms.CpG.cmiOriginal.PerformClick()
        Me.Close()
    End Sub

    Private Sub cmiNotAligned_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmiNotAligned.Click
        My.Forms.CpG.cmiNotAligned.PerformClick()
        Me.Close()
    End Sub
End Class
