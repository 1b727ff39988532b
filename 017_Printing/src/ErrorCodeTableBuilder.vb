' Adds one entry per call to the given table, keyed by code; Dictionary.Add throws on a repeated
' key.
Imports DalmeBex.DCA.ScanEngine.Network.Vendors.Sharp

Public Module ErrorCodeTableBuilder

    Public Sub AddErrorCode(ByVal codeTable As Dictionary(Of String, ErrorCodeObject), ByVal code As String, ByVal description As String, ByVal alertCode As Integer)
        Call codeTable.Add(code, New ErrorCodeObject() With {.Description = description, .PrtAlertCode = alertCode})
    End Sub

End Module
