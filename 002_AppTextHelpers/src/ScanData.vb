Imports System.ComponentModel
Imports System.Security.Cryptography
Imports System.IO.Compression

''' <summary>
''' Class to hold the results of a single property in a module
''' </summary>
Public Class RecordSet

    Private _valueState As JobStates.[Enum] = JobStates.[Enum].Unknown

    Private _Values As New List(Of Dictionary(Of String, String))


    Public ReadOnly Property CurrentState() As JobStates.[Enum]
        Get
            Return _valueState
        End Get
    End Property

    ''' <summary>
    ''' Collection of results, used for multiple items in a group
    ''' </summary>
    Public ReadOnly Property AllRecords() As List(Of Dictionary(Of String, String))
        Get
            ' Returns the live list, so callers' changes alter this record.
            Return _Values
        End Get
    End Property

    ''' <summary>
    ''' Adds a new set of results
    ''' </summary>
    Public Sub AddRecord(ByVal strSource As String, ByVal newValues As Dictionary(Of String, String), ByVal state As JobStates.[Enum])
        If Not newValues Is Nothing Then
            ' Only non-empty dictionaries are stored. The caller's dictionary gets a Source
            ' key and is kept by reference, so if it already holds Source, Add throws and
            ' neither the record nor the state is updated.
            If newValues.Count > 0 Then
                'Make sure we know where this data came from
                newValues.Add("Source", strSource)
                _Values.Add(newValues)
            End If
        End If

        ' The state is merged even when no values were stored.
        _valueState = JobStates.MergeState(_valueState, state)
    End Sub

    ''' <summary>
    ''' Merges a state without adding any values.
    ''' </summary>
    Public Sub ApplyTransition(ByVal state As JobStates.[Enum])
        _valueState = JobStates.MergeState(_valueState, state)
    End Sub
End Class

Public Class BufferLimits
    Public Const BufferSize As Integer = 512
End Class
