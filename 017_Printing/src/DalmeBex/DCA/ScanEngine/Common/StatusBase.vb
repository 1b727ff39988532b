Namespace Global.DalmeBex.DCA.ScanEngine.Common
    ''' <summary>Base of the status readers: the time the status was taken.</summary>
    Public MustInherit Class StatusBase
        Public ReadOnly TakenAt As DateTime = DateTime.Now
    End Class
End Namespace
