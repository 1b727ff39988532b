Imports System.IO
Imports System.Xml.Serialization

Namespace DalmeBex.Common

    ''' <summary>
    ''' One upload to the server (PFE_WS.DetailedUpload), as XML: which machine sends, its
    ''' version, the file's name and text, and how many files still wait after it. A transmission
    ''' without a file reports the number waiting.
    ''' </summary>
    Public Class DCATransmission

        Public MachineId As String
        Public Version As String
        Public FileName As String
        Public RemainingFiles As String
        Public Contents As String

        Public Sub New()
        End Sub

        Public Sub New(ByVal machineId As String, ByVal version As String, ByVal fileName As String, ByVal remainingFiles As String, ByVal contents As String)
            Me.MachineId = machineId
            Me.Version = version
            Me.FileName = fileName
            Me.RemainingFiles = remainingFiles
            Me.Contents = contents
        End Sub

        Public Shared Function Serialize(ByVal transmission As DCATransmission) As String
            Using writer As New StringWriter()
                Dim serializer As New XmlSerializer(GetType(DCATransmission))
                serializer.Serialize(writer, transmission)
                Return writer.ToString()
            End Using
        End Function

    End Class

End Namespace
