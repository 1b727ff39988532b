''' <summary>
''' Reads four parallel supply tables from the device and pairs them by position into Values2, two
''' entries per supply. Status stays Valid unless a check or a row fails.
''' </summary>
Public Class LimitLoader
    Inherits RecordParser


#Region " Attributes "

    Public ReadOnly Status As ValueKinds.Enum = ValueKinds.Enum.Valid
    Public ReadOnly Values2 As New Dictionary(Of String, Integer?)

#End Region

#Region " Constructors "

    Public Sub New(ByVal address As String, ByVal community As String, ByVal version As Integer, ByRef resolver As ValueResolver)
        MyBase.New(resolver)

        ' Local Attributes
        Dim e As New List(Of String)
        Dim i As New List(Of String)
        Dim j As New List(Of String)
        Dim k As New List(Of String)

        For Each l As KeyValuePair(Of String, String) In resolver.GetTable(address, StringTable.GetString(24882), community, version, True, False)
            e.Add(l.Value)
        Next

        For Each l As KeyValuePair(Of String, String) In resolver.GetTable(address, StringTable.GetString(24937), community, version, True, False)
            i.Add(l.Value)
        Next

        For Each l As KeyValuePair(Of String, String) In resolver.GetTable(address, StringTable.GetString(24992), community, version, True, False)
            j.Add(l.Value)
        Next

        For Each l As KeyValuePair(Of String, String) In resolver.GetTable(address, StringTable.GetString(25047), community, version, True, False)
            k.Add(l.Value)
        Next

        ' A missing answer takes precedence over a length mismatch. The rows below are processed
        ' in either case.
        If e.Contains(Nothing) OrElse _
                 i.Contains(Nothing) OrElse _
                 j.Contains(Nothing) OrElse _
                 k.Contains(Nothing) Then
            Status = ValueKinds.Enum.NoResponse
        ElseIf i.Count <> e.Count OrElse _
                 i.Count <> j.Count OrElse _
                 i.Count <> k.Count Then
            Status = ValueKinds.Enum.InvalidData
        End If

        ' Rows are indexed by the type list, so a shorter level, maximum or kind list makes the
        ' indexer throw, and the catch sets InvalidData.
        For u As Integer = 0 To i.Count - 1

            Try
                Dim supplyLevel As Integer? = Nothing
                Dim maxCapacity As Integer? = Nothing

                Dim levelStr As String = j(u)
                Dim levelInt As Integer = 0
                ' A level or maximum that is not an integer is stored as Nothing; the supply is
                ' still added.
                If Integer.TryParse(levelStr, levelInt) Then
                    supplyLevel = CType(j(u), Integer)
                End If

                Dim maxStr As String = k(u)
                levelInt = 0
                If Integer.TryParse(maxStr, levelInt) Then
                    maxCapacity = CType(k(u), Integer)
                End If

                Dim supplyCommon As PaperSizes.Enum = CType([Enum].Parse(GetType(PaperSizes.Enum), e(u)), PaperSizes.Enum)
                Dim supplyType As Integer = CType([Enum].Parse(GetType(MediaTypeNames.Enum), i(u)), Integer)

                Dim typeStr As String = PaperSizes.GetDisplayName(supplyCommon)
                Dim descriptionStr As String = MediaTypeNames.GetMediaTypeName(CType(supplyType, MediaTypeNames.Enum))

                ' When either name lookup returns Nothing, the row is logged and skipped, and
                ' Status is left as it was.
                If typeStr Is Nothing OrElse descriptionStr Is Nothing Then
                    Logger.Write(String.Format(StringTable.GetString(25102), e(u), i(u)))
                    Continue For
                End If

                ' A repeated description and kind pair makes this Add throw, so the row adds
                ' nothing and Status becomes InvalidData.
                Values2.Add(descriptionStr & StringTable.GetString(99) & typeStr & StringTable.GetString(25203), supplyLevel)
                Values2.Add(descriptionStr & StringTable.GetString(99) & typeStr & StringTable.GetString(25228), maxCapacity)

            Catch ex As Exception
                ' This can replace NoResponse set above, for example when a Nothing kind reaches
                ' Enum.Parse.
                Status = ValueKinds.Enum.InvalidData
            End Try
        Next

    End Sub

#End Region

End Class
