''' <summary>
''' Holds one matching fragment as its start and end on the reference and on the query. Key,
''' IsInTree, Distance and the node links are filled in by the code that builds the graph.
''' </summary>
Public Class Graph_Node

    'This one defines an endpoint of a line in the KNN-graph


    Private InTree As Boolean
    Private rStart, rEnd, rNext, qStart, qEnd, qNext As Integer
    Private iKey, ilength As Integer
    Private iOffset, iNext_Node As Integer, iPrevious_Node As Integer
    Private iDistance As Integer

    Public Sub New(ByVal Ref_Start As Integer, ByVal Ref_End As Integer, ByVal Query_Start As Integer, ByVal Query_End As Integer)
        'New node based on a Matching_Fragment class

        rStart = Ref_Start
        rEnd = Ref_End
        qStart = Query_Start
        qEnd = Query_End
        ' Length is taken from the reference span only, so a fragment whose query span differs
        ' keeps its reference length.
        ilength = rEnd - rStart
        ' The offset is the diagonal the fragment lies on. For example, reference 120 and query
        ' 100 give 20, and two fragments on the same diagonal share this value.
        iOffset = rStart - qStart
        iDistance = 1000000000
        iNext_Node = 0
        iPrevious_Node = 0
    End Sub
    Public ReadOnly Property Query_points() As Integer()
        Get
            Dim Temp(3) As Integer, TempLength As Integer, TempLength2 As Integer
            If (qNext > qEnd) Then
                TempLength = qEnd - qStart
            Else
                TempLength = qNext - qStart
            End If
            If (rNext > rEnd) Then
                TempLength2 = rEnd - rStart
            Else
                TempLength2 = rNext - rStart
            End If
            ' The smaller of the two spans, capped at the next node, is kept so the first pair
            ' does not run past the next node on either sequence.
            If TempLength2 > TempLength Then
                Temp(0) = qStart
                Temp(1) = qStart + TempLength
                Temp(2) = Temp(1) + 1
                Temp(3) = qNext - 1
            Else
                Temp(0) = qStart
                Temp(1) = qStart + TempLength2
                Temp(2) = Temp(1) + 1
                Temp(3) = qNext - 1
            End If
            Return Temp
        End Get
    End Property
    Public ReadOnly Property Ref_points() As Integer()
        Get
            Dim Temp(3) As Integer, TempLength As Integer, TempLength2 As Integer
            If (qNext > qEnd) Then
                TempLength = qEnd - qStart
            Else
                TempLength = qNext - qStart
            End If
            If (rNext > rEnd) Then
                TempLength2 = rEnd - rStart
            Else
                TempLength2 = rNext - rStart
            End If
            If TempLength2 > TempLength Then
                Temp(0) = rStart
                Temp(1) = rStart + TempLength
                Temp(2) = Temp(1) + 1
                Temp(3) = rNext - 1
            Else
                Temp(0) = rStart
                Temp(1) = rStart + TempLength2
                Temp(2) = Temp(1) + 1
                Temp(3) = rNext - 1
            End If
            Return Temp
        End Get
    End Property

    ReadOnly Property Off_set() As Integer
        Get
            Return iOffset
        End Get
    End Property
    ReadOnly Property Ref_Start() As Integer
        Get
            Return rStart
        End Get
    End Property
    ReadOnly Property Ref_End() As Integer
        Get
            Return rEnd
        End Get
    End Property
    ReadOnly Property Query_Start() As Integer
        Get
            Return qStart
        End Get
    End Property
    ReadOnly Property Query_end() As Integer
        Get
            Return qEnd
        End Get
    End Property
    ReadOnly Property Length() As Integer
        Get
            Return ilength
        End Get
    End Property

    WriteOnly Property Next_Query() As Integer
        Set(ByVal value As Integer)
            qNext = value
        End Set

    End Property
    WriteOnly Property Next_Ref() As Integer
        Set(ByVal value As Integer)
            rNext = value
        End Set
    End Property
    Property Distance() As Integer
        Get
            Return iDistance
        End Get
        Set(ByVal value As Integer)
            iDistance = value
        End Set
    End Property
    Property Key() As Integer
        Get
            Return iKey
        End Get
        Set(ByVal value As Integer)
            iKey = value
        End Set
    End Property
    Property IsInTree() As Boolean
        Get
            Return InTree
        End Get
        Set(ByVal value As Boolean)
            InTree = value
        End Set
    End Property
    Property Previous_Node() As Integer
        Get
            Return iPrevious_Node
        End Get
        Set(ByVal value As Integer)
            iPrevious_Node = value
        End Set
    End Property
    Property Next_Node() As Integer
        Get
            Return iNext_Node
        End Get
        Set(ByVal value As Integer)
            iNext_Node = value
        End Set
    End Property
    Public Function In_Me(ByVal Node2 As Graph_Node) As Boolean
        'This says if Node2 is in the span of Me.
        If (Node2.Query_Start + 1) >= qStart And Node2.Query_end <= qEnd Then
            Return True
        ElseIf (Node2.Ref_Start + 1) >= rStart And Node2.Ref_End <= rEnd Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' This is the cost of going from Me to Node2, where Node2 is expected to come after Me.
    ''' </summary>
    Public Function Distance_Node_Node2(ByVal Node2 As Graph_Node) As Integer
        'This function calculates the distance between me and Node2

        Dim TempInt As Integer
        ' Overlap on both sequences is added up like a gap. Reference end 100 against start 90 and
        ' query end 50 against start 45 gives 10 + 5 = 15, and 30 after the fixed 15 is added.
        If rEnd > Node2.Ref_Start And qEnd > Node2.Query_Start Then
            'this means that this distance vector is good in the new node.
            TempInt = qEnd - Node2.Query_Start + (rEnd - Node2.Ref_Start)
        ElseIf rEnd > Node2.Ref_Start Then
            'This means that on the ref node one cannot simply put the next node.
            TempInt = iOffset - Node2.Off_set
        ElseIf qEnd > Node2.Query_Start Then

            'This means that on the ref node one cannot simply put the next node.
            TempInt = Node2.Off_set - iOffset
        Else
            ' A plain gap on both sequences. Ends at 100 and 50 with starts at 110 and 55 give 10
            ' + 5 = 15, which returns 30.
            TempInt = Node2.Query_Start - qEnd + (Node2.Ref_Start - rEnd)
        End If
        Node2 = Nothing
        ' Every result carries the same fixed 15, so touching fragments never cost nothing.
        Return TempInt + 15
    End Function
    ''' <summary>
    ''' This is the mirror of Distance_Node_Node2 with Node2 before Me, so both give the same result
    ''' for the same pair in swapped roles.
    ''' </summary>
    Public Function Distance_Node2_Node(ByVal Node2 As Graph_Node) As Integer
        'This function calculates the distance between me and Node2

        Dim TempInt As Integer
        If Node2.Ref_End > rStart And Node2.Query_end > qStart Then
            'this means that this distance vector is good in the new node.
            TempInt = Node2.Query_end - qStart + (Node2.Ref_End - rStart)
        ElseIf Node2.Ref_End > rStart Then
            'This means that on the ref node one cannot simply put the next node.
            TempInt = Node2.Off_set - iOffset
        ElseIf Node2.Query_end > qStart Then
            'This means that on the ref node one cannot simply put the next node.
            TempInt = iOffset - Node2.Off_set
        Else
            TempInt = qStart - Node2.Query_end + (rStart - Node2.Ref_End)
        End If
        Node2 = Nothing
        Return TempInt + 15
    End Function


End Class
