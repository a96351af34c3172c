''' <summary>
''' Plain holder whose setters store values as given, with no checks.
''' </summary>
Public Class DataStructure

#Region " variables "
    ''' <summary>
    ''' All nine fields keep their type defaults, Nothing for the strings and 0 for the integers,
    ''' until a setter runs; no constructor sets them.
    ''' </summary>
    Private strName As String
    Private intStart As Integer
    Private intLength As Integer
    Private intBLength As Integer
    ''' <summary>
    ''' strTag is reached only through the dataString property, not through a property named after
    ''' the tag.
    ''' </summary>
    Private strTag As String
    Private intTag_Number As Integer
    Private intType As Integer
    Private intEleLen As Integer
    ''' <summary>
    ''' strSeq backs Sequence and is also the only input to Array_Index, so setting Sequence changes
    ''' what Array_Index returns on its next read.
    ''' </summary>
    Private strSeq As String

#End Region

#Region " Properties "

    ''' <summary>
    ''' Maps A, C, G, T to 3, 2, 1, 0. Any other value, including Nothing or a longer string, falls
    ''' through to the Integer default 0, the same as T.
    ''' </summary>
    Public ReadOnly Property Array_Index() As Integer
        Get
            ' Nothing is cached; each read recomputes from strSeq. For example, Sequence "G" gives
            ' 1, and then setting Sequence to "A" gives 3.
            Select Case strSeq
                Case "A"
                    Return 3
                Case "C"
                    Return 2
                Case "G"
                    Return 1
                Case "T"
                    Return 0
            End Select

        End Get
    End Property

    Public Property Sequence() As String
        Get
            Return strSeq
        End Get
        Set(ByVal Value As String)
            strSeq = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return strName
        End Get
        Set(ByVal Value As String)
            strName = Value
        End Set
    End Property

    ''' <summary>
    ''' Backed by intEleLen and independent of Var_Length and byteLenght; nothing keeps these
    ''' lengths consistent with each other or with Sequence.
    ''' </summary>
    Public Property Element_Lenght() As Integer
        Get
            Return intEleLen
        End Get
        Set(ByVal Value As Integer)
            intEleLen = Value
        End Set
    End Property

    Public Property Var_Type() As Integer
        Get
            Return intType
        End Get
        Set(ByVal Value As Integer)
            intType = Value
        End Set
    End Property

    Public Property Start() As Integer
        Get
            Return intStart
        End Get
        Set(ByVal Value As Integer)
            intStart = Value
        End Set
    End Property

    Public Property Tag_Number() As Integer
        Get
            Return intTag_Number
        End Get
        Set(ByVal Value As Integer)
            intTag_Number = Value
        End Set
    End Property

    ''' <summary>
    ''' Var_Length stores intLength while byteLenght stores intBLength; each is set on its own.
    ''' </summary>
    Public Property Var_Length() As Integer
        Get
            Return intLength
        End Get
        Set(ByVal Value As Integer)
            intLength = Value
        End Set
    End Property

    Public Property byteLenght() As Integer
        Get
            Return intBLength
        End Get
        Set(ByVal Value As Integer)
            intBLength = Value
        End Set
    End Property

    ''' <summary>
    ''' dataString reads and writes strTag, so the field and property names differ.
    ''' </summary>
    Public Property dataString() As String
        Get
            Return strTag
        End Get
        Set(ByVal Value As String)
            strTag = Value
        End Set
    End Property

#End Region
End Class
