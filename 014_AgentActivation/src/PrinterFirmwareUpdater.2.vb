Partial Public Class PrinterFirmwareUpdater

    ''' <summary>
    ''' Without vendor URLs each vendor gets the default firmware list, downloaded as Initiate
    ''' downloads the vendor URLs.
    ''' </summary>
    Private Sub ValidateGlfUrl()
        Dim defaultUrls As New Dictionary(Of String, String)
        For Each vendor As String In vendors.Keys
            If vendor.Trim() <> "" Then defaultUrls(vendor) = DefaultPrinterFirmwareUrl
        Next
        If defaultUrls.Count > 0 Then
            Initiate(protocol, vendorDirectory, printerAddress, vendors, userName, password, proxySettings, defaultUrls)
        End If
    End Sub

End Class
