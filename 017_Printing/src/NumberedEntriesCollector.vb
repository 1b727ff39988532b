' Fetches a dictionary of values for one object identifier and copies each value into the
' inherited Cache under a sequential key.
Imports DalmeBex.DCA.Common

Public Class NumberedEntriesCollector
    Inherits RecordParser

#Region "constructor"

    Public Sub New( _
            ByVal address As String, _
            ByVal port As Integer, _
            ByVal community As String, _
            ByRef resolver As ValueResolver _
        )
        MyBase.New(resolver)
        Dim entries As Dictionary(Of String, String) = _
            resolver.c99dd15c4e41de499faa0142170b1b4a4 _
            (address, _
            "1.3.6.1.2.1.43.11.1.1.7", _
            community, _
            port, _
            True, False)
        ' A Nothing result or an empty dictionary adds nothing.
        If entries IsNot Nothing Then
            If entries.Count > 0 Then
                For Each entry In entries
                    ' A Static local in an instance constructor gives each instance its own
                    ' counter starting at 0. Keys therefore run Label_0, Label_1 and so on, in the
                    ' order the dictionary is enumerated. The dictionary's own keys are dropped.
                    Static index As Integer = 0
                    Cache.Add("Label_" & index, entry.Value)
                    index += 1
                Next
            End If
        End If
    End Sub

#End Region

End Class
