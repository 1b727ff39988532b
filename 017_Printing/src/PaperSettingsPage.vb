''' <summary>
''' Stores one resolver value in the inherited cache, then fetches a table and caches its non-empty
''' entries under names chosen by each entry's position. The constructor copies the address,
''' community and port into fields before it calls LoadPaperCounts. That method reads them back
''' because it takes no parameters.
''' </summary>
Public Class PaperSettingsPage
    Inherits RecordParser

    Private _address As String
    Private _community As String
    Private _port As Integer

    Sub New(ByVal address As String, ByVal community As String, ByVal port As Integer, ByRef resolver As ValueResolver)

        MyBase.New(resolver)

        _address = address
        _community = community
        _port = port

        Cache.Add(StringTable.GetString(169), resolver.getValue(address, StringTable.GetString(41479), community, port, False, False, False, False, Nothing))

        ' Must stay after the field assignments, or the table request would run with unset
        ' connection values.
        LoadPaperCounts()

    End Sub

    Private Sub LoadPaperCounts()

        Dim table As Dictionary(Of String, String) = Reader.getTableEx(_address, StringTable.GetString(41395), _community, _port, False, False)

        Dim i As Integer

        If table IsNot Nothing Then
            If table.Count > 0 Then

                ' The counter follows enumeration order starting at 1, so the n-th table entry is
                ' named after the enum member whose value is n.
                i = 1

                For Each de As KeyValuePair(Of String, String) In table

                    Dim keyName As String

                    ' Positions with no member, such as 5, 12, 19 or anything above 21, are named
                    ' with a fixed prefix string followed by the number.
                    If New List(Of Integer)([Enum].GetValues(GetType(RisoPaperTypes))).Contains(i) Then
                        keyName = [Enum].GetName(GetType(RisoPaperTypes), i)
                    Else
                        keyName = StringTable.GetString(41458) & i
                    End If

                    If Not String.IsNullOrEmpty(de.Value) Then
                        ' Entries equal to this particular string are skipped, just like null or
                        ' empty ones.
                        If Not de.Value.Equals(StringTable.GetString(4414)) Then
                            Cache.Add(keyName, de.Value)
                        End If
                    End If

                    ' The counter advances even for skipped entries, so later entries keep their
                    ' positional names.
                    i += 1

                Next

            End If
        End If

    End Sub

    Private Enum RisoPaperTypes
        LEDGER_FULL_COLOR = 1
        LETTER_FULL_COLOR = 2
        LEGAL_FULL_COLOR = 3
        STATEMENT_FULL_COLOR = 4
        IRREG_L_FULL_COLOR = 6
        IRREG_S_FULL_COLOR = 7
        LEDGER_MONO = 8
        LETTER_MONO = 9
        LEGAL_MONO = 10
        STATEMENT_MONO = 11
        IRREG_L_MONO = 13
        IRREG_S_MONO = 14
        LEDGER_SINGLE_COLOR = 15
        LETTER_SINGLE_COLOR = 16
        LEGAL_SINGLE_COLOR = 17
        STATEMENT_SINGLE_COLOR = 18
        IRREG_L_SINGLE_COLOR = 20
        IRREG_S_SINGLE_COLOR = 21
    End Enum

End Class
