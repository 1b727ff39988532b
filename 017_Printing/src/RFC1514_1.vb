' Reads device values over SNMP through ValueResolver and stores them in the inherited Cache or,
' for StatusTable, in its own Statuses dictionary. Each class does its whole job in its
' constructor. DeviceStatusReader fetches three scalar values and turns each bit mask into flag
' names with ErrorCodeTranslator. DeviceAlertReader and ServiceStatusReader store raw scalar
' replies. StatusTable walks four tables, pairs their rows by position and builds a
' ProgressTracker for each row it can name. All OIDs, keys and comparison strings come from
' StringTable by number.
#Region " Error counters"
Public Class DeviceStatusReader
    Inherits RecordParser

    Public Sub New(ByVal ip As String, ByVal community As String, _
                   ByVal snmpVersion As Integer, ByRef resolver As ValueResolver)

        MyBase.New(resolver)

        ' All three reads finish before any Add. A failure in a read therefore stores nothing,
        ' while a failure in a later Add keeps earlier entries; the Catch swallows both.
        Try
            Dim response As String
            ' Each of the three readings is decoded against ScanErrorTable; a reply that is not an
            ' integer becomes "" and is skipped below.
            response = ErrorCodeTranslator.TranslateScanError(resolver.GetOIDValue( _
                                                        ip, _
                                                        StringTable.GetString(40342), _
                                                        community, _
                                                        snmpVersion, _
                                                        False, False, False, False, Nothing))

            Dim response2 As String
            response2 = ErrorCodeTranslator.TranslateScanError(resolver.GetOIDValue( _
                                                        ip, _
                                                        StringTable.GetString(40403), _
                                                        community, _
                                                        snmpVersion, _
                                                        False, False, False, False, Nothing))

            Dim response3 As String
            response3 = ErrorCodeTranslator.TranslateScanError(resolver.GetOIDValue( _
                                                        ip, _
                                                        StringTable.GetString(40464), _
                                                        community, _
                                                        snmpVersion, _
                                                        False, False, False, False, Nothing))

            ' Only replies with a known bit set produce text: 0, or a value like &H400 whose bits
            ' all lie outside ScanErrorTable, translates to "" and is not stored.
            If Not String.IsNullOrEmpty(response) Then
                Cache.Add( _
                    StringTable.GetString(36296), response)
            End If
            If Not String.IsNullOrEmpty(response2) Then
                Cache.Add( _
                    StringTable.GetString(10095), response2)
            End If
            If Not String.IsNullOrEmpty(response3) Then
                Cache.Add( _
                    StringTable.GetString(10629), response3)
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Turns an integer bit mask into the names of the enum members whose bits it contains; the
    ''' three public functions differ only in the enum they pass to GetFlagNames.
    ''' </summary>
    Private Class ErrorCodeTranslator
        '' CopyErrorTable enumerator
        Public Enum CopyErrorTable As Integer
            alertOther = &H1
            alertTonerLow = &H2
            alertWarmUp = &H8

            errorOther = &H10
            errorScannerCoverOpen = &H20
            errorPlotterCoverOpen = &H40
            errorPaperEnd = &H80
            errorScannerPaperJam = &H100
            errorPlotterPaperJam = &H200
            errorTonerEnd = &H400
            serviceCall = &H800
        End Enum

        '' ScanErrorTable enumerator
        Public Enum ScanErrorTable As Integer
            ''' <summary>
            ''' Each member is one bit, and its name is the text that ends up in Cache, so renaming
            ''' a member changes the stored result.
            ''' </summary>
            errorPaperOnContactGlass = &H1
            errorADFLiftUp = &H2
            errorADFJam = &H4
            errorADFCoverOpen = &H8
            errorOther = &H10
            errorUserMaintenance = &H20
            errorServiceCall = &H40
            errorPowerOff = &H80

            alertOccupied = &H100
            alertOther = &H200
        End Enum

        '' FaxErrorTable enumerator
        Public Enum FaxErrorTable As Integer
            ''' <summary>
            ''' The low bits match CopyErrorTable, gap at &amp;H4 included, but the added fax and
            ''' maintenance flags push serviceCall up to &amp;H2000.
            ''' </summary>
            alertOther = &H1
            alertTonerLow = &H2
            alertWarmUp = &H8

            errorOther = &H10
            errorScannerCoverOpen = &H20
            errorPlotterCoverOpen = &H40
            errorPaperEnd = &H80
            errorScannerPaperJam = &H100
            errorPlotterPaperJam = &H200
            errorTonerEnd = &H400
            errorFAXCommunication = &H800
            errorMaintenance = &H1000
            serviceCall = &H2000
        End Enum

        '' Get error function
        Public Shared Function TranslateScanError( _
            ByVal value As String) As String
            ' Non-integer input returns "" directly instead of being decoded.
            Dim code As Integer = 0
            If Integer.TryParse(value, code) Then
                Return GetFlagNames(code, GetType(ScanErrorTable))
            End If
            Return ""
        End Function
        Public Shared Function TranslateFaxError( _
            ByVal value As String) As String
            Dim code As Integer = 0
            If Integer.TryParse(value, code) Then
                Return GetFlagNames(code, GetType(FaxErrorTable))
            End If
            Return ""
        End Function
        Public Shared Function TranslateCopyError( _
            ByVal value As String) As String
            Dim code As Integer = 0
            If Integer.TryParse(value, code) Then
                Return GetFlagNames(code, GetType(CopyErrorTable))
            End If
            Return ""
        End Function
        Private Shared Function GetFlagNames( _
            ByVal code As Integer, _
            ByVal enumType As Type) As String

            ' The names of matching members are appended, each followed by the separator string,
            ' and the result is then trimmed. For ScanErrorTable, code 5 (&H1 Or &H4) matches
            ' errorPaperOnContactGlass and errorADFJam, giving those two names joined by the
            ' separator; code 0 matches nothing and returns "".
            Dim t = ""

            Try
                ' Enum.GetValues yields the members in ascending order of value, so names run from
                ' the lowest bit to the highest.
                For Each enumvalue As Integer In System.Enum.GetValues( _
                    enumType)
                    If ((code And enumvalue) <> 0) Then
                        t = t & _
                        System.Enum.GetName( _
                            enumType, _
                            enumvalue) & StringTable.GetString(106712)
                    End If
                Next

                ' TrimEnd treats the separator as a set of characters and removes the trailing one
                ' left after the last name; Trim then strips surrounding white space.
                t = t.TrimEnd(StringTable.GetString(106712).ToCharArray).Trim()

            Catch ex As Exception
            End Try

            ' After an exception, whatever text had been built so far is returned, possibly "".
            Return t

        End Function

    End Class

End Class
#End Region

#Region " Device info"

Public Class StatusTable
    Inherits RecordParser

#Region " Private fm variables"

    ''' <summary>
    ''' Filled only by the constructor and keyed by the resolved name, which is also passed as the
    ''' first argument of each ProgressTracker.
    ''' </summary>
    Public Statuses As New Dictionary(Of String, ProgressTracker)

#End Region

#Region " constructors"

    Public Sub New(ByVal ip As String, ByVal community As String, _
                   ByVal snmpVersion As Integer, ByRef resolver As ValueResolver)

        MyBase.New(resolver)

        Dim canonNames As New List(Of String)
        Dim canonLocations As New List(Of String)
        Dim canonContacts As New List(Of String)
        Dim canonIDs As New List(Of String)

        ' The four walks are collected into separate lists, and row i of each list is treated as
        ' the same entry, so the walks must return their rows in matching order.
        For Each item As KeyValuePair(Of String, String) In resolver.WalkOID(ip, _
                                                                 StringTable.GetString(40636), _
                                                                 community, _
                                                                 snmpVersion, _
                                                                 True, False)
            canonNames.Add(item.Value)
        Next

        For Each item As KeyValuePair(Of String, String) In resolver.WalkOID(ip, _
                                                                 StringTable.GetString(40701), _
                                                                 community, _
                                                                 snmpVersion, _
                                                                 True, False)
            canonLocations.Add(item.Value)
        Next

        For Each item As KeyValuePair(Of String, String) In resolver.WalkOID(ip, _
                                                                 StringTable.GetString(40766), _
                                                                 community, _
                                                                 snmpVersion, _
                                                                 True, False)
            canonContacts.Add(item.Value)
        Next

        For Each item As KeyValuePair(Of String, String) In resolver.WalkOID(ip, _
                                                                 StringTable.GetString(40831), _
                                                                 community, _
                                                                 snmpVersion, _
                                                                 True, False)
            canonIDs.Add(item.Value)
        Next

        ' add items to dictionary
        For counter = 0 To canonIDs.Count - 1

            Dim tmpName As String = Nothing
            Dim tmpLoc As String = Nothing
            Dim tmpCon As String = Nothing
            Dim tmpID As String = Nothing
            Dim tmpKey As String = ""

            ' get name
            If canonNames.Count - 1 >= counter Then
                tmpName = canonNames(counter)
            End If
            ' get location
            If canonLocations.Count - 1 >= counter Then
                tmpLoc = canonLocations(counter)
            End If
            ' get contact
            If canonContacts.Count - 1 >= counter Then
                tmpCon = canonContacts(counter)
            End If
            ' get id
            If canonIDs.Count - 1 >= counter Then
                tmpID = canonIDs(counter)
            End If

            ' A contact selects the overload that maps mainly on contact; without one, the name
            ' alone is matched. A row with a contact but no name keeps tmpKey as "" and is
            ' skipped.
            If Not String.IsNullOrEmpty(tmpCon) Then
                If Not String.IsNullOrEmpty(tmpName) Then
                    tmpKey = _GetTonerHoldingTankName(tmpName, tmpCon)
                End If
            Else
                If Not String.IsNullOrEmpty(tmpName) Then
                    tmpKey = _GetTonerHoldingTankName(tmpName)
                End If
            End If

            If Not String.IsNullOrEmpty(tmpKey) Then
                ' No Try guards this loop: CInt throws on a non-numeric ID, and Dictionary.Add
                ' throws when a second row resolves to an existing key, either of which leaves the
                ' constructor and stops later rows.
                Statuses.Add( _
                        tmpKey, New ProgressTracker(tmpKey, _
                                                   CInt(tmpID), _
                                                   100))


            End If
        Next

    End Sub

#End Region

#Region " Private fm methods"

    ''' <summary>
    ''' Maps a row to a fixed name chosen mainly by its contact. Because name is True, each If name
    ''' = (test) works the same as If test. And evaluates both sides, so value.ToUpper runs even
    ''' when the contact differs; the caller passes only a non-empty value.
    ''' </summary>
    Private Function _GetTonerHoldingTankName( _
        ByVal value As String, _
        ByVal contact As String) _
    As String

        Dim name As Boolean = True
        ' The two combined checks for contact string 21309 must come before the plain 21309 check;
        ' otherwise a name containing 40525 or 40563 would fall through to 1767.
        If name = (contact = StringTable.GetString(21309) And _
            value.ToUpper.Contains(StringTable.GetString(40525))) Then

            Return StringTable.GetString(40536)

        ElseIf name = (contact = StringTable.GetString(21309) And _
            value.ToUpper.Contains(StringTable.GetString(40563))) Then

            Return StringTable.GetString(40574)

        ElseIf name = (contact = StringTable.GetString(21309)) Then

            Return StringTable.GetString(1767)

        ElseIf name = (contact = StringTable.GetString(12806)) Then

            Return StringTable.GetString(40601)

        ElseIf name = (contact = StringTable.GetString(23557)) Then

            Return StringTable.GetString(1778)

        ElseIf name = (contact = StringTable.GetString(1815)) Then

            Return StringTable.GetString(1787)

        ElseIf name = (contact = StringTable.GetString(40608)) Then

            Return StringTable.GetString(1802)

        ElseIf name = (contact = StringTable.GetString(40613)) Then

            ' Contact strings 21309 and 40613 both lead to string 1767.
            Return StringTable.GetString(1767)

        End If

        ' When no listed contact matches, the device's own name becomes the key unchanged.
        Return value

    End Function

    ''' <summary>
    ''' Searches the upper-cased value for each table string in turn and returns on the first hit,
    ''' so a value containing two of them gets the one tested earlier.
    ''' </summary>
    Private Function _GetTonerHoldingTankName( _
        ByVal value As String) _
        As String

        Dim name As Boolean = True

        If name = (value.ToUpper.Contains(StringTable.GetString(1767))) Then

            Return StringTable.GetString(1767)

        ElseIf name = (value.ToUpper.Contains(StringTable.GetString(1778))) Then

            Return StringTable.GetString(1778)

        ElseIf name = (value.ToUpper.Contains(StringTable.GetString(1787))) Then

            Return StringTable.GetString(1787)

        ElseIf name = (value.ToUpper.Contains(StringTable.GetString(1802))) Then

            Return StringTable.GetString(1802)

        ElseIf name = (value.ToUpper.Contains(StringTable.GetString(40618))) Then

            ' Here the string searched for and the one returned differ: a value containing 40618
            ' yields 40601.
            Return StringTable.GetString(40601)
        ElseIf name = (value.ToUpper() = StringTable.GetString(40625) _
            ) Then

            ' This test compares the whole upper-cased value with 40625 for equality instead of
            ' searching within it, and maps a match to 1767.
            Return StringTable.GetString(1767)

        ElseIf name = (value.ToUpper.Contains(StringTable.GetString(40525))) Then

            Return StringTable.GetString(40536)

        ElseIf name = (value.ToUpper.Contains(StringTable.GetString(40563))) Then

            Return StringTable.GetString(40574)

        End If

        ' Unmatched names pass through, so the key is then the name exactly as the device reported
        ' it.
        Return value

    End Function

#End Region

End Class
#End Region
#Region " System/Total"
Public Class DeviceAlertReader
    Inherits RecordParser
    Public Sub New(ByVal ip As String, ByVal community As String, _
                   ByVal snmpVersion As Integer, ByRef resolver As ValueResolver)
        MyBase.New(resolver)
        ' Each value is read and stored before the next read, so an exception from a later read
        ' keeps entries already added; the Catch swallows it.
        Try
            Dim response As String = resolver.GetOIDValue( _
                                                        ip, _
                                                        StringTable.GetString(40896), _
                                                        community, _
                                                        snmpVersion, _
                                                        False, False, False, False, Nothing)
            If Not String.IsNullOrEmpty(response) Then

                ' Replies equal to string 4414 are left out of Cache, as empty ones are.
                If Not response.Equals(StringTable.GetString(4414)) Then
                    Cache.Add( _
                    StringTable.GetString(40969), response)

                End If

            End If

            Dim response2 As String = resolver.GetOIDValue( _
                                                        ip, _
                                                        StringTable.GetString(40976), _
                                                        community, _
                                                        snmpVersion, _
                                                        False, False, False, False, Nothing)

            If Not String.IsNullOrEmpty(response2) Then

                If Not response2.Equals(StringTable.GetString(4414)) Then
                    ' This key string, 10095, is the same one DeviceStatusReader uses for its
                    ' second decoded value.
                    Cache.Add( _
                    StringTable.GetString(10062), response2)
                End If

            End If

            Dim response3 As String = resolver.GetOIDValue( _
                                                        ip, _
                                                        StringTable.GetString(41049), _
                                                        community, _
                                                        snmpVersion, _
                                                        False, False, False, False, Nothing)

            If Not String.IsNullOrEmpty(response3) Then

                If Not response3.Equals(StringTable.GetString(4414)) Then
                    Cache.Add( _
                    StringTable.GetString(10095), response3)
                End If

            End If
        Catch ex As Exception

        End Try
    End Sub
End Class
#End Region
#Region " System/Name"
Public Class ServiceStatusReader
    Inherits RecordParser
    Public Sub New(ByVal ip As String, ByVal community As String, _
                   ByVal snmpVersion As Integer, ByRef resolver As ValueResolver)
        MyBase.New(resolver)
        ' A single value is stored only when the reply is non-empty; any exception leaves Cache
        ' without it.
        Try
            Dim response As String = resolver.GetOIDValue( _
                                                        ip, _
                                                        StringTable.GetString(41122), _
                                                        community, _
                                                        snmpVersion, _
                                                        False, False, False, False, Nothing)
            If Not String.IsNullOrEmpty(response) Then
                Cache.Add( _
                    StringTable.GetString(41183), response)
            End If
        Catch ex As Exception

        End Try
    End Sub
End Class
#End Region
