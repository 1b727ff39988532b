''' <summary>
''' Reads four parallel tables from a device through the resolver and turns each row into two
''' entries keyed by media name and size: a current level and a maximum. Rows are matched only by
''' position, so entry i of every table is taken to describe the same supply. Status records whether
''' any table held a missing value or the tables differ in length. It is also set to InvalidData
''' when a row cannot be converted.
''' </summary>
Public Class LimitLoader
    Inherits RecordParser


#Region " Attributes "

    Public ReadOnly Status As ValueKinds.Enum = ValueKinds.Enum.Valid
    ''' <summary>
    ''' Holds two entries per usable row; a value stays Nothing when the device text is not an
    ''' integer.
    ''' </summary>
    Public ReadOnly Values2 As New Dictionary(Of String, Integer?)

#End Region

#Region " Constructors "

    Public Sub New(ByVal address As String, ByVal community As String, ByVal version As Integer, ByRef resolver As ValueResolver)
        MyBase.New(resolver)

        ' Local Attributes
        Dim sizes As New List(Of String)
        Dim mediaTypes As New List(Of String)
        Dim levels As New List(Of String)
        Dim maximums As New List(Of String)

        ' Only the values are kept, in the order GetTable enumerates them, and the keys are
        ' dropped, so row alignment depends on that order.
        For Each entry As KeyValuePair(Of String, String) In resolver.GetTable(address, StringTable.GetString(24882), community, version, True, False)
            sizes.Add(entry.Value)
        Next

        For Each entry As KeyValuePair(Of String, String) In resolver.GetTable(address, StringTable.GetString(24937), community, version, True, False)
            mediaTypes.Add(entry.Value)
        Next

        For Each entry As KeyValuePair(Of String, String) In resolver.GetTable(address, StringTable.GetString(24992), community, version, True, False)
            levels.Add(entry.Value)
        Next

        For Each entry As KeyValuePair(Of String, String) In resolver.GetTable(address, StringTable.GetString(25047), community, version, True, False)
            maximums.Add(entry.Value)
        Next

        ' A missing value takes precedence over a length mismatch, and the rows are still
        ' processed in either case.
        If sizes.Contains(Nothing) OrElse _
                 mediaTypes.Contains(Nothing) OrElse _
                 levels.Contains(Nothing) OrElse _
                 maximums.Contains(Nothing) Then
            Status = ValueKinds.Enum.NoResponse
        ElseIf mediaTypes.Count <> sizes.Count OrElse _
                 mediaTypes.Count <> levels.Count OrElse _
                 mediaTypes.Count <> maximums.Count Then
            Status = ValueKinds.Enum.InvalidData
        End If

        ' Iterates by the media-type count, so if another list is shorter, indexing past its end
        ' throws and the catch marks the data invalid; with 3 media types but 2 sizes, rows 0 and
        ' 1 convert and row 2 fails.
        For row As Integer = 0 To mediaTypes.Count - 1

            Try
                Dim supplyLevel As Integer? = Nothing
                Dim maxCapacity As Integer? = Nothing

                Dim levelStr As String = levels(row)
                Dim levelInt As Integer = 0
                ' TryParse only guards the conversion: text such as an empty string leaves the
                ' level as Nothing instead of failing the row.
                If Integer.TryParse(levelStr, levelInt) Then
                    supplyLevel = CType(levels(row), Integer)
                End If

                Dim maxStr As String = maximums(row)
                levelInt = 0
                If Integer.TryParse(maxStr, levelInt) Then
                    maxCapacity = CType(maximums(row), Integer)
                End If

                ' Enum.Parse accepts a member name or a numeric string and throws on anything
                ' else, which sends the row to the catch.
                Dim supplyCommon As PaperSizes.Enum = CType([Enum].Parse(GetType(PaperSizes.Enum), sizes(row)), PaperSizes.Enum)
                Dim supplyType As Integer = CType([Enum].Parse(GetType(MediaTypeNames.Enum), mediaTypes(row)), Integer)

                Dim typeStr As String = PaperSizes.GetDisplayName(supplyCommon)
                Dim descriptionStr As String = MediaTypeNames.GetMediaTypeName(CType(supplyType, MediaTypeNames.Enum))

                ' Rows whose enum values have no display name are logged and skipped without
                ' changing Status.
                If typeStr Is Nothing OrElse descriptionStr Is Nothing Then
                    Logger.Write(String.Format(StringTable.GetString(25102), sizes(row), mediaTypes(row)))
                    Continue For
                End If

                ' If a key is already present, Add throws and the catch sets Status to
                ' InvalidData.
                Values2.Add(descriptionStr & StringTable.GetString(99) & typeStr & StringTable.GetString(25203), supplyLevel)
                Values2.Add(descriptionStr & StringTable.GetString(99) & typeStr & StringTable.GetString(25228), maxCapacity)

            Catch ex As Exception
                ' This overwrites an earlier NoResponse, and later rows are still attempted.
                Status = ValueKinds.Enum.InvalidData
            End Try
        Next

    End Sub

#End Region

End Class
