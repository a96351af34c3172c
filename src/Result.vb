''' <summary>
''' Holds one read's alignment to a reference: the query and column-aligned query text, a reference
''' with spaces inserted, a start offset, a reverse flag and an alignment collection. Get_Spaces and
''' Get_End_Spaces first map an ungapped reference position onto the spaced reference and then
''' measure from there. The derived properties read the stored strings, so Ref and Query must be set
''' before those properties are read.
''' </summary>
Public Class Result

    Private bResult, bReverse As Boolean
    Private strSpacedRef, strQuery, strColQuery As String
    Private iQuery_Offset As Integer
    Private lcolAlign As Collection


#Region " collection "

    Public Property AlignCollection() As Collection
        Get
            Return lcolAlign
        End Get
        Set(ByVal Value As Collection)
            lcolAlign = Value
        End Set
    End Property

#End Region


    Public Property Start_Query_Offset() As Integer
        Get
            Return iQuery_Offset
        End Get
        Set(ByVal Value As Integer)
            iQuery_Offset = Value
        End Set
    End Property

    Public Property bAlign() As Boolean
        Get
            Return bResult
        End Get
        Set(ByVal Value As Boolean)
            bResult = Value
        End Set
    End Property

    Public ReadOnly Property Orientation() As String

        Get
            If bReverse Then
                Return "reverse"
            Else
                Return "forward"
            End If
        End Get
    End Property

    'if read in reverses complement

    Public Property Reverse() As Boolean
        Get
            Return bReverse
        End Get
        Set(ByVal Value As Boolean)
            bReverse = Value
        End Set
    End Property


    Public Property Query() As String
        Get
            Return strQuery
        End Get
        Set(ByVal Value As String)
            strQuery = Value
        End Set
    End Property

    Public Property ColQuery() As String
        Get
            Return strColQuery
        End Get
        Set(ByVal Value As String)
            strColQuery = Value
        End Set
    End Property

    Public Property Ref() As String
        Get
            Return strSpacedRef
        End Get
        Set(ByVal Value As String)
            strSpacedRef = Value
        End Set
    End Property

    Public Function Get_Spaces(ByVal Start_Point As Integer) As Integer
        Dim iPos As Integer = Start_Point
        Dim iStart, iShift As Integer
        'gets the length of spaces in the refernce sequence
        Do
            iStart = iPos
            iShift = Start_Point - strSpacedRef.Substring(0, iPos).Replace(" ", "").Length
            iPos = iPos + iShift
        Loop Until iPos = iStart
        ' A CG right at iPos returns just the number of spaces skipped. If fewer than two
        ' characters are left from iPos, Substring throws.
        If strSpacedRef.Substring(iPos, 2) = "CG" Then Return iPos - Start_Point

        ' Looks at the 20 characters from iPos, or fewer near the end.
        Dim strFind As String = strSpacedRef.Substring(iPos, Math.Min(20, strSpacedRef.Length - iPos))
        ' Otherwise the first CG ahead is used, then a lone C, then iPos itself. In the example,
        ' strFind "  CGT" has CG at 2, giving 1 + 2 - 1 = 2, and index 1 + 2 is that C in Ref.
        Dim iPoint As Integer = strFind.IndexOf("CG")
        If iPoint = -1 Then
            iPoint = strFind.IndexOf("C")
        End If

        If iPoint = -1 Then
            iPoint = 0
        End If

        strFind = strSpacedRef.Substring(iPos + iPoint, 2)

        Return iPos + iPoint - Start_Point

    End Function

    Public Function Get_End_Spaces(ByVal Start_Point As Integer) As Integer
        Dim iPos As Integer = Start_Point
        Dim iStart, iShift As Integer
        'gets the length of spaces in the refernce sequence
        Do
            iStart = iPos
            iShift = Start_Point - strSpacedRef.Substring(0, iPos).Replace(" ", "").Length
            iPos = iPos + iShift
        Loop Until iPos = iStart
        ' After the same mapping, counts the spaces from iPos to the end. Ref "AC G T" at
        ' Start_Point 2 leaves " G T", so the result is 4 - 2 = 2.
        iShift = strSpacedRef.Substring(iPos).Length - strSpacedRef.Substring(iPos).Replace(" ", "").Length
        Return iShift

    End Function

    Public ReadOnly Property Get_Query_Offset() As Integer
        Get
            ' Returns -1 when the query, with its spaces stripped, does not occur in ColQuery.
            Return strColQuery.IndexOf(strQuery.Replace(" ", ""))
        End Get
    End Property

    Public ReadOnly Property Percent_C() As Single
        Get
            Try
                ' Upper-cases the query, removes every C and divides the remaining length by the
                ' full length, so "ACGT" gives 3 * 100 / 4 = 75. A Nothing query throws, and the
                ' Catch returns 0.
                Return CSng(Math.Round(strQuery.ToUpper.Replace("C", "").Length * 100 / strQuery.Length, 1))
            Catch ex As Exception
                Return 0
            End Try
        End Get
    End Property

    Public ReadOnly Property Percent_G() As Single
        Get
            Try
                ' Same calculation with G removed instead of C.
                Return CSng(Math.Round(strQuery.ToUpper.Replace("G", "").Length * 100 / strQuery.Length, 1))
            Catch ex As Exception
                Return 0
            End Try
        End Get
    End Property


    Public Sub New()

    End Sub


End Class
