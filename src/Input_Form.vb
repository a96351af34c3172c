''' <summary>
''' Asks for one number. OK closes only for a whole number from min to max.
''' </summary>
Public Class Input_Form
    Inherits System.Windows.Forms.Form

    Public Enum Value_Type
        tInteger
    End Enum

    Friend WithEvents txtValue As New TextBox
    Friend WithEvents btnOK As New Button
    Friend WithEvents btnCancel As New Button
    ''' <summary>
    ''' Inclusive bounds for the OK check and its message, set only by the constructor.
    ''' </summary>
    Private intMax, intMin As Integer

    ''' <summary>
    ''' Max comes before Min in the argument list.
    ''' </summary>
    Public Sub New(ByVal Prompt As String, ByVal DefaultText As String, ByVal Title As String, ByVal Max As Integer, ByVal Min As Integer, ByVal vType As Value_Type)
        MyBase.New()
        intMax = Max
        intMin = Min
        Me.Text = Title
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ClientSize = New Size(300, 100)
        Dim lblPrompt As New Label With {.Text = Prompt, .Location = New Point(10, 10), .Size = New Size(280, 20)}
        txtValue.Text = DefaultText
        txtValue.Location = New Point(10, 35)
        txtValue.Size = New Size(280, 20)
        btnOK.Text = "OK"
        btnOK.Location = New Point(130, 65)
        btnCancel.Text = "Cancel"
        btnCancel.Location = New Point(215, 65)
        ' Cancel closes the modal dialog directly, without validation; Escape reaches it through
        ' CancelButton.
        btnCancel.DialogResult = DialogResult.Cancel
        ' Enter clicks OK, so the same check runs on Enter.
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
        Me.Controls.AddRange(New Control() {lblPrompt, txtValue, btnOK, btnCancel})
    End Sub

    ''' <summary>
    ''' Read this only after ShowDialog returned OK; the text then passed the parse and range check.
    ''' </summary>
    Public Function ToInteger() As Integer
        Return CInt(txtValue.Text)
    End Function

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        Dim intValue As Integer
        ' TryParse rejects decimals and text outside Integer range before the bounds test; with
        ' Min 1 and Max 10, "10" closes the dialog and "11" shows the message.
        If Integer.TryParse(txtValue.Text.Trim, intValue) AndAlso intValue >= intMin AndAlso intValue <= intMax Then
            Me.DialogResult = DialogResult.OK
        Else
            MsgBox("You must enter a whole number from " & intMin & " to " & intMax & ".", MsgBoxStyle.Information, "Error")
        End If
    End Sub
End Class
