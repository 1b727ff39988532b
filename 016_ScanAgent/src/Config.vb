Imports System.Text

''' <summary>
''' Readers and writers of the agent's request and reply texts. A reply is read as lines of
''' name=value entries (lines without "=" are skipped); a request bundles printer-language
''' commands, one per line.
''' </summary>
Namespace Config

    Public Class Buffers

        Public Class ConfigEntry
            Public Code As String
            Public Value As String

            Public Sub New(ByVal code As String, ByVal value As String)
                Me.Code = code
                Me.Value = value
            End Sub

            Public ReadOnly Property Label As String
                Get
                    Return Code
                End Get
            End Property
        End Class

        ''' <summary>
        ''' Commands sent as one request: joined by CR LF and, when wrapped, framed as a PJL job
        ''' (UEL and @PJL before, UEL after).
        ''' </summary>
        Public Class PayloadBuffer(Of T)
            Inherits List(Of T)

            Private Const Uel As String = ChrW(27) & "%-12345X"

            Public Function Serialize(ByVal wrap As Boolean) As String
                Dim text As String = String.Join(vbCrLf, Me)
                If wrap Then text = Uel & "@PJL" & vbCrLf & text & vbCrLf & Uel
                Return text
            End Function

            Public Overloads Function ToArray(ByVal wrap As Boolean) As String
                Return Serialize(wrap)
            End Function
        End Class

        ''' <summary>
        ''' Entries in reply order; a value keeps its double quotes unless unquote is set.
        ''' </summary>
        Public Class ProtocolReport
            Public ReadOnly Entries As List(Of ConfigEntry)

            Public Sub New(ByVal data As String, ByVal unquote As Boolean)
                Entries = GetLabelValues(data)
                If unquote Then Entries.ForEach(Sub(e) e.Value = e.Value.Trim(""""c))
            End Sub
        End Class

        Public Shared Function ParseEntries(ByVal text As String) As List(Of KeyValuePair(Of String, String))
            Dim entries As New List(Of KeyValuePair(Of String, String))
            For Each line As String In text.Split(New Char() {ChrW(13), ChrW(10)}, StringSplitOptions.RemoveEmptyEntries)
                Dim split As Integer = line.IndexOf("="c)
                If split > 0 Then entries.Add(New KeyValuePair(Of String, String)(line.Substring(0, split).Trim(), line.Substring(split + 1).Trim()))
            Next
            Return entries
        End Function

        Public Shared Function GetLabelValues(ByVal text As String) As List(Of ConfigEntry)
            Return ParseEntries(text).ConvertAll(Function(e) New ConfigEntry(e.Key, e.Value))
        End Function

    End Class

    ''' <summary>
    ''' Named counters of a text report, in report order.
    ''' </summary>
    Public Class TextReport

        Public Class TextCounter
            Public Name As String
            Public Value As String
        End Class

        Public ReadOnly Data As New List(Of TextCounter)

        Public Sub New(ByVal data As String, ByVal unquote As Boolean)
            For Each entry In New Buffers.ProtocolReport(data, unquote).Entries
                Me.Data.Add(New TextCounter With {.Name = entry.Code, .Value = entry.Value})
            Next
        End Sub

    End Class

    Namespace Documents

        ''' <summary>
        ''' Counters by code; a code given twice keeps its last value.
        ''' </summary>
        Public Class CounterDocument
            Public ReadOnly Items As New Dictionary(Of String, Buffers.ConfigEntry)

            Public Sub New(ByVal data As String)
                For Each entry In Buffers.GetLabelValues(data)
                    Items(entry.Code) = entry
                Next
            End Sub
        End Class

    End Namespace

    Namespace LabelParsers

        ''' <summary>
        ''' One "label=value" record; without "=" the whole text is the label.
        ''' </summary>
        Public Class LabelRecordReader
            Public data As String
            Public value As String = ""

            Public Sub New(ByVal record As String)
                Dim split As Integer = record.IndexOf("="c)
                data = If(split < 0, record, record.Substring(0, split)).Trim()
                If split >= 0 Then value = record.Substring(split + 1).Trim()
            End Sub
        End Class

    End Namespace

    Namespace Codecs

        ''' <summary>
        ''' A PML request carried in PJL: the command code, the address and the value, as hex
        ''' digits of their code page 1252 bytes.
        ''' </summary>
        Public Class PmlEncoder

            Public Enum Request
                GetAgentCommand = 0
            End Enum

            Public Enum KonicaOidStatus
                Registry = 4
            End Enum

            Private ReadOnly _hex As String

            Public Sub New(ByVal address As String, ByVal command As Integer, ByVal value As String)
                Dim hex As New StringBuilder(CByte(command).ToString("X2"))
                For Each b As Byte In Encoding.GetEncoding(1252).GetBytes(address & value)
                    hex.Append(b.ToString("X2"))
                Next
                _hex = hex.ToString()
            End Sub

            Public ReadOnly Property EncodedText As String
                Get
                    Return "@PJL DMINFO ASCIIHEX=""" & _hex & """"
                End Get
            End Property

            Public ReadOnly Property PmlSetCommand As String
                Get
                    Return "@PJL DMCMD ASCIIHEX=""" & _hex & """"
                End Get
            End Property

        End Class

    End Namespace

    Namespace Commands

        ''' <summary>
        ''' All addresses in one status request, framed as one PJL job.
        ''' </summary>
        Public Class CommandPayload
            Private ReadOnly _addresses As New Buffers.PayloadBuffer(Of String)

            Public Sub New(ByVal addresses As List(Of String))
                _addresses.AddRange(addresses)
            End Sub

            Public ReadOnly Property ScanLabelOkiSnmpStatus As String
                Get
                    Return _addresses.Serialize(True)
                End Get
            End Property
        End Class

    End Namespace

End Namespace
