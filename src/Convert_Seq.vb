Imports System.ComponentModel
Imports System.IO

Public Class Convert_Seq

    'this creates in-silico conversion of the reference sequence to the bisulphite converted sequence

    Private RefFile As String
    ''' <summary>
    ''' Create is enabled only once both are True: bF when a file has been read, bS when an option
    ''' has been clicked.
    ''' </summary>
    Private bF, bS As Boolean

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Shared Function OpenTXT(ByVal strFile As String) As String
        'this takes a text file as input and returns a string containing the sequence found in the file
        Dim S As String = ""
        Dim Seq As String
        Try
            Dim tR As New System.IO.StreamReader(strFile)
            Dim vC(), c As Char, nC As Integer

            'read header
            S = tR.ReadLine
            ' A first line starting with ">" is dropped entirely. Any other first line is kept, so
            ' its letters become part of the sequence.
            If S.IndexOf(">") = 0 Then S = ""   'just making sure the 1st char is not the > (FASTA ref)
            vC = S.ToCharArray
            S = ""
            For Each c In vC    'make sure we only read the letters
                If System.Char.IsLetter(c) Then
                    S = S & c
                End If
            Next
            'read contents
            While tR.Peek >= 0
                ' Only letters are kept, so line breaks, spaces and digits vanish. For example,
                ' "ac gt" on two lines becomes "ACGT" after ToUpper.
                nC = tR.Read
                If System.Char.IsLetter(Chr(nC)) Then
                    S = S & Chr(nC)
                End If
            End While

            tR.Close()
            Seq = S.ToUpper

        Catch e As Exception
            ' The error goes on to btnSelect_Click, which reports it and disables Create.
            Throw
        End Try
        Return Seq
    End Function

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        'this creates the chosen converted sequence
        Dim RefSeq As String
        Dim TmpStream As StreamWriter
        Dim strFile As String
        Dim sOpt As String
        If rboC_To_T_and_CG.Checked = True Then
            sOpt = "dC to dT"
            RefSeq = DNA_Manip.C_to_T(RefFile)
        ElseIf rboC_To_T_but_No_CG.Checked = True Then
            sOpt = "dC to dT, but not CpG"
            RefSeq = DNA_Manip.C_to_T_but_not_CG(RefFile)
        ElseIf rboG_To_A_and_CG.Checked = True Then
            sOpt = "dG to dA"
            RefSeq = DNA_Manip.G_to_A(RefFile)
        ElseIf rboG_To_A_but_Not_CG.Checked = True Then
            sOpt = "dG to dA, but not CpG"
            RefSeq = DNA_Manip.G_to_A_not_CG(RefFile)
        End If

        strFile = FileAccessClass.FileString(FileAccessClass.FileJob.SaveAs, sOpt, "Save sequence as (*.txt)|*.txt")

        ' An empty string or "Cancel" means no file was chosen, so nothing is written.
        If strFile = "" Or strFile = "Cancel" Then
            Exit Sub
        End If
        TmpStream = New StreamWriter(strFile)
        TmpStream.Write(RefSeq)
        TmpStream.Close()

    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub rbo_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rboC_To_T_and_CG.CheckedChanged, rboC_To_T_but_No_CG.CheckedChanged, rboG_To_A_and_CG.CheckedChanged, rboG_To_A_but_Not_CG.CheckedChanged
        'enable conversion only after a sequence file has been read and an option chosen
        bS = True
        If bF = True Then OK_Button.Enabled = True
    End Sub

    Private Sub btnSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelect.Click
        'allows user to select the CpG island sequence file
        Try
            Dim strFile As String = FileAccessClass.FileString(FileAccessClass.FileJob.Open, "Select CpG island file", "Reference sequence (*.txt)|*.txt")

            If strFile = "" Or strFile = "Cancel" Then
                Exit Sub
            End If
            RefFile = strFile
            lblRef.Text = "Current CpG island sequence is: " & RefFile.Substring(RefFile.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1)
            ' From here RefFile holds the upper-cased sequence, not the path; OK_Button_Click
            ' passes it to DNA_Manip as the sequence. The label above is set first, while the path
            ' is still available.
            RefFile = OpenTXT(RefFile)
            bF = True
            If bS = True Then OK_Button.Enabled = True

        Catch ex As Exception
            'file could not open, data file could not be read
            bF = False
            OK_Button.Enabled = False
            MsgBox("Could not read the sequence file." & ControlChars.CrLf & ex.Message, MsgBoxStyle.Information, "File error")
        End Try
    End Sub

End Class
