' Fetches one text value from the device through the query client at construction, strips its
' spaces and exposes the result read-only through CleanedText.
Imports System.Text.RegularExpressions
Public Class TextSanitizer

  Private _text As String

  Public Sub New(ByVal ipAddress As String, _
                 ByVal community As String, _
                 ByVal timeout As Integer, _
                 ByRef queryClient As ValueResolver)
    With queryClient

      _text = .ce1fda039adb546ca37c54a9b02b5fb55(ipAddress, "1.3.6.1.4.1.2625.9.65535.20.1.1.1.2", community, timeout, False, True, False, False, Nothing)
      ' Only the literal space character is removed; tabs and other whitespace remain.
      _text = Regex.Replace(_text, " ", "")

    End With
  End Sub

  Public ReadOnly Property CleanedText() As String
    Get
      Return _text
    End Get
  End Property

End Class
