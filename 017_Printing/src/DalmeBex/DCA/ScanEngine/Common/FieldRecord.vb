Namespace Global.DalmeBex.DCA.ScanEngine.Common
    ''' <summary>Which supply a record is: the four main colorants, or any other supply.</summary>
    Public Enum FieldKind
        Primary
        Secondary
        Tertiary
        Quaternary
        Other
    End Enum

    ''' <summary>Something a device request read.</summary>
    Public Interface IDataRequest
        Sub Execute()
    End Interface

    ''' <summary>One item of a device request's result.</summary>
    Public MustInherit Class ReportItem
    End Class

    ''' <summary>
    ''' One supply row: its kind, level, capacity and percent, and its supply type (the Printer MIB
    ''' prtMarkerSuppliesType, which ParameterMap.ParameterKind numbers).
    ''' </summary>
    Public Class FieldRecord
        Inherits ReportItem
        Public FieldType As FieldKind
        Public Current As Integer?
        Public Total As Integer?
        Public Percent As Double
        Public Category As Integer
    End Class

    ''' <summary>A record with its row index, name, and how its read went.</summary>
    Public Class FieldEntry
        Inherits FieldRecord
        Public Index As String
        Public Name As String
        Public ValueKind As ValueKinds.[Enum]

        Public ReadOnly Property Method() As ValueKinds.[Enum]
            Get
                Return ValueKind
            End Get
        End Property
    End Class

    ''' <summary>A record that also carries the text read for it.</summary>
    Public Class Reading(Of T)
        Inherits FieldEntry
        Public Value As T
    End Class
End Namespace
