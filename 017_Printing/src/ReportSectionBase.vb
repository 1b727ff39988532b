' Defines small sections that each read one object from a device through
' resolver.ce1fda039adb546ca37c54a9b02b5fb55 in their constructor. When a value comes back, each
' stores it under a fixed key in the Cache inherited from RecordParser. The base class only
' forwards the resolver, and the sections do not depend on one another.
Imports DalmeBex.DCA.Common

Public Class ReportSectionBase
    Inherits RecordParser

#Region "constructor"

    ''' <summary>
    ''' Protected, so instances come only from the nested sections.
    ''' </summary>
    Protected Sub New( _
            ByRef resolver As ValueResolver _
        )
        MyBase.New(resolver)
    End Sub
#End Region

#Region "classes"

    Public Class TextSection
        Inherits ReportSectionBase

        Public Sub New( _
                ByVal address As String, _
                ByVal community As String, _
                ByVal port As Integer, _
                ByRef resolver As ValueResolver _
            )
            MyBase.New(resolver)

            Dim label As String = _
                resolver.ce1fda039adb546ca37c54a9b02b5fb55 _
                (address, _
                "1.3.6.1.2.1.43.11.1.1.6.1.18", _
                community, _
                port, _
                False, _
                True, _
                False, _
                False, _
                ValueKinds.Enum.None)
            ' An empty or Nothing label stores nothing, so the "Label_21" key is absent rather
            ' than blank.
            If Not String.IsNullOrEmpty(label) Then
                Cache.Add( _
                    "Label_21", label)
            End If
        End Sub

    End Class

    Public Class SecondaryTextSection
        Inherits ReportSectionBase

        Public Sub New( _
                ByVal address As String, _
                ByVal community As String, _
                ByVal port As Integer, _
                ByRef resolver As ValueResolver _
            )
            MyBase.New(resolver)

            Dim label As String = _
                resolver.ce1fda039adb546ca37c54a9b02b5fb55 _
                (address, _
                "1.3.6.1.2.1.43.11.1.1.6.1.12", _
                community, _
                port, _
                False, _
                True, _
                False, _
                False, _
                ValueKinds.Enum.None)
            ' As above, an empty or Nothing label leaves "Label_15" absent.
            If Not String.IsNullOrEmpty(label) Then
                Cache.Add( _
                    "Label_15", label)
            End If

        End Sub
    End Class

    Public Class SizeKilobytesSection
        Inherits ReportSectionBase

        Public Sub New( _
                ByVal address As String, _
                ByVal community As String, _
                ByVal port As Integer, _
                ByRef resolver As ValueResolver _
            )
            MyBase.New(resolver)

            Dim capacity As Integer? = _
                resolver.ce1fda039adb546ca37c54a9b02b5fb55 _
                (address, _
                "1.3.6.1.2.1.43.11.1.1.6.1.31", _
                community, _
                port, _
                False, _
                True, _
                False, _
                False, _
                ValueKinds.Enum.None)
            ' The value is divided by 1024.0 and rounded up, giving a Double. For example, 5000
            ' becomes 4.88 and then 5, 2048 stays 2, and 1 becomes 1. Nothing is stored when the
            ' read returns no value.
            If capacity.HasValue Then
                Cache.Add( _
                    "MaxBlackCapacity", _
                    Math.Ceiling(capacity.Value / 1024.0))
            End If
        End Sub
    End Class

#End Region
End Class
