' A dialog that collects a reference sequence text file and a folder of sequence files, and
' enables OK only once both have been chosen. btnRef_Click stores the file in sRef and sets bR;
' btnFolder_Click stores the folder in sDir and sets bD. Each handler checks the other's flag, so
' the two can be picked in either order. OK copies the reference path to the CpG form's Ref_File
' and closes with DialogResult.OK; the caller reads sReference and sDirectory afterwards.
Option Explicit On

Public Class CpGFiles

    Private bR As Boolean
    Private bD As Boolean
    Private sRef As String
    Private sDir As String

    Public ReadOnly Property sReference() As String
        Get
            Return sRef
        End Get
    End Property

    Public ReadOnly Property sDirectory() As String
        Get
            Return sDir
        End Get
    End Property

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' Only the reference path is pushed to the CpG form here; the folder is available only
        ' through sDirectory.
        My.Forms.CpG.Ref_File = sRef

        Me.DialogResult = Windows.Forms.DialogResult.OK

        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click

        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub

    Private Sub btnFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFolder.Click
        'Had to write different code here as the Windows funstion GetFile was unreliable
        Dim Search_Dir As String = Nothing
        Dim sTmp As String

        ' The folder browser starts in the last chosen folder, else in the reference file's
        ' directory with its trailing separator ("C:\data\ref.txt" gives "C:\data\"), else with
        ' Nothing.
        If sDir <> Nothing Then
            Search_Dir = sDir
        ElseIf sRef <> Nothing Then
            Search_Dir = sRef.Substring(0, sRef.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1)

        End If

        sTmp = FileAccessClass.FileString(FileAccessClass.FileJob.Directory, "Select folder containing bisluphite treated DNA sequences", Search_Dir)

        ' Both an empty result and "Cancel" mean no selection, so sDir and the flags stay as they
        ' were.
        If sTmp = "" Or sTmp = "Cancel" Then
            Exit Sub
        End If

        Dim sFiles() As String
        Dim sOrgs() As String
        Dim sFil2 As String
        Dim sF As String
        ' Any exception while listing the folder is caught and ignored, and the folder is then
        ' accepted as if no duplicates were found.
        Try
            sFiles = System.IO.Directory.GetFiles(sTmp, "*.ab1")
            sOrgs = System.IO.Directory.GetFiles(sTmp, "*.seq")
            If sFiles.Length > 0 AndAlso sOrgs.Length > 0 Then
                For Each sF In sOrgs
                    ' The last three characters of each .seq path are swapped for "ab1" to name
                    ' its trace twin, e.g. "s1.seq" becomes "s1.ab1"; finding one exits before the
                    ' folder is stored.
                    sFil2 = sF.Substring(0, sF.Length - 3) & "ab1"
                    If System.IO.File.Exists(sFil2) Then
                        MsgBox("This folder contains both AB1 and SEQ files for the same sequence, both of these will be read and duplicating the data. It may be better to remove the seq files from the folder.", MsgBoxStyle.Information, "Duplicated data")
                        Exit Sub
                    End If
                Next
            End If

        Catch ex As Exception
        End Try

        sDir = sTmp

        ' The label shows only the folder's last path segment, uppercased.
        Me.Label2.Text = "Select the folder that contains the bisulphite treated DNA sequence files." & vbCrLf & vbCrLf & _
        sDir.Substring(sDir.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1).ToUpper

        bD = True

        If bR = True Then
            OK_Button.Enabled = True
        End If

    End Sub


    Private Sub btnRef_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRef.Click

        Dim sTmp As String

        sTmp = FileAccessClass.FileString(FileAccessClass.FileJob.Open, "Select reference sequence", "CpG island sequence (*.txt)|*.txt")

        If sTmp = "" Or sTmp = "Cancel" Then
            Exit Sub
        End If

        sRef = sTmp
        ' As with the folder, the label shows just the file name, uppercased.
        Me.Label1.Text = "Select a text file that contains the CpG island sequence as it is found in the genome." & vbCrLf & vbCrLf & _
        sRef.Substring(sRef.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1).ToUpper
        bR = True

        If bD = True Then
            OK_Button.Enabled = True
        End If


    End Sub

    Private Sub CpGFiles_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
