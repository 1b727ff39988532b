Imports System.IO
Imports System.Xml.Serialization

Namespace DalmeBex.Common

    ''' <summary>
    ''' The server's answer to an upload (PFE_WS.DetailedUpload), as XML: how the file was taken
    ''' and a message for the log.
    ''' </summary>
    Public Class DCAResponse

        ''' <summary>
        ''' OK, Retry, Error and NotSupported are the server's answers to one file; Transfered and
        ''' Denied a test transmission's; Success, Failure and CriticalFailure the scheduler's view
        ''' of a whole transmission.
        ''' </summary>
        Public Enum TransferResultStatus
            OK
            Retry
            [Error]
            NotSupported
            Transfered
            Denied
            Success
            Failure
            CriticalFailure
        End Enum

        Public statusEnum As TransferResultStatus = TransferResultStatus.Retry
        Public message As String = String.Empty

        Public Shared Function Deserialize(ByVal serializedData As String) As DCAResponse
            Using reader As New StringReader(serializedData)
                Return CType(New XmlSerializer(GetType(DCAResponse)).Deserialize(reader), DCAResponse)
            End Using
        End Function

    End Class

End Namespace
