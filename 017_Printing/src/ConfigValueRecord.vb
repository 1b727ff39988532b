''' <summary>
''' Reads a numeric selector from the device through the query client, maps it to one of three OID
''' strings and stores the chosen OID in the inherited Cache under the key ".total".
''' </summary>
Public Class ConfigValueRecord
    Inherits RecordParser


  Public Sub New(ByVal ipAddress As String, _
                   ByVal community As String, _
                   ByVal timeout As Integer, _
                   ByRef queryClient As ValueResolver)

    MyBase.New(queryClient)
    With queryClient


      Dim strTotalBlack As String = .ce1fda039adb546ca37c54a9b02b5fb55(ipAddress, "1.3.6.1.4.1.367.3.2.1.2.10.8.0", community, timeout, False, False, False, False, Nothing)
      ' Val returns 0 for text that does not begin with a number, so a blank or non-numeric reply
      ' takes Case Else.
      Select Case Val(strTotalBlack)

        Case 1
          strTotalBlack = "1.3.6.1.4.1.367.3.2.1.2.1.1.1.0"
        Case 2
          strTotalBlack = "1.3.6.1.4.1.367.3.2.1.2.1.1.3.0"
        Case Else
          strTotalBlack = "1.3.6.1.4.1.367.3.2.1.2.19.1.1.9.1"
      End Select

      If Not String.IsNullOrEmpty(strTotalBlack) Then Me.Cache.Add(".total", strTotalBlack)


    End With
  End Sub


End Class
