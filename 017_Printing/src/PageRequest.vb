''' <summary>
''' Reads a device's supplies from the Printer MIB supplies table through the reads it is handed,
''' keyed by FieldKind: black, cyan, magenta and yellow are the four main kinds, and the last other
''' supply read is kept under Other. GetItems gives every row read, in table order.
''' </summary>
Public Class PageRequest
    Inherits Dictionary(Of FieldKind, FieldRecord)
    Implements IDataRequest

    Private Const SuppliesTable As String = "1.3.6.1.2.1.43.11.1.1"
    Private ReadOnly _model As String
    Private ReadOnly _extended As Boolean
    Private ReadOnly _getValue As ReaderCallbacks.ValueGetter
    Private ReadOnly _getCount As ReaderCallbacks.CountGetter
    Private ReadOnly _community As String
    Private ReadOnly _items As New List(Of ReportItem)

    Public Sub New(ByVal model As String, ByVal extended As Boolean, ByVal getValue As ReaderCallbacks.ValueGetter, ByVal getCount As ReaderCallbacks.CountGetter, ByVal community As String)
        _model = model
        _extended = extended
        _getValue = getValue
        _getCount = getCount
        _community = community
    End Sub

    Public Function GetItems() As List(Of ReportItem)
        If _items.Count = 0 Then Execute()
        Return _items
    End Function

    Public Sub Execute() Implements IDataRequest.Execute
        Clear()
        _items.Clear()
        Dim rows As Integer = _getCount(_model, SuppliesTable & ".6.1", _community, 0, False, False)
        For row As Integer = 1 To rows
            Dim state As ValueKinds.[Enum]
            Dim name As String = Read(".6.1." & row, state)
            If String.IsNullOrEmpty(name) Then Continue For
            Dim entry As New Reading(Of String) With {.Index = CStr(row), .Name = name, .Value = name, .ValueKind = state}
            Dim number As Integer
            If Integer.TryParse(Read(".9.1." & row, state), number) Then entry.Current = number
            entry.ValueKind = ValueKinds.Combine(entry.ValueKind, state)
            If Integer.TryParse(Read(".8.1." & row, state), number) Then entry.Total = number
            entry.ValueKind = ValueKinds.Combine(entry.ValueKind, state)
            If Integer.TryParse(Read(".5.1." & row, Nothing), number) Then entry.Category = number
            If entry.Current.HasValue AndAlso entry.Total.GetValueOrDefault > 0 Then entry.Percent = entry.Current.Value * 100.0 / entry.Total.Value
            entry.FieldType = KindOf(name)
            Me(entry.FieldType) = entry
            _items.Add(entry)
        Next
    End Sub

    Private Function Read(ByVal column As String, ByRef state As ValueKinds.[Enum]) As String
        Return _getValue(_model, SuppliesTable & column, _community, 0, False, True, False, False, state)
    End Function

    Private Shared Function KindOf(ByVal name As String) As FieldKind
        Dim upper As String = name.ToUpperInvariant()
        If upper.Contains("BLACK") Then Return FieldKind.Primary
        If upper.Contains("CYAN") Then Return FieldKind.Secondary
        If upper.Contains("MAGENTA") Then Return FieldKind.Tertiary
        If upper.Contains("YELLOW") Then Return FieldKind.Quaternary
        Return FieldKind.Other
    End Function
End Class

''' <summary>The supplies request of the probe path; it reads as PageRequest does.</summary>
Public Class ProbeRequest
    Inherits PageRequest

    Public Sub New(ByVal model As String, ByVal matched As Boolean, ByVal getValue As ReaderCallbacks.ValueGetter, ByVal getCount As ReaderCallbacks.CountGetter, ByVal community As String)
        MyBase.New(model, matched, getValue, getCount, community)
    End Sub
End Class
