Imports Hashing

Namespace Global.DalmeBex.DCA.ScanEngine.Common
    ''' <summary>
    ''' The SNMP reader of one scan. Beyond the reads of ValueResolver it holds the text encoding
    ''' chosen for the device (FirstRecord), which decodes the device's text values.
    ''' </summary>
    Public Class ConfigSource
        Inherits ValueResolver

        Public Sub New(ByVal retries As Integer)
            MyBase.New(retries)
        End Sub

        ''' <summary>Nothing until a record is set.</summary>
        Public Property FirstRecord() As AlertRecord
            Get
                Return TryCast(Encodings, AlertRecord)
            End Get
            Set(ByVal value As AlertRecord)
                Encodings = value
            End Set
        End Property

        ''' <summary>One row of the device's language table: its language and text encoding.</summary>
        Public Class AlertRecord
            Inherits SnmpAgentClient.EncodingSettings

            Public Sub New()
            End Sub

            Public Sub New(ByVal language As String, ByVal displayName As String, ByVal encodingName As String, ByVal regionCode As String, ByVal oidPrefixes As List(Of String), ByVal manufacturerKey As String)
                MyBase.New(language, displayName, encodingName, regionCode, oidPrefixes, manufacturerKey)
            End Sub

            ''' <summary>True once the encoding has decoded a value.</summary>
            Public ReadOnly Property HasFeature() As Boolean
                Get
                    Return HasResolvedEncoding
                End Get
            End Property
        End Class
    End Class
End Namespace
