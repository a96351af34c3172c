''' <summary>
''' Holds one shared run between the primary and superimposed sequences. Positions, number and key
''' are filled through Consensus, while the flags and ended-at values are set afterwards through
''' their properties.
''' </summary>
Friend Class SeqHits


    'This class is used to gather data from the CpGAnal Class to be used to 
    'draw sequence lines in the CpGPlotter Class


  'Private declarations of all properties inteneded to be 'Read only'
  Private strSequence As String           'Subsequence DNA string
  Private intLength As Integer            'Length of Sub Sequence
  Private intPseqPos As Integer           'Start position of subsequence in primary sequence
  Private intSseqPos As Integer           'Start psition of SubSequence in Superimposed sequence
  Private intDifP_S As Integer            'position of the SubSequence in primary sequence relative to start of Primary sequence
  Private intSeqNos As Integer            'Sequence number in ordered list (range .001 - .999)
  Private strKey As String                'Unique key based on secondary position count for this object
  Private blnFirst As Boolean             'True if it's the 1ts Sequence in the group
  Private blnLast As Boolean              'True if it;s the last Sequence in the group
  Private intPSeqGap As Integer           'gap between CpG site that last ended at
  Private intSSeqGap As Integer           'gap between CpG sites that last ended at in Superimposed sequence
  Private intPLast_Ended_AT As Integer    'position of the last primary that is after the CpG join position
  Private intSLast_Ended_AT As Integer    'position of the last secondary that is after the CpP join position

    ' ########### Settings and Getting of Properties ##########

    ' ---------------- Introductory Coding ------------
    Public ReadOnly Property SeqNos() As String
        Get
            ' The Integer is handed back as its decimal text because the property is typed String.
            SeqNos = intSeqNos
        End Get
    End Property

    ' ----------- Last Ended at Objects are the locations 
    '                    of CpG sites in respective sequences
    '             This information is used to menaure re alignment

    Public Property PLast_Ended_at() As Integer
        Get
            PLast_Ended_at = intPLast_Ended_AT
        End Get
        Set(ByVal Value As Integer)
            intPLast_Ended_AT = Value
        End Set
    End Property
    Public Property SLast_Ended_at() As Integer
        Get
            SLast_Ended_at = intSLast_Ended_AT
        End Get
        Set(ByVal Value As Integer)
            intSLast_Ended_AT = Value
        End Set
    End Property
    '------------- Property for Sequence objects---------
    Public Property seq() As String
        Get
            seq = strSequence
        End Get
        Set(ByVal Value As String)
            strSequence = Value
            ' Only this setter and the set mode of Consensus update the stored length, and
            ' Consensus takes the caller's length instead of measuring the string.
            intLength = Len(strSequence)
        End Set
    End Property
    Public ReadOnly Property classKey() As String
        '           Read only collection key
        Get
            classKey = strKey
        End Get
    End Property

    '--------------Low level sequence details -----------------

    Public Property StartSecondary() As Integer
        '            Start  position in Supplementary sequence
        Get
            StartSecondary = intSseqPos
        End Get
        Set(ByVal Value As Integer)
            intSseqPos = Value
        End Set
    End Property
    Public ReadOnly Property StartPrimary() As Integer
        '     Start position in Primary sequence
        Get
            ' Read-only, so the primary start changes only through the set mode of Consensus.
            StartPrimary = intPseqPos
        End Get

    End Property
    Public ReadOnly Property SeqLength() As Integer
        '       Length of sequence
        Get
            ' Measured from the current string each time, so it can differ from the length stored
            ' by Consensus.
            SeqLength = Len(strSequence)
        End Get
    End Property
    Public ReadOnly Property PEnd() As Integer
        '          End position of sub sequence in Primary sequence
        Get
            ' Inclusive end: a run "CGTA" starting at 10 ends at 13; an empty run gives start - 1.
            PEnd = intPseqPos + Len(strSequence) - 1
        End Get

    End Property
    Public ReadOnly Property SEnd() As Integer
        '          End  position of sub sequence in Supplementary sequence
        Get
            SEnd = intSseqPos + Len(strSequence) - 1
        End Get

    End Property
    ' ------------ Medium level sequence properties

    Public Property Last() As Boolean
        '                        True if last class in Sequence
        Get
            Last = blnLast
        End Get
        Set(ByVal Value As Boolean)
            blnLast = Value
        End Set
    End Property

    Public Property First() As Boolean
        '                        True if first class in Sequence
        Get
            First = blnFirst
        End Get
        Set(ByVal Value As Boolean)
            blnFirst = Value
        End Set
    End Property

    Public ReadOnly Property Collection_Key() As String
        'This is a unique Key for the SeqHits group of objects
        'it is already generated by this class
        Get
            ' Same value as classKey; it is whatever Key the last set-mode Consensus call
            ' supplied.
            Collection_Key = strKey
        End Get
    End Property
    '-------------Major Action Routines in the Form of a Sub-----------------

    Public Sub Consensus(ByRef length As Integer, ByRef sequence As String, ByRef PrimaryPosition As Integer, ByRef SecondaryPosition As Integer, ByRef SequenceNumber As Integer, ByRef Key As String, Optional ByRef Difference As Integer = 0)

        'These parameters make up the Consensus of detailed properties
        'There are four position parameters usedinthis class. These being:
        '
        'SeqPos  - the Primary position of the start of the sequence
        'sSeqPos  - the Supplementary position 
        'False if Get mode, True if Set mode
        'Difference (fourth parameter) is primarily for comparison purposes and is stored
        'as an internal values between the Primary and Supplementary positions

        'The sequence number just relates this type of setup operation
        'It is not always used in the Set mode (in the CpGAnal Class)
        If sequence = Nothing Then
            'Get Mode
            sequence = strSequence
            length = intLength
            PrimaryPosition = intPseqPos
            SecondaryPosition = intSseqPos
            ' Recomputed from the current positions rather than read from intDifP_S, so it still
            ' agrees after StartSecondary has been changed: primary 120, secondary 100 gives 20.
            Difference = intPseqPos - intSseqPos
            SequenceNumber = intSeqNos
            Key = strKey
        Else
            'Set Mode on being property routine to - pass sets
            strSequence = sequence
            intLength = length
            intPseqPos = PrimaryPosition
            intSseqPos = SecondaryPosition
            ' Positive when the run starts later in the primary sequence than in the superimposed
            ' one.
            intDifP_S = intPseqPos - intSseqPos
            intSeqNos = SequenceNumber
            strKey = Key
        End If

    End Sub
End Class
