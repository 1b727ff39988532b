''' <summary>
''' Maps numeric status codes to display text taken from StringTable. StatusCode numbers its 27
''' members 1 through 27, and GetStatusText compares its Integer argument against them, so it
''' accepts raw numbers. Several codes share one text: 6 to 8, 9 to 11, and 16 to 19 each collapse
''' to a single string. Code 2 and any value outside 1 to 27 return the same default text, because
''' the result is seeded with it before the Select Case and no Case Else exists. For example, 7
''' yields the 120229 text and 40 yields the 26984 text.
''' </summary>
Public Class StatusText

    Public Enum StatusCode
        Value1 = 1
        Value2
        Value3
        Value4
        Value5
        ''' <summary>
        ''' Only to be used when the printer online status is offline
        ''' </summary>
        Value6
        Value7
        Value8
        Value9
        Value10
        Value11
        Value12
        Value13
        Value14
        Value15
        Value16
        Value17
        Value18
        Value19
        Value20
        Value21
        Value22
        Value23
        Value24
        Value25
        Value26
        Value27
    End Enum


    Public Overloads Shared Function GetStatusText(ByVal code As Integer) As String
        Dim sResults As String = StringTable.GetString(26984)
        Select Case code
            Case StatusCode.Value1
                sResults = StringTable.GetString(26999)
            Case StatusCode.Value2
                sResults = StringTable.GetString(26984)
            Case StatusCode.Value3
                sResults = StringTable.GetString(120160)
            Case StatusCode.Value4
                sResults = StringTable.GetString(120167)
            Case StatusCode.Value5
                sResults = StringTable.GetString(120178)
            Case StatusCode.Value6, StatusCode.Value7, StatusCode.Value8
                sResults = StringTable.GetString(120229)
            Case StatusCode.Value9, StatusCode.Value10, StatusCode.Value11
                sResults = StringTable.GetString(120250)
            Case StatusCode.Value12
                sResults = StringTable.GetString(120263)
            Case StatusCode.Value13
                sResults = StringTable.GetString(120270)
            Case StatusCode.Value14
                sResults = StringTable.GetString(120277)
            Case StatusCode.Value15
                sResults = StringTable.GetString(120296)
            Case StatusCode.Value16, StatusCode.Value17, StatusCode.Value18, StatusCode.Value19
                sResults = StringTable.GetString(106633)
            Case StatusCode.Value20
                sResults = StringTable.GetString(120303)
            Case StatusCode.Value21
                sResults = StringTable.GetString(120332)
            Case StatusCode.Value22
                sResults = StringTable.GetString(120359)
            Case StatusCode.Value23
                sResults = StringTable.GetString(120406)
            Case StatusCode.Value24
                sResults = StringTable.GetString(120455)
            Case StatusCode.Value25
                sResults = StringTable.GetString(120492)
            Case StatusCode.Value26
                sResults = StringTable.GetString(120521)
            Case StatusCode.Value27
                sResults = StringTable.GetString(120532)
        End Select
        Return sResults
    End Function


End Class
