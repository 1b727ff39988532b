''' <summary>
''' Loads coded entries from the configuration source and stores them under readable names.
''' </summary>
Public Class RecordLoader2
    Inherits RecordParser

    ''' <summary>
    ''' Keyed by the readable description from GetDescription, not by the raw key. Two source
    ''' keys that yield the same description cannot both be stored.
    ''' </summary>
    Public Entries As Dictionary(Of String, CacheEntry)

    ''' <summary>
    ''' Builds the whole table during construction. Any exception from key parsing or a
    ''' duplicate description ends construction, so no partly filled loader is returned. The
    ''' resolver parameter is ByRef but is never reassigned here.
    ''' </summary>
    Public Sub New(ByVal source As String, ByVal section As String, ByVal id As Integer, ByRef resolver As ValueResolver)
        ' The resolver is handed to the RecordParser base constructor first, and what the base
        ' keeps from it is not shown in this class. Entries is still Nothing while that call runs
        ' and is only created by the next statement. So nothing reached from the base constructor
        ' can see a dictionary. The same resolver object is then queried directly in the loop
        ' below for the source entries.
        MyBase.New(resolver)
        ' A new dictionary is created for every loader. This is a public field, so callers can
        ' replace or change it after construction.
        Entries = New Dictionary(Of String, CacheEntry)()

        ' Entries are processed in the order GetValues returns them. That order decides which
        ' of two colliding descriptions is added first and which one causes the exception.
        For Each item As KeyValuePair(Of String, String) In resolver.GetValues(source, StringTable.GetString(66901), section, id, True, False)
            ' A null key cannot go through GetDescription, so it is stored directly under the
            ' empty name. GetDescription's Case Else also produces the empty name, so these two
            ' can meet. If the null key is stored first, a later parsed key whose description is
            ' empty makes Entries.Add throw. If the parsed key comes first, this branch replaces
            ' its entry without any error.
            If item.Key Is Nothing Then
                ' Unlike the other two branches, this one checks before it stores, so repeated
                ' null keys never throw. The first null key is added here and each later one
                ' overwrites it. Only the last null-key value in GetValues order survives the
                ' loop.
                If Not Entries.ContainsKey("") Then
                    ' This entry is tagged Unknown whatever its value is. A null key with ordinary
                    ' text is therefore not marked Text, while a non-null key with text is marked
                    ' Text in the last branch.
                    Entries.Add("", CacheEntry.Create(ValueKinds.[Enum].Unknown, item.Value))
                Else
                    ' Assigning through the indexer keeps the dictionary size the same and
                    ' discards the earlier value. That includes a value stored under the empty
                    ' name by a parsed key whose group or index was zero or below.
                    Entries("") = CacheEntry.Create(ValueKinds.[Enum].Unknown, item.Value)
                End If
            ElseIf item.Value Is Nothing Then
                ' Only non-null keys reach this branch, so ParseKey never sees Nothing from
                ' here. A null value is still stored under its derived name, marked Unknown
                ' rather than Text. Dictionary.Add throws ArgumentException if the description
                ' is already present.
                Entries.Add(GetDescription(item.Key), CacheEntry.Create(ValueKinds.[Enum].Unknown, item.Value))
            Else
                ' The value is stored as text exactly as returned. No numeric conversion
                ' happens here, even though the key is numeric. Add throws on a duplicate
                ' description, the same as the null-value branch.
                Entries.Add(GetDescription(item.Key), CacheEntry.Create(ValueKinds.[Enum].Text, item.Value))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Splits a key into its group and index numbers.
    ''' </summary>
    Private Sub ParseKey(ByRef group As Integer, ByRef index As Integer, ByVal key As String)
        ' The key is ByVal, so trimming and replacing never change the caller's string.
        ' Replace removes every occurrence of the token, not just one at the start or end.
        key = key.Trim().Replace(StringTable.GetString(52962), "")
        ' Only the end of the key is tested. However, the Replace inside this block strips
        ' every occurrence of the token, including any in the middle of the key.
        If key.EndsWith(StringTable.GetString(91)) Then
            ' This test runs after the first token has already been removed. So a key that ends
            ' with this token only once the first token is gone is still caught. For example, take
            ' a key made of two numbers, then this token, then the first token. The first Replace
            ' removes the trailing first token, the key now ends with this token, and it is
            ' removed here. If this token appears only in the middle, the EndsWith test fails and
            ' the token stays in the key, reaching Split and CInt unchanged.
            key = key.Replace(StringTable.GetString(91), "")
        End If

        ' RemoveEmptyEntries drops the empty pieces made by leading, trailing or repeated
        ' separators. So parts(0) and parts(1) are the first two non-empty pieces, and any
        ' pieces after them are ignored.
        Dim parts As String() = key.Split(New String() {StringTable.GetString(53033)}, StringSplitOptions.RemoveEmptyEntries)
        ' With fewer than two pieces, parts(1) throws IndexOutOfRangeException. A piece that
        ' CInt cannot convert throws InvalidCastException. Neither is caught here or in the
        ' constructor, so one bad key stops the whole load.
        group = CInt(parts(0))
        ' group has already been written when this line runs. A failure here leaves group set and
        ' index untouched, but GetDescription discards both because the exception propagates. CInt
        ' on a string converts through a floating-point value and rounds to the nearest even
        ' integer, so a piece of 2.5 gives 2 and 3.5 gives 4. A number outside the Integer range
        ' throws OverflowException.
        index = CInt(parts(1))
    End Sub

    ''' <summary>
    ''' Returns the readable name for a key.
    ''' </summary>
    Private Function GetDescription(ByVal key As String) As String
        ' A key is turned into a name in two stages. ParseKey first reduces the text to a group
        ' and an index, then the Select below maps that pair to table text. After parsing only the
        ' pair matters, and the constructor uses the returned text as the dictionary key.
        Dim description As String
        ' Starts at zero because the values are filled ByRef by ParseKey. If ParseKey throws,
        ' no description is returned at all.
        Dim group As Integer = 0
        ' ByRef arguments must be variables, so both numbers need locals that ParseKey can write
        ' into before the Select reads them.
        Dim index As Integer = 0

        ' ParseKey trims, strips tokens and drops every piece after the second, so different key
        ' strings can reduce to the same pair. For example, two keys that differ only in
        ' surrounding spaces, or only in a third piece, yield the same group and index. They then
        ' get the same description, and the second one makes Entries.Add in the constructor throw.
        ParseKey(group, index, key)

        ' Select Case True tests each Case expression in order and takes the first one that is
        ' true. Moving cases around changes results only where conditions overlap, which means
        ' the final range case.
        Select Case True
            ' Groups 2, 3, 4, 7 and 8 have a fixed name only for indexes 1 to 4. Any other
            ' positive index in these groups matches none of their cases and reaches the
            ' generic range case near the end. For example, group 3 with index 6 produces the
            ' generic form with the number 3.
            Case group = 2 AndAlso index = 1
                ' The fixed-name groups give each index from 1 to 4 its own complete table text
                ' rather than building it from a prefix and GetSuffix. Group 2 with index 5 skips
                ' all four of these cases and is named by the generic range case, with the number
                ' 2 in the text.
                description = StringTable.GetString(38846)
            Case group = 2 AndAlso index = 2
                description = StringTable.GetString(53040)
            Case group = 2 AndAlso index = 3
                description = StringTable.GetString(188)
            Case group = 2 AndAlso index = 4
                description = StringTable.GetString(169)
            ' Group 3 works the same way as group 2. An index of zero or below matches none of
            ' these cases and also fails the range case, so it ends in Case Else with an empty
            ' name.
            Case group = 3 AndAlso index = 1
                description = StringTable.GetString(38815)
            Case group = 3 AndAlso index = 2
                description = StringTable.GetString(39648)
            Case group = 3 AndAlso index = 3
                description = StringTable.GetString(13355)
            Case group = 3 AndAlso index = 4
                description = StringTable.GetString(8528)
            ' Group 4 also has four fixed names. Group 4 with index 0 ends with the empty name.
            ' Group 5 with index 0, just below, does not, because the case for group 5 never tests
            ' the index.
            Case group = 4 AndAlso index = 1
                description = StringTable.GetString(13434)
            Case group = 4 AndAlso index = 2
                description = StringTable.GetString(39277)
            Case group = 4 AndAlso index = 3
                description = StringTable.GetString(8456)
            Case group = 4 AndAlso index = 4
                description = StringTable.GetString(24162)
            ' Group-wide form: the group's prefix followed by GetSuffix(index). GetSuffix
            ' returns empty text outside 1 to 4. So every such index in one group gives the
            ' bare prefix, and a second key of that kind in the same group collides in
            ' Entries.
            Case group = 5
                ' This case tests only the group, so it matches group 5 with any index, including
                ' zero and negative ones, before the range case or Case Else are reached. Group 5
                ' with index 3 gives the prefix joined to GetSuffix(3). Group 5 with index 0 or -1
                ' gives the bare prefix, not the empty name.
                description = StringTable.GetString(53077) & GetSuffix(index)
            Case group = 6
                ' Group 6 follows the same rule as group 5. Keys in groups 5 and 6 never reach the
                ' generic form, so their names never contain the group number.
                description = StringTable.GetString(53112) & GetSuffix(index)
            ' Groups 7 and 8 go back to fixed per-index names, placed after groups 5 and 6. All of
            ' these conditions test distinct group numbers, so their order among themselves does
            ' not change any result.
            Case group = 7 AndAlso index = 1
                description = StringTable.GetString(53155)
            Case group = 7 AndAlso index = 2
                description = StringTable.GetString(53182)
            Case group = 7 AndAlso index = 3
                description = StringTable.GetString(8494)
            Case group = 7 AndAlso index = 4
                description = StringTable.GetString(24233)
            Case group = 8 AndAlso index = 1
                description = StringTable.GetString(53207)
            Case group = 8 AndAlso index = 2
                description = StringTable.GetString(53238)
            Case group = 8 AndAlso index = 3
                description = StringTable.GetString(39538)
            Case group = 8 AndAlso index = 4
                ' This is the last fixed name. Groups 7 and 8 with index 5 or more fall to the
                ' generic range case, like groups 2 to 4, and with index zero or below they end in
                ' Case Else.
                description = StringTable.GetString(10086)
            Case group = 9
                ' Groups 9, 10 and 11 use the group-wide form. Group 10 with index 2, for example,
                ' gives the prefix from table entry 53304 followed by GetSuffix(2). Group 10 with
                ' index 6 gives that prefix alone.
                description = StringTable.GetString(53267) & GetSuffix(index)
            Case group = 10
                description = StringTable.GetString(53304) & GetSuffix(index)
            Case group = 11
                description = StringTable.GetString(53339) & GetSuffix(index)
            ' Groups 1 and 12 to 35 have no case of their own and fall to the generic range
            ' case. The same applies to 235, 253, 263, 283 and 293, which are skipped in the
            ' sequence below.
            Case group = 36
                ' Group 36 starts the long group-wide run. Group 12 with index 1 gets the generic
                ' numbered name, while group 36 with index 1 gets its own prefix followed by
                ' GetSuffix(1).
                description = StringTable.GetString(53378) & GetSuffix(index)
            Case group = 37
                description = StringTable.GetString(53419) & GetSuffix(index)
            Case group = 38
                description = StringTable.GetString(53458) & GetSuffix(index)
            Case group = 39
                description = StringTable.GetString(53497) & GetSuffix(index)
            Case group = 40
                description = StringTable.GetString(53536) & GetSuffix(index)
            Case group = 41
                description = StringTable.GetString(53575) & GetSuffix(index)
            Case group = 42
                description = StringTable.GetString(53614) & GetSuffix(index)
            Case group = 43
                description = StringTable.GetString(53653) & GetSuffix(index)
            Case group = 44
                description = StringTable.GetString(53694) & GetSuffix(index)
            Case group = 45
                description = StringTable.GetString(53733) & GetSuffix(index)
            Case group = 46
                description = StringTable.GetString(53772) & GetSuffix(index)
            Case group = 47
                description = StringTable.GetString(53811) & GetSuffix(index)
            Case group = 48
                description = StringTable.GetString(53854) & GetSuffix(index)
            Case group = 49
                description = StringTable.GetString(53897) & GetSuffix(index)
            Case group = 50
                description = StringTable.GetString(53940) & GetSuffix(index)
            Case group = 51
                description = StringTable.GetString(53985) & GetSuffix(index)
            Case group = 52
                description = StringTable.GetString(54024) & GetSuffix(index)
            Case group = 53
                description = StringTable.GetString(54069) & GetSuffix(index)
            Case group = 54
                description = StringTable.GetString(54108) & GetSuffix(index)
            Case group = 55
                description = StringTable.GetString(54149) & GetSuffix(index)
            Case group = 56
                description = StringTable.GetString(54188) & GetSuffix(index)
            Case group = 57
                description = StringTable.GetString(54225) & GetSuffix(index)
            Case group = 58
                description = StringTable.GetString(54262) & GetSuffix(index)
            Case group = 59
                description = StringTable.GetString(54299) & GetSuffix(index)
            Case group = 60
                description = StringTable.GetString(54336) & GetSuffix(index)
            Case group = 61
                description = StringTable.GetString(54373) & GetSuffix(index)
            Case group = 62
                description = StringTable.GetString(54410) & GetSuffix(index)
            Case group = 63
                description = StringTable.GetString(54449) & GetSuffix(index)
            Case group = 64
                description = StringTable.GetString(54486) & GetSuffix(index)
            Case group = 65
                description = StringTable.GetString(54523) & GetSuffix(index)
            Case group = 66
                description = StringTable.GetString(54560) & GetSuffix(index)
            Case group = 67
                description = StringTable.GetString(54601) & GetSuffix(index)
            Case group = 68
                description = StringTable.GetString(54642) & GetSuffix(index)
            Case group = 69
                description = StringTable.GetString(54683) & GetSuffix(index)
            Case group = 70
                description = StringTable.GetString(54726) & GetSuffix(index)
            Case group = 71
                description = StringTable.GetString(54763) & GetSuffix(index)
            Case group = 72
                description = StringTable.GetString(54806) & GetSuffix(index)
            Case group = 73
                description = StringTable.GetString(54843) & GetSuffix(index)
            Case group = 74
                description = StringTable.GetString(54882) & GetSuffix(index)
            Case group = 75
                description = StringTable.GetString(54929) & GetSuffix(index)
            Case group = 76
                description = StringTable.GetString(54974) & GetSuffix(index)
            Case group = 77
                description = StringTable.GetString(55019) & GetSuffix(index)
            Case group = 78
                description = StringTable.GetString(55064) & GetSuffix(index)
            Case group = 79
                description = StringTable.GetString(55109) & GetSuffix(index)
            Case group = 80
                description = StringTable.GetString(55154) & GetSuffix(index)
            Case group = 81
                description = StringTable.GetString(55199) & GetSuffix(index)
            Case group = 82
                description = StringTable.GetString(55246) & GetSuffix(index)
            Case group = 83
                description = StringTable.GetString(55291) & GetSuffix(index)
            Case group = 84
                description = StringTable.GetString(55336) & GetSuffix(index)
            Case group = 85
                description = StringTable.GetString(55381) & GetSuffix(index)
            Case group = 86
                description = StringTable.GetString(55430) & GetSuffix(index)
            Case group = 87
                description = StringTable.GetString(55479) & GetSuffix(index)
            Case group = 88
                description = StringTable.GetString(55528) & GetSuffix(index)
            Case group = 89
                description = StringTable.GetString(55579) & GetSuffix(index)
            Case group = 90
                description = StringTable.GetString(55624) & GetSuffix(index)
            Case group = 91
                description = StringTable.GetString(55675) & GetSuffix(index)
            Case group = 92
                description = StringTable.GetString(55720) & GetSuffix(index)
            Case group = 93
                description = StringTable.GetString(55767) & GetSuffix(index)
            Case group = 94
                description = StringTable.GetString(55820) & GetSuffix(index)
            Case group = 95
                description = StringTable.GetString(55871) & GetSuffix(index)
            Case group = 96
                description = StringTable.GetString(55922) & GetSuffix(index)
            Case group = 97
                description = StringTable.GetString(55973) & GetSuffix(index)
            Case group = 98
                description = StringTable.GetString(56024) & GetSuffix(index)
            Case group = 99
                ' Every group-wide case has the same shape: one table entry for the prefix and
                ' GetSuffix for the ending. A new group case of this shape must sit above the
                ' range case. Placed after it, the new case could only match keys with an index of
                ' zero or below.
                description = StringTable.GetString(56075) & GetSuffix(index)
            Case group = 100
                description = StringTable.GetString(56126) & GetSuffix(index)
            Case group = 101
                description = StringTable.GetString(56179) & GetSuffix(index)
            Case group = 102
                description = StringTable.GetString(56230) & GetSuffix(index)
            Case group = 103
                description = StringTable.GetString(56281) & GetSuffix(index)
            Case group = 104
                description = StringTable.GetString(56332) & GetSuffix(index)
            Case group = 105
                description = StringTable.GetString(56387) & GetSuffix(index)
            Case group = 106
                description = StringTable.GetString(56442) & GetSuffix(index)
            Case group = 107
                description = StringTable.GetString(56497) & GetSuffix(index)
            Case group = 108
                description = StringTable.GetString(56554) & GetSuffix(index)
            Case group = 109
                description = StringTable.GetString(56605) & GetSuffix(index)
            Case group = 110
                description = StringTable.GetString(56662) & GetSuffix(index)
            Case group = 111
                description = StringTable.GetString(56713) & GetSuffix(index)
            Case group = 112
                description = StringTable.GetString(56766) & GetSuffix(index)
            Case group = 113
                description = StringTable.GetString(56815) & GetSuffix(index)
            Case group = 114
                description = StringTable.GetString(56862) & GetSuffix(index)
            Case group = 115
                description = StringTable.GetString(56909) & GetSuffix(index)
            Case group = 116
                description = StringTable.GetString(56956) & GetSuffix(index)
            Case group = 117
                description = StringTable.GetString(57003) & GetSuffix(index)
            Case group = 118
                description = StringTable.GetString(57050) & GetSuffix(index)
            Case group = 119
                description = StringTable.GetString(57097) & GetSuffix(index)
            Case group = 120
                description = StringTable.GetString(57146) & GetSuffix(index)
            Case group = 121
                description = StringTable.GetString(57193) & GetSuffix(index)
            Case group = 122
                description = StringTable.GetString(57240) & GetSuffix(index)
            Case group = 123
                description = StringTable.GetString(57287) & GetSuffix(index)
            Case group = 124
                description = StringTable.GetString(57338) & GetSuffix(index)
            Case group = 125
                description = StringTable.GetString(57389) & GetSuffix(index)
            Case group = 126
                description = StringTable.GetString(57440) & GetSuffix(index)
            Case group = 127
                description = StringTable.GetString(57493) & GetSuffix(index)
            Case group = 128
                description = StringTable.GetString(57540) & GetSuffix(index)
            Case group = 129
                description = StringTable.GetString(57593) & GetSuffix(index)
            Case group = 130
                description = StringTable.GetString(57640) & GetSuffix(index)
            Case group = 131
                description = StringTable.GetString(57689) & GetSuffix(index)
            Case group = 132
                description = StringTable.GetString(57728) & GetSuffix(index)
            Case group = 133
                description = StringTable.GetString(57765) & GetSuffix(index)
            Case group = 134
                description = StringTable.GetString(57802) & GetSuffix(index)
            Case group = 135
                description = StringTable.GetString(57839) & GetSuffix(index)
            Case group = 136
                description = StringTable.GetString(57876) & GetSuffix(index)
            Case group = 137
                description = StringTable.GetString(57913) & GetSuffix(index)
            Case group = 138
                description = StringTable.GetString(57950) & GetSuffix(index)
            Case group = 139
                description = StringTable.GetString(57989) & GetSuffix(index)
            Case group = 140
                description = StringTable.GetString(58026) & GetSuffix(index)
            Case group = 141
                description = StringTable.GetString(58063) & GetSuffix(index)
            Case group = 142
                description = StringTable.GetString(58100) & GetSuffix(index)
            Case group = 143
                description = StringTable.GetString(58141) & GetSuffix(index)
            Case group = 144
                description = StringTable.GetString(58182) & GetSuffix(index)
            Case group = 145
                description = StringTable.GetString(58223) & GetSuffix(index)
            Case group = 146
                description = StringTable.GetString(58266) & GetSuffix(index)
            Case group = 147
                description = StringTable.GetString(58303) & GetSuffix(index)
            Case group = 148
                description = StringTable.GetString(58346) & GetSuffix(index)
            Case group = 149
                description = StringTable.GetString(58383) & GetSuffix(index)
            Case group = 150
                description = StringTable.GetString(58422) & GetSuffix(index)
            Case group = 151
                description = StringTable.GetString(58471) & GetSuffix(index)
            Case group = 152
                description = StringTable.GetString(58518) & GetSuffix(index)
            Case group = 153
                description = StringTable.GetString(58565) & GetSuffix(index)
            Case group = 154
                description = StringTable.GetString(58612) & GetSuffix(index)
            Case group = 155
                description = StringTable.GetString(58659) & GetSuffix(index)
            Case group = 156
                description = StringTable.GetString(58706) & GetSuffix(index)
            Case group = 157
                description = StringTable.GetString(58753) & GetSuffix(index)
            Case group = 158
                description = StringTable.GetString(58802) & GetSuffix(index)
            Case group = 159
                description = StringTable.GetString(58849) & GetSuffix(index)
            Case group = 160
                description = StringTable.GetString(58896) & GetSuffix(index)
            Case group = 161
                description = StringTable.GetString(58943) & GetSuffix(index)
            Case group = 162
                ' Only the group is compared here, so group 162 with index 0 gives the bare
                ' prefix. Index 5 and index 9 in this group give the same text, so any two of
                ' these three keys collide in one load.
                description = StringTable.GetString(58994) & GetSuffix(index)
            Case group = 163
                description = StringTable.GetString(59045) & GetSuffix(index)
            Case group = 164
                description = StringTable.GetString(59096) & GetSuffix(index)
            Case group = 165
                description = StringTable.GetString(59149) & GetSuffix(index)
            Case group = 166
                description = StringTable.GetString(59196) & GetSuffix(index)
            Case group = 167
                description = StringTable.GetString(59249) & GetSuffix(index)
            Case group = 168
                description = StringTable.GetString(59296) & GetSuffix(index)
            Case group = 169
                description = StringTable.GetString(59345) & GetSuffix(index)
            Case group = 170
                description = StringTable.GetString(59392) & GetSuffix(index)
            Case group = 171
                description = StringTable.GetString(59437) & GetSuffix(index)
            Case group = 172
                description = StringTable.GetString(59482) & GetSuffix(index)
            Case group = 173
                description = StringTable.GetString(59527) & GetSuffix(index)
            Case group = 174
                description = StringTable.GetString(59572) & GetSuffix(index)
            Case group = 175
                description = StringTable.GetString(59617) & GetSuffix(index)
            Case group = 176
                description = StringTable.GetString(59662) & GetSuffix(index)
            Case group = 177
                description = StringTable.GetString(59709) & GetSuffix(index)
            Case group = 178
                description = StringTable.GetString(59754) & GetSuffix(index)
            Case group = 179
                description = StringTable.GetString(59799) & GetSuffix(index)
            Case group = 180
                description = StringTable.GetString(59844) & GetSuffix(index)
            Case group = 181
                description = StringTable.GetString(59893) & GetSuffix(index)
            Case group = 182
                description = StringTable.GetString(59942) & GetSuffix(index)
            Case group = 183
                description = StringTable.GetString(59991) & GetSuffix(index)
            Case group = 184
                description = StringTable.GetString(60042) & GetSuffix(index)
            Case group = 185
                description = StringTable.GetString(60087) & GetSuffix(index)
            Case group = 186
                description = StringTable.GetString(60138) & GetSuffix(index)
            Case group = 187
                description = StringTable.GetString(60183) & GetSuffix(index)
            Case group = 188
                description = StringTable.GetString(60230) & GetSuffix(index)
            Case group = 189
                description = StringTable.GetString(60281) & GetSuffix(index)
            Case group = 190
                description = StringTable.GetString(60330) & GetSuffix(index)
            Case group = 191
                description = StringTable.GetString(60379) & GetSuffix(index)
            Case group = 192
                description = StringTable.GetString(60428) & GetSuffix(index)
            Case group = 193
                description = StringTable.GetString(60477) & GetSuffix(index)
            Case group = 194
                description = StringTable.GetString(60526) & GetSuffix(index)
            Case group = 195
                description = StringTable.GetString(60575) & GetSuffix(index)
            Case group = 196
                description = StringTable.GetString(60626) & GetSuffix(index)
            Case group = 197
                description = StringTable.GetString(60675) & GetSuffix(index)
            Case group = 198
                description = StringTable.GetString(60724) & GetSuffix(index)
            Case group = 199
                description = StringTable.GetString(60773) & GetSuffix(index)
            Case group = 200
                description = StringTable.GetString(60826) & GetSuffix(index)
            Case group = 201
                description = StringTable.GetString(60879) & GetSuffix(index)
            Case group = 202
                description = StringTable.GetString(60932) & GetSuffix(index)
            Case group = 203
                description = StringTable.GetString(60987) & GetSuffix(index)
            Case group = 204
                description = StringTable.GetString(61036) & GetSuffix(index)
            Case group = 205
                description = StringTable.GetString(61091) & GetSuffix(index)
            Case group = 206
                description = StringTable.GetString(61140) & GetSuffix(index)
            Case group = 207
                description = StringTable.GetString(61191) & GetSuffix(index)
            Case group = 208
                description = StringTable.GetString(61232) & GetSuffix(index)
            Case group = 209
                description = StringTable.GetString(61273) & GetSuffix(index)
            Case group = 210
                description = StringTable.GetString(61336) & GetSuffix(index)
            Case group = 211
                description = StringTable.GetString(61399) & GetSuffix(index)
            Case group = 212
                description = StringTable.GetString(61456) & GetSuffix(index)
            Case group = 213
                description = StringTable.GetString(61513) & GetSuffix(index)
            Case group = 214
                description = StringTable.GetString(61578) & GetSuffix(index)
            Case group = 215
                description = StringTable.GetString(61643) & GetSuffix(index)
            Case group = 216
                description = StringTable.GetString(61714) & GetSuffix(index)
            Case group = 217
                description = StringTable.GetString(61785) & GetSuffix(index)
            Case group = 218
                description = StringTable.GetString(61852) & GetSuffix(index)
            Case group = 219
                description = StringTable.GetString(61919) & GetSuffix(index)
            Case group = 220
                description = StringTable.GetString(61976) & GetSuffix(index)
            Case group = 221
                description = StringTable.GetString(62033) & GetSuffix(index)
            Case group = 222
                description = StringTable.GetString(62100) & GetSuffix(index)
            Case group = 223
                description = StringTable.GetString(62167) & GetSuffix(index)
            Case group = 224
                description = StringTable.GetString(62232) & GetSuffix(index)
            Case group = 225
                description = StringTable.GetString(62297) & GetSuffix(index)
            Case group = 226
                description = StringTable.GetString(62366) & GetSuffix(index)
            Case group = 227
                description = StringTable.GetString(62435) & GetSuffix(index)
            Case group = 228
                description = StringTable.GetString(62488) & GetSuffix(index)
            Case group = 229
                description = StringTable.GetString(62559) & GetSuffix(index)
            Case group = 230
                description = StringTable.GetString(62610) & GetSuffix(index)
            Case group = 231
                description = StringTable.GetString(62675) & GetSuffix(index)
            Case group = 232
                description = StringTable.GetString(62740) & GetSuffix(index)
            Case group = 233
                description = StringTable.GetString(62805) & GetSuffix(index)
            Case group = 234
                description = StringTable.GetString(62870) & GetSuffix(index)
            Case group = 236
                ' Group 236 is checked directly after group 234. Group 235 has no case, so it
                ' reaches the range case and gets generic names that contain the number 235
                ' instead of a table prefix.
                description = StringTable.GetString(62931) & GetSuffix(index)
            Case group = 237
                description = StringTable.GetString(62972) & GetSuffix(index)
            Case group = 238
                description = StringTable.GetString(63011) & GetSuffix(index)
            Case group = 239
                description = StringTable.GetString(63058) & GetSuffix(index)
            Case group = 240
                description = StringTable.GetString(63111) & GetSuffix(index)
            Case group = 241
                description = StringTable.GetString(63160) & GetSuffix(index)
            Case group = 242
                description = StringTable.GetString(63199) & GetSuffix(index)
            Case group = 243
                description = StringTable.GetString(63248) & GetSuffix(index)
            Case group = 244
                description = StringTable.GetString(63295) & GetSuffix(index)
            Case group = 245
                description = StringTable.GetString(63346) & GetSuffix(index)
            Case group = 246
                description = StringTable.GetString(63399) & GetSuffix(index)
            Case group = 247
                description = StringTable.GetString(63466) & GetSuffix(index)
            Case group = 248
                description = StringTable.GetString(63533) & GetSuffix(index)
            Case group = 249
                description = StringTable.GetString(63600) & GetSuffix(index)
            Case group = 250
                description = StringTable.GetString(63667) & GetSuffix(index)
            Case group = 251
                description = StringTable.GetString(63734) & GetSuffix(index)
            Case group = 252
                description = StringTable.GetString(63785) & GetSuffix(index)
            Case group = 254
                ' Group 254 follows 252. Group 254 with index 5 or more gives its bare prefix,
                ' whereas group 253 with index 5 gives the generic text with 253 and no suffix.
                description = StringTable.GetString(63846) & GetSuffix(index)
            Case group = 255
                description = StringTable.GetString(63897) & GetSuffix(index)
            Case group = 256
                description = StringTable.GetString(63942) & GetSuffix(index)
            Case group = 257
                description = StringTable.GetString(63995) & GetSuffix(index)
            Case group = 258
                description = StringTable.GetString(64054) & GetSuffix(index)
            Case group = 259
                description = StringTable.GetString(64109) & GetSuffix(index)
            Case group = 260
                description = StringTable.GetString(64154) & GetSuffix(index)
            Case group = 261
                description = StringTable.GetString(64209) & GetSuffix(index)
            Case group = 262
                description = StringTable.GetString(64262) & GetSuffix(index)
            Case group = 264
                ' Group 264 picks up after 262. Group 263 with index 2 gives generic text
                ' containing 263 followed by GetSuffix(2). Group 264 with index 2 gives its own
                ' prefix followed by the same suffix.
                description = StringTable.GetString(64319) & GetSuffix(index)
            Case group = 265
                description = StringTable.GetString(64372) & GetSuffix(index)
            Case group = 266
                description = StringTable.GetString(64419) & GetSuffix(index)
            Case group = 267
                description = StringTable.GetString(64474) & GetSuffix(index)
            Case group = 268
                description = StringTable.GetString(64535) & GetSuffix(index)
            Case group = 269
                description = StringTable.GetString(64592) & GetSuffix(index)
            Case group = 270
                description = StringTable.GetString(64639) & GetSuffix(index)
            Case group = 271
                description = StringTable.GetString(64696) & GetSuffix(index)
            Case group = 272
                description = StringTable.GetString(64751) & GetSuffix(index)
            Case group = 273
                description = StringTable.GetString(64810) & GetSuffix(index)
            Case group = 274
                description = StringTable.GetString(64893) & GetSuffix(index)
            Case group = 275
                description = StringTable.GetString(64996) & GetSuffix(index)
            Case group = 276
                description = StringTable.GetString(65093) & GetSuffix(index)
            Case group = 277
                description = StringTable.GetString(65198) & GetSuffix(index)
            Case group = 278
                description = StringTable.GetString(65309) & GetSuffix(index)
            Case group = 279
                description = StringTable.GetString(65416) & GetSuffix(index)
            Case group = 280
                description = StringTable.GetString(65513) & GetSuffix(index)
            Case group = 281
                description = StringTable.GetString(65620) & GetSuffix(index)
            Case group = 282
                description = StringTable.GetString(65725) & GetSuffix(index)
            Case group = 284
                ' Group 284 follows 282. Group 283 has no case, so between 282 and 284 it is the
                ' only group that ends with the empty name when its index is zero or below.
                description = StringTable.GetString(65834) & GetSuffix(index)
            Case group = 285
                description = StringTable.GetString(65887) & GetSuffix(index)
            Case group = 286
                description = StringTable.GetString(65934) & GetSuffix(index)
            Case group = 287
                description = StringTable.GetString(65989) & GetSuffix(index)
            Case group = 288
                description = StringTable.GetString(66050) & GetSuffix(index)
            Case group = 289
                description = StringTable.GetString(66107) & GetSuffix(index)
            Case group = 290
                description = StringTable.GetString(66154) & GetSuffix(index)
            Case group = 291
                description = StringTable.GetString(66211) & GetSuffix(index)
            Case group = 292
                description = StringTable.GetString(66266) & GetSuffix(index)
            Case group = 294
                ' Group 294 follows 292. Group 293 with index 0 gets the empty name, while groups
                ' 292 and 294 with index 0 get their bare prefixes.
                description = StringTable.GetString(66325) & GetSuffix(index)
            Case group = 295
                description = StringTable.GetString(66380) & GetSuffix(index)
            Case group = 296
                description = StringTable.GetString(66429) & GetSuffix(index)
            Case group = 297
                description = StringTable.GetString(66486) & GetSuffix(index)
            Case group = 298
                description = StringTable.GetString(66549) & GetSuffix(index)
            Case group = 299
                description = StringTable.GetString(66608) & GetSuffix(index)
            Case group = 300
                description = StringTable.GetString(66657) & GetSuffix(index)
            Case group = 301
                description = StringTable.GetString(66716) & GetSuffix(index)
            Case group = 302
                description = StringTable.GetString(66773) & GetSuffix(index)
            Case group = 303
                ' Group 303 is the highest group with its own case. Any larger group, such as 304
                ' or 1000, is named by the range case below when its index is positive and ends in
                ' Case Else otherwise.
                description = StringTable.GetString(66834) & GetSuffix(index)
            ' This must stay after every specific case, because it matches any positive group
            ' and index, including those handled above. Example: group 20 with index 2 gives
            ' the table text, then "20", then the second table text, then the suffix for index
            ' 2. Group 20 with index 9 gives the same text with nothing after it.
            Case group > 0 AndAlso index > 0
                ' The group number is written into this name, so keys from different groups cannot
                ' collide here. Within one group, though, every index above 4 gives the same text
                ' because GetSuffix returns empty. Group 20 with index 5 and group 20 with index 9
                ' therefore collide in Entries. A group of zero or below fails this test even with
                ' a positive index.
                description = StringTable.GetString(444) & CStr(group) & StringTable.GetString(99) & GetSuffix(index)
            ' A group or index of zero or below lands here. Examples are group 0 with any
            ' index, or group 5 with index 0 or -1. The result is an empty description, so a
            ' second such key in the same load makes Entries.Add throw.
            Case Else
                ' Reached only when no earlier case matched the group and the range case failed.
                ' Groups with a group-wide case never get here, because those cases accept any
                ' index. For the fixed-name groups and the groups without a case, an index of zero
                ' or below ends here. This empty name is the same one the constructor uses for a
                ' null key.
                description = ""
        End Select

        ' Never returns Nothing. Every path assigns either table text or empty text.
        Return description
    End Function

    ''' <summary>
    ''' Returns the suffix text for an index.
    ''' </summary>
    Private Function GetSuffix(ByVal index As Integer) As String
        ' GetSuffix serves the group-wide cases and the generic range case, while the fixed-name
        ' groups never call it. Its result is always appended last, so it decides whether two keys
        ' in the same group get different names.
        Dim suffix As String

        ' Only indexes 1 to 4 have suffix text. Zero, negative and larger indexes all give
        ' empty text, so callers cannot tell those indexes apart by the description alone.
        Select Case index
            ' Each index from 1 to 4 reads its own table entry, and the group plays no part. Group
            ' 40 with index 1 and group 41 with index 1 get the same suffix and differ only in
            ' their prefixes.
            Case 1
                suffix = StringTable.GetString(66865)
            Case 2
                suffix = StringTable.GetString(66884)
            Case 3
                suffix = StringTable.GetString(10521)
            Case 4
                suffix = StringTable.GetString(9128)
            ' The default covers every other Integer, including large values and the negative
            ' numbers that come from keys parsing below zero.
            Case Else
                ' Empty text here leaves the prefix or generic text unchanged when GetDescription
                ' appends it. That is why indexes 0, 5 and 9 give the same name within one group.
                suffix = ""
        End Select

        ' Every branch assigns suffix, so the returned value is one of four table texts or empty
        ' text and is never Nothing.
        Return suffix
    End Function

End Class
