Namespace Global.DalmeBex.DCA.ScanEngine.Common
    ''' <summary>Base of the alert records of a device.</summary>
    Public MustInherit Class DeviceAlertBase
    End Class
End Namespace
