''' <summary>
''' Gives display text for media types by checking each listed enum member in turn and returning
''' that member's string-table entry. The enum holds two numbered blocks, 1 to 16 for the standard
''' kinds and 32 to 37 for six custom types, so 17 to 31 have no member. Any value that matches no
''' listed member, such as an integer 20 cast to the enum, falls to Case Else and returns Nothing,
''' so callers must check for Nothing before displaying the result.
''' </summary>
Public Class MediaTypeNames
    Public Shared Function GetMediaTypeName(ByVal mediaType As MediaTypeNames.Enum) As String
        Dim result As String
        Select Case True
            Case mediaType = MediaTypeNames.Enum.unknown
                result = StringTable.GetString(26984)
            Case mediaType = MediaTypeNames.Enum.other
                result = StringTable.GetString(26999)
            Case mediaType = MediaTypeNames.Enum.plain
                result = StringTable.GetString(27010)
            Case mediaType = MediaTypeNames.Enum.cardstock
                result = StringTable.GetString(27021)
            Case mediaType = MediaTypeNames.Enum.transparancy
                result = StringTable.GetString(27040)
            Case mediaType = MediaTypeNames.Enum.recycled
                result = StringTable.GetString(27065)
            Case mediaType = MediaTypeNames.Enum.labels
                result = StringTable.GetString(27082)
            Case mediaType = MediaTypeNames.Enum.vinylLabels
                result = StringTable.GetString(27095)
            Case mediaType = MediaTypeNames.Enum.bond
                result = StringTable.GetString(27120)
            Case mediaType = MediaTypeNames.Enum.letterhead
                result = StringTable.GetString(27129)
            Case mediaType = MediaTypeNames.Enum.preprinted
                result = StringTable.GetString(27150)
            Case mediaType = MediaTypeNames.Enum.colored
                result = StringTable.GetString(27173)
            Case mediaType = MediaTypeNames.Enum.light
                result = StringTable.GetString(27188)
            Case mediaType = MediaTypeNames.Enum.heavy
                result = StringTable.GetString(27199)
            Case mediaType = MediaTypeNames.Enum.roughOrCotton
                result = StringTable.GetString(27210)
            Case mediaType = MediaTypeNames.Enum.envelope
                result = StringTable.GetString(27241)
            Case mediaType = MediaTypeNames.Enum.customtype1
                result = StringTable.GetString(27258)
            Case mediaType = MediaTypeNames.Enum.customtype2
                result = StringTable.GetString(27285)
            Case mediaType = MediaTypeNames.Enum.customtype3
                result = StringTable.GetString(27312)
            Case mediaType = MediaTypeNames.Enum.customtype4
                result = StringTable.GetString(27339)
            Case mediaType = MediaTypeNames.Enum.customtype5
                result = StringTable.GetString(27366)
            Case mediaType = MediaTypeNames.Enum.customtype6
                result = StringTable.GetString(27393)
            Case Else
                result = Nothing
        End Select
        Return result
    End Function

    Public Enum [Enum] As Integer
        unknown = 1
        other = 2
        plain = 3
        cardstock = 4
        transparancy = 5
        recycled = 6
        labels = 7
        vinylLabels = 8
        bond = 9
        letterhead = 10
        preprinted = 11
        colored = 12
        light = 13
        heavy = 14
        roughOrCotton = 15
        envelope = 16
        customtype1 = 32
        customtype2 = 33
        customtype3 = 34
        customtype4 = 35
        customtype5 = 36
        customtype6 = 37
    End Enum
End Class
