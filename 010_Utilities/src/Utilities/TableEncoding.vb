' Converts between .NET text and single bytes through a fixed table, as a Text.Encoding subclass
' where each UTF-16 unit becomes exactly one byte and each byte exactly one char. Decoding indexes
' the shared byteToChar array directly by byte value. Encoding looks each char up in the
' per-instance charToByte dictionary, which the constructor fills with the reverse of that array
' for bytes 0 through 254. The public overrides hand their arguments unchanged to the private
' EncodeChars and DecodeBytes loops. Every count method returns its input, because the mapping
' never changes length. A char with no dictionary entry encodes as the byte of replacementChar, so
' encoding and then decoding such text is lossy.
Namespace Utilities
''' <summary>
''' Because the class is NotInheritable, the overrides here are the final GetBytes, GetChars,
''' GetString and count behaviour for every instance. None of the methods writes to a field after
''' the constructor has run.
''' </summary>
Public NotInheritable Class TableEncoding
    Inherits Text.Encoding

    ''' <summary>
    ''' Code point 63, which the dictionary pairs with byte 63, so EncodeChars writes byte 63 for
    ''' any unmapped char. If this is changed to a char with no dictionary entry, the indexer in
    ''' EncodeChars raises KeyNotFoundException at the first unmapped input char instead of
    ''' substituting.
    ''' </summary>
    Private replacementChar As Char = ChrW(63)

    ''' <summary>
    ''' Character for each byte value of this mapping. The first 161 values are identical
    ''' to their Unicode code points; the remaining values follow the native code page.
    ''' </summary>
    Private Shared byteToChar As Char() = _
    {Char.ConvertFromUtf32(0), Char.ConvertFromUtf32(1), Char.ConvertFromUtf32(2), Char.ConvertFromUtf32(3), _
     Char.ConvertFromUtf32(4), Char.ConvertFromUtf32(5), Char.ConvertFromUtf32(6), Char.ConvertFromUtf32(7), _
     Char.ConvertFromUtf32(8), Char.ConvertFromUtf32(9), Char.ConvertFromUtf32(10), Char.ConvertFromUtf32(11), _
     Char.ConvertFromUtf32(12), Char.ConvertFromUtf32(13), Char.ConvertFromUtf32(14), Char.ConvertFromUtf32(15), _
     Char.ConvertFromUtf32(16), Char.ConvertFromUtf32(17), Char.ConvertFromUtf32(18), Char.ConvertFromUtf32(19), _
     Char.ConvertFromUtf32(20), Char.ConvertFromUtf32(21), Char.ConvertFromUtf32(22), Char.ConvertFromUtf32(23), _
     Char.ConvertFromUtf32(24), Char.ConvertFromUtf32(25), Char.ConvertFromUtf32(26), Char.ConvertFromUtf32(27), _
     Char.ConvertFromUtf32(28), Char.ConvertFromUtf32(29), Char.ConvertFromUtf32(30), Char.ConvertFromUtf32(31), _
     Char.ConvertFromUtf32(32), Char.ConvertFromUtf32(33), Char.ConvertFromUtf32(34), Char.ConvertFromUtf32(35), _
     Char.ConvertFromUtf32(36), Char.ConvertFromUtf32(37), Char.ConvertFromUtf32(38), Char.ConvertFromUtf32(39), _
     Char.ConvertFromUtf32(40), Char.ConvertFromUtf32(41), Char.ConvertFromUtf32(42), Char.ConvertFromUtf32(43), _
     Char.ConvertFromUtf32(44), Char.ConvertFromUtf32(45), Char.ConvertFromUtf32(46), Char.ConvertFromUtf32(47), _
     Char.ConvertFromUtf32(48), Char.ConvertFromUtf32(49), Char.ConvertFromUtf32(50), Char.ConvertFromUtf32(51), _
     Char.ConvertFromUtf32(52), Char.ConvertFromUtf32(53), Char.ConvertFromUtf32(54), Char.ConvertFromUtf32(55), _
     Char.ConvertFromUtf32(56), Char.ConvertFromUtf32(57), Char.ConvertFromUtf32(58), Char.ConvertFromUtf32(59), _
     Char.ConvertFromUtf32(60), Char.ConvertFromUtf32(61), Char.ConvertFromUtf32(62), Char.ConvertFromUtf32(63), _
     Char.ConvertFromUtf32(64), Char.ConvertFromUtf32(65), Char.ConvertFromUtf32(66), Char.ConvertFromUtf32(67), _
     Char.ConvertFromUtf32(68), Char.ConvertFromUtf32(69), Char.ConvertFromUtf32(70), Char.ConvertFromUtf32(71), _
     Char.ConvertFromUtf32(72), Char.ConvertFromUtf32(73), Char.ConvertFromUtf32(74), Char.ConvertFromUtf32(75), _
     Char.ConvertFromUtf32(76), Char.ConvertFromUtf32(77), Char.ConvertFromUtf32(78), Char.ConvertFromUtf32(79), _
     Char.ConvertFromUtf32(80), Char.ConvertFromUtf32(81), Char.ConvertFromUtf32(82), Char.ConvertFromUtf32(83), _
     Char.ConvertFromUtf32(84), Char.ConvertFromUtf32(85), Char.ConvertFromUtf32(86), Char.ConvertFromUtf32(87), _
     Char.ConvertFromUtf32(88), Char.ConvertFromUtf32(89), Char.ConvertFromUtf32(90), Char.ConvertFromUtf32(91), _
     Char.ConvertFromUtf32(92), Char.ConvertFromUtf32(93), Char.ConvertFromUtf32(94), Char.ConvertFromUtf32(95), _
     Char.ConvertFromUtf32(96), Char.ConvertFromUtf32(97), Char.ConvertFromUtf32(98), Char.ConvertFromUtf32(99), _
     Char.ConvertFromUtf32(100), Char.ConvertFromUtf32(101), Char.ConvertFromUtf32(102), Char.ConvertFromUtf32(103), _
     Char.ConvertFromUtf32(104), Char.ConvertFromUtf32(105), Char.ConvertFromUtf32(106), Char.ConvertFromUtf32(107), _
     Char.ConvertFromUtf32(108), Char.ConvertFromUtf32(109), Char.ConvertFromUtf32(110), Char.ConvertFromUtf32(111), _
     Char.ConvertFromUtf32(112), Char.ConvertFromUtf32(113), Char.ConvertFromUtf32(114), Char.ConvertFromUtf32(115), _
     Char.ConvertFromUtf32(116), Char.ConvertFromUtf32(117), Char.ConvertFromUtf32(118), Char.ConvertFromUtf32(119), _
     Char.ConvertFromUtf32(120), Char.ConvertFromUtf32(121), Char.ConvertFromUtf32(122), Char.ConvertFromUtf32(123), _
     Char.ConvertFromUtf32(124), Char.ConvertFromUtf32(125), Char.ConvertFromUtf32(126), Char.ConvertFromUtf32(127), _
     Char.ConvertFromUtf32(128), Char.ConvertFromUtf32(129), Char.ConvertFromUtf32(130), Char.ConvertFromUtf32(131), _
     Char.ConvertFromUtf32(132), Char.ConvertFromUtf32(133), Char.ConvertFromUtf32(134), Char.ConvertFromUtf32(135), _
     Char.ConvertFromUtf32(136), Char.ConvertFromUtf32(137), Char.ConvertFromUtf32(138), Char.ConvertFromUtf32(139), _
     Char.ConvertFromUtf32(140), Char.ConvertFromUtf32(141), Char.ConvertFromUtf32(142), Char.ConvertFromUtf32(143), _
     Char.ConvertFromUtf32(144), Char.ConvertFromUtf32(145), Char.ConvertFromUtf32(146), Char.ConvertFromUtf32(147), _
     Char.ConvertFromUtf32(148), Char.ConvertFromUtf32(149), Char.ConvertFromUtf32(150), Char.ConvertFromUtf32(151), _
     Char.ConvertFromUtf32(152), Char.ConvertFromUtf32(153), Char.ConvertFromUtf32(154), Char.ConvertFromUtf32(155), _
     Char.ConvertFromUtf32(156), Char.ConvertFromUtf32(157), Char.ConvertFromUtf32(158), Char.ConvertFromUtf32(159), _
     Char.ConvertFromUtf32(160), Char.ConvertFromUtf32(192), Char.ConvertFromUtf32(194), Char.ConvertFromUtf32(200), _
     Char.ConvertFromUtf32(202), Char.ConvertFromUtf32(203), Char.ConvertFromUtf32(206), Char.ConvertFromUtf32(207), _
     Char.ConvertFromUtf32(180), Char.ConvertFromUtf32(715), Char.ConvertFromUtf32(710), Char.ConvertFromUtf32(168), _
     Char.ConvertFromUtf32(732), Char.ConvertFromUtf32(217), Char.ConvertFromUtf32(219), Char.ConvertFromUtf32(8356), _
     Char.ConvertFromUtf32(175), Char.ConvertFromUtf32(221), Char.ConvertFromUtf32(253), Char.ConvertFromUtf32(176), _
     Char.ConvertFromUtf32(199), Char.ConvertFromUtf32(231), Char.ConvertFromUtf32(209), Char.ConvertFromUtf32(241), _
     Char.ConvertFromUtf32(161), Char.ConvertFromUtf32(191), Char.ConvertFromUtf32(164), Char.ConvertFromUtf32(163), _
     Char.ConvertFromUtf32(165), Char.ConvertFromUtf32(167), Char.ConvertFromUtf32(402), Char.ConvertFromUtf32(162), _
     Char.ConvertFromUtf32(226), Char.ConvertFromUtf32(234), Char.ConvertFromUtf32(244), Char.ConvertFromUtf32(251), _
     Char.ConvertFromUtf32(225), Char.ConvertFromUtf32(233), Char.ConvertFromUtf32(243), Char.ConvertFromUtf32(250), _
     Char.ConvertFromUtf32(224), Char.ConvertFromUtf32(232), Char.ConvertFromUtf32(242), Char.ConvertFromUtf32(249), _
     Char.ConvertFromUtf32(228), Char.ConvertFromUtf32(235), Char.ConvertFromUtf32(246), Char.ConvertFromUtf32(252), _
     Char.ConvertFromUtf32(197), Char.ConvertFromUtf32(238), Char.ConvertFromUtf32(216), Char.ConvertFromUtf32(198), _
     Char.ConvertFromUtf32(229), Char.ConvertFromUtf32(237), Char.ConvertFromUtf32(248), Char.ConvertFromUtf32(230), _
     Char.ConvertFromUtf32(196), Char.ConvertFromUtf32(236), Char.ConvertFromUtf32(214), Char.ConvertFromUtf32(220), _
     Char.ConvertFromUtf32(201), Char.ConvertFromUtf32(239), Char.ConvertFromUtf32(223), Char.ConvertFromUtf32(212), _
     Char.ConvertFromUtf32(193), Char.ConvertFromUtf32(195), Char.ConvertFromUtf32(227), Char.ConvertFromUtf32(208), _
     Char.ConvertFromUtf32(240), Char.ConvertFromUtf32(205), Char.ConvertFromUtf32(204), Char.ConvertFromUtf32(211), _
     Char.ConvertFromUtf32(210), Char.ConvertFromUtf32(213), Char.ConvertFromUtf32(245), Char.ConvertFromUtf32(352), _
     Char.ConvertFromUtf32(353), Char.ConvertFromUtf32(218), Char.ConvertFromUtf32(376), Char.ConvertFromUtf32(255), _
     Char.ConvertFromUtf32(222), Char.ConvertFromUtf32(254), Char.ConvertFromUtf32(183), Char.ConvertFromUtf32(181), _
     Char.ConvertFromUtf32(182), Char.ConvertFromUtf32(190), Char.ConvertFromUtf32(8212), Char.ConvertFromUtf32(188), _
     Char.ConvertFromUtf32(189), Char.ConvertFromUtf32(170), Char.ConvertFromUtf32(186), Char.ConvertFromUtf32(171), _
     Char.ConvertFromUtf32(9632), Char.ConvertFromUtf32(187), Char.ConvertFromUtf32(177), Char.ConvertFromUtf32(255)}

    ''' <summary>
    ''' Used as a fast reverse lookup/translation dictionary
    ''' </summary>
    Private charToByte As Dictionary(Of Char, Byte)


    ''' <summary>
    ''' Initializes a new instance of the TableEncoding class
    ''' </summary>
    Public Sub New()
        ' Builds the inverse of the shared byteToChar array, one dictionary per instance. Each Add
        ' pairs the code point stored at array index n with byte n, so any edit to one table must
        ' be mirrored in the other or round trips break. Dictionary.Add throws ArgumentException
        ' on a repeated key, so each char can name only one byte. That matters because array
        ' indexes 239 and 255 both hold code point 255. Only 255 keys are added, for bytes 0 to
        ' 254, against 256 array entries.
        Me.charToByte = New Dictionary(Of Char, Byte)()
        ' Char.ConvertFromUtf32 returns a String, and the conversion to the Char key keeps its
        ' single UTF-16 unit. That holds for every value here because each lies below 65536 and
        ' outside the surrogate range.
        Me.charToByte.Add(Char.ConvertFromUtf32(0), 0)
        Me.charToByte.Add(Char.ConvertFromUtf32(1), 1)
        Me.charToByte.Add(Char.ConvertFromUtf32(2), 2)
        Me.charToByte.Add(Char.ConvertFromUtf32(3), 3)
        Me.charToByte.Add(Char.ConvertFromUtf32(4), 4)
        Me.charToByte.Add(Char.ConvertFromUtf32(5), 5)
        Me.charToByte.Add(Char.ConvertFromUtf32(6), 6)
        Me.charToByte.Add(Char.ConvertFromUtf32(7), 7)
        Me.charToByte.Add(Char.ConvertFromUtf32(8), 8)
        Me.charToByte.Add(Char.ConvertFromUtf32(9), 9)
        Me.charToByte.Add(Char.ConvertFromUtf32(10), 10)
        Me.charToByte.Add(Char.ConvertFromUtf32(11), 11)
        Me.charToByte.Add(Char.ConvertFromUtf32(12), 12)
        Me.charToByte.Add(Char.ConvertFromUtf32(13), 13)
        Me.charToByte.Add(Char.ConvertFromUtf32(14), 14)
        Me.charToByte.Add(Char.ConvertFromUtf32(15), 15)
        Me.charToByte.Add(Char.ConvertFromUtf32(16), 16)
        Me.charToByte.Add(Char.ConvertFromUtf32(17), 17)
        Me.charToByte.Add(Char.ConvertFromUtf32(18), 18)
        Me.charToByte.Add(Char.ConvertFromUtf32(19), 19)
        Me.charToByte.Add(Char.ConvertFromUtf32(20), 20)
        Me.charToByte.Add(Char.ConvertFromUtf32(21), 21)
        Me.charToByte.Add(Char.ConvertFromUtf32(22), 22)
        Me.charToByte.Add(Char.ConvertFromUtf32(23), 23)
        Me.charToByte.Add(Char.ConvertFromUtf32(24), 24)
        Me.charToByte.Add(Char.ConvertFromUtf32(25), 25)
        Me.charToByte.Add(Char.ConvertFromUtf32(26), 26)
        Me.charToByte.Add(Char.ConvertFromUtf32(27), 27)
        Me.charToByte.Add(Char.ConvertFromUtf32(28), 28)
        Me.charToByte.Add(Char.ConvertFromUtf32(29), 29)
        Me.charToByte.Add(Char.ConvertFromUtf32(30), 30)
        Me.charToByte.Add(Char.ConvertFromUtf32(31), 31)
        Me.charToByte.Add(Char.ConvertFromUtf32(32), 32)
        Me.charToByte.Add(Char.ConvertFromUtf32(33), 33)
        Me.charToByte.Add(Char.ConvertFromUtf32(34), 34)
        Me.charToByte.Add(Char.ConvertFromUtf32(35), 35)
        Me.charToByte.Add(Char.ConvertFromUtf32(36), 36)
        Me.charToByte.Add(Char.ConvertFromUtf32(37), 37)
        Me.charToByte.Add(Char.ConvertFromUtf32(38), 38)
        Me.charToByte.Add(Char.ConvertFromUtf32(39), 39)
        Me.charToByte.Add(Char.ConvertFromUtf32(40), 40)
        Me.charToByte.Add(Char.ConvertFromUtf32(41), 41)
        Me.charToByte.Add(Char.ConvertFromUtf32(42), 42)
        Me.charToByte.Add(Char.ConvertFromUtf32(43), 43)
        Me.charToByte.Add(Char.ConvertFromUtf32(44), 44)
        Me.charToByte.Add(Char.ConvertFromUtf32(45), 45)
        Me.charToByte.Add(Char.ConvertFromUtf32(46), 46)
        Me.charToByte.Add(Char.ConvertFromUtf32(47), 47)
        Me.charToByte.Add(Char.ConvertFromUtf32(48), 48)
        Me.charToByte.Add(Char.ConvertFromUtf32(49), 49)
        Me.charToByte.Add(Char.ConvertFromUtf32(50), 50)
        Me.charToByte.Add(Char.ConvertFromUtf32(51), 51)
        Me.charToByte.Add(Char.ConvertFromUtf32(52), 52)
        Me.charToByte.Add(Char.ConvertFromUtf32(53), 53)
        Me.charToByte.Add(Char.ConvertFromUtf32(54), 54)
        Me.charToByte.Add(Char.ConvertFromUtf32(55), 55)
        Me.charToByte.Add(Char.ConvertFromUtf32(56), 56)
        Me.charToByte.Add(Char.ConvertFromUtf32(57), 57)
        Me.charToByte.Add(Char.ConvertFromUtf32(58), 58)
        Me.charToByte.Add(Char.ConvertFromUtf32(59), 59)
        Me.charToByte.Add(Char.ConvertFromUtf32(60), 60)
        Me.charToByte.Add(Char.ConvertFromUtf32(61), 61)
        Me.charToByte.Add(Char.ConvertFromUtf32(62), 62)
        Me.charToByte.Add(Char.ConvertFromUtf32(63), 63)
        Me.charToByte.Add(Char.ConvertFromUtf32(64), 64)
        Me.charToByte.Add(Char.ConvertFromUtf32(65), 65)
        Me.charToByte.Add(Char.ConvertFromUtf32(66), 66)
        Me.charToByte.Add(Char.ConvertFromUtf32(67), 67)
        Me.charToByte.Add(Char.ConvertFromUtf32(68), 68)
        Me.charToByte.Add(Char.ConvertFromUtf32(69), 69)
        Me.charToByte.Add(Char.ConvertFromUtf32(70), 70)
        Me.charToByte.Add(Char.ConvertFromUtf32(71), 71)
        Me.charToByte.Add(Char.ConvertFromUtf32(72), 72)
        Me.charToByte.Add(Char.ConvertFromUtf32(73), 73)
        Me.charToByte.Add(Char.ConvertFromUtf32(74), 74)
        Me.charToByte.Add(Char.ConvertFromUtf32(75), 75)
        Me.charToByte.Add(Char.ConvertFromUtf32(76), 76)
        Me.charToByte.Add(Char.ConvertFromUtf32(77), 77)
        Me.charToByte.Add(Char.ConvertFromUtf32(78), 78)
        Me.charToByte.Add(Char.ConvertFromUtf32(79), 79)
        Me.charToByte.Add(Char.ConvertFromUtf32(80), 80)
        Me.charToByte.Add(Char.ConvertFromUtf32(81), 81)
        Me.charToByte.Add(Char.ConvertFromUtf32(82), 82)
        Me.charToByte.Add(Char.ConvertFromUtf32(83), 83)
        Me.charToByte.Add(Char.ConvertFromUtf32(84), 84)
        Me.charToByte.Add(Char.ConvertFromUtf32(85), 85)
        Me.charToByte.Add(Char.ConvertFromUtf32(86), 86)
        Me.charToByte.Add(Char.ConvertFromUtf32(87), 87)
        Me.charToByte.Add(Char.ConvertFromUtf32(88), 88)
        Me.charToByte.Add(Char.ConvertFromUtf32(89), 89)
        Me.charToByte.Add(Char.ConvertFromUtf32(90), 90)
        Me.charToByte.Add(Char.ConvertFromUtf32(91), 91)
        Me.charToByte.Add(Char.ConvertFromUtf32(92), 92)
        Me.charToByte.Add(Char.ConvertFromUtf32(93), 93)
        Me.charToByte.Add(Char.ConvertFromUtf32(94), 94)
        Me.charToByte.Add(Char.ConvertFromUtf32(95), 95)
        Me.charToByte.Add(Char.ConvertFromUtf32(96), 96)
        Me.charToByte.Add(Char.ConvertFromUtf32(97), 97)
        Me.charToByte.Add(Char.ConvertFromUtf32(98), 98)
        Me.charToByte.Add(Char.ConvertFromUtf32(99), 99)
        Me.charToByte.Add(Char.ConvertFromUtf32(100), 100)
        Me.charToByte.Add(Char.ConvertFromUtf32(101), 101)
        Me.charToByte.Add(Char.ConvertFromUtf32(102), 102)
        Me.charToByte.Add(Char.ConvertFromUtf32(103), 103)
        Me.charToByte.Add(Char.ConvertFromUtf32(104), 104)
        Me.charToByte.Add(Char.ConvertFromUtf32(105), 105)
        Me.charToByte.Add(Char.ConvertFromUtf32(106), 106)
        Me.charToByte.Add(Char.ConvertFromUtf32(107), 107)
        Me.charToByte.Add(Char.ConvertFromUtf32(108), 108)
        Me.charToByte.Add(Char.ConvertFromUtf32(109), 109)
        Me.charToByte.Add(Char.ConvertFromUtf32(110), 110)
        Me.charToByte.Add(Char.ConvertFromUtf32(111), 111)
        Me.charToByte.Add(Char.ConvertFromUtf32(112), 112)
        Me.charToByte.Add(Char.ConvertFromUtf32(113), 113)
        Me.charToByte.Add(Char.ConvertFromUtf32(114), 114)
        Me.charToByte.Add(Char.ConvertFromUtf32(115), 115)
        Me.charToByte.Add(Char.ConvertFromUtf32(116), 116)
        Me.charToByte.Add(Char.ConvertFromUtf32(117), 117)
        Me.charToByte.Add(Char.ConvertFromUtf32(118), 118)
        Me.charToByte.Add(Char.ConvertFromUtf32(119), 119)
        Me.charToByte.Add(Char.ConvertFromUtf32(120), 120)
        Me.charToByte.Add(Char.ConvertFromUtf32(121), 121)
        Me.charToByte.Add(Char.ConvertFromUtf32(122), 122)
        Me.charToByte.Add(Char.ConvertFromUtf32(123), 123)
        Me.charToByte.Add(Char.ConvertFromUtf32(124), 124)
        Me.charToByte.Add(Char.ConvertFromUtf32(125), 125)
        Me.charToByte.Add(Char.ConvertFromUtf32(126), 126)
        Me.charToByte.Add(Char.ConvertFromUtf32(127), 127)
        Me.charToByte.Add(Char.ConvertFromUtf32(128), 128)
        Me.charToByte.Add(Char.ConvertFromUtf32(129), 129)
        Me.charToByte.Add(Char.ConvertFromUtf32(130), 130)
        Me.charToByte.Add(Char.ConvertFromUtf32(131), 131)
        Me.charToByte.Add(Char.ConvertFromUtf32(132), 132)
        Me.charToByte.Add(Char.ConvertFromUtf32(133), 133)
        Me.charToByte.Add(Char.ConvertFromUtf32(134), 134)
        Me.charToByte.Add(Char.ConvertFromUtf32(135), 135)
        Me.charToByte.Add(Char.ConvertFromUtf32(136), 136)
        Me.charToByte.Add(Char.ConvertFromUtf32(137), 137)
        Me.charToByte.Add(Char.ConvertFromUtf32(138), 138)
        Me.charToByte.Add(Char.ConvertFromUtf32(139), 139)
        Me.charToByte.Add(Char.ConvertFromUtf32(140), 140)
        Me.charToByte.Add(Char.ConvertFromUtf32(141), 141)
        Me.charToByte.Add(Char.ConvertFromUtf32(142), 142)
        Me.charToByte.Add(Char.ConvertFromUtf32(143), 143)
        Me.charToByte.Add(Char.ConvertFromUtf32(144), 144)
        Me.charToByte.Add(Char.ConvertFromUtf32(145), 145)
        Me.charToByte.Add(Char.ConvertFromUtf32(146), 146)
        Me.charToByte.Add(Char.ConvertFromUtf32(147), 147)
        Me.charToByte.Add(Char.ConvertFromUtf32(148), 148)
        Me.charToByte.Add(Char.ConvertFromUtf32(149), 149)
        Me.charToByte.Add(Char.ConvertFromUtf32(150), 150)
        Me.charToByte.Add(Char.ConvertFromUtf32(151), 151)
        Me.charToByte.Add(Char.ConvertFromUtf32(152), 152)
        Me.charToByte.Add(Char.ConvertFromUtf32(153), 153)
        Me.charToByte.Add(Char.ConvertFromUtf32(154), 154)
        Me.charToByte.Add(Char.ConvertFromUtf32(155), 155)
        Me.charToByte.Add(Char.ConvertFromUtf32(156), 156)
        Me.charToByte.Add(Char.ConvertFromUtf32(157), 157)
        Me.charToByte.Add(Char.ConvertFromUtf32(158), 158)
        Me.charToByte.Add(Char.ConvertFromUtf32(159), 159)
        Me.charToByte.Add(Char.ConvertFromUtf32(160), 160)
        ' From this entry on, byte and code point differ and follow the table's order. Code point
        ' 192 encodes as byte 161 and code point 180 as byte 168, while byte 161 decodes back to
        ' 192.
        Me.charToByte.Add(Char.ConvertFromUtf32(192), 161)
        Me.charToByte.Add(Char.ConvertFromUtf32(194), 162)
        Me.charToByte.Add(Char.ConvertFromUtf32(200), 163)
        Me.charToByte.Add(Char.ConvertFromUtf32(202), 164)
        Me.charToByte.Add(Char.ConvertFromUtf32(203), 165)
        Me.charToByte.Add(Char.ConvertFromUtf32(206), 166)
        Me.charToByte.Add(Char.ConvertFromUtf32(207), 167)
        Me.charToByte.Add(Char.ConvertFromUtf32(180), 168)
        Me.charToByte.Add(Char.ConvertFromUtf32(715), 169)
        Me.charToByte.Add(Char.ConvertFromUtf32(710), 170)
        Me.charToByte.Add(Char.ConvertFromUtf32(168), 171)
        Me.charToByte.Add(Char.ConvertFromUtf32(732), 172)
        Me.charToByte.Add(Char.ConvertFromUtf32(217), 173)
        Me.charToByte.Add(Char.ConvertFromUtf32(219), 174)
        ' Code points above 255, such as 8356 here and later 402, 710, 715, 732, 8212 and 9632,
        ' still take one byte each. That is why the count methods can return their input
        ' unchanged.
        Me.charToByte.Add(Char.ConvertFromUtf32(8356), 175)
        Me.charToByte.Add(Char.ConvertFromUtf32(175), 176)
        Me.charToByte.Add(Char.ConvertFromUtf32(221), 177)
        Me.charToByte.Add(Char.ConvertFromUtf32(253), 178)
        Me.charToByte.Add(Char.ConvertFromUtf32(176), 179)
        Me.charToByte.Add(Char.ConvertFromUtf32(199), 180)
        Me.charToByte.Add(Char.ConvertFromUtf32(231), 181)
        Me.charToByte.Add(Char.ConvertFromUtf32(209), 182)
        Me.charToByte.Add(Char.ConvertFromUtf32(241), 183)
        Me.charToByte.Add(Char.ConvertFromUtf32(161), 184)
        Me.charToByte.Add(Char.ConvertFromUtf32(191), 185)
        Me.charToByte.Add(Char.ConvertFromUtf32(164), 186)
        Me.charToByte.Add(Char.ConvertFromUtf32(163), 187)
        Me.charToByte.Add(Char.ConvertFromUtf32(165), 188)
        Me.charToByte.Add(Char.ConvertFromUtf32(167), 189)
        Me.charToByte.Add(Char.ConvertFromUtf32(402), 190)
        Me.charToByte.Add(Char.ConvertFromUtf32(162), 191)
        Me.charToByte.Add(Char.ConvertFromUtf32(226), 192)
        Me.charToByte.Add(Char.ConvertFromUtf32(234), 193)
        Me.charToByte.Add(Char.ConvertFromUtf32(244), 194)
        Me.charToByte.Add(Char.ConvertFromUtf32(251), 195)
        Me.charToByte.Add(Char.ConvertFromUtf32(225), 196)
        Me.charToByte.Add(Char.ConvertFromUtf32(233), 197)
        Me.charToByte.Add(Char.ConvertFromUtf32(243), 198)
        Me.charToByte.Add(Char.ConvertFromUtf32(250), 199)
        Me.charToByte.Add(Char.ConvertFromUtf32(224), 200)
        Me.charToByte.Add(Char.ConvertFromUtf32(232), 201)
        Me.charToByte.Add(Char.ConvertFromUtf32(242), 202)
        Me.charToByte.Add(Char.ConvertFromUtf32(249), 203)
        Me.charToByte.Add(Char.ConvertFromUtf32(228), 204)
        Me.charToByte.Add(Char.ConvertFromUtf32(235), 205)
        Me.charToByte.Add(Char.ConvertFromUtf32(246), 206)
        Me.charToByte.Add(Char.ConvertFromUtf32(252), 207)
        Me.charToByte.Add(Char.ConvertFromUtf32(197), 208)
        Me.charToByte.Add(Char.ConvertFromUtf32(238), 209)
        Me.charToByte.Add(Char.ConvertFromUtf32(216), 210)
        Me.charToByte.Add(Char.ConvertFromUtf32(198), 211)
        Me.charToByte.Add(Char.ConvertFromUtf32(229), 212)
        Me.charToByte.Add(Char.ConvertFromUtf32(237), 213)
        Me.charToByte.Add(Char.ConvertFromUtf32(248), 214)
        Me.charToByte.Add(Char.ConvertFromUtf32(230), 215)
        Me.charToByte.Add(Char.ConvertFromUtf32(196), 216)
        Me.charToByte.Add(Char.ConvertFromUtf32(236), 217)
        Me.charToByte.Add(Char.ConvertFromUtf32(214), 218)
        Me.charToByte.Add(Char.ConvertFromUtf32(220), 219)
        Me.charToByte.Add(Char.ConvertFromUtf32(201), 220)
        Me.charToByte.Add(Char.ConvertFromUtf32(239), 221)
        Me.charToByte.Add(Char.ConvertFromUtf32(223), 222)
        Me.charToByte.Add(Char.ConvertFromUtf32(212), 223)
        Me.charToByte.Add(Char.ConvertFromUtf32(193), 224)
        Me.charToByte.Add(Char.ConvertFromUtf32(195), 225)
        Me.charToByte.Add(Char.ConvertFromUtf32(227), 226)
        Me.charToByte.Add(Char.ConvertFromUtf32(208), 227)
        Me.charToByte.Add(Char.ConvertFromUtf32(240), 228)
        Me.charToByte.Add(Char.ConvertFromUtf32(205), 229)
        Me.charToByte.Add(Char.ConvertFromUtf32(204), 230)
        Me.charToByte.Add(Char.ConvertFromUtf32(211), 231)
        Me.charToByte.Add(Char.ConvertFromUtf32(210), 232)
        Me.charToByte.Add(Char.ConvertFromUtf32(213), 233)
        Me.charToByte.Add(Char.ConvertFromUtf32(245), 234)
        Me.charToByte.Add(Char.ConvertFromUtf32(352), 235)
        Me.charToByte.Add(Char.ConvertFromUtf32(353), 236)
        Me.charToByte.Add(Char.ConvertFromUtf32(218), 237)
        Me.charToByte.Add(Char.ConvertFromUtf32(376), 238)
        ' Code point 255 is registered only against byte 239. Since array index 255 repeats the
        ' same char, no char ever encodes to byte 255: decoding byte 255 and encoding the result
        ' yields 239.
        Me.charToByte.Add(Char.ConvertFromUtf32(255), 239)
        Me.charToByte.Add(Char.ConvertFromUtf32(222), 240)
        Me.charToByte.Add(Char.ConvertFromUtf32(254), 241)
        Me.charToByte.Add(Char.ConvertFromUtf32(183), 242)
        Me.charToByte.Add(Char.ConvertFromUtf32(181), 243)
        Me.charToByte.Add(Char.ConvertFromUtf32(182), 244)
        Me.charToByte.Add(Char.ConvertFromUtf32(190), 245)
        Me.charToByte.Add(Char.ConvertFromUtf32(8212), 246)
        Me.charToByte.Add(Char.ConvertFromUtf32(188), 247)
        Me.charToByte.Add(Char.ConvertFromUtf32(189), 248)
        Me.charToByte.Add(Char.ConvertFromUtf32(170), 249)
        Me.charToByte.Add(Char.ConvertFromUtf32(186), 250)
        Me.charToByte.Add(Char.ConvertFromUtf32(171), 251)
        Me.charToByte.Add(Char.ConvertFromUtf32(9632), 252)
        Me.charToByte.Add(Char.ConvertFromUtf32(187), 253)
        ' Last entry. Byte 254 pairs with code point 177, matching array index 254.
        Me.charToByte.Add(Char.ConvertFromUtf32(177), 254)
    End Sub


    ''' <summary>
    ''' Returns the number of bytes written, which always equals charCount because each char yields
    ''' exactly one byte. The caller must leave room in bytes from byteIndex for charCount entries.
    ''' </summary>
    Public Overrides Function GetBytes(chars As Char(), charIndex As Integer, charCount As Integer, bytes As Byte(), byteIndex As Integer) As Integer
        ' Arguments pass through unchanged, so range and null handling are whatever EncodeChars
        ' does.
        Return Me.EncodeChars(chars, charIndex, charCount, bytes, byteIndex)
    End Function

    ''' <summary>
    ''' Maps chars to bytes one to one through charToByte. An unmapped char becomes the byte of
    ''' replacementChar, so decoding cannot tell it apart from that char. Example: chars 65, 8364
    ''' encode to bytes 65, 63.
    ''' </summary>
    Private Function EncodeChars(chars As Char(), charIndex As Integer, charCount As Integer, _
        bytes As Byte(), byteIndex As Integer) As Integer
        Dim mapped As Byte
        Dim ch As Char
        Dim i As Integer

        ' There are no argument checks. A Nothing array or a range past either array's end fails
        ' at the array access in this loop, after the earlier positions have already been written.
        ' A charCount of zero or less skips the loop and is returned as given.
        For i = 0 To charCount - 1
            ' Source and destination advance on the same i. This relies on the one-to-one mapping:
            ' the byte for chars(charIndex + k) always lands at bytes(byteIndex + k).
            ch = chars(i + charIndex)

            ' Matching is exact per UTF-16 unit, with no normalization. Precomposed code point 233
            ' encodes as 197, but 101 followed by combining 769 encodes as 101 then 63. A surrogate
            ' pair yields two replacement bytes.
            Dim found As Boolean = Me.charToByte.TryGetValue(ch, mapped)

            ' a character without a mapping becomes the byte of replacementChar.
            bytes(byteIndex + i) = If(found, mapped, Me.charToByte(Me.replacementChar))
        Next

        ' The bytes written, which GetByteCount and GetMaxByteCount also predict by returning
        ' their input unchanged.
        Return charCount
    End Function


    ''' <summary>
    ''' Returns the number of chars written, always byteCount. The chars array must have room from
    ''' charIndex for byteCount entries.
    ''' </summary>
    Public Overloads Overrides Function GetChars(bytes As Byte(), byteIndex As Integer, byteCount As Integer, chars As Char(), charIndex As Integer) As Integer
        ' As with GetBytes, range and null handling are those of the private loop.
        Return Me.DecodeBytes(bytes, byteIndex, byteCount, chars, charIndex)
    End Function

    ''' <summary>
    ''' Decodes the whole array into a buffer sized to bytes.Length, since each byte produces one
    ''' char. An empty array gives an empty string, and Nothing fails when bytes.Length is read.
    ''' Example: bytes 72, 161, 175 become chars 72, 192, 8356.
    ''' </summary>
    Public Overrides Function GetString(bytes As Byte()) As String
        Dim chars As Char() = New Char(((bytes.Length) - 1)) {}

        Dim charCount As Integer = Me.GetChars(bytes, 0, bytes.Length, chars, 0)

        ' The string takes the full buffer. With one char per byte the buffer is exactly filled,
        ' so it needs no trimming to the returned count.
        Return New String(chars)
    End Function

    ''' <summary>
    ''' Maps each byte by direct array index into the shared byteToChar and writes one char per byte
    ''' at chars(charIndex + i). No dictionary is needed here because a byte value is already a
    ''' dense index from 0 to 255.
    ''' </summary>
    Private Function DecodeBytes(bytes As Byte(), byteIndex As Integer, byteCount As Integer, _
        chars As Char(), charIndex As Integer) As Integer
        Dim i As Integer
        Dim value As Byte
        Dim ch As Char

        ' As in EncodeChars, nothing is checked. A zero or negative byteCount writes nothing and
        ' is returned as given, while a range past either array's end fails partway through.
        For i = 0 To byteCount - 1
            value = bytes(i + byteIndex)
            ' byteToChar holds 256 entries, one per Byte value, so the table entry is taken. The
            ' ChrW(0) branch applies only to a value at or past the table length, which would
            ' arise only if the table were shortened. Example: byte 175 gives code point 8356, and
            ' bytes 239 and 255 both give code point 255.
            ch = CChar(If(value >= byteToChar.Length, ChrW(0), byteToChar(value)))

            chars(charIndex + i) = ch
        Next

        Return byteCount
    End Function


    ''' <summary>
    ''' Decodes like DecodeBytes, but a byte with no table entry raises an exception instead of
    ''' producing code point 0.
    ''' </summary>
    Private Function DecodeBytesStrict(bytes As Byte(), byteIndex As Integer, byteCount As Integer, _
        chars As Char(), charIndex As Integer) As Integer
        Dim i As Integer
        Dim value As Byte
        Dim message As String


        ' Same per-byte walk as DecodeBytes, writing chars(charIndex + i) from bytes(i +
        ' byteIndex).
        For i = 0 To byteCount - 1
            value = bytes(i + byteIndex)

            ' the byte value cannot be converted, use fallback.
            If value >= byteToChar.Length Then
                ' The message is a format string read from embedded resources, filled with the
                ' encoding's WebName and the byte value that has no entry.
                message = String.Format(EmbeddedResources.ReadLengthPrefixedString(7655), Me.WebName, value)

                ' Thrown from inside the loop, so chars from charIndex up to the failing position
                ' are already filled and the rest are left untouched.
                Throw New Text.EncoderFallbackException(message)
            Else

                ' An in-range byte indexes byteToChar directly and gives the same char DecodeBytes
                ' would.
                chars(charIndex + i) = byteToChar(value)
            End If
        Next

        Return byteCount
    End Function

    ''' <summary>
    ''' One byte per char regardless of content, so unmapped chars and each half of a surrogate pair
    ''' are counted too. This matches EncodeChars, which writes one replacement byte for each.
    ''' Neither chars nor index is read, so a Nothing array still returns count.
    ''' </summary>
    Public Overrides Function GetByteCount(chars As Char(), index As Integer, count As Integer) As Integer
        Return count
    End Function

    ''' <summary>
    ''' One char per byte, matching DecodeBytes. Neither bytes nor index is read, so the result is
    ''' count even for a Nothing array or an out-of-range index.
    ''' </summary>
    Public Overrides Function GetCharCount(bytes As Byte(), index As Integer, count As Integer) As Integer
        Return count
    End Function

    ''' <summary>
    ''' EncodeChars carries no state between calls and never widens a char, so the maximum equals
    ''' the exact count. A negative charCount is returned as given.
    ''' </summary>
    Public Overrides Function GetMaxByteCount(charCount As Integer) As Integer
        Return charCount
    End Function


    ''' <summary>
    ''' Mirrors GetMaxByteCount for decoding: byteCount bytes always yield exactly byteCount chars,
    ''' so a buffer of this size is always enough for DecodeBytes.
    ''' </summary>
    Public Overrides Function GetMaxCharCount(byteCount As Integer) As Integer
        Return byteCount
    End Function

    ''' <summary>
    ''' Return the total number of valid code points in this encoding
    ''' </summary>
    Public Shared ReadOnly Property TableSize() As Integer
        Get
            ' Counts array entries, which is 256 for the shared table. Both index 239 and index
            ' 255 decode to code point 255, so the table yields 255 distinct chars. Encoding can
            ' reach only bytes 0 to 254.
            Return byteToChar.Length
        End Get
    End Property
End Class
End Namespace
