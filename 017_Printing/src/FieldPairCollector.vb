' Reads a status and a description for one device through
' resolver.ce1fda039adb546ca37c54a9b02b5fb55. It turns the status into display text, then stores a
' single pair in the inherited Cache. The key is a string-table prefix followed by the
' description. If either value ends up empty, nothing is added.
Imports DalmeBex.DCA.Common

Public Class FieldPairCollector
    Inherits RecordParser

#Region "constructor"
    Public Sub New( _
            ByVal address As String, _
            ByVal community As String, _
            ByVal port As Integer, _
            ByRef resolver As ValueResolver _
        )
        MyBase.New(resolver)

        Dim status As String = _
            resolver.ce1fda039adb546ca37c54a9b02b5fb55 _
            (address, _
            "1.3.6.1.2.1.43.11.1.1.9", _
            community, _
            port, _
            True, _
            True, _
            False, _
            False, _
            ValueKinds.Enum.None)

        ' Matching table entry 9002 gives "Yes" and 9005 gives "No". Entry 4414 gives an empty
        ' string, so the pair is skipped below. Any other value, including ones not listed here,
        ' becomes entry 9034.
        Select Case status
            Case StringTable.c8c581470eeb1be83d13fdcf348b6746b(9002)
                status = "Yes"
            Case StringTable.c8c581470eeb1be83d13fdcf348b6746b(9005)
                status = "No"
            Case StringTable.c8c581470eeb1be83d13fdcf348b6746b(4414)
                status = String.Empty
            Case Else
                status = StringTable.c8c581470eeb1be83d13fdcf348b6746b(9034)
        End Select


        Dim description As String = _
            resolver.ce1fda039adb546ca37c54a9b02b5fb55 _
            (address, _
            "1.3.6.1.2.1.43.11.1.1.6", _
            community, _
            port, _
            True, _
            False, _
            True, _
            False, _
            ValueKinds.Enum.None)

        If Not String.IsNullOrEmpty(description) _
            AndAlso Not String.IsNullOrEmpty(status) _
        Then
            Cache.Add(StringTable.c8c581470eeb1be83d13fdcf348b6746b(9128) + _
                description, status)
        End If
    End Sub
#End Region

End Class
