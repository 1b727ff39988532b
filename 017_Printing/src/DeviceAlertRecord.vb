''' <summary>
''' Holds one device alert as plain text fields and turns them into display forms: a dictionary of
''' all seven fields, a label derived from the alert code, a category derived from the severity, and
''' one message line. Each function reads the current property values when it is called, and nothing
''' is cached, so the properties must be set before calling them. All keys, codes and labels come
''' from StringTable, so the matching depends on the exact strings it returns.
''' </summary>
Public Class DeviceAlertRecord
    Inherits DeviceAlertBase

    ''' <summary>
    ''' Every field is a raw string, and the functions below compare these strings against
    ''' StringTable entries for equality. A value that differs from the table entries falls through
    ''' to the empty result.
    ''' </summary>
    Public Property DeviceAlertConfigTableNode As String
    Public Property DeviceAlertConfigTableIndex As String
    Public Property DeviceAlertSeverity As String
    Public Property DeviceAlertCode As String
    Public Property DeviceAlertDescription As String
    Public Property DeviceAlertData As String
    Public Property DeviceAlertTime As String

    ''' <summary>
    ''' Builds a new dictionary on every read, so changing the returned dictionary does not write
    ''' back to the properties. A value can be Nothing when its property was never set.
    ''' </summary>
    Public ReadOnly Property DeviceAlertValues() As Dictionary(Of String, String)
        Get
            Return New Dictionary(Of String, String) From {
        {StringTable.GetString(23106), DeviceAlertConfigTableNode},
        {StringTable.GetString(23159), DeviceAlertConfigTableIndex},
        {StringTable.GetString(23214), DeviceAlertSeverity},
        {StringTable.GetString(23253), DeviceAlertCode},
        {StringTable.GetString(23284), DeviceAlertDescription},
        {StringTable.GetString(23329), DeviceAlertData},
        {StringTable.GetString(23360), DeviceAlertTime}
    }
        End Get
    End Property

#Region "Functions"

    ''' <summary>
    ''' Turns the alert code into a label by testing the Case lists from top to bottom, and the
    ''' first match wins. An unmatched or unset code leaves the result as the empty string it starts
    ''' with. Some codes map to themselves, the first two codes swap with each other, and several
    ''' codes share one label.
    ''' </summary>
    Public Function ResolveCodeLabel() As String
        Dim alertTypeValue As String = ""
        Select Case DeviceAlertCode
            Case StringTable.GetString(9002)
                alertTypeValue = StringTable.GetString(9005)
            Case StringTable.GetString(9005)
                alertTypeValue = StringTable.GetString(9002)
            Case StringTable.GetString(21309)
                alertTypeValue = StringTable.GetString(21309)
            Case StringTable.GetString(12806)
                alertTypeValue = StringTable.GetString(12806)
            Case StringTable.GetString(23391)
                alertTypeValue = StringTable.GetString(23391)
            Case StringTable.GetString(23394)
                alertTypeValue = StringTable.GetString(23394)
            ' These three different codes all collapse to the same label.
            Case StringTable.GetString(23397), StringTable.GetString(23404), StringTable.GetString(23411)
                alertTypeValue = StringTable.GetString(23470)
            Case StringTable.GetString(23418)
                alertTypeValue = StringTable.GetString(23557)
            Case StringTable.GetString(23425)
                alertTypeValue = StringTable.GetString(1815)
            Case StringTable.GetString(23432)
                alertTypeValue = StringTable.GetString(473)
            Case StringTable.GetString(23439), StringTable.GetString(23446)
                alertTypeValue = StringTable.GetString(1835)
            Case StringTable.GetString(23453)
                alertTypeValue = StringTable.GetString(1840)
            Case StringTable.GetString(23460)
                alertTypeValue = StringTable.GetString(1845)
            Case StringTable.GetString(23467)
                alertTypeValue = StringTable.GetString(23404)
            ' The shared label produced by the three-code case above is also a key here. Passing a
            ' result back into this function can therefore give a different label instead of the
            ' same one.
            Case StringTable.GetString(23470)
                alertTypeValue = StringTable.GetString(23562)
            Case StringTable.GetString(23473)
                alertTypeValue = StringTable.GetString(23569)
            Case StringTable.GetString(23480)
                alertTypeValue = StringTable.GetString(23576)
            Case StringTable.GetString(23487)
                alertTypeValue = StringTable.GetString(23583)
            Case StringTable.GetString(23494)
                alertTypeValue = StringTable.GetString(23590)
            Case StringTable.GetString(23501)
                alertTypeValue = StringTable.GetString(23597)
            Case StringTable.GetString(23508)
                alertTypeValue = StringTable.GetString(23604)
            Case StringTable.GetString(23515)
                alertTypeValue = StringTable.GetString(23611)
            Case StringTable.GetString(23522)
                alertTypeValue = StringTable.GetString(23618)
            Case StringTable.GetString(23529)
                alertTypeValue = StringTable.GetString(23625)
            Case StringTable.GetString(23536)
                alertTypeValue = StringTable.GetString(23634)
            Case StringTable.GetString(23543)
                alertTypeValue = StringTable.GetString(23643)
            Case StringTable.GetString(23550)
                alertTypeValue = StringTable.GetString(23652)
        End Select
        Return alertTypeValue
    End Function

    ''' <summary>
    ''' Groups the severities into three categories. Two severities share one category, one severity
    ''' maps to itself, and two more share a third. Any other value, including Nothing, returns an
    ''' empty string, which callers must handle.
    ''' </summary>
    Public Function MapSeverityCategory() As String
        Select Case DeviceAlertSeverity
            Case StringTable.GetString(9005), StringTable.GetString(21309)
                Return StringTable.GetString(9002)
            Case StringTable.GetString(12806)
                Return StringTable.GetString(12806)
            Case StringTable.GetString(23391), StringTable.GetString(23394)
                Return StringTable.GetString(21309)
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Builds the message in this order: the severity followed by a separator, then the
    ''' description, then the code wrapped in two delimiters, then a trailing suffix. For example,
    ''' with a severity and a description but no code, the result is the severity, the separator,
    ''' the description and the suffix.
    ''' </summary>
    Public Function BuildAlertMessage() As String
        Dim details As String = String.Empty
        If Not String.IsNullOrEmpty(DeviceAlertSeverity) Then details &= DeviceAlertSeverity & StringTable.GetString(88)
        details &= DeviceAlertDescription
        ' And evaluates both sides, but a Nothing code does not fail, because VB string comparison
        ' treats Nothing as an empty string. The code is left out when it is empty or equals the
        ' excluded table entry.
        If Not String.IsNullOrEmpty(DeviceAlertCode) And DeviceAlertCode <> StringTable.GetString(4414) Then details &= StringTable.GetString(23661) & DeviceAlertCode & StringTable.GetString(23674)
        ' The suffix is added only when something was written before it, so an alert with no
        ' severity, description or code returns String.Empty.
        If Not String.IsNullOrEmpty(details) Then details &= StringTable.GetString(23677)
        Return details
    End Function

#End Region

End Class
