''' <summary>
''' String helpers that model bisulphite conversion of DNA text and build reverse complements. The
''' conversion functions uppercase their input first; the CG-keeping variants lowercase each "CG" so
''' that the blanket Replace skips it, then uppercase again. The reverse-complement functions map
''' each character to its complement in place and then reverse the array.
''' </summary>
Module DNA_Manip

    Function C_to_T(ByVal Sequence As String) As String

        C_to_T = Sequence.ToUpper.Replace("C", "T")

    End Function

    Function G_to_A(ByVal Sequence As String) As String

        G_to_A = Sequence.ToUpper.Replace("G", "A")

    End Function

    Function C_to_T_but_not_CG(ByVal Sequence As String) As String

        ' "acgc" becomes "ACGC", then "AcgC", then "AcgT", and finally "ACGT", so the C of the CG
        ' pair survives.
        C_to_T_but_not_CG = Sequence.ToUpper.Replace("CG", "cg").Replace("C", "T").ToUpper


    End Function

    Function G_to_A_not_CG(ByVal Sequence As String) As String

        ' "GCGA" becomes "GcgA", then "AcgA", then "ACGA", so only the G outside the CG pair turns
        ' into A.
        G_to_A_not_CG = Sequence.ToUpper.Replace("CG", "cg").Replace("G", "A").ToUpper

    End Function

    Function Reverse_Comp(ByVal Forward_Sequence As String) As String

        Dim fwdArr As Char() = Forward_Sequence.ToCharArray()

        For i As Integer = 0 To fwdArr.GetUpperBound(0)

            ' Only uppercase codes match; N, S and W are left as they are, K and M swap, and
            ' anything else, including lowercase letters, becomes N. For example, "ACGTx" maps to
            ' "TGCAN" and reverses to "NACGT".
            Select Case fwdArr(i)

                Case "A"

                    fwdArr(i) = "T"

                Case "C"

                    fwdArr(i) = "G"

                Case "G"

                    fwdArr(i) = "C"

                Case "T"

                    fwdArr(i) = "A"

                Case "N", "S", "W"

                Case "K"

                    fwdArr(i) = "M"

                Case "M"

                    fwdArr(i) = "K"

                Case Else

                    fwdArr(i) = "N"

            End Select

        Next

        System.Array.Reverse(fwdArr)

        Return New String(fwdArr)

    End Function

    Function Reverse_Comp_Space(ByVal Forward_Sequence As String) As String

        Dim fwdArr As Char() = Forward_Sequence.ToCharArray()

        For i As Integer = 0 To fwdArr.GetUpperBound(0)

            Select Case fwdArr(i)

                Case "A"

                    fwdArr(i) = "T"

                Case "C"

                    fwdArr(i) = "G"

                Case "G"

                    fwdArr(i) = "C"

                Case "T"

                    fwdArr(i) = "A"

                ' This matches Reverse_Comp except that spaces are kept, so gaps stay in mirrored
                ' positions after the reverse.
                Case " ", "N", "S", "W"

                Case "K"

                    fwdArr(i) = "M"

                Case "M"

                    fwdArr(i) = "K"

                Case Else

                    fwdArr(i) = "N"

            End Select

        Next

        System.Array.Reverse(fwdArr)

        Return New String(fwdArr)

    End Function


End Module
