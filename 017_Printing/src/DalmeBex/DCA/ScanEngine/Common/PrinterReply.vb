Imports System.Text

Namespace Global.DalmeBex.DCA.ScanEngine.Common
    ''' <summary>
    ''' The text a printer sent back to a PJL request. PJL ends a reply with a form feed, so a
    ''' reply holding one is complete.
    ''' </summary>
    Public Class PrinterReply
        Public Enum ReplyKind
            ResultsAreCollected
        End Enum

        Public ReadOnly Data As Byte()
        Public ReadOnly Kind As ReplyKind

        Public Sub New(ByVal data As Byte(), ByVal kind As ReplyKind)
            Me.Data = If(data, New Byte() {})
            Me.Kind = kind
        End Sub

        Public ReadOnly Property IsEndOfData() As Boolean
            Get
                Return Array.IndexOf(Data, CByte(12)) >= 0
            End Get
        End Property

        Public ReadOnly Property Text() As String
            Get
                Return Encoding.ASCII.GetString(Data)
            End Get
        End Property
    End Class
End Namespace
