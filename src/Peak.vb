Namespace Global.ClassPBase
    ''' <summary>
    ''' Channel rows of a trace (ImageArray, DataStructure.Array_Index): T, G, C, A. Second_Peak is
    ''' the index of the second highest of four heights sorted ascending.
    ''' </summary>
    Public Enum Peak
        Height_T = 0
        Height_G = 1
        Height_C = 2
        Height_A = 3
        Second_Peak = 2
    End Enum
End Namespace
