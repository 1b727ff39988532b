' Writes entries to the Windows event log at Error or Warning level. LogException turns an
' exception and its whole InnerException chain into one numbered text block. LogError and
' LogWarning write the caller's message unchanged. Each method registers the event source on first
' use before writing, so callers need no setup step.
Namespace Utilities
''' <summary>
''' Every method writes under source "DalmeBex.Common" in log "DalmeBex" and swallows any failure,
''' so logging never throws to the caller.
''' </summary>
Public Class EventLogHelper

    '****************************************************************
    ''' <summary>
    ''' Logs error information, including all inner exceptions, to the event log.
    ''' </summary>
    ''' <param name="ex">System.Exception</param>
    Public Shared Sub LogException(ByVal ex As System.Exception, _
                                   Optional ByVal title As String = "")

        Try

            Dim eMessage As String
            Dim exc As System.Exception

            exc = ex
            Dim iInnerException As Integer = 1
            eMessage = ""
            ' Walks from the outer exception inward and numbers each block from 1, so an exception
            ' with one inner exception gives blocks 1 and 2. The title is repeated in every block.
            While Not IsNothing(exc)
                eMessage &= vbCrLf & vbCrLf & _
                vbTab & "INNER EXCEPTION ERROR: " & title & vbCrLf & _
                vbTab & iInnerException.ToString & vbCrLf & _
                vbTab & "SOURCE: " & exc.Source & vbCrLf & _
                vbTab & "MESSAGE: " & exc.Message & vbCrLf & _
                vbTab & "STACK TRACE: " & exc.StackTrace & _
                EmbeddedResources.ReadLengthPrefixedString(7465)

                exc = exc.InnerException
                iInnerException = iInnerException + 1
            End While

            ' The source must be registered before WriteEntry can use it. If the check or the
            ' creation throws, nothing is written for this exception.
            If Not EventLog.SourceExists("DalmeBex.Common") Then
                EventLog.CreateEventSource("DalmeBex.Common", "DalmeBex")
            End If
            EventLog.WriteEntry("DalmeBex.Common", eMessage, EventLogEntryType.Error)

        Catch exInner As System.Exception

        End Try

    End Sub

    Public Shared Sub LogError(ByVal msg As String)

        Try

            If Not EventLog.SourceExists("DalmeBex.Common") Then
                EventLog.CreateEventSource("DalmeBex.Common", "DalmeBex")
            End If
            EventLog.WriteEntry("DalmeBex.Common", msg, EventLogEntryType.Error)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Takes the same steps as LogError. Only the entry type differs, which changes how the entry
    ''' is classified in the log.
    ''' </summary>
    Public Shared Sub LogWarning(ByVal msg As String)

        Try

            If Not EventLog.SourceExists("DalmeBex.Common") Then
                EventLog.CreateEventSource("DalmeBex.Common", "DalmeBex")
            End If
            EventLog.WriteEntry("DalmeBex.Common", msg, EventLogEntryType.Warning)
        Catch ex As Exception

        End Try
    End Sub
End Class
End Namespace
