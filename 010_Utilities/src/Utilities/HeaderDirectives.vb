' Parses a directive string into a list of item codes plus a summary and a detail text, all filled
' once by the constructor. The input is split on semicolons into key:value segments, and keys are
' matched after trimming and upper-casing. The three predicate functions then only test Items for
' particular entries.
Namespace Utilities
Public Class HeaderDirectives
  Public Sub New(ByVal filterStr As String)
    Me.Items = New List(Of String)
    Me.Summary = ""
    Me.Detail = ""
    Me.IsStructured = False

    ' Null, empty or whitespace-only input leaves every property at the defaults set above, with
    ' IsStructured False.
    If Not String.IsNullOrEmpty(filterStr) Then
      If filterStr.Trim <> String.Empty Then
        If filterStr.Contains(EmbeddedResources.ReadLengthPrefixedString(8134)) Then
          IsStructured = True
          Dim filters As New List(Of String)(filterStr.Split(";"c))
          ' Blank segments are skipped. Items accumulate across segments, while a later summary or
          ' detail segment overwrites an earlier one.
          For Each filter As String In filters
            If filter.Trim <> String.Empty Then
              If filter.Contains(EmbeddedResources.ReadLengthPrefixedString(8137)) Then
                ' Only the text between the first and second colon becomes the value, so anything
                ' after a second colon in a segment is dropped.
                Dim kv As New KeyValuePair(Of String, String)( _
                  filter.Split(":"c)(0), filter.Split(":"c)(1) _
                )

                Select Case kv.Key.Trim.ToUpper
                  Case EmbeddedResources.ReadLengthPrefixedString(8140), EmbeddedResources.ReadLengthPrefixedString(8163)
                    If kv.Value.Contains(EmbeddedResources.ReadLengthPrefixedString(8170)) Then
                      ' Each element is trimmed after the value is upper-cased, so a split
                      ' yielding " a" and " b" adds "A" and "B".
                      For Each element As String In kv.Value.ToUpper.Trim.Split(","c)
                        Me.Items.Add(element.Trim)
                      Next
                    Else
                      Me.Items.Add(kv.Value.ToUpper.Trim)
                    End If
                  Case EmbeddedResources.ReadLengthPrefixedString(8173), EmbeddedResources.ReadLengthPrefixedString(8198), EmbeddedResources.ReadLengthPrefixedString(8205)
                    Me.Summary = kv.Value.Trim
                  Case EmbeddedResources.ReadLengthPrefixedString(8212), EmbeddedResources.ReadLengthPrefixedString(8223)
                    Me.Detail = kv.Value.Trim
                End Select
              End If
            End If
          Next
        Else
          ' We know that there are no filters to work with since this
          '  string does not appear to be in the key:value form that
          '  filters use to work with.
          IsStructured = False
        End If
      Else
        ' We know that there are no filters to work with because
        '  the only thing in the filter string was whitespace.
        IsStructured = False
      End If
    End If
  End Sub

  Public Property Items() As List(Of String)
  Public Property Summary() As String
  Public Property Detail() As String
  Public Property IsStructured() As Boolean

  ''' <summary>
  ''' List.Contains uses exact string equality, so these checks depend on the trimmed, upper-cased
  ''' form that the constructor stores.
  ''' </summary>
  Public Function HasAllItem() As Boolean
    Return Me.Items.Contains(EmbeddedResources.ReadLengthPrefixedString(8081))
  End Function

  Public Function HasNoneItem() As Boolean
    Return Me.Items.Contains(EmbeddedResources.ReadLengthPrefixedString(8088))
  End Function

  Public Function IsAllowed() As Boolean
    Return Me.Items.Contains(EmbeddedResources.ReadLengthPrefixedString(8095)) OrElse Me.Items.Contains(EmbeddedResources.ReadLengthPrefixedString(8104)) OrElse Me.Items.Contains(EmbeddedResources.ReadLengthPrefixedString(8123))
  End Function
End Class
End Namespace
