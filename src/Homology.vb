''' <summary>
''' Aligns a query DNA string against a reference string and returns two equal-role strings in which
''' a space stands for a gap. Homolog fills a dynamic-programming grid with CreateMatrix, scoring
''' pairs with Score_Pair. It traces back from the best cell with Move_Back, then repeats on the
''' remaining suffixes and joins the pieces. FootPrint instead finds exact seed words, grows them
''' with Extend into Graph_Node segments, chains segments outward from the best one with a
''' shortest-distance search, and fills the stretches between chained segments with a nested
''' Homology's Homolog. Both methods work through shared instance fields (sequences, lengths, char
''' arrays, matrices, iMaxRQ, iScore) and leave their result in answerQ and answerR.
''' </summary>
Public Class Homology
    ''' <summary>
    ''' Matrix holds cumulative alignment scores and Similarity the per-pair scores; both are sized
    ''' (lRef+1, lQuery+1), so row and column 0 are gap borders, the first index walks the reference
    ''' and the second the query.
    ''' </summary>
    Private Matrix(,) As Integer
    Private Similarity(,) As Integer
    Private sRef, sRefCG, sQuery As String
    Private lQuery, lRef As Integer
    Private cRef(), cRRef(), cQuery() As Char
    ''' <summary>
    ''' iMaxRQ(0) is the zero-based reference index and iMaxRQ(1) the query index of the highest
    ''' cell CreateMatrix found; Move_Back starts at Matrix(iMaxRQ(0), iMaxRQ(1)), the cell just
    ''' before that best pair, and Homolog cuts both suffixes at these indices.
    ''' </summary>
    Private iMaxRQ(1) As Integer
    Private answerR, answerQ As String
    ''' <summary>
    ''' iGap is subtracted for every gap step in CreateMatrix and also sets its floor values; iWord
    ''' is the seed length FootPrint searches for and the minimum span of a segment it keeps.
    ''' </summary>
    Private iGap As Integer = 3
    Private iWord As Integer = 6
    ''' <summary>
    ''' Sum of query characters FootPrint copies from matched segments; Score divides it by lQuery.
    ''' </summary>
    Dim iScore As Integer
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Assigns the fields directly, so values outside the property setters' ranges (such as a gap
    ''' of 3) are kept as given.
    ''' </summary>
    Public Sub New(ByVal Word_size As Integer, ByVal Gap As Integer)
        iGap = Gap : iWord = Word_size
    End Sub
    ''' <summary>before new call to Homologue must be called</summary>
    Public Sub clear()
        ' FootPrint calls this on its nested instance before each Homolog so the previous gap
        ' alignment's strings, lengths and best-cell indices do not carry over.
        answerR = "" : answerQ = "" : sRef = "" : sQuery = "" : sRefCG = "" : lQuery = 0 : lRef = 0 : cRRef = New Char(0) {} : cQuery = New Char(0) {}
        iMaxRQ(0) = 0
        iMaxRQ(1) = 0
    End Sub
    Public Property Gap_Penalty() As Integer
        Get
            Return iGap
        End Get
        Set(ByVal Value As Integer)
            ' Clamped to 4–10: setting 2 stores 4 and setting 12 stores 10. Only this setter
            ' clamps; the field default and the two-argument constructor do not.
            If Value < 4 Then
                iGap = 4
            ElseIf Value > 10 Then
                iGap = 10
            Else
                iGap = Value
            End If
        End Set
    End Property
    Public Property Word_Size() As Integer
        Get
            Return iWord
        End Get
        Set(ByVal Value As Integer)
            ' Clamped to 2–10: setting 1 stores 2 and setting 20 stores 10.
            If Value < 2 Then
                iWord = 2
            ElseIf Value > 10 Then
                iWord = 10
            Else
                iWord = Value
            End If
        End Set
    End Property
    Public WriteOnly Property Base_Ref_Sequence() As String
        Set(ByVal Value As String)
            ' FootPrint takes the aligned reference characters from this text instead of from the
            ' reference when both have the same length, and reverse-complements it when reversing.
            sRefCG = Value
        End Set
    End Property
    Public ReadOnly Property Aligned_Ref_Seq() As String
        Get
            Return answerR
        End Get
    End Property
    Public ReadOnly Property Aligned_Query_Seq() As String
        Get
            Return answerQ
        End Get
    End Property
    Public ReadOnly Property Score() As Single
        Get
            ' VB's / divides as Double: iScore 45 with lQuery 50 gives 90. After clear, lQuery is
            ' 0 and the result is infinity or NaN rather than an exception; after a failed
            ' FootPrint the values 1 and 1000 give 0.1.
            Return CSng(iScore / lQuery * 100)
        End Get
    End Property
    ''' <summary>
    ''' Writes the gapped alignment to Aligned_Query_Seq and Aligned_Ref_Seq. Empty input throws;
    ''' when either input has one character both are returned unchanged and unaligned.
    ''' </summary>
    Public Sub Homolog(ByVal Query_Seq As String, ByVal Ref_Seq As String, ByVal Reverse_Ref As Boolean)
        Dim MissMatch, Match As Integer
        Dim sAnswer(1) As String
        sRef = Ref_Seq
        sQuery = Query_Seq
        lRef = sRef.Length
        lQuery = sQuery.Length
        cRef = sRef.ToCharArray
        cQuery = sQuery.ToCharArray
        ' Only cRef is reversed and complemented; sRef keeps the input order, and the fallback
        ' branches and the suffix loop below read their characters from sRef and sQuery.
        If Reverse_Ref Then
            Array.Reverse(cRef)
            SeqRev(True)
        End If
        ' Checked after the reversal, which never changes the lengths.
        If (lRef = 0) Or (lQuery = 0) Then Throw New Exception("No sequence for one of the inputs.") : Exit Sub
        If (lRef = 1) Or (lQuery = 1) Then
            answerQ = sQuery : answerR = sRef
        Else
            ' The extra row and column hold the gap borders CreateMatrix fills first.
            ReDim Similarity(lRef, lQuery)
            ReDim Matrix(lRef, lQuery)
            CreateMatrix()
            ' Element 0 is the query side and element 1 the reference side, both in forward order.
            sAnswer = Move_Back()
            answerQ = sAnswer(0)
            answerR = sAnswer(1)
            ' When the best cell is the first pair, Move_Back starts at the origin and emits
            ' nothing; its Nothing strings compare equal to "" in VB, so the raw inputs are
            ' returned with the shorter one padded by trailing spaces.
            If answerQ = "" Then
                answerQ = sQuery
                answerR = sRef
                If lRef > lQuery Then
                    answerQ = answerQ & Space(lRef - lQuery)
                ElseIf lRef < lQuery Then
                    answerR = answerR & Space(lQuery - lRef)
                End If
            ElseIf ((iMaxRQ(0) = 0) Or (iMaxRQ(1) = 0)) AndAlso ((Not answerQ.Replace(" ", "").Length = lQuery) Or (Not answerR.Replace(" ", "").Length = lRef)) Then
                answerQ = sQuery
                answerR = sRef
                If lRef > lQuery Then
                    answerQ = answerQ & Space(lRef - lQuery)
                ElseIf lRef < lQuery Then
                    answerR = answerR & Space(lQuery - lRef)
                End If
            End If
            ' Each pass cuts both strings at the best cell, realigns the suffixes and appends the
            ' result. With gap 3, ref "AC" and query "AC": the best cell is pair (1,1) scoring 20,
            ' the traceback gives "A"/"A", the suffixes "C"/"C" score 10 at pair (0,0), so they
            ' are appended unchanged and the answer is "AC"/"AC".
            While ((iMaxRQ(0) <> 0) AndAlso (iMaxRQ(1) <> 0))
                sQuery = sQuery.Substring(iMaxRQ(1))
                sRef = sRef.Substring(iMaxRQ(0))
                lRef = sRef.Length
                lQuery = sQuery.Length
                cRef = sRef.ToCharArray
                cQuery = sQuery.ToCharArray
                Match = 0
                MissMatch = 0
                ' The matrices keep their first, larger size; the suffixes are shorter, so they
                ' fit, and cells beyond the new lengths are never read.
                CreateMatrix()
                ' Best cell on a border: the remaining suffixes are appended as they are and the
                ' loop ends.
                If (iMaxRQ(0) = 0) Or (iMaxRQ(1) = 0) Then
                    answerQ = answerQ & sQuery
                    answerR = answerR & sRef
                Else
                    sAnswer = Move_Back()
                    answerQ = answerQ & sAnswer(0)
                    answerR = answerR & sAnswer(1)
                End If
                ' Match and MissMatch are zero at this point, so this exit fires exactly when the
                ' While condition would fail.
                If (iMaxRQ(0) = Match) Or (iMaxRQ(1) = MissMatch) Then Exit While
            End While
        End If
        ' Shrinks the grids so the (lRef+1)×(lQuery+1) arrays do not stay allocated between calls.
        ReDim Similarity(1, 1)
        ReDim Matrix(1, 1)
    End Sub
    ''' <summary>
    ''' Complements cQuery in place without reversing it: A↔T, C↔G and K↔M are swapped, and N, S, W
    ''' and any other character stay as they are because there is no Case Else, unlike Reverse_Comp.
    ''' </summary>
    Private Sub SeqRev()
        For A As Integer = 0 To cQuery.GetUpperBound(0)
            Select Case cQuery(A)
                Case "A"c
                    cQuery(A) = "T"c
                Case "C"c
                    cQuery(A) = "G"c
                Case "G"c
                    cQuery(A) = "C"c
                Case "T"c
                    cQuery(A) = "A"c
                Case "N"c
                Case "S"c
                Case "W"c
                Case "K"c
                    cQuery(A) = "M"c
                Case "M"c
                    cQuery(A) = "K"c
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Same complement for cRef; the Boolean only distinguishes this overload and its value is
    ''' never read. Callers reverse cRef first, so together the two steps give the reverse
    ''' complement.
    ''' </summary>
    Private Sub SeqRev(ByVal Other As Boolean)
        For A As Integer = 0 To cRef.GetUpperBound(0)
            Select Case cRef(A)
                Case "A"c
                    cRef(A) = "T"c
                Case "C"c
                    cRef(A) = "G"c
                Case "G"c
                    cRef(A) = "C"c
                Case "T"c
                    cRef(A) = "A"c
                Case " "c
                Case "N"c
                Case "S"c
                Case "W"c
                Case "K"c
                    cRef(A) = "M"c
                Case "M"c
                    cRef(A) = "K"c
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Fills Matrix row by row and records the highest cell in iMaxRQ. Each cell takes the best of
    ''' a diagonal step plus the pair score, or a step from either neighbour minus iGap.
    ''' </summary>
    Private Sub CreateMatrix()
        Dim iMax, I, iWay, iTemp, iTemp2 As Integer
        iMax = -1
        For I = 0 To lRef
            ' Border cost grows by iGap per position but is floored at -10×iGap; with gap 3, row
            ' 12 would be -36 and is stored as -30.
            Matrix(I, 0) = -1 * I * iGap
            Similarity(I, 0) = -1 * iGap
            If Matrix(I, 0) < (-1 * iGap * 10) Then Matrix(I, 0) = (-1 * iGap * 10)
        Next
        For I = 0 To lQuery
            Matrix(0, I) = -1 * I * iGap
            Similarity(0, I) = -1 * iGap
            If Matrix(0, I) < (-1 * iGap * 10) Then Matrix(0, I) = (-1 * iGap * 10)
        Next
        For A As Integer = 0 To lQuery - 1
            For B As Integer = 0 To lRef - 1
                ' The Char arguments are widened to single-character strings for Score_Pair.
                Similarity(B + 1, A + 1) = Score_Pair(cRef(B), cQuery(A))
                iWay = Matrix(B, A) + Similarity(B + 1, A + 1)
                iTemp2 = Matrix(B + 1, A) - iGap
                iTemp = Matrix(B, A + 1) - iGap
                ' Cell (B+1,A) is the same reference position one query step back; cell (B,A+1) is
                ' one reference step back.
                If iWay < iTemp2 Then iWay = iTemp2
                If iWay < iTemp Then iWay = iTemp
                ' Any value below -5×iGap drops to the floor -10×iGap; with gap 3, -16 becomes
                ' -30. Move_Back treats a neighbour at this floor as a valid step source.
                If iWay < (-1 * iGap * 5) Then iWay = (-1 * iGap * 10)
                Matrix(B + 1, A + 1) = iWay
                ' The strict comparison keeps the first maximum in scan order (query outer,
                ' reference inner). Score_Pair is never negative, so cell (1,1) is at least 0 and
                ' iMaxRQ is always set when both lengths are at least 1.
                If iMax < iWay Then
                    iMax = iWay
                    iMaxRQ(0) = B
                    iMaxRQ(1) = A
                End If
            Next
        Next
    End Sub
    ''' <summary>F = Ref, S = Query</summary>
    Private Function Score_Pair(ByVal F As String, ByVal S As String) As Integer
        ' Upper-casing makes lowercase bases score like capitals.
        F = F.ToUpper : S = S.ToUpper
        Select Case F
            Case "A"
                Select Case S
                    Case "A" : Return 10
                    Case "C" : Return 0
                    Case "G"
                    Case "T" : Return 0
                    Case "Y" : Return 0
                    Case "R" : Return 5
                    Case "W" : Return 5
                    Case "S" : Return 0
                    Case "K" : Return 0
                    Case "M" : Return 5
                    Case "N", "X" : Return 1
                    Case Else : Return 0
                End Select
            Case "C"
                Select Case S
                    Case "A" : Return 0
                    Case "C" : Return 10
                    Case "G" : Return 0
                    Case "T"
                    Case "Y" : Return 5
                    Case "R" : Return 0
                    Case "W" : Return 0
                    Case "S" : Return 5
                    Case "K" : Return 0
                    Case "M" : Return 5
                    Case "N", "X" : Return 1
                    Case Else : Return 0
                End Select
            Case "G"
                Select Case S
                    Case "A"
                    Case "C" : Return 0
                    Case "G" : Return 10
                    Case "T" : Return 0
                    Case "Y" : Return 0
                    Case "R" : Return 5
                    Case "W" : Return 0
                    Case "S" : Return 5
                    Case "K" : Return 5
                    Case "M" : Return 0
                    Case "N", "X" : Return 1
                    Case Else : Return 0
                End Select
            Case "T"
                Select Case S
                    Case "A" : Return 0
                    Case "C"
                    Case "G" : Return 0
                    Case "T" : Return 10
                    Case "Y" : Return 5
                    Case "R" : Return 0
                    Case "W" : Return 5
                    Case "S" : Return 0
                    Case "K" : Return 5
                    Case "M" : Return 0
                    Case "N", "X" : Return 1
                    Case Else : Return 0
                End Select
            Case "Y"
                Select Case S
                    Case "A" : Return 0
                    Case "C" : Return 5
                    Case "G" : Return 0
                    Case "T" : Return 0
                    Case "Y" : Return 0
                    Case Else : Return 0
                End Select
            Case "R"
                Select Case S
                    Case "A" : Return 0
                    Case "C" : Return 0
                    Case "G" : Return 0
                    Case "T" : Return 0
                    Case "R" : Return 0
                    Case Else : Return 0
                End Select
            Case "W"
                Select Case S
                    Case "A" : Return 0
                    Case "C" : Return 0
                    Case "G" : Return 0
                    Case "T" : Return 0
                    Case "W" : Return 5
                    Case Else : Return 0
                End Select
            Case "S"
                Select Case S
                    Case "A" : Return 0
                    Case "C" : Return 5
                    Case "G" : Return 5
                    Case "T" : Return 0
                    Case "S" : Return 5
                    Case Else : Return 0
                End Select
            Case "K"
                Select Case S
                    Case "A" : Return 0
                    Case "C" : Return 0
                    Case "G" : Return 5
                    Case "T" : Return 5
                    Case "K" : Return 5
                    Case Else : Return 0
                End Select
            Case "M"
                Select Case S
                    Case "A" : Return 5
                    Case "C" : Return 5
                    Case "G" : Return 0
                    Case "T" : Return 0
                    Case "M" : Return 5
                    Case Else : Return 0
                End Select
            Case Else : Return 0
        End Select
    End Function
    ''' <summary>
    ''' Walks Matrix from the cell at iMaxRQ back to the origin and builds the two gapped strings by
    ''' prepending, so they come out in forward order.
    ''' </summary>
    Private Function Move_Back() As String()
        Dim Temp(1) As String
        Dim A, B As Integer
        A = iMaxRQ(1)
        B = iMaxRQ(0)
        While (Not ((B = 0) And (A = 0)))
            ' On row or column 0 only one sequence has characters left, so each is placed opposite
            ' a space.
            If (B = 0) Then
                If (A = 0) Then
                Else
                    A -= 1
                    Temp(0) = cQuery(A) & Temp(0)
                    Temp(1) = " " & Temp(1)
                End If
            Else
                If (A = 0) Then
                    B -= 1
                    Temp(0) = " " & Temp(0)
                    Temp(1) = cRef(B) & Temp(1)
                Else
                    ' A cell minus its pair score that equals the diagonal predecessor means both
                    ' characters were consumed together.
                    If (Matrix(B, A) - Similarity(B, A)) = Matrix(B - 1, A - 1) Then
                        A -= 1 : B -= 1
                        If A = -1 Then A = 0
                        If B = -1 Then B = 0
                        Temp(0) = cQuery(A) & Temp(0)
                        Temp(1) = cRef(B) & Temp(1)
                    Else
                        ' A reference-only step is taken when the cell equals the previous
                        ' reference row minus iGap, or when that row is at the floor -10×iGap; the
                        ' query side gets a space.
                        If (Matrix(B, A) = (Matrix(B - 1, A) - iGap) Or ((Matrix(B - 1, A)) = (-1 * iGap * 10))) Then
                            B -= 1
                            If B = -1 Then B = 0
                            Temp(0) = " " & Temp(0)
                            Temp(1) = cRef(B) & Temp(1)
                        Else
                            ' The query-only step works the same way with the previous query
                            ' column.
                            If (Matrix(B, A) = (Matrix(B, A - 1) - iGap) Or ((Matrix(B, A - 1)) = (-1 * iGap * 10))) Then
                                A -= 1
                                If A = -1 Then A = 0
                                Temp(0) = cQuery(A) & Temp(0)
                                Temp(1) = " " & Temp(1)
                            Else
                                ' When no predecessor fits, as with cells lowered to the floor,
                                ' the walk steps along whichever index is larger.
                                If B > A Then
                                    B -= 1
                                    If B = -1 Then B = 0
                                    Temp(0) = " " & Temp(0)
                                    Temp(1) = cRef(B) & Temp(1)
                                Else
                                    A -= 1
                                    If A = -1 Then A = 0
                                    Temp(0) = cQuery(A) & Temp(0)
                                    Temp(1) = " " & Temp(1)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End While
        ' Starting at the origin leaves both elements Nothing.
        Return Temp
    End Function
    ''' <summary>
    ''' Finds exact seed words, extends them into segments, chains the segments into one path, and
    ''' aligns the text between chained segments. Any exception leaves empty answers and sets Score
    ''' to 0.1.
    ''' </summary>
    Public Sub FootPrint(ByVal Query_Seq As String, ByVal Ref_Seq As String, ByVal Reverse_Query As Boolean)
        Dim Match, KeyNode, Best_Node, I, J As Integer
        Dim bFound As Boolean
        Dim strTree As String
        Dim DNode, CNode As Graph_Node
        Dim A, RefString, QueryString, QueryGap, RefGap, QueryAligned, RefAligned, Temp As String
        Dim iArry(,) As Integer
        Dim LastNode(,), BestNode() As Integer
        Dim RangeAnswer As String()
        Dim SaveBest As Integer
        Dim iRef(,) As Integer
        Dim iCount As Integer
        Dim RangeKey(,) As Integer
        Dim cCol As New Collection
        Dim sHomols As Homology
        Match = 0
        ' Column 0 of iArry stays all zeros; columns 1 onward hold the query start/end and
        ' reference start/end of each kept segment.
        ReDim iArry(3, 0) : ReDim LastNode(1, 1) : bFound = False
        Try
            iScore = 0
            sRef = Ref_Seq : sQuery = Query_Seq : lRef = sRef.Length : lQuery = sQuery.Length : cRef = sRef.ToCharArray
            cQuery = sQuery.ToCharArray
            ' Despite its name this reverse-complements the reference (cRef, sRef and sRefCG), not
            ' the query; the finished alignment is flipped back at the end.
            If Reverse_Query Then
                Array.Reverse(cRef)
                SeqRev(True)
                sRef = New String(cRef)
                If sRefCG IsNot Nothing Then sRefCG = Reverse_Comp(sRefCG)
            End If
            ' Anchor nodes with keys 0 (origin) and 1 (ends of both sequences). Each key equals
            ' the collection count before adding, and its string form is the Collection key used
            ' for every lookup below.
            DNode = New Graph_Node(0, 0, 0, 0)
            DNode.Key = cCol.Count()
            cCol.Add(DNode, DNode.Key.ToString, Nothing, Nothing)
            DNode = New Graph_Node(lRef, lRef, lQuery, lQuery)
            DNode.Key = cCol.Count()
            cCol.Add(DNode, DNode.Key.ToString, Nothing, Nothing)

            ' Every query word of iWord characters is tried; a query shorter than iWord yields no
            ' seeds.
            For Match = 0 To (sQuery.Length - iWord)
                A = sQuery.Substring(Match, iWord)
                KeyNode = 0
                KeyNode = sRef.IndexOf(A, KeyNode)
                While (KeyNode <> -1)
                    ' A hit on the same diagonal (query minus reference position) inside an
                    ' existing segment is skipped. For a segment at query 10–30, ref 50–70, a hit
                    ' at query 12, ref 52 has the same offset −40 and lies inside, so it is not
                    ' extended again.
                    For J = iArry.GetUpperBound(1) To 1 Step -1
                        If (Match >= iArry(0, J) And Match <= iArry(1, J)) Then
                            If (KeyNode >= iArry(2, J) And KeyNode <= iArry(3, J)) Then
                                If (Match - KeyNode) = (iArry(0, J) - iArry(2, J)) Then
                                    bFound = True : Exit For
                                End If
                            End If
                        End If
                    Next
                    If (Not bFound) Then
                        CNode = Extend(Match, sRef.IndexOf(A, KeyNode))
                        ' Only segments with Length above 7 become nodes and are recorded in
                        ' iArry.
                        If CNode.Length > 7 Then
                            I = iArry.GetUpperBound(1) + 1
                            ReDim Preserve iArry(3, I)
                            With CNode
                                iArry(0, I) = .Query_Start : iArry(1, I) = .Query_end : iArry(2, I) = .Ref_Start : iArry(3, I) = .Ref_End
                            End With
                            CNode.Key = cCol.Count
                            cCol.Add(CNode, CNode.Key.ToString, Nothing, Nothing)
                        End If
                    Else
                        bFound = False
                    End If
                    ' The search resumes one past this hit, so every occurrence in the reference
                    ' is tried.
                    KeyNode = sRef.IndexOf(A, KeyNode + 1)
                End While
            Next
            ' The longest node wins; ties are collected in LastNode with their Off_set.
            SaveBest = -1
            For Each CNode In cCol
                If SaveBest < CNode.Length Then
                    SaveBest = CNode.Length
                    I = 1 : ReDim LastNode(1, 0) : LastNode(0, 0) = CNode.Key() : LastNode(1, 0) = CNode.Off_set
                ElseIf SaveBest = CNode.Length Then
                    ReDim Preserve LastNode(1, I) : LastNode(0, I) = CNode.Key() : LastNode(1, I) = CNode.Off_set
                    I += 1
                End If
            Next
            ' With several tied nodes, each is scored by the total Length of all nodes sharing its
            ' Off_set, and the first with the greatest total wins. With offsets 5 and 9 whose node
            ' totals are 35 and 28, the node with offset 5 is chosen.
            If I = 1 Then
                Best_Node = LastNode(0, 0)
            Else
                For Match = 0 To LastNode.GetUpperBound(1)
                    SaveBest = 0
                    For Each CNode In cCol
                        If CNode.Off_set = LastNode(1, Match) Then SaveBest += CNode.Length
                    Next
                    LastNode(1, Match) = SaveBest
                Next
                SaveBest = 0
                For Match = 0 To LastNode.GetUpperBound(1)
                    If LastNode(1, Match) > SaveBest Then
                        SaveBest = LastNode(1, Match)
                        Best_Node = LastNode(0, Match)
                    End If
                Next
            End If
            ' The forward pass runs a shortest-distance search from the best node toward segments
            ' that end later in both sequences.
            DNode = cCol(Best_Node.ToString)
            DNode.Distance = 0
            strTree = ":"
            ' --------------------Begin Dijkstra-----------------------
            Dim bDone As Boolean = True
            Do
                bDone = True
                KeyNode = DNode.Key
                For Each CNode In cCol 'CNode is the node Being changed DNode is the newly added.
                    ' Only nodes ending beyond the current node in both sequences are relaxed; all
                    ' others are marked IsInTree, which removes them from later relaxation and
                    ' selection.
                    If CNode.Ref_End > DNode.Ref_End And CNode.Query_end > DNode.Query_end And Not CNode.IsInTree Then
                        Match = DNode.Distance_Node_Node2(CNode)
                        If CNode.Distance > Match + DNode.Distance Then
                            CNode.Distance = Match + DNode.Distance
                            CNode.Previous_Node = DNode.Key
                            bDone = False
                        End If
                    Else
                        CNode.IsInTree = True
                    End If
                Next
                ' 100000000 is an upper bound for the search; the next node is the unvisited one
                ' with the smallest Distance.
                Match = 100000000
                For Each CNode In cCol
                    If Not CNode.IsInTree Then
                        If CNode.Distance < Match Then
                            Match = CNode.Distance
                            DNode.Next_Node = CNode.Key
                        End If
                    End If
                Next

                ' strTree records visited keys in order as ":key:" entries; the IndexOf check
                ' keeps each key once.
                If strTree.IndexOf(":" & DNode.Key.ToString & ":") = -1 Then
                    strTree &= ":" & DNode.Key.ToString & ":"
                End If
                ' When no unvisited node is left, Next_Node is -1 and the walk moves to the origin
                ' anchor, key 0.
                If DNode.Next_Node = -1 Then DNode.Next_Node = 0
                DNode = cCol(DNode.Next_Node.ToString)
                DNode.IsInTree = True
                DNode.Previous_Node = KeyNode
                If strTree.IndexOf(":" & DNode.Key.ToString & ":") = -1 Then strTree &= ":" & DNode.Key.ToString & ":"
            Loop Until bDone
            ' Flags are cleared so the backward pass can revisit nodes the forward pass excluded.
            For Each CNode In cCol
                CNode.IsInTree = False
            Next
            DNode = cCol(Best_Node.ToString)
            DNode.IsInTree = True
            ' The backward pass mirrors the forward one: it relaxes nodes starting strictly before
            ' the current node using Distance_Node2_Node, links them by Next_Node, and prepends
            ' their keys so strTree stays in sequence order.
            Do
                KeyNode = DNode.Key : bDone = True

                For Each CNode In cCol
                    If CNode.Ref_Start < DNode.Ref_Start And CNode.Query_Start < DNode.Query_Start And Not CNode.IsInTree Then
                        Match = DNode.Distance_Node2_Node(CNode)
                        If CNode.Distance > Match + DNode.Distance Then
                            CNode.Distance = Match + DNode.Distance
                            CNode.Next_Node = DNode.Key
                            bDone = False
                        End If
                    Else
                        CNode.IsInTree = True
                    End If
                Next
                ' The nearest node is chosen and prepended only when this pass relaxed something.
                If Not bDone Then
                    Match = 100000000
                    For Each CNode In cCol
                        If Not CNode.IsInTree Then
                            If CNode.Distance < Match Then
                                Match = CNode.Distance
                                DNode.Previous_Node = CNode.Key
                            End If
                        End If
                    Next
                    If strTree.IndexOf(":" & DNode.Key.ToString & ":") = -1 Then strTree = ":" & DNode.Key.ToString & ":" & strTree
                    DNode = cCol(DNode.Previous_Node.ToString)
                    DNode.IsInTree = True
                    DNode.Next_Node = KeyNode
                    If strTree.IndexOf(":" & DNode.Key.ToString & ":") = -1 Then strTree = ":" & DNode.Key.ToString & ":" & strTree
                End If
            Loop Until bDone
            ' Adjacent entries produce "::", which is collapsed. A trailing origin entry and the
            ' trailing colon are removed, so ":3::1::0:" becomes ":3:1", which splits into "",
            ' "3", "1".
            strTree = strTree.Replace(":::", ":")
            strTree = strTree.Replace("::", ":")
            If strTree.IndexOf(":0:") = strTree.Length - 3 Then strTree = strTree.Replace(":0:", "")
            If strTree.Substring(strTree.Length - 1) = ":" Then strTree = strTree.Substring(0, strTree.Length - 1)
            RangeAnswer = strTree.Split(":"c)

            ' An empty chain gives empty answers.
            If strTree = "" Then
                answerQ = "" : answerR = "" : Exit Sub
            Else
                ' Each pass walks adjacent keys from the end and removes the earlier key when
                ' In_Me reports true for the later node against it, or when the earlier node ends
                ' at 0 in both sequences. Removal replaces ":k:" with ":", so neighbours stay
                ' separated. The passes stop when one removes nothing, so BestNode matches the
                ' final strTree.
                Do
                    Temp = ""
                    RangeAnswer = strTree.Split(":"c)
                    ReDim BestNode(RangeAnswer.GetUpperBound(0) - 1)
                    For SaveBest = 1 To RangeAnswer.GetUpperBound(0)
                        BestNode(SaveBest - 1) = CInt(RangeAnswer(SaveBest))
                    Next
                    SaveBest = BestNode.GetUpperBound(0)
                    While (SaveBest >= 1)
                        DNode = cCol(BestNode(SaveBest - 1).ToString) : CNode = cCol(BestNode(SaveBest).ToString)
                        If CNode.In_Me(DNode) Then
                            Temp = ":" & BestNode(SaveBest - 1).ToString & ":"
                            strTree = strTree.Replace(":" & BestNode(SaveBest - 1).ToString & ":", ":")
                        ElseIf DNode.Ref_End = 0 And DNode.Query_end = 0 Then
                            Temp = ":" & BestNode(SaveBest - 1).ToString & ":"
                            strTree = strTree.Replace(":" & BestNode(SaveBest - 1).ToString & ":", ":")
                        End If
                        SaveBest -= 1
                    End While
                Loop Until Temp = ""
                ' Column 0 of RangeKey stays zero as an empty leading segment; columns 1 onward
                ' hold chain nodes in order, with rows for query start, query end, reference start
                ' and reference end.
                ReDim RangeKey(3, BestNode.GetUpperBound(0) + 1)

                For SaveBest = 0 To BestNode.GetUpperBound(0)
                    DNode = cCol(BestNode(SaveBest).ToString)
                    RangeKey(0, SaveBest + 1) = DNode.Query_Start
                    RangeKey(1, SaveBest + 1) = DNode.Query_end
                    RangeKey(2, SaveBest + 1) = DNode.Ref_Start
                    RangeKey(3, SaveBest + 1) = DNode.Ref_End
                Next
                For SaveBest = 1 To RangeKey.GetUpperBound(1)
                    If ((RangeKey(1, SaveBest - 1) >= RangeKey(0, SaveBest)) And (RangeKey(3, SaveBest - 1) >= RangeKey(2, SaveBest))) Then
                        ' A following segment that starts at 0 in both sequences leaves the
                        ' previous one unchanged.
                        If RangeKey(0, SaveBest) = 0 And RangeKey(2, SaveBest) = 0 Then
                            'No change no worry
                        ElseIf (RangeKey(1, SaveBest - 1) - RangeKey(0, SaveBest)) < (RangeKey(3, SaveBest - 1) - RangeKey(2, SaveBest)) Then
                            I = RangeKey(3, SaveBest - 1) - RangeKey(2, SaveBest) + 1
                            RangeKey(1, SaveBest - 1) = RangeKey(1, SaveBest - 1) - I
                            RangeKey(3, SaveBest - 1) = RangeKey(3, SaveBest - 1) - I
                        Else
                            I = RangeKey(1, SaveBest - 1) - RangeKey(0, SaveBest) + 1
                            RangeKey(1, SaveBest - 1) = RangeKey(1, SaveBest - 1) - I
                            RangeKey(3, SaveBest - 1) = RangeKey(3, SaveBest - 1) - I
                        End If
                    ElseIf (RangeKey(1, SaveBest - 1) >= RangeKey(0, SaveBest)) Then
                        I = RangeKey(1, SaveBest - 1) - RangeKey(0, SaveBest) + 1
                        RangeKey(1, SaveBest - 1) = RangeKey(1, SaveBest - 1) - I
                        RangeKey(3, SaveBest - 1) = RangeKey(3, SaveBest - 1) - I
                    ElseIf (RangeKey(3, SaveBest - 1) >= RangeKey(2, SaveBest)) Then
                        I = RangeKey(3, SaveBest - 1) - RangeKey(2, SaveBest) + 1
                        RangeKey(1, SaveBest - 1) = RangeKey(1, SaveBest - 1) - I
                        RangeKey(3, SaveBest - 1) = RangeKey(3, SaveBest - 1) - I
                    End If
                Next
                'Create new Range using at least a min word size.
                ReDim iRef(3, 0)
                ' Only segments whose query span is at least iWord are kept, with ends made
                ' exclusive by adding 1. iRef column 0 stays zero, so the first output pass copies
                ' nothing and emits the unmatched prefix as a gap.
                For SaveBest = 0 To RangeKey.GetUpperBound(1)
                    If (RangeKey(1, SaveBest) - RangeKey(0, SaveBest)) >= iWord Then
                        iCount += 1
                        ReDim Preserve iRef(3, iCount)
                        iRef(0, iCount) = RangeKey(0, SaveBest)
                        iRef(1, iCount) = RangeKey(1, SaveBest) + 1
                        iRef(2, iCount) = RangeKey(2, SaveBest)
                        iRef(3, iCount) = RangeKey(3, SaveBest) + 1
                    Else
                        bDone = False
                    End If
                Next
                For SaveBest = 0 To iRef.GetUpperBound(1)
                    ' A start of -1 in either sequence is moved to 0 and the other start advanced
                    ' by one, which keeps the pair on its diagonal.
                    If iRef(0, SaveBest) = -1 Then
                        iRef(0, SaveBest) = 0
                        iRef(2, SaveBest) = iRef(2, SaveBest) + 1
                    End If
                    If iRef(2, SaveBest) = -1 Then
                        iRef(0, SaveBest) = iRef(0, SaveBest) + 1
                        iRef(2, SaveBest) = 0
                    End If
                Next
                RangeKey = iRef
                sHomols = New Homology
                ' Nothing compares equal to "" in VB, so an unset sRefCG also selects sRef.
                If sRefCG = "" Then
                    Temp = sRef
                ElseIf sRefCG.Length = sRef.Length Then
                    Temp = sRefCG
                Else
                    Temp = sRef
                End If
                For SaveBest = 0 To RangeKey.GetUpperBound(1)
                    ' An exception in one segment skips only that segment; the loop goes on with
                    ' the next.
                    Try
                        ' The sum reduces to the segment's end; an end past the string takes
                        ' everything from the start onward.
                        If (RangeKey(0, SaveBest) + (RangeKey(1, SaveBest) - RangeKey(0, SaveBest))) > sQuery.Length Then
                            QueryString = sQuery.Substring(RangeKey(0, SaveBest))
                            ' Only characters copied from segments count toward iScore, not gap
                            ' text.
                            iScore += QueryString.Length
                        Else
                            QueryString = sQuery.Substring(RangeKey(0, SaveBest), RangeKey(1, SaveBest) - RangeKey(0, SaveBest))
                            iScore += QueryString.Length
                        End If
                        If (RangeKey(2, SaveBest) + (RangeKey(3, SaveBest) - RangeKey(2, SaveBest))) > sRef.Length Then
                            RefString = Temp.Substring(RangeKey(2, SaveBest))
                        Else
                            RefString = Temp.Substring(RangeKey(2, SaveBest), RangeKey(3, SaveBest) - RangeKey(2, SaveBest))
                        End If
                        ' The gap is the text between this segment's end and the next one's start;
                        ' after the last segment it is the tail of each sequence.
                        If SaveBest <> RangeKey.GetUpperBound(1) Then
                            If RangeKey(1, SaveBest) < RangeKey(0, SaveBest + 1) Then
                                QueryGap = sQuery.Substring(RangeKey(1, SaveBest), RangeKey(0, SaveBest + 1) - RangeKey(1, SaveBest))
                            End If
                            If RangeKey(3, SaveBest) < RangeKey(2, SaveBest + 1) Then
                                RefGap = Temp.Substring(RangeKey(3, SaveBest), RangeKey(2, SaveBest + 1) - RangeKey(3, SaveBest))
                            End If
                        Else
                            If RangeKey(1, SaveBest) < sQuery.Length Then
                                QueryGap = sQuery.Substring(RangeKey(1, SaveBest))
                            End If
                            If RangeKey(3, SaveBest) < sRef.Length Then
                                RefGap = Temp.Substring(RangeKey(3, SaveBest))
                            End If
                        End If
                        ' When only one side has gap text, the other is padded with spaces. When
                        ' both have non-blank text, a nested Homolog aligns it, trailing spaces
                        ' are trimmed, and the shorter result is padded so both sides keep equal
                        ' lengths.
                        If QueryGap = "" And RefGap <> "" Then
                            QueryGap = Space(RefGap.Length)
                        ElseIf QueryGap <> "" And RefGap = "" Then
                            RefGap = Space(QueryGap.Length)
                        ElseIf Not (QueryGap = "" Or RefGap = "") Then
                            If Not (QueryGap.Trim = "" Or RefGap.Trim = "") Then
                                sHomols.clear()
                                sHomols.Homolog(QueryGap.Trim, RefGap.Trim, False)
                                QueryGap = sHomols.Aligned_Query_Seq.TrimEnd()
                                RefGap = sHomols.Aligned_Ref_Seq.TrimEnd()
                                If QueryGap.Length <> RefGap.Length Then
                                    If QueryGap.Length > RefGap.Length Then
                                        RefGap = RefGap & Space(QueryGap.Length - RefGap.Length)
                                    Else
                                        QueryGap = QueryGap & Space(RefGap.Length - QueryGap.Length)
                                    End If
                                End If
                            End If
                        End If
                        QueryAligned &= QueryString & QueryGap
                        RefAligned &= RefString & RefGap
                        ' The gap variables live across iterations, so they are reset before the
                        ' next segment.
                        RefGap = "" : QueryGap = ""
                    Catch ex As Exception

                    End Try
                Next
                answerQ = QueryAligned
                answerR = RefAligned
                ' The strings are padded to equal length, then reverse-complemented, which for A,
                ' C, G, T and spaces returns the reference to its input orientation and turns the
                ' query into its reverse complement.
                If Reverse_Query Then
                    If RefAligned.Length > QueryAligned.Length Then
                        QueryAligned &= Space(RefAligned.Length - QueryAligned.Length)
                    ElseIf RefAligned.Length < QueryAligned.Length Then
                        RefAligned &= Space(QueryAligned.Length - RefAligned.Length)
                    End If
                    If String.IsNullOrEmpty(QueryAligned) Or String.IsNullOrEmpty(RefAligned) Then
                        answerQ = QueryAligned : answerR = RefAligned : Exit Sub
                    End If
                    answerQ = Reverse_Comp(QueryAligned)
                    answerR = Reverse_Comp(RefAligned)
                Else
                    answerQ = QueryAligned
                    answerR = RefAligned
                End If
            End If
        Catch ex As Exception
            ' Failure leaves empty answers, and these values make Score report 1/1000×100 = 0.1.
            answerQ = "" : answerR = "" : lQuery = 1000 : iScore = 1
        End Try
    End Sub
    ''' <summary>
    ''' Grows a seed of iWord matching characters at query Qstart, reference Rstart, first backward
    ''' and then forward, one identical pair at a time.
    ''' </summary>
    Private Function Extend(ByVal Qstart As Integer, ByVal Rstart As Integer) As Graph_Node
        Dim ExtendF, ExtendG, RefStart, RefStart2, Temp As Integer
        Dim Weiter As Boolean
        RefStart = Rstart + iWord 'I put RefStart2 here because I wanted the forward shift not the backward one
        RefStart2 = Rstart
        ' Backward growth happens only when neither seed start is 0.
        If (Qstart <> 0) And (Rstart <> 0) Then
            For ExtendG = Qstart - 1 To 0 Step -1
                RefStart2 -= 1
                ' Running off the reference start leaves RefStart2 at -1.
                If (RefStart2 < 0) Then
                    Weiter = True
                    Exit For
                End If
                ' Only a score of 10 (identical A, C, G or T) counts as a match.
                If (Score_Pair(cQuery(ExtendG), cRef(RefStart2)) = 10) Then
                    Temp -= 1
                Else
                    Temp += 1
                End If
                ' The first mismatch stops growth and undoes that step. If the seed is at query 2,
                ' ref 5, query[1] matches ref[4] and query[0] does not match ref[3], growth stops
                ' at query 1, ref 4.
                If Temp = 1 Then
                    ExtendG += 1
                    RefStart2 += 1
                    Weiter = True
                    Exit For
                ElseIf Temp = -1 Then
                    Temp = 0
                End If
            Next
            ' Reaching query index 0 with every pair matching ends the For with ExtendG at -1, so
            ' adding 1 gives 0.
            If Not Weiter Then
                Weiter = True
                ExtendG += 1
            End If
        Else
            ExtendG = Qstart
            RefStart2 = Rstart
        End If
        Temp = 0
        ' Forward growth starts just after the seed. A mismatch reverts ExtendF and RefStart to
        ' the last matching pair. If the reference runs out first, ExtendF is the first query
        ' index not compared; if the query runs out, the finished For leaves ExtendF one past its
        ' last index.
        For ExtendF = (Qstart + iWord) To cQuery.GetUpperBound(0)
            If (RefStart > cRef.GetUpperBound(0)) Then Weiter = False : Exit For
            If (Score_Pair(cQuery(ExtendF), cRef(RefStart)) = 10) Then
                Temp -= 1
            Else
                Temp += 1
            End If
            If Temp = 1 Then
                ExtendF -= 1
                RefStart -= 1
                Weiter = False
                Exit For
            ElseIf Temp = -1 Then
                Temp = 0
            End If
            RefStart += 1
        Next
        If Weiter Then Weiter = False
        ' The node is built from the backward and forward bounds found above.
        Return New Graph_Node(RefStart2, RefStart, ExtendG, ExtendF)
    End Function
    ''' <summary>
    ''' Swaps A↔T, C↔G and K↔M, keeps spaces, N, S and W, maps any other character (lowercase
    ''' included) to N, then reverses. "ACGx" becomes "TGCN" and then "NCGT".
    ''' </summary>
    Public Function Reverse_Comp(ByVal Forward_Sequence As String) As String
        Dim A As Integer
        Dim Temp As Char() = Forward_Sequence.ToCharArray
        For A = 0 To Temp.GetUpperBound(0)
            Select Case Temp(A)
                Case "A"c
                    Temp(A) = "T"c
                Case "C"c
                    Temp(A) = "G"c
                Case "G"c
                    Temp(A) = "C"c
                Case "T"c
                    Temp(A) = "A"c
                Case " "c
                Case "N"c
                Case "S"c
                Case "W"c
                Case "K"c
                    Temp(A) = "M"c
                Case "M"c
                    Temp(A) = "K"c
                Case Else
                    Temp(A) = "N"c
            End Select
        Next
        Array.Reverse(Temp)
        Return New String(Temp)
    End Function
End Class
