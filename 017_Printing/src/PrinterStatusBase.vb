' Groups two sections that query a device through resolver.ce1fda039adb546ca37c54a9b02b5fb55 and
' store named values in the Cache inherited from RecordParser. Each nested class does all its
' reads in its constructor. It turns integer codes into names through private enums with
' Enum.GetName and caches only codes that have a name. PrinterStatusSection wraps three groups of
' reads in separate Try blocks, while PrintCounterSection lets exceptions reach its caller.
Imports DalmeBex.DCA.Common

Public Class PrinterStatusBase
    Inherits RecordParser

    ''' <summary>
    ''' Protected, so only the nested sections construct it. Address, community and port are
    ''' accepted, but only the resolver is passed on.
    ''' </summary>
    Protected Sub New( _
            ByVal address As String, _
            ByVal community As String, _
            ByVal port As Integer, _
            ByRef resolver As ValueResolver _
        )

        MyBase.New(resolver)
    End Sub

#Region "classes"

    Public Class PrinterStatusSection
        Inherits PrinterStatusBase

        ''' <summary>
        ''' Codes are matched by number through Enum.GetName, so each member's number decides which
        ''' code it names. Renaming a member changes the text that gets cached.
        ''' </summary>
        Private Enum LabelDimensionUnits As Integer
            Dots = 1
            Inches = 2
            Millimeters = 3
        End Enum


        Private Enum ThermalMediaRibbonStatus As Integer
            Unknown = 1
            NotInstalled = 2
            RibbonPresent = 3
            Ribbonlow = 4
            RibbonOut = 5
            RibbonFault = 6
            NotApplicable = 7
        End Enum


        Private Enum ThermalMediaStockType As Integer
            Unknown = 1
            Custom = 2
            Gap = 3
            Continuous = 4
            Mark = 5
            ContinuousFix = 6
        End Enum


        Private Enum TransferType As Integer
            Direct = 1
            Transfer = 2
        End Enum

        Public Sub New( _
                ByVal address As String, _
                ByVal community As String, _
                ByVal port As Integer, _
                ByRef resolver As ValueResolver _
            )
            MyBase.New(address, community, port, resolver)
            ' The three label-dimension values are cached together or not at all. Any exception in
            ' this block is swallowed, so the ribbon and stock reads below still run.
            Try
                Dim units As Integer? = _
                    resolver.ce1fda039adb546ca37c54a9b02b5fb55 _
                    (address, _
                    "1.3.6.1.2.1.43.43.1.1.2.1.1", _
                    community, _
                    port, _
                    False, _
                    True, _
                    False, _
                    False, _
                    ValueKinds.Enum.None)

                Dim width As Integer? = _
                    resolver.ce1fda039adb546ca37c54a9b02b5fb55 _
                    (address, _
                    "1.3.6.1.2.1.43.43.1.1.4.1.1", _
                    community, _
                    port, _
                    False, _
                    False, _
                    True, _
                    False, _
                    ValueKinds.Enum.None)

                Dim length As Integer? = _
                    resolver.ce1fda039adb546ca37c54a9b02b5fb55 _
                    (address, _
                    "1.3.6.1.2.1.43.44.1.1.4.1.1", _
                    community, _
                    port, _
                    False, _
                    True, _
                    False, _
                    False, _
                    ValueKinds.Enum.None)

                If units.HasValue AndAlso _
                    width.HasValue AndAlso _
                    length.HasValue Then

                    ' Boxing a Nullable that has a value yields its Integer, so GetName returns
                    ' the member name: 2 gives "Inches". A code with no member, such as 4, gives
                    ' Nothing, and then none of the three values is cached.
                    Dim unitsName As String = _
                        [Enum].GetName(GetType(LabelDimensionUnits), units)
                    If Not String.IsNullOrEmpty(unitsName) Then
                        Cache.Add("LabelDimensionUnits", unitsName)
                        ' Width and length are stored as raw integers in the unit named above,
                        ' without conversion.
                        Cache.Add("LabelWidth", width.Value)
                        Cache.Add("LabelLength", length.Value)
                    End If
                End If

            Catch

            End Try
            Try

                Dim transferKind As Integer? = _
                    resolver.ce1fda039adb546ca37c54a9b02b5fb55 _
                    (address, _
                    "1.3.6.1.2.1.43.44.1.1.7.1.1", _
                    community, _
                    port, _
                    True, _
                    False, _
                    False, _
                    False, _
                    ValueKinds.Enum.None)

                Dim ribbonStatus As Integer? = _
                    resolver.ce1fda039adb546ca37c54a9b02b5fb55 _
                    (address, _
                    "1.3.6.1.2.1.43.44.1.1.2.1.1", _
                    community, _
                    port, _
                    False, _
                    False, _
                    False, _
                    False, _
                    ValueKinds.Enum.None)

                ' Both codes must be present, but each name is then cached on its own. For
                ' example, transferKind 2 with ribbonStatus 9 stores only ThermalMediaType
                ' "Transfer".
                If transferKind.HasValue AndAlso _
                        ribbonStatus.HasValue Then

                    Dim transferName As String = _
                        [Enum].GetName(GetType(TransferType), transferKind)

                    Dim ribbonName As String = _
                        [Enum].GetName(GetType(ThermalMediaRibbonStatus), ribbonStatus)
                    If Not String.IsNullOrEmpty(transferName) Then
                        Cache.Add("ThermalMediaType", transferName)
                    End If
                    If Not String.IsNullOrEmpty(ribbonName) Then
                        Cache.Add("RibbonStatus", ribbonName)
                    End If
                End If

            Catch ex As Exception
            End Try

            Try
                ' The stock type is read on its own. A code from 1 to 6 caches its name, so 4
                ' gives "Continuous"; any other code stores nothing.
                Dim stockType As Integer? = _
                    resolver.ce1fda039adb546ca37c54a9b02b5fb55 _
                    (address, _
                    "1.3.6.1.2.1.43.44.1.1.7.1.4", _
                    community, _
                    port, _
                    True, _
                    False, _
                    False, _
                    False, _
                    ValueKinds.Enum.None)
                If stockType.HasValue Then
                    Dim stockTypeName As String = _
                        [Enum].GetName(GetType(ThermalMediaStockType), stockType)
                    If Not String.IsNullOrEmpty(stockTypeName) Then
                        Cache.Add("ThermalMediaStockType", stockTypeName)
                    End If
                End If

            Catch ex As Exception
            End Try

        End Sub

    End Class
    Public Class PrintCounterSection
        Inherits PrinterStatusBase

        Private Enum ThermalCounterUnits As Integer
            forms = 1
            meters = 3
        End Enum

        Public Sub New( _
                ByVal address As String, _
                ByVal community As String, _
                ByVal port As Integer, _
                ByRef resolver As ValueResolver _
            )
            MyBase.New(address, _
                community, _
                port, _
                resolver)

            ' There is no Try here, so an exception from either read leaves the constructor and
            ' reaches the caller.
            Dim counterUnits As Integer? = _
           resolver.ce1fda039adb546ca37c54a9b02b5fb55 _
           (address, _
           "1.3.6.1.2.1.43.44.1.1.2.1.1", _
           community, _
           port, _
           True, _
           True, _
           False, _
           False, _
           ValueKinds.Enum.None)

            Dim counterValue As Integer? = _
            resolver.ce1fda039adb546ca37c54a9b02b5fb55 _
            (address, _
            "1.3.6.1.2.1.43.44.1.1.6.1.1", _
            community, _
            port, _
            False, _
            False, _
            True, _
            False, _
            ValueKinds.Enum.None)

            ' The counter is cached only when both values exist and the unit code has a member.
            ' Units 3 with value 1500 stores 1500 under "ThermalMediaUnit_METERS". A unit code of
            ' 2 has no member and stores nothing.
            If counterUnits.HasValue Then
                If counterValue.HasValue Then
                    Dim unitsName As String = _
                        [Enum].GetName(GetType(ThermalCounterUnits), counterUnits)
                    If Not String.IsNullOrEmpty(unitsName) Then
                        Cache.Add( _
                           "ThermalMediaUnit_" + unitsName.ToUpper(), _
                            counterValue.Value)
                    End If
                End If
            End If

        End Sub

    End Class

#End Region

End Class
