' Shows a window holding either a given block of text or a query-versus-reference alignment, and
' lets the user save it or run commands on the CpG form. The two-sequence constructors store the
' sequences, build the text through Make_Alignment, and only then record it in strHomo. That order
' matters because the TextChanged handler counts any change made after strHomo is set as a user
' edit. btnSave_Click then chooses between the edited box text and strHomo. The context-menu items
' pass their click to matching items on CpG and close this window.
Imports System.Windows.Forms
Imports System.IO

Public Class Answer
    ''' <summary>
    ''' Text exactly as first placed in the box. It is the unedited copy used for saving, and once
    ''' it is set, construction counts as finished for the TextChanged handler.
    ''' </summary>
    Private strHomo As String
    ''' <summary>
    ''' Match line built by Make_Alignment, one character per reference position. It is appended to
    ''' and never cleared, so Make_Alignment must run only once per form.
    ''' </summary>
    Private Space As String
    Private Query As String
    Private Ref As String
    Private blnchange As Boolean

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    ''' <summary>
    ''' Shows ready-made text as is. No alignment is built, so Query, Ref and Space stay unset.
    ''' </summary>
    Public Sub New(ByVal strData As String)
        MyClass.New()
        txtAnswer.Text = strData
        txtAnswer.SelectionStart = 0
        txtAnswer.SelectionLength = 0
        strHomo = txtAnswer.Text
        Me.Text = "Sequences with 66% homology and above."
    End Sub

    ''' <summary>
    ''' Query must be at least as long as Ref, because Make_Alignment indexes Query at every
    ''' position of Ref and takes Query substrings by Ref's block offsets. Characters are compared
    ''' case-sensitively.
    ''' </summary>
    Public Sub New(ByVal strAQuery As String, ByVal strARef As String)
        MyClass.New()
        Query = strAQuery
        Ref = strARef
        txtAnswer.Text = Make_Alignment(False)
        strHomo = txtAnswer.Text
        txtAnswer.SelectionStart = 0
        txtAnswer.SelectionLength = 0
        Me.Text = "Sequence alignment."
    End Sub

    ''' <summary>
    ''' Lower-cases both sequences except the two characters at Start_Point, which are upper-cased
    ''' so Make_Alignment can mark them with stars. Start_Point + 2 must not exceed either length.
    ''' Example: "acgta" with Start_Point 1 becomes "aCGta".
    ''' </summary>
    Public Sub New(ByVal strAQuery As String, ByVal strARef As String, ByVal Start_Point As Integer)
        MyClass.New()
        Query = strAQuery.Substring(0, Start_Point).ToLower & _
                strAQuery.Substring(Start_Point, 2).ToUpper & _
                strAQuery.Substring(Start_Point + 2).ToLower
        Ref = strARef.Substring(0, Start_Point).ToLower & _
              strARef.Substring(Start_Point, 2).ToUpper & _
              strARef.Substring(Start_Point + 2).ToLower
        txtAnswer.Text = Make_Alignment(True)
        strHomo = txtAnswer.Text
        txtAnswer.SelectionStart = 0
        txtAnswer.SelectionLength = 0
    End Sub

    Private Function Make_Alignment(ByVal bStar As Boolean) As String
        Dim retVal As String = ""
        Dim idx As Integer
        Dim iLen As Integer = 50

        'Make a ref, com, and aling line.
        If bStar = False Then
            '66% homology.
            For idx = 0 To Ref.Length - 1
                ' Equal characters get a bar and anything else a blank.
                If Query(idx) = Ref(idx) Then
                    Space += "|"
                Else
                    Space += " "
                End If
            Next idx
        Else
            '40 bp.
            For idx = 0 To Ref.Length - 1
                ' A blank in either sequence always gives a blank, even at a starred position.
                If Query(idx) = " " Or Ref(idx) = " " Then
                    Space += " "
                Else
                    ' An upper-case query character is starred regardless of the reference, so the
                    ' two positions raised by the third constructor show as "**". A character that
                    ' ToUpper leaves unchanged, such as a digit or dash, is starred too.
                    If CStr(Query(idx)).ToUpper = Query(idx) Then
                        Space += "*"
                    Else
                        If Query(idx) = Ref(idx) Then
                            Space += "|"
                        Else
                            Space += " "
                        End If
                    End If
                End If
            Next idx
        End If

        'Devide in to blocks.
        For idx = 0 To Space.Length - 1 Step 50
            ' Splits the three lines into 50-character blocks, and only the last block can be
            ' shorter. Example: 120 positions give blocks at 0, 50 and 100, the last with iLen 20.
            If (Space.Length - idx) < 50 Then
                iLen = Space.Length - idx
            End If
            ' Each label or indent is ten characters wide, so the query, match and reference
            ' columns line up.
            retVal += "Query     " & Query.Substring(idx, iLen) & _
                      ControlChars.NewLine & _
                      "          " & Space.Substring(idx, iLen) & _
                      ControlChars.NewLine & _
                      "Ref       " & Ref.Substring(idx, iLen) & _
                      ControlChars.NewLine & ControlChars.NewLine
        Next

        Return retVal
    End Function

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub


    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        'Adjust data.
        Dim strText As String
        ' blnchange is only true after a change made once strHomo was set. Declining the prompt
        ' saves the text as first generated.
        If blnchange Then
            If MsgBox("The alignment information was edited, do you want to save the edited data?", _
                     MsgBoxStyle.YesNo, "Save edited data?") = MsgBoxResult.Yes Then
                strText = txtAnswer.Text
            Else
                strText = strHomo
            End If

        Else
            strText = strHomo
        End If

        'Save data.
        Try
            Dim strFile As String
            strFile = FileAccessClass.FileString(FileAccessClass.FileJob.SaveAs, "Save homology alignments.", "text (*.txt)|*.txt")

            ' A result of "Cancel" or an empty string means no file was chosen, so nothing is
            ' written.
            If strFile = "Cancel" Or strFile = "" Then
                Exit Sub
            End If
            ' False overwrites any existing file, and WriteLine adds a trailing newline after the
            ' text.
            Dim sr As New StreamWriter(strFile, False)
            sr.WriteLine(strText)
            sr.Close()
        Catch ex As Exception
            ' Any failure in choosing or writing the file ends here and only shows a message.
            MsgBox("Could not save text.", MsgBoxStyle.Information, "error.")
        End Try
    End Sub

    ''' <summary>
    ''' Once an edit sets blnchange it stays true, even if the text is changed back to match
    ''' strHomo.
    ''' </summary>
    Private Sub txtAnswer_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAnswer.TextChanged
        ' The constructors set the text before strHomo, so only later changes count as edits.
        blnchange = strHomo IsNot Nothing
    End Sub

    Private Sub cmiCpG_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmiCpG.Click
        ' Runs the same-named item on the default CpG form instance before closing this window.
        ' The next five handlers follow the same pattern for other items.
        My.Forms.CpG.cmiCpG.PerformClick()
        Me.Close()
    End Sub

    Private Sub cmiTpG_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmiTpG.Click
        My.Forms.CpG.cmiTpG.PerformClick()
        Me.Close()
    End Sub

    Private Sub cmiCpA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmiCpA.Click
        My.Forms.CpG.cmiCpA.PerformClick()
        Me.Close()
    End Sub

    Private Sub cmiOther_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmiOther.Click
        My.Forms.CpG.cmiOther.PerformClick()
        Me.Close()
    End Sub

    Private Sub cmiOriginal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmiOriginal.Click
        My.Forms.CpG.cmiOriginal.PerformClick()
        Me.Close()
    End Sub

    Private Sub cmiNotAligned_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmiNotAligned.Click
        My.Forms.CpG.cmiNotAligned.PerformClick()
        Me.Close()
    End Sub

    Private Sub txtAnswer_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtAnswer.MouseDown
        ' Opens the cmiEdit menu at the pointer for any mouse button press, not only the right
        ' one.
        cmiEdit.Show(txtAnswer, e.X, e.Y)
    End Sub

End Class
