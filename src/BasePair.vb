''' <summary>
''' Holds values for one base: a character code in Y, X and Y2, the tallest and second-tallest peak
''' with their channel indices, a spacing, a probability and a quality. Four component ratios share
''' the sProbCom array, and some setters transform their input, so the getters return a score rather
''' than the raw value. Average_Score is the mean of the four. The letter properties turn the stored
''' values into the base letter, an N when quality is zero, or a two-base ambiguity code when the
''' second peak is close in height.
''' </summary>
Public Class BasePair
    Private iY As Integer
    Private iY2 As Integer
    Private iX As Integer
    Private iPeak As Integer
    Private iIndex As Integer
    Private i2Peak As Integer
    Private i2Index As Integer
    Private iSpace As Integer
    Private ikey As Integer
    Private sProb As Single
    ''' <summary>
    ''' Four component scores, in the order Peak7Ratio, Peak3Ratio, SpaceRatio and Distance,
    ''' averaged by Average_Score.
    ''' </summary>
    Private sProbCom(3) As Single
    ''' <summary>
    ''' Although named like an integer, this is a Single, and Smooth_Score turns it into a score
    ''' when read.
    ''' </summary>
    Private iSmooth As Single
    Private sQ As Single

    Public Property Key() As Integer
        Get
            Return ikey
        End Get
        Set(ByVal Value As Integer)
            ikey = Value
        End Set
    End Property

    Public Property Smooth_Score() As Single
        Get
            Dim sReturn As Single

            ' Lower stored values score higher, with a floor of zero. Example: 0.2 reads as 0.55,
            ' and 0.9 reads as 0.
            sReturn = 0.75 - iSmooth
            If sReturn < 0 Then sReturn = 0
            Return sReturn
        End Get
        Set(ByVal Value As Single)
            iSmooth = Value
        End Set
    End Property

    Public Property Quality() As Single
        Get
            Return sQ
        End Get
        Set(ByVal Value As Single)
            sQ = Value
        End Set
    End Property

    Public ReadOnly Property Average_Score() As Single
        Get
            ' Equal-weight mean, with SpaceRatio and Distance entering in their transformed form.
            Return (sProbCom(0) + sProbCom(1) + sProbCom(2) + sProbCom(3)) / 4
        End Get
    End Property

    Public Property Peak7Ratio() As Single
        Get
            Return sProbCom(0)
        End Get
        Set(ByVal Value As Single)
            sProbCom(0) = Value
        End Set
    End Property

    Public Property Peak3Ratio() As Single
        Get
            Return sProbCom(1)
        End Get
        Set(ByVal Value As Single)
            sProbCom(1) = Value
        End Set
    End Property

    Public Property SpaceRatio() As Single
        Get
            Return sProbCom(2)
        End Get
        Set(ByVal Value As Single)
            ' Stores the complement, so reading back returns 1 minus what was set: 0.3 in gives
            ' 0.7 out.
            sProbCom(2) = 1 - Value
        End Set
    End Property

    Public Property Distance() As Single
        Get
            Return sProbCom(3)
        End Get
        Set(ByVal Value As Single)
            ' Scales by 20 and inverts: 5 gives 0.75, 20 gives 0, and anything above 20 gives a
            ' negative score that lowers Average_Score.
            sProbCom(3) = 1 - (Value / 20)
        End Set
    End Property

    Public Property Prob() As Single
        Get
            Return sProb
        End Get
        Set(ByVal Value As Single)
            sProb = Value
        End Set
    End Property

    Public Property Space() As Integer
        Get
            Return iSpace
        End Get
        Set(ByVal Value As Integer)
            iSpace = Value
        End Set
    End Property

    Public Property Second_Peak_Height() As Integer
        Get
            Return i2Peak
        End Get
        Set(ByVal Value As Integer)
            i2Peak = Value
        End Set
    End Property

    Public Property Second_Peak_Index() As Integer
        Get
            Return i2Index
        End Get
        Set(ByVal Value As Integer)
            i2Index = Value
        End Set
    End Property

    Public Property Peak_Height() As Integer
        Get
            Return iPeak
        End Get
        Set(ByVal Value As Integer)
            iPeak = Value
        End Set
    End Property

    Public Property Peak_Index() As Integer
        Get
            Return iIndex
        End Get
        Set(ByVal Value As Integer)
            iIndex = Value
        End Set
    End Property

    Public ReadOnly Property BPLetter() As String
        Get
            ' Y holds a character code, so Chr converts it to a letter; for example, 65 gives "A".
            Return Chr(iY)
        End Get
    End Property

    Public ReadOnly Property BPNLetter() As String
        Get
            ' A quality of exactly zero means the base is reported as N.
            If sQ = 0 Then
                Return "N"
            Else
                Return Chr(iY)
            End If
        End Get
    End Property

    Public ReadOnly Property BPHeterLetter() As String
        Get
            If sQ = 0 Then
                Return "N"
            Else
                ' Treated as a mixed position only when the second peak is taller than 70% of the
                ' main peak. With a main peak of 100, a second peak of 71 qualifies and 70 does
                ' not.
                If (Peak_Height * 0.7 < Second_Peak_Height) Then
                    ' Combines the two channel indices, each 0 to 3, into 0 to 15. Equal indices
                    ' give a single base, which shows channels 0, 1, 2 and 3 as T, G, C and A.
                    ' Unequal pairs give the IUPAC two-base code for the two channels in either
                    ' order, so 1 + 4*0 and 0 + 4*1 both give K (G or T).
                    Select Case (Peak_Index + 4 * Second_Peak_Index)
                        Case 0
                            Return "T"
                        Case 1
                            Return "K"
                        Case 2
                            Return "Y"
                        Case 3
                            Return "W"
                        Case 4
                            Return "K"
                        Case 5
                            Return "G"
                        Case 6
                            Return "S"
                        Case 7
                            Return "R"
                        Case 8
                            Return "Y"
                        Case 9
                            Return "S"
                        Case 10
                            Return "C"
                        Case 11
                            Return "M"
                        Case 12
                            Return "W"
                        Case 13
                            Return "R"
                        Case 14
                            Return "M"
                        Case 15
                            Return "A"
                    End Select
                Else
                    ' The second peak is too small to matter, so the stored character is returned.
                    Return Chr(iY)
                End If
            End If
        End Get
    End Property

    Public Property Y() As Integer
        Get
            Return iY
        End Get
        Set(ByVal Value As Integer)
            iY = Value
        End Set
    End Property

    Public Property Y2() As Integer
        Get
            Return iY2
        End Get
        Set(ByVal Value As Integer)
            iY2 = Value
        End Set
    End Property

    Public Property X() As Integer
        Get
            Return iX
        End Get
        Set(ByVal Value As Integer)
            iX = Value
        End Set
    End Property
End Class
