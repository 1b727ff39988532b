' Walks three SNMP tables on the device at ip and adds one Cache entry per row whose status is a
' nonzero integer, keyed by the upper-cased name and holding the description. The constructor does
' all the work: _GetList flattens each walk result into a list of values, and rows are matched
' only by their position across the three lists.
#Region " CanonName/Location/Contact"
Public Class ListStatusLoader
    Inherits RecordParser

    ''' <summary>
    ''' These are assigned from the constructor arguments, and nothing in this class reads them
    ''' afterwards.
    ''' </summary>
    Private _ip As String
    Private _community As String
    Private _snmpVersion As Integer

    Sub New(ByVal ip As String, _
            ByVal community As String, _
            ByVal snmpVersion As Integer, _
            ByRef resolver As ValueResolver)

        MyBase.New(resolver)

        _ip = ip
        _community = community
        _snmpVersion = snmpVersion

        Dim deviceStatusResponse As List(Of String) = _GetList( _
                                        resolver.WalkOID(ip, _
                                                         StringTable.GetString(41206), _
                                                         community, _
                                                         snmpVersion, _
                                                         True, False))

        Dim descriptions As List(Of String) = _GetList( _
                                        resolver.WalkOID(ip, _
                                                         StringTable.GetString(41269), _
                                                         community, _
                                                         snmpVersion, _
                                                         True, False))

        Dim names As List(Of String) = _GetList( _
                                        resolver.WalkOID(ip, _
                                                         StringTable.GetString(41332), _
                                                         community, _
                                                         snmpVersion, _
                                                         True, False))

        Dim index As Integer
        Try

            ' index is advanced for every status, parsed or not, so positions stay aligned; if
            ' descriptions or names is shorter, the indexer throws and the outer Catch ends the
            ' loop, keeping entries already added.
            For Each status As String In deviceStatusResponse

                Dim state As Integer
                If Integer.TryParse(status, state) Then

                    ' Any nonzero value counts as true: "1" or "2" adds the row, "0" skips it.
                    If Convert.ToBoolean(state) Then

                        If Not String.IsNullOrEmpty(descriptions(index)) AndAlso _
                            names(index) IsNot Nothing Then

                            Try
                                ' An ArgumentException from Cache.Add skips only this row, and the
                                ' loop goes on with the next.
                                Cache.Add(names(index).ToUpper(), descriptions(index))
                            Catch ex As ArgumentException
                            End Try

                        End If

                    End If

                End If

                index += 1

            Next

        Catch
        End Try

    End Sub

    '' gets a list from a dictionary
    Private Function _GetList( _
        ByVal table As Dictionary(Of String, String)) _
        As List(Of String)

        Try

            ' A Nothing or empty table, or any exception while copying, yields an empty list, so
            ' the constructor's loop then does nothing.
            If Not table Is Nothing AndAlso _
                table.Count > 0 Then

                Dim values(table.Values.Count - 1) As String
                table.Values.CopyTo(values, 0)

                Return New List(Of String)(values)

            End If

        Catch ex As Exception
        End Try

        Return New List(Of String)

    End Function

End Class
#End Region
