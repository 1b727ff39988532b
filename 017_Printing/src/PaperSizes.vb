''' <summary>
''' Turns a paper size code into display text. GetDisplayName compares the given value with each
''' member of the nested [Enum] in turn and fetches the matching text from StringTable by a fixed
''' numeric id. A code with no member returns Nothing. The enum holds the codes, grouped into
''' numbered series with gaps between them, so the method and the enum must be changed together.
''' </summary>
Public Class PaperSizes

    ''' <summary>
    ''' size may hold any Integer, because an enum variable is not limited to its members. For
    ''' example, CType(5, [Enum]) or CType(71, [Enum]) matches no Case and yields Nothing, so
    ''' callers must handle a Nothing result rather than assume every code has text.
    ''' </summary>
    Public Shared Function GetDisplayName(ByVal size As [Enum]) As String
        Dim result As String
        ' Select Case True checks the Case expressions from top to bottom and takes the first that
        ' is True. Each member has a distinct value, so at most one Case can match, and the order
        ' of the Cases does not change the result.
        Select Case True
            ' unknown and other are real codes 1 and 2 with their own text; they are separate from
            ' Case Else, which handles values outside the enum.
            Case size = [Enum].unknown
                result = StringTable.Get(26984)
            Case size = [Enum].other
                result = StringTable.Get(26999)
            Case size = [Enum].universal
                result = StringTable.Get(27420)
            Case size = [Enum].custom
                result = StringTable.Get(27439)
            ' Codes 8 to 20 are single named sizes; 5 to 7 have no member, so those values fall
            ' through to Case Else.
            Case size = [Enum].letter
                result = StringTable.Get(27452)
            Case size = [Enum].legal
                result = StringTable.Get(27465)
            Case size = [Enum].executive
                result = StringTable.Get(27476)
            Case size = [Enum].folio
                result = StringTable.Get(27495)
            Case size = [Enum].statement
                result = StringTable.Get(27506)
            Case size = [Enum].oficio
                result = StringTable.Get(27525)
            Case size = [Enum].tabloid
                result = StringTable.Get(27538)
            Case size = [Enum].businessCard
                result = StringTable.Get(27553)
            Case size = [Enum].idCard
                result = StringTable.Get(27580)
            Case size = [Enum].card3x5
                result = StringTable.Get(27595)
            Case size = [Enum].card4x6
                result = StringTable.Get(27612)
            Case size = [Enum].bookOriginal
                result = StringTable.Get(27629)
            Case size = [Enum].hagaki
                result = StringTable.Get(27656)
            Case size = [Enum].envelope7threequarters
                result = StringTable.Get(27669)
            Case size = [Enum].envelope9
                result = StringTable.Get(27718)
            Case size = [Enum].envelope10
                result = StringTable.Get(27739)
            Case size = [Enum].envelopeDL
                result = StringTable.Get(27762)
            Case size = [Enum].envelopeOther
                result = StringTable.Get(27785)
            ' Worked example: isoA4 has the value 68, so this chain is True only for 68, every
            ' earlier Case is False, and the function returns StringTable.Get(27866).
            Case size = [Enum].isoA0
                result = StringTable.Get(27814)
            Case size = [Enum].isoA1
                result = StringTable.Get(27827)
            Case size = [Enum].isoA2
                result = StringTable.Get(27840)
            Case size = [Enum].isoA3
                result = StringTable.Get(27853)
            Case size = [Enum].isoA4
                result = StringTable.Get(27866)
            Case size = [Enum].isoA5
                result = StringTable.Get(27879)
            Case size = [Enum].isoA6
                result = StringTable.Get(27892)
            Case size = [Enum].isoB0
                result = StringTable.Get(27905)
            Case size = [Enum].isoB1
                result = StringTable.Get(27918)
            Case size = [Enum].isoB2
                result = StringTable.Get(27931)
            Case size = [Enum].isoB3
                result = StringTable.Get(27944)
            Case size = [Enum].isoB4
                result = StringTable.Get(27957)
            Case size = [Enum].isoB5
                result = StringTable.Get(27970)
            Case size = [Enum].isoB6
                result = StringTable.Get(27983)
            Case size = [Enum].isoC0
                result = StringTable.Get(27996)
            Case size = [Enum].isoC1
                result = StringTable.Get(28009)
            Case size = [Enum].isoC2
                result = StringTable.Get(28022)
            Case size = [Enum].isoC3
                result = StringTable.Get(28035)
            Case size = [Enum].isoC4
                result = StringTable.Get(28048)
            Case size = [Enum].isoC5
                result = StringTable.Get(28061)
            Case size = [Enum].isoC6
                result = StringTable.Get(28074)
            Case size = [Enum].isoEnvelopeA0
                result = StringTable.Get(28087)
            Case size = [Enum].isoEnvelopeA1
                result = StringTable.Get(28118)
            Case size = [Enum].isoEnvelopeA2
                result = StringTable.Get(28149)
            Case size = [Enum].isoEnvelopeA3
                result = StringTable.Get(28180)
            Case size = [Enum].isoEnvelopeA4
                result = StringTable.Get(28211)
            Case size = [Enum].isoEnvelopeA5
                result = StringTable.Get(28242)
            Case size = [Enum].isoEnvelopeA6
                result = StringTable.Get(28273)
            Case size = [Enum].isoEnvelopeB0
                result = StringTable.Get(28304)
            Case size = [Enum].isoEnvelopeB1
                result = StringTable.Get(28335)
            Case size = [Enum].isoEnvelopeB2
                result = StringTable.Get(28366)
            Case size = [Enum].isoEnvelopeB3
                result = StringTable.Get(28397)
            Case size = [Enum].isoEnvelopeB4
                result = StringTable.Get(28428)
            Case size = [Enum].isoEnvelopeB5
                result = StringTable.Get(28459)
            Case size = [Enum].isoEnvelopeB6
                result = StringTable.Get(28490)
            Case size = [Enum].isoEnvelopeC0
                result = StringTable.Get(28521)
            Case size = [Enum].isoEnvelopeC1
                result = StringTable.Get(28552)
            Case size = [Enum].isoEnvelopeC2
                result = StringTable.Get(28583)
            Case size = [Enum].isoEnvelopeC3
                result = StringTable.Get(28614)
            Case size = [Enum].isoEnvelopeC4
                result = StringTable.Get(28645)
            Case size = [Enum].isoEnvelopeC5
                result = StringTable.Get(28676)
            Case size = [Enum].isoEnvelopeC6
                result = StringTable.Get(28707)
            Case size = [Enum].jisB0
                result = StringTable.Get(28738)
            Case size = [Enum].jisB1
                result = StringTable.Get(28751)
            Case size = [Enum].jisB2
                result = StringTable.Get(28764)
            Case size = [Enum].jisB3
                result = StringTable.Get(28777)
            Case size = [Enum].jisB4
                result = StringTable.Get(28790)
            Case size = [Enum].jisB5
                result = StringTable.Get(28803)
            Case size = [Enum].jisB6
                result = StringTable.Get(28816)
            ' Reached for any value without a member, such as 0, negative numbers, the gaps
            ' between series, or anything above 142, and result is then Nothing.
            Case Else
                result = Nothing
        End Select
        Return result
    End Function

    ''' <summary>
    ''' The enum is backed by Integer with explicit values, so each member's number is fixed no
    ''' matter where it sits in the list. Adding a member needs a matching Case in GetDisplayName,
    ''' or its display text will be Nothing.
    ''' </summary>
    Public Enum [Enum] As Integer
        unknown = 1
        other = 2
        universal = 3
        custom = 4
        letter = 8
        legal = 9
        executive = 10
        folio = 11
        statement = 12
        oficio = 13
        tabloid = 14
        businessCard = 15
        idCard = 16
        card3x5 = 17
        card4x6 = 18
        bookOriginal = 19
        hagaki = 20
        ''' <summary>
        ''' Envelope codes run from 32 to 36, leaving 21 to 31 unused.
        ''' </summary>
        envelope7threequarters = 32
        envelope9 = 33
        envelope10 = 34
        envelopeDL = 35
        envelopeOther = 36
        ''' <summary>
        ''' The ISO series start at multiples of eight (64, 72 and 80), and the size number is the
        ''' offset from that start: isoA0 is 64+0 and isoB5 is 72+5 = 77. Offset 7 is unused, so 71,
        ''' 79 and 87 have no member.
        ''' </summary>
        isoA0 = 64
        isoA1 = 65
        isoA2 = 66
        isoA3 = 67
        isoA4 = 68
        isoA5 = 69
        isoA6 = 70
        isoB0 = 72
        isoB1 = 73
        isoB2 = 74
        isoB3 = 75
        isoB4 = 76
        isoB5 = 77
        isoB6 = 78
        isoC0 = 80
        isoC1 = 81
        isoC2 = 82
        isoC3 = 83
        isoC4 = 84
        isoC5 = 85
        isoC6 = 86
        ''' <summary>
        ''' The ISO envelope series use the same layout from 96, 104 and 112, so isoEnvelopeC3 is
        ''' 112+3 = 115, and 103, 111 and 119 have no member.
        ''' </summary>
        isoEnvelopeA0 = 96
        isoEnvelopeA1 = 97
        isoEnvelopeA2 = 98
        isoEnvelopeA3 = 99
        isoEnvelopeA4 = 100
        isoEnvelopeA5 = 101
        isoEnvelopeA6 = 102
        isoEnvelopeB0 = 104
        isoEnvelopeB1 = 105
        isoEnvelopeB2 = 106
        isoEnvelopeB3 = 107
        isoEnvelopeB4 = 108
        isoEnvelopeB5 = 109
        isoEnvelopeB6 = 110
        isoEnvelopeC0 = 112
        isoEnvelopeC1 = 113
        isoEnvelopeC2 = 114
        isoEnvelopeC3 = 115
        isoEnvelopeC4 = 116
        isoEnvelopeC5 = 117
        isoEnvelopeC6 = 118
        ''' <summary>
        ''' The JIS B series starts at 136, leaving 119 to 135 without a member.
        ''' </summary>
        jisB0 = 136
        jisB1 = 137
        jisB2 = 138
        jisB3 = 139
        jisB4 = 140
        jisB5 = 141
        jisB6 = 142
    End Enum

End Class
