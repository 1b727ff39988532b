' Turns a device's raw meter readings into derived totals. The constructor parses the supplied
' strings into a private table holding every MeterKey. CalculateTotals then reads that table and
' adds computed totals to the class's own dictionary. Raw readings never go into the inherited
' entries.
Imports DalmeBex.DCA.Common.ScanData

Public Class MeterTotals
    Inherits Dictionary(Of MeterKey, Integer)

    Private ReadOnly _deviceClass As String = ""
    Private ReadOnly _isNetwork As Boolean
    Private ReadOnly _isHighMeterMatch As ValueKinds.[Enum]
    Private ReadOnly _meters As New Dictionary(Of MeterKey, Integer)

    ''' <summary>
    ''' Every MeterKey starts at 0, so a key missing from the map reads as 0 later.
    ''' </summary>
    Public Sub New(ByVal deviceClass As String, ByVal isNetwork As Boolean, ByVal object2ToObject3Map As Dictionary(Of MeterKey, String), ByVal isHighMeterMatch As ValueKinds.[Enum])
        If Not String.IsNullOrEmpty(deviceClass) Then
            _deviceClass = deviceClass.Trim().ToUpper()
        End If
        _isNetwork = isNetwork
        _isHighMeterMatch = isHighMeterMatch
        For Each key As MeterKey In [System].Enum.GetValues(GetType(MeterKey))
            _meters.Add(key, 0)
            If object2ToObject3Map.ContainsKey(key) Then
                Dim meterValue As String = object2ToObject3Map(key)
                ' A value that does not parse as UInt32 leaves that meter at 0.
                If Not UInt32.TryParse(meterValue, _meters(key)) Then
                    _meters(key) = 0
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Call this once. Me.Add throws if a key is already present. A total is added only when a raw
    ''' meter is zero or negative and the derived value is positive.
    ''' </summary>
    Public Sub CalculateTotals()
        Dim totalMono As Integer = _meters(MeterKey.Mono)
        If totalMono <= 0 Then
            If _isHighMeterMatch = ValueKinds.[Enum].Enabled Then
                totalMono = _meters(MeterKey.PrintedBlack) + _meters(MeterKey.CopiedBlack) + _meters(MeterKey.ReceivedBlack)
                If totalMono > 0 Then
                    Me.Add(MeterKey.Mono, totalMono)
                End If
            End If
        End If

        Dim mono2 As Integer = _meters(MeterKey.MonoLargeFormat)
        ' When this setting is not Enabled, mono2 keeps its raw value, which may be zero or
        ' negative, and that value feeds gonerBlack below.
        If mono2 <= 0 AndAlso _isHighMeterMatch = ValueKinds.[Enum].Enabled Then
            mono2 = _meters(MeterKey.PrintedBlack2) + _meters(MeterKey.CopiedBlack2) + _meters(MeterKey.ReceivedBlack2)
            If mono2 > 0 Then
                Me.Add(MeterKey.MonoLargeFormat, mono2)
            End If
        End If

        Dim impressions As Integer = _meters(MeterKey.Impressions)
        If impressions <= 0 Then
            impressions = _meters(MeterKey.FaxesSent) + _meters(MeterKey.Prints)
            If IsLaure() Then
                impressions += _meters(MeterKey.TotalPrinted)
            Else
                impressions += _meters(MeterKey.Copies) + _meters(MeterKey.ComputerPrinted)
            End If
            If IsAmericas() Then
                ' CInt rounds half to even. For example, ScanAndEmail 4 plus Scans 3 gives 7 / 2 =
                ' 3.5, which becomes 4.
                impressions += CInt((_meters(MeterKey.ScanAndEmail) + _meters(MeterKey.Scans)) / 2)
            End If
            If impressions > 0 Then
                Me.Add(MeterKey.Impressions, impressions)
            End If
        End If

        Dim gonerBlack As Integer = _meters(MeterKey.Impressions2)
        If _isNetwork AndAlso gonerBlack <= 0 Then
            ' This sum uses the local totals, which are raw or derived, and not the added entries.
            gonerBlack = mono2 + totalMono
            If IsLaure() Then
                gonerBlack += _meters(MeterKey.CopiesMono)
            End If
            If gonerBlack <= 0 Then
                ' The local impressions value is used here even when it was never added. For
                ' example, PrintsMono 500 and impressions 300 give 200.
                If _meters(MeterKey.PrintsMono) > impressions Then
                    gonerBlack = _meters(MeterKey.PrintsMono) - impressions
                End If
            End If
            If gonerBlack <= 0 Then
                gonerBlack = _meters(MeterKey.PrivatePrints) + _meters(MeterKey.StoredPrints)
            End If
            If gonerBlack > 0 Then
                Me.Add(MeterKey.Impressions2, gonerBlack)
            End If
        End If
    End Sub

    Private Function IsLaure() As Boolean
        Return _deviceClass.Contains(StringTable.GetString(13143))
    End Function

    Private Function IsAmericas() As Boolean
        Return _deviceClass.Contains(StringTable.GetString(13170))
    End Function
End Class
