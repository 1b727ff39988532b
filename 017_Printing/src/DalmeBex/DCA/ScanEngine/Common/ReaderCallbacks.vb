Namespace Global.DalmeBex.DCA.ScanEngine.Common
    ''' <summary>The reads a device request is handed: one value, and the number of values under an OID.</summary>
    Public Class ReaderCallbacks
        Public Delegate Function ValueGetter(ByVal host As String, ByRef oid As String, ByVal community As String, ByVal timeout As Integer, ByVal asHex As Boolean, ByVal nothingOnError As Boolean, ByVal getNext As Boolean, ByVal requestFlag As Boolean, ByRef state As ValueKinds.[Enum]) As String
        Public Delegate Function CountGetter(ByVal host As String, ByVal rootOid As String, ByVal community As String, ByVal timeout As Integer, ByVal includeEmpty As Boolean, ByVal asHex As Boolean) As Integer
    End Class
End Namespace
