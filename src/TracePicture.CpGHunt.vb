' Aligns base-called traces against a reference sequence and reports what each trace reads at the
' reference's CG sites, either as per-file tables raised through CpGResult or as an HTML page of
' trace images. Make_REF_Col takes its query from Get_Sequence rather than from a file argument,
' so it works on whatever trace was opened last; CG_Hunt and CG_Hunt_web therefore open each file
' and align it before moving to the next. Make_REF_Col keeps the best of six scored alignments,
' calls AdjustCpG to shift gaps around CG sites, and leaves the result in the shared fields
' strARef, strAQuery and colRef, which the callers then read. Both loops set bRef to True while
' they run and restore its earlier value at the end.
Option Strict Off
Option Explicit On
Imports System.IO

Partial Public Class TracePicture
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns bAlign False when the query is under 11 characters or mostly N, when no alignment
    ''' scores above IMinScore, or when any step throws. Otherwise it sets bRef, fills the Result,
    ''' leaves strARef and strAQuery at equal length with overhangs trimmed, and builds colRef.
    ''' </summary>
    Private Function Make_REF_Col(ByVal StrRef As String, ByVal WithCpG As Boolean) As Result
        'Take in reference and query sequence
        ' if the refrence sequence aligns
        Dim bReverse As Boolean = False
        Dim ReturnValue As New Result
        Dim thisAlignment As Homology
        Dim newthis As Homology
        Dim newnewthis As Homology
        Dim newCth As Homology
        Dim newnewCth As Homology
        Dim bothways As Homology


        Try
            Dim StrQ As String = Get_Sequence(True) 'Get_sequence returns the basecalled refrence sequence
            ' Only StrQ is aligned. ColQ is used just to find where StrQ starts inside it, and
            ' that offset turns positions in StrQ into keys of colPBase.
            Dim ColQ As String = Get_Sequence(False) 'Get_sequence returns the basecalled refrence sequence
            ' Example: a 20-character call with 11 N's keeps 9 other characters, fewer than 10, so
            ' it is rejected; any call shorter than 11 characters is rejected as well.
            If StrQ.Replace("N", "").Length < StrQ.Length * 0.5 Or StrQ.Length < 11 Then
                ReturnValue.bAlign = False
                Return ReturnValue
            Else
                ' All six aligners share the word size iWord, set from miWord_Click, and the gap
                ' setting igap.
                newthis = New Homology(iWord, igap)
                newCth = New Homology(iWord, igap)
                newnewthis = New Homology(iWord, igap)
                newnewCth = New Homology(iWord, igap)
                thisAlignment = New Homology(iWord, igap)
                bothways = New Homology(iWord, igap)
                newthis.Base_Ref_Sequence = StrRef
                newCth.Base_Ref_Sequence = StrRef
                newnewthis.Base_Ref_Sequence = StrRef
                newnewCth.Base_Ref_Sequence = StrRef
                thisAlignment.Base_Ref_Sequence = StrRef
                bothways.Base_Ref_Sequence = StrRef

                ' WithCpG picks which family of DNA_Manip conversions is applied to the reference.
                ' Each converted reference goes to one run with a last FootPrint argument of False
                ' and one with True; a winning True run is treated as a reversed match.
                If WithCpG = False Then
                    newthis.FootPrint(StrQ, DNA_Manip.G_to_A(StrRef), False) 'pass the new ref and query sequences into the alignment class
                    newCth.FootPrint(StrQ, DNA_Manip.G_to_A(StrRef), True) 'pass the new ref and query sequences into the alignment class
                    newnewthis.FootPrint(StrQ, DNA_Manip.C_to_T(StrRef), False) 'pass the new ref and query sequences into the alignment class
                    newnewCth.FootPrint(StrQ, DNA_Manip.C_to_T(StrRef), True) 'pass the new ref and query sequences into the alignment class
                Else
                    newthis.FootPrint(StrQ, DNA_Manip.G_to_A_not_CG(StrRef), False) 'pass the new ref and query sequences into the alignment class
                    newCth.FootPrint(StrQ, DNA_Manip.G_to_A_not_CG(StrRef), True) 'pass the new ref and query sequences into the alignment class
                    newnewthis.FootPrint(StrQ, DNA_Manip.C_to_T_but_not_CG(StrRef), False) 'pass the new ref and query sequences into the alignment class
                    newnewCth.FootPrint(StrQ, DNA_Manip.C_to_T_but_not_CG(StrRef), True) 'pass the new ref and query sequences into the alignment class
                End If
                ' The unconverted reference is also tried both ways, so a trace that fits best
                ' without any conversion can still win.
                thisAlignment.FootPrint(StrQ, StrRef, False)
                bothways.FootPrint(StrQ, StrRef, True)
                ' After the ascending sort the best score is element 5. The Select Case finds
                ' which aligner produced it, taking the first match in the listed order, so on a
                ' tie newthis beats newCth and bothways is checked before thisAlignment.
                Dim ScoreArray(5) As Single
                ScoreArray(0) = newthis.Score
                ScoreArray(1) = newCth.Score
                ScoreArray(2) = newnewthis.Score
                ScoreArray(3) = newnewCth.Score
                ScoreArray(4) = thisAlignment.Score
                ScoreArray(5) = bothways.Score
                Array.Sort(ScoreArray)
                ' The best score must be strictly greater than IMinScore; an equal score is
                ' rejected.
                If ScoreArray(5) > IMinScore Then
                    Select Case ScoreArray(5)
                        Case newthis.Score
                            strARef = newthis.Aligned_Ref_Seq.TrimEnd
                            strAQuery = newthis.Aligned_Query_Seq.TrimEnd
                        ' Runs whose last FootPrint argument was True set bReverse, which later
                        ' reverse-complements the aligned strings and changes how the trace offset
                        ' is found.
                        Case newCth.Score
                            strARef = newCth.Aligned_Ref_Seq.TrimEnd
                            strAQuery = newCth.Aligned_Query_Seq.TrimEnd
                            bReverse = True
                        Case newnewthis.Score
                            strARef = newnewthis.Aligned_Ref_Seq.TrimEnd
                            strAQuery = newnewthis.Aligned_Query_Seq.TrimEnd
                        Case newnewCth.Score
                            strARef = newnewCth.Aligned_Ref_Seq.TrimEnd
                            strAQuery = newnewCth.Aligned_Query_Seq.TrimEnd
                            bReverse = True
                        Case bothways.Score
                            strARef = bothways.Aligned_Ref_Seq.TrimEnd
                            strAQuery = bothways.Aligned_Query_Seq.TrimEnd
                            bReverse = True
                        Case thisAlignment.Score
                            strARef = thisAlignment.Aligned_Ref_Seq.TrimEnd
                            strAQuery = thisAlignment.Aligned_Query_Seq.TrimEnd
                    End Select
                Else
                    ReturnValue.bAlign = False
                    Return ReturnValue
                End If

                ' Padding the reference with spaces keeps the Substring calls below from running
                ' past its end.
                If strAQuery.Length > strARef.Length Then
                    strARef = strARef + Space(strAQuery.Length - strARef.Length)
                End If

                ' The next six steps cut both strings down to the columns where both have bases,
                ' keeping them the same length. Example: reference ACGTACGT over query two spaces,
                ' GTAC, two spaces: trimming the query end leaves 6 columns, so the reference
                ' becomes ACGTAC; trimming the query start leaves GTAC and the reference keeps its
                ' last 4 characters, GTAC.
                strAQuery = strAQuery.TrimEnd
                strARef = strARef.Substring(0, strAQuery.Length)
                strAQuery = strAQuery.TrimStart
                strARef = strARef.Substring(strARef.Length - strAQuery.Length)
                strARef = strARef.TrimStart
                strAQuery = strAQuery.Substring(strAQuery.Length - strARef.Length)

                ' AdjustCpG reads and may rewrite the trimmed strARef and strAQuery, so it has to
                ' run before they are turned into colRef.
                AdjustCpG()
                ' colRef gets one Point per alignment column except reference-gap columns. Y is
                ' the character code of the reference base and X a trace position, and each point
                ' is keyed by its insertion index as text.
                colRef = New Microsoft.VisualBasic.Collection
                Dim cBaseRef() As Char
                Dim cBaseQuery() As Char
                ' Text sequences are never reverse-complemented, even for a reversed match.
                If bReverse = False Or Current_type = Seq_Type.txt Then
                    cBaseRef = strARef.ToCharArray
                    cBaseQuery = strAQuery.ToCharArray
                Else
                    cBaseRef = DNA_Manip.Reverse_Comp_Space(strARef).ToCharArray
                    cBaseQuery = DNA_Manip.Reverse_Comp_Space(strAQuery).ToCharArray
                End If

                Dim ColPics As Microsoft.VisualBasic.Collection = colPBase
                Dim pRef, iCurPos As Integer
                Dim pTemp As Point
                Dim pNew As Point

                ' pRef is the colPBase key of the first aligned base: StrQ's offset in ColQ plus
                ' the offset of the gap-free aligned query inside StrQ. For a reversed match the
                ' reverse complement is searched for; if it is not found, only StrQ's offset is
                ' used.
                If bReverse Then
                    pRef = StrQ.IndexOf(DNA_Manip.Reverse_Comp_Space(strAQuery).Replace(" ", ""))
                    If pRef = -1 Then
                        pRef = ColQ.IndexOf(StrQ)
                    Else
                        pRef = ColQ.IndexOf(StrQ) + StrQ.IndexOf(DNA_Manip.Reverse_Comp_Space(strAQuery).Replace(" ", ""))
                    End If
                Else
                    pRef = ColQ.IndexOf(StrQ) + StrQ.IndexOf(strAQuery.Replace(" ", ""))
                End If

                ' pTemp starts at the first aligned base so that leading query gaps have an X to
                ' offset from. A pRef that is not a key in the collection throws, and the Catch
                ' returns bAlign False.
                pTemp = ColPics.Item(pRef.ToString)
                For iCurPos = 0 To cBaseQuery.GetUpperBound(0)
                    ' Once pRef reaches colPBase.Count there are no trace bases left, and each
                    ' further column is placed 5 units right of the previous point.
                    If pRef = ColPics.Count Then
                        pNew.Y = Asc(cBaseRef(iCurPos))
                        pNew.X = pNew.X + 5
                        colRef.Add(pNew, colRef.Count.ToString)
                    Else
                        ' Query gap: the reference base has no trace base, so it is placed 5 units
                        ' right of the last trace base used and pRef does not advance; consecutive
                        ' gaps therefore share one X.
                        If cBaseQuery(iCurPos) = " " Then
                            pNew.Y = Asc(cBaseRef(iCurPos))
                            pNew.X = pTemp.X + 5
                            colRef.Add(pNew, colRef.Count.ToString)
                        Else
                            ' Reference gap: the trace base is skipped by advancing pRef and no
                            ' point is added, so colRef can be shorter than the alignment.
                            If cBaseRef(iCurPos) = " " Then
                                pRef = pRef + 1
                            Else
                                pTemp = ColPics.Item(pRef.ToString)
                                pNew.Y = Asc(cBaseRef(iCurPos))
                                pNew.X = pTemp.X
                                pRef = pRef + 1
                                colRef.Add(pNew, colRef.Count.ToString)
                            End If
                        End If
                    End If
                Next

                ' Query is the unaligned StrQ, not strAQuery, and AlignCollection refers to the
                ' colPBase collection itself.
                bRef = True
                ReturnValue.bAlign = True
                ReturnValue.Ref = strARef
                ReturnValue.Query = StrQ
                ReturnValue.ColQuery = ColQ
                ReturnValue.Reverse = bReverse
                ReturnValue.AlignCollection = ColPics

                Return ReturnValue
            End If
        Catch ex As Exception
            ReturnValue.bAlign = False
            Return ReturnValue
        End Try
    End Function
    ''' <summary>
    ''' Rewrites strARef and strAQuery so that gaps next to a reference CG do not separate the site
    ''' from the query's call there. A query pair counts as a site when it reads CG, TG or CA. Each
    ''' run makes four passes; if any pass changed something it calls itself again, giving at most
    ''' four runs, with Count going from 0 to 3.
    ''' </summary>
    Private Sub AdjustCpG(Optional ByVal Count As Integer = 0)

        Dim cBaseRef() As Char = strARef.ToCharArray
        Dim cBaseQuery() As Char = strAQuery.ToCharArray
        Dim iDex As Integer
        Dim sWord As String
        Dim itmp As Integer
        Dim sWord2 As String
        Dim iDex2 As Integer
        Dim sRef As String
        iDex = -1
        Dim bReturn As Boolean = False

        ' Pass 1 finds each reference CG. The tests read strAQuery as it stood at the start of the
        ' pass, while edits go into cBaseQuery, so later sites in this pass see the unedited text.
        Do
            iDex = strARef.IndexOf("CG", iDex + 1)
            If iDex > -1 Then
                sWord = strAQuery.Substring(iDex, 2)
                itmp = sWord.IndexOf(" ")
                ' A query gap under the C or the G of a reference CG moves one place to the side
                ' that leaves a CpG call under the site. This needs at least one character before
                ' and after the site.
                If itmp <> -1 And iDex > 0 And iDex + 2 < strAQuery.Length Then 'A space was found
                    ' Example: reference ACG over query C, space, G with the site at 1: the three
                    ' query characters from 0, without the space, read CG, so the C moves right
                    ' into the gap and the query becomes space, C, G under the site.
                    If itmp = 0 Then ' The space is in the C
                        sWord = strAQuery.Substring(iDex - 1, 3).Replace(" ", "")
                        sWord2 = strAQuery.Substring(iDex, 3).Replace(" ", "")
                        If sWord = "CG" Or sWord = "TG" Or sWord = "CA" Then ' The CpG methylation site
                            bReturn = True
                            cBaseQuery(iDex) = cBaseQuery(iDex - 1) 'Move the C over
                            cBaseQuery(iDex - 1) = " " ' Insert the space
                        ElseIf sWord2 = "CG" Or sWord2 = "TG" Or sWord2 = "CA" Then ' The CpG methylation site
                            bReturn = True
                            cBaseQuery(iDex) = cBaseQuery(iDex + 1) 'Move the C over
                            cBaseQuery(iDex + 1) = cBaseQuery(iDex + 2) 'Move the G over
                            cBaseQuery(iDex + 2) = " " ' Insert the space
                        End If
                    ElseIf itmp = 1 Then ' The space is in the G
                        ' Example: reference ACGA over query A, C, space, G with the site at 1:
                        ' characters 1 to 3 read CG, so the G moves left into the gap and the
                        ' query becomes A, C, G, space.
                        sWord = strAQuery.Substring(iDex, 3).Replace(" ", "")
                        sWord2 = strAQuery.Substring(iDex - 1, 3).Replace(" ", "")
                        If sWord = "CG" Or sWord = "TG" Or sWord = "CA" Then ' The CpG methylation site
                            bReturn = True
                            cBaseQuery(iDex + 1) = cBaseQuery(iDex + 2) 'Move the G over
                            cBaseQuery(iDex + 2) = " " ' Insert the space
                        ElseIf sWord2 = "CG" Or sWord2 = "TG" Or sWord2 = "CA" Then ' The CpG methylation site
                            bReturn = True
                            cBaseQuery(iDex + 1) = cBaseQuery(iDex) 'Move the C over
                            cBaseQuery(iDex) = cBaseQuery(iDex - 1) 'Move the G over
                            cBaseQuery(iDex - 1) = " " ' Insert the space
                        End If
                    End If
                End If
            End If
        Loop Until iDex = -1


        ' The query edits are committed here so that passes 2 to 4 test against the shifted query.
        strAQuery = New String(cBaseQuery)
        ' Pass 2: where a reference gap sits just before CG and the query under the gap and the C
        ' reads a site, the reference CG moves one column left onto that call. Example: reference
        ' space, C, G over query T, G, A becomes C, G, space.
        Do
            iDex = strARef.IndexOf(" CG", iDex + 1)
            If iDex > -1 Then
                sWord = strAQuery.Substring(iDex, 2)
                If sWord = "CG" Or sWord = "TG" Or sWord = "CA" Then ' The CpG methylation site
                    bReturn = True
                    cBaseRef(iDex) = "C"
                    cBaseRef(iDex + 1) = "G"
                    cBaseRef(iDex + 2) = " "
                End If
            End If
        Loop Until iDex = -1

        ' Pass 3 works on a copy that includes pass 2's edits and looks for a C and a G split by
        ' gap columns. iDex2 is the index just past the first space-then-G at or after iDex, and
        ' the span must read CG once spaces are removed. Example: C, two spaces, G at 0 to 3 gives
        ' iDex2 4 and the span reads CG. When IndexOf finds nothing, iDex2 is 1, which the test
        ' against 1 rejects.
        sRef = New String(cBaseRef)
        Do
            iDex = sRef.IndexOf("C ", iDex + 1)
            If iDex > -1 Then
                iDex2 = sRef.IndexOf(" G", iDex) + 2
            Else
                iDex2 = -1
            End If
            If iDex > -1 And iDex2 > 1 Then
                sWord = sRef.Substring(iDex, iDex2 - iDex)
                If sWord.Replace(" ", "") = "CG" Then
                    sWord = strAQuery.Substring(iDex, 2)
                    sWord2 = strAQuery.Substring(iDex2 - 2, 2)

                    ' A site in the query under the C pulls the G beside the C, and a site under
                    ' the G and the column before it pulls the C beside the G. Otherwise the G is
                    ' pulled beside the C. Every joined pair sets bReturn, so any split CG causes
                    ' another run.
                    If sWord = "CG" Or sWord = "TG" Or sWord = "CA" Then ' The CpG methylation site
                        bReturn = True
                        cBaseRef(iDex + 1) = "G"
                        cBaseRef(iDex2 - 1) = " "
                    ElseIf sWord2 = "CG" Or sWord2 = "TG" Or sWord2 = "CA" Then ' The CpG methylation site
                        bReturn = True
                        cBaseRef(iDex) = " "
                        cBaseRef(iDex2 - 2) = "C"
                    Else
                        bReturn = True
                        cBaseRef(iDex + 1) = "G"
                        cBaseRef(iDex2 - 1) = " "
                    End If
                End If
            End If
        Loop Until iDex = -1
        ' Pass 4 searches strARef, which still holds the reference as it was when this run began,
        ' for CG followed by a gap. If the query one column to the right reads a site, the
        ' reference CG moves one column right onto it. Example: reference C, G, space over query
        ' A, C, G becomes space, C, G.
        Do
            iDex = strARef.IndexOf("CG ", iDex + 1)
            If iDex > -1 Then
                sWord = strAQuery.Substring(iDex, 2)
                sWord2 = strAQuery.Substring(iDex + 1, 2)
                If sWord2 = "CG" Or sWord2 = "TG" Or sWord2 = "CA" Then ' The CpG methylation site
                    bReturn = True
                    cBaseRef(iDex) = " "
                    cBaseRef(iDex + 1) = "C"
                    cBaseRef(iDex + 2) = "G"
                End If
            End If
        Loop Until iDex = -1

        strARef = New String(cBaseRef)

        ' Runs with Count 0, 1 and 2 may recurse, so at most four runs happen in total.
        If bReturn And Count <= 2 Then AdjustCpG(Count + 1)
    End Sub

    ''' <summary>
    ''' Aligns each file to strRef and records the trace call at each CG position. The results go
    ''' out through CpGResult as docCol, which holds a header table and then one three-row table per
    ''' aligned file, and as Col_CpG, which holds one Alignment per aligned file.
    ''' </summary>
    Private Sub CG_Hunt(ByVal CG() As Integer, ByVal strRef As String, ByVal strFiles() As String, ByVal withCpG As Boolean)
        Dim bCurCG As Boolean
        Dim bBuild As Boolean
        Dim iFile As Integer
        Dim icount As Integer = 0
        Dim Document(,) As String = New String(2, 0) {}
        Dim docCol As New Collection
        Dim fileType As String
        ' bRef is forced True for the run and restored at the end, including after an error caught
        ' by the outer Catch.
        bBuild = bRef
        Col_CpG = New Collection
        bRef = True

        Try
            ' The header table has column 0 labelled Ref and columns 1 to U for CG(0) to CG(U-1),
            ' where U is CG's upper bound. Row 0 holds the position and rows 1 and 2 hold the
            ' reference dinucleotide there.
            Document = New String(2, CG.GetUpperBound(0)) {}
            Document(0, 0) = "Ref"
            Dim iNewRes As Result

            For iFile = 1 To CG.GetUpperBound(0)
                Document(0, iFile) = CG(iFile - 1).ToString
                Document(1, iFile) = strRef.Substring(CG(iFile - 1), 2)
                Document(2, iFile) = strRef.Substring(CG(iFile - 1), 2)
            Next
            Call docCol.Add(Document, docCol.Count.ToString)
            ' Each file is handled inside its own Try. A file that fails to open, align or index,
            ' or whose name has fewer than four characters, is skipped without a message and the
            ' loop continues.
            Dim NumFiles As Integer = strFiles.GetUpperBound(0) + 1
            For Each sFile As String In strFiles
                Try
                    Dim igcount As Integer
                    Dim iLeft, iRight, iMiddle, iTemp, iRefStart, iSpaces As Integer
                    ' igcount has no initializer, so this local keeps its value from one iteration
                    ' to the next. gCount is therefore the percentage of files reached; for
                    ' example, the third of four files gives 75.
                    igcount = igcount + 1
                    gCount = (igcount / NumFiles) * 100
                    sFile = sFile.ToLower
                    ' The extension picks the reader, and .ab1 files go to the raw reader when
                    ' bRaw is set. Text and .seq files also raise CpGName with the bare file name
                    ' and progress, and messages are pumped when the form is hidden.
                    If sFile.Substring(sFile.Length - 4).ToLower = ".rsd" Then
                        iTemp = OpenFile(sFile, True)
                        fileType = ".rsd"
                    ElseIf sFile.Substring(sFile.Length - 4).ToLower = ".ab1" Then
                        If Not bRaw Then
                            iTemp = ABIOpen(sFile, True)
                        Else
                            iTemp = ABIRawOpen(sFile, True)
                        End If
                        fileType = ".ab1"
                    ElseIf sFile.Substring(sFile.Length - 4).ToLower = ".abd" Then
                        iTemp = ABIOpen(sFile, True)
                        fileType = ".abd"
                    ElseIf sFile.Substring(sFile.Length - 4).ToLower = ".scf" Then
                        iTemp = SCFOpen(sFile, True)
                        fileType = ".scf"
                    ElseIf sFile.Substring(sFile.Length - 4).ToLower = ".txt" Or sFile.Substring(sFile.Length - 4).ToLower = ".seq" Then
                        iTemp = OpenTXT(sFile, True)
                        fileType = ".txt"
                        RaiseEvent CpGName("Text file " + sFile.Substring(sFile.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1), gCount)
                        If Me.Visible = False Then Application.DoEvents()
                    End If

                    ' Only a reader result of 1 leads to alignment, and iTemp is set back to -1
                    ' afterwards.
                    If iTemp = 1 Then
                        iNewRes = Make_REF_Col(strRef, withCpG)
                        ' Document shrinks to column 0 and then gains one column per site below,
                        ' so columns 1 to U again match CG(0) to CG(U-1), as in the header table.
                        ReDim Document(2, 0)
                        iTemp = -1
                        If iNewRes.bAlign Then
                            strType = ""
                            iTemp = -1
                            iMiddle = 0
                            Dim sRow As String = Nothing
                            Dim pBases As Point
                            ' sRow rebuilds the aligned reference text from colRef, which has no
                            ' reference-gap columns. RefPlace(k) is the trace X of sRow's
                            ' character k.
                            Dim RefPlace(colRef.Count - 1) As Integer
                            For iLoop As Integer = 0 To colRef.Count - 1
                                pBases = colRef.Item(iLoop.ToString)
                                sRow = sRow & Chr(pBases.Y)
                                RefPlace(iLoop) = pBases.X
                            Next
                            ' iRefStart is where the gap-free row starts in strRef, or in its
                            ' reverse complement for a reversed non-text match. Subtracting it
                            ' from a CG position gives a position inside the row.
                            If iNewRes.Reverse = False Or Current_type = Seq_Type.txt Then
                                iRefStart = strRef.IndexOf(sRow.Replace(" ", ""))
                            Else
                                iRefStart = DNA_Manip.Reverse_Comp(strRef).IndexOf(sRow.Replace(" ", ""))
                            End If

                            Dim tSTR As String = ""
                            For iNew As Integer = 0 To CG.GetUpperBound(0) - 1
                                ReDim Preserve Document(2, Document.GetUpperBound(1) + 1)
                                ' Each site defaults to ~~ in rows 1 and 2 with no position. That
                                ' default stays when the site is not found in the row or lies too
                                ' near an edge of the trace.
                                Document(1, Document.GetUpperBound(1)) = "~~"
                                Document(2, Document.GetUpperBound(1)) = "~~"
                                ' The window is 22 characters long, with the site's C and G at
                                ' offsets 10 and 11. Example: a site at 50 with iRefStart 0 takes
                                ' reference characters 40 to 61. A site too near either end gets a
                                ' fixed text instead, which is searched for in the same way.
                                If CG(iNew) - iRefStart > 9 And CG(iNew) < strRef.Length - 12 Then
                                    tSTR = strRef.Substring(CG(iNew) - 10, 22).ToUpper
                                Else
                                    tSTR = "NoHere"
                                End If
                                ' For a reversed match the window is reverse-complemented, because
                                ' sRow was then built from the reverse-complemented reference.
                                If iNewRes.Reverse = True And Not Current_type = Seq_Type.txt Then
                                    tSTR = DNA_Manip.Reverse_Comp(tSTR)
                                    iMiddle = sRow.ToUpper.IndexOf(tSTR.ToUpper)
                                Else
                                    iMiddle = sRow.ToUpper.IndexOf(tSTR.ToUpper)
                                End If
                                If iMiddle > -1 And iMiddle < sRow.Length - 1 Then
                                    If iNewRes.Reverse = False Or Current_type = Seq_Type.txt Then
                                        ' The column in strAQuery is iMiddle + 10 plus the iSpaces
                                        ' correction taken from the Result; for a reversed match
                                        ' the correction is measured from the far end of the row.
                                        iSpaces = iNewRes.Get_Spaces(CG(iNew) - iRefStart)
                                    Else
                                        iSpaces = iNewRes.Get_End_Spaces(sRow.Length - iMiddle - 10) + 2
                                    End If

                                    ' A site is recorded only when 120 trace units on each side of
                                    ' the X at window offset 11 lie inside the aligned trace, and
                                    ' clamping to the first or last X clears bCurCG. Unclamped,
                                    ' iLeft - iRight is 240, so the > 99 test passes whenever
                                    ' bCurCG is True.
                                    iLeft = RefPlace(iMiddle + 11) + 120
                                    iRight = RefPlace(iMiddle + 11) - 120
                                    bCurCG = True
                                    If iLeft > RefPlace(RefPlace.GetUpperBound(0)) Then
                                        iLeft = RefPlace(RefPlace.GetUpperBound(0))
                                        bCurCG = False
                                    End If
                                    If iRight < RefPlace(0) Then
                                        iRight = RefPlace(0)
                                        bCurCG = False
                                    End If
                                    If iLeft - iRight > 99 And bCurCG Then
                                        If iNewRes.Reverse = False Or Current_type = Seq_Type.txt Then
                                            ' Row 0 gets the site's column in strAQuery and row 1
                                            ' gets the two query characters there, which are the
                                            ' trace's call at the CG.
                                            Document(1, Document.GetUpperBound(1)) = strAQuery.Substring(iMiddle + iSpaces + 10, 2)
                                            Document(0, Document.GetUpperBound(1)) = (iMiddle + iSpaces + 10).ToString
                                        Else
                                            ' The column is counted back from the end of strARef.
                                            ' tSTR holds the number as text, and with Option
                                            ' Strict Off it is converted back to an integer for
                                            ' Substring.
                                            tSTR = strARef.Length - (iMiddle + iSpaces + 10)
                                            Document(0, Document.GetUpperBound(1)) = tSTR.ToString
                                            Document(1, Document.GetUpperBound(1)) = strAQuery.Substring(tSTR, 2)
                                        End If
                                        Document(2, Document.GetUpperBound(1)) = Document(1, Document.GetUpperBound(1))
                                        icount = icount + 1

                                    End If
                                End If
                            Next

                            ' This test fails only when CG has a single element, because then no
                            ' site columns were added.
                            If Document.GetUpperBound(1) > 0 Then
                                Document(0, 0) = sFile
                                Document(1, 0) = sFile.Substring(sFile.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1)
                                Call docCol.Add(Document, docCol.Count.ToString)
                            End If
                            ' Text files get an Alignment without trace data, while trace files
                            ' also pass ImageArray, colRef, colPBase and Y. Make_REF_Col assigns a
                            ' new colRef on every call, so the next file does not refill the
                            ' collection passed here.
                            Dim c As Alignment
                            If fileType = ".txt" Then
                                c = New Alignment(strAQuery, strARef, Document, iNewRes.Reverse)
                            Else
                                c = New Alignment(ImageArray, strAQuery, strARef, colRef, colPBase, Document, iNewRes.Reverse, Y)
                            End If
                            Call Col_CpG.Add(c, Col_CpG.Count.ToString)
                        End If

                    End If
                Catch Ex As Exception

                End Try
            Next

            colRef = New Collection
            ' An empty Col_CpG means no file aligned; that is reported in a message instead of
            ' raising CpGResult.
            If Col_CpG.Count = 0 Then
                MsgBox("No sequence alignments scored higher than the minimum value." + vbCrLf + "Either " + vbCrLf + "Lower the cut off value," + vbCrLf + "Check the sequence quality or" + vbCrLf + "Make sure the correct reference:trace files were used.", _
                    MsgBoxStyle.Information, "Alignment error")
            Else
                RaiseEvent CpGResult(strRef, docCol, Col_CpG)
            End If

        Catch ex As Exception

            ' An error outside the per-file Try, such as a CG position at the last character while
            ' building the header, ends the whole run with a message; bRef is still restored
            ' below.
            MsgBox(ex.Message, MsgBoxStyle.Information, "Error")
        End Try

        bRef = bBuild
    End Sub

    ''' <summary>
    ''' Uses the same alignment as CG_Hunt, but for each aligned file and CG site it draws the trace
    ''' around the site with DrawPlot and saves it as a PNG in strDir. It then writes CG_Results.htm
    ''' there, an HTML table with one column per site and one row per aligned file, linking the
    ''' images. Text files are not opened here.
    ''' </summary>
    Private Sub CG_Hunt_web(ByVal CG() As Integer, ByVal strRef As String, ByVal strFiles() As String, ByVal strDir As String, ByVal withCpG As Boolean)
        Dim bCurCG As Boolean
        Dim bBuild As Boolean
        Dim iFile As Integer
        Dim iTemp, i As Integer
        Dim iLeft, iRight, iMiddle As Integer
        Dim iRefStart As Integer
        Dim iCount2 As Integer = 0
        bBuild = bRef
        bRef = True
        Try
            ' newCG(i) is the uppercased window around CG(i) and serves as both the column heading
            ' and part of the PNG name. Near the start it is the first 22 characters, near the end
            ' the last 23, and otherwise 22 characters with the site at offsets 10 and 11; for
            ' example, CG(i) 50 gives characters 40 to 61.
            Dim newCG(CG.GetUpperBound(0) - 1) As String
            For iFile = 0 To CG.GetUpperBound(0) - 1
                If CG(iFile) < 11 Then
                    newCG(iFile) = strRef.Substring(0, 22).ToUpper
                ElseIf CG(iFile) + 11 > strRef.Length - 1 Then
                    newCG(iFile) = strRef.Substring(strRef.Length - 23).ToUpper
                Else
                    newCG(iFile) = strRef.Substring(CG(iFile) - 10, 22).ToUpper
                End If
            Next
            Dim strDoc As String = "<HTML><HEAD><TITLE>" & _
            "CG in sequence " & _
            "</TITLE></HEAD><BODY>"
            strDoc = strDoc + "<TABLE WIDTH=90% BORDER=2" & _
                        " CELLPADDING=2 CELLSPACING=2><tr>"
            For i = 0 To newCG.GetUpperBound(0)
                strDoc = strDoc + "<td>CG image for " & newCG(i) & "</td>"
            Next
            strDoc = strDoc & "</tr>" + vbCrLf

            Dim adjustCut As Integer
            Dim fCount As Integer
            Dim strExtension As String
            Dim strFile As String
            Dim fileNamePNG, fileName As String
            Dim iNewRes As Result

            For Each strFile In strFiles
                strFile = strFile.ToLower
                If strFile.Substring(strFile.Length - 4).ToLower = ".rsd" Then
                    iTemp = OpenFile(strFile, True)
                    strExtension = ".rsd"
                ElseIf strFile.Substring(strFile.Length - 4).ToLower = ".abd" Then
                    iTemp = ABIOpen(strFile, True)
                    strExtension = ".abd"
                ElseIf strFile.Substring(strFile.Length - 4).ToLower = ".ab1" Then
                    If Not bRaw Then
                        iTemp = ABIOpen(strFile, True)
                    Else
                        iTemp = ABIRawOpen(strFile, True)
                    End If
                    strExtension = ".ab1"
                ElseIf strFile.Substring(strFile.Length - 4).ToLower = ".scf" Then
                    iTemp = SCFOpen(strFile, True)
                    strExtension = ".scf"
                End If
                Dim NumFiles As Integer = strFiles.GetUpperBound(0) + 1
                ' Progress counts only files whose reader returned 1, whereas CG_Hunt counts every
                ' file reached.
                If iTemp = 1 Then
                    fCount = fCount + 1
                    gCount = (fCount / NumFiles) * 100
                    fileName = strFile.Substring(strFile.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1)
                    iNewRes = Make_REF_Col(strRef, withCpG)
                    ' Files that fail to open or align add no row, so table rows do not correspond
                    ' one-to-one with strFiles.
                    If iNewRes.bAlign Then
                        strType = ""
                        iTemp = -1
                        Dim sRow As String = Nothing
                        Dim pBases As Point
                        Dim RefPlace(colRef.Count - 1) As Integer
                        For iLoop As Integer = 0 To colRef.Count - 1
                            pBases = colRef.Item(iLoop.ToString)
                            sRow = sRow & Chr(pBases.Y)
                            RefPlace(iLoop) = pBases.X
                        Next
                        ' A reverse trace's row is the reverse complement of the reference.
                        iRefStart = strRef.IndexOf(If(iNewRes.Reverse, DNA_Manip.Reverse_Comp(sRow.Replace(" ", "")), sRow.Replace(" ", "")))
                        strDoc = strDoc & "<tr>"
                        For i = 0 To newCG.GetUpperBound(0)
                            Dim tSTR As String
                            ' Unlike CG_Hunt, the end test is relative to the aligned row: the
                            ' site must lie more than 9 past iRefStart and less than sRow.Length -
                            ' 12 past it.
                            If CG(i) - iRefStart > 9 And CG(i) - iRefStart < sRow.Length - 12 Then
                                tSTR = strRef.Substring(CG(i) - 10, 22).ToUpper
                            Else
                                tSTR = "NoHere"
                            End If
                            If iNewRes.Reverse = True Then
                                tSTR = DNA_Manip.Reverse_Comp(tSTR)
                                iMiddle = sRow.ToUpper.IndexOf(tSTR.ToUpper)
                            Else
                                iMiddle = sRow.ToUpper.IndexOf(tSTR.ToUpper)
                            End If

                            If iMiddle > -1 And iMiddle < sRow.Length - 1 Then
                                ' This bounds check protects RefPlace. When it fails, iLeft 10 and
                                ' iRight 9 give a width of 1, which fails the > 99 test, so the
                                ' cell reports the sequence as not found.
                                If (iMiddle + 11) <= RefPlace.GetUpperBound(0) And (iMiddle + 11) > -1 Then
                                    iLeft = RefPlace(iMiddle + 11) + 120
                                    iRight = RefPlace(iMiddle + 11) - 120
                                    ' adjustCut and iCount2 are the trace X of window offsets 10
                                    ' and 11. They are passed to DrawPlot together with the window
                                    ' of 120 units on each side.
                                    adjustCut = RefPlace(iMiddle + 10)
                                    iCount2 = RefPlace(iMiddle + 11)
                                    bCurCG = True
                                    If iLeft > RefPlace(RefPlace.GetUpperBound(0)) Then
                                        iLeft = RefPlace(RefPlace.GetUpperBound(0))
                                        bCurCG = False
                                    End If
                                    If iRight < RefPlace(0) Then
                                        iRight = RefPlace(0)
                                        bCurCG = False
                                    End If
                                Else
                                    iLeft = 10
                                    iRight = 9
                                    bCurCG = False
                                End If
                                If iLeft - iRight > 99 And bCurCG Then
                                    ' The image name replaces the extension in the lowercased file
                                    ' name with an underscore, the window text and .png. The page
                                    ' links it by that bare name, so the link resolves only while
                                    ' the page and images share strDir.
                                    fileNamePNG = IO.Path.Combine(strDir, fileName.Replace(strExtension, "_" + newCG(i) + ".png"))
                                    Dim nBMP As System.Drawing.Bitmap = DrawPlot(iRight, iLeft, adjustCut, iCount2, iNewRes.Reverse)
                                    nBMP.Save(fileNamePNG)
                                    nBMP.Dispose()
                                    strDoc = strDoc & "<td><IMG SRC=" & _
                                    fileName.Replace(strExtension, "_" + newCG(i) + ".png") & _
                                    " ALIGN = Top><br> The file " & fileName & _
                                    " is in the " & iNewRes.Orientation & " orientation.</td>"
                                    iCount2 = iCount2 + 1
                                Else
                                    strDoc = strDoc & "<td> The sequence was not found in the trace file " & fileName & ".</td>"
                                End If
                            Else
                                strDoc = strDoc + "<td> The sequence was not found in the trace file " & fileName & ".</td>"
                            End If
                        Next
                        strDoc = strDoc + "</tr>" + vbCrLf
                    End If
                End If
            Next

            strDoc = strDoc + "</table></BODY></HTML>"
            ' The page is written only after every file has been processed and overwrites any
            ' earlier CG_Results.htm; an exception anywhere above skips writing it.
            Dim fileStr As New StreamWriter(IO.Path.Combine(strDir, "CG_Results.htm"), False)
            fileStr.Write(strDoc)
            fileStr.Close()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, "Whoops")
        End Try
        bRef = bBuild
    End Sub


    Private Sub miWord_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miWord.Click
        ' iWord is the word size every Homology in Make_REF_Col is built with, so a new value
        ' takes effect on the next alignment. On cancel or any error, iWord is left unchanged.
        Dim frm As New Input_Form("Enter the word size (6 to 15)", iWord.ToString, "Word size", 15, 6, Input_Form.Value_Type.tInteger)
        Try
            frm.ShowDialog()
            If frm.DialogResult = DialogResult.OK Then
                iWord = frm.ToInteger
            End If
        Catch ex As Exception
            MsgBox("You must enter an integer between 3 and 10.", MsgBoxStyle.Information, "Error")
        End Try
    End Sub
End Class
