''' <summary>
''' The meter summary of a line printer, followed by the counter pairs of its web page.
''' </summary>
Public Class LinePrinter
    Inherits MeterSummary

    Private ReadOnly _address As String
    Private ReadOnly _fetcher As PageFetcher

    Public Sub New(ByVal prefixMain As Boolean, ByVal model As String, ByVal snmpOption As Boolean, ByVal address As String, ByVal fetcher As PageFetcher, ByVal resolver As ValueResolver, Optional ByVal community As String = "public")
        MyBase.New(prefixMain, model, snmpOption, resolver, community)
        _address = address
        _fetcher = fetcher
    End Sub

    ''' <summary>A page that cannot be read adds nothing to the summary.</summary>
    Public Shadows Function BuildReport() As String
        Dim result As String = MyBase.BuildReport()
        Try
            result &= _fetcher.ReadValue(_address)
        Catch
        End Try
        Return result
    End Function
End Class
