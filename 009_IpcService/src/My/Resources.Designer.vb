Namespace My.Resources

    ''' <summary>The strings of Resources.resx.</summary>
    Friend Module Resources

        Friend ReadOnly Property ResourceManager As New Global.System.Resources.ResourceManager("IpcService.Resources", GetType(Resources).Assembly)

        Friend ReadOnly Property LogSourceName As String = ResourceManager.GetString("LogSourceName")
        Friend ReadOnly Property LogFileName As String = ResourceManager.GetString("LogFileName")
        Friend ReadOnly Property SettingsFileName As String = ResourceManager.GetString("SettingsFileName")
        Friend ReadOnly Property DirMarker As String = ResourceManager.GetString("DirMarker")
        Friend ReadOnly Property DefaultProfileName As String = ResourceManager.GetString("DefaultProfileName")
        Friend ReadOnly Property DefaultDateTime As String = ResourceManager.GetString("DefaultDateTime")
        Friend ReadOnly Property EmptyDateTime As String = ResourceManager.GetString("EmptyDateTime")
        Friend ReadOnly Property NoticeDisabledWebServ As String = ResourceManager.GetString("NoticeDisabledWebServ")
        Friend ReadOnly Property WSCheckNext As String = ResourceManager.GetString("WSCheckNext")
        Friend ReadOnly Property ProcRemoveProf As String = ResourceManager.GetString("ProcRemoveProf")
        Friend ReadOnly Property RemovingLocalX As String = ResourceManager.GetString("RemovingLocalX")
        Friend ReadOnly Property WSNewProfileSet As String = ResourceManager.GetString("WSNewProfileSet")
        Friend ReadOnly Property WSComenceData As String = ResourceManager.GetString("WSComenceData")
        Friend ReadOnly Property WSRequestSentThisCycle As String = ResourceManager.GetString("WSRequestSentThisCycle")
        Friend ReadOnly Property LocalInitiateProf As String = ResourceManager.GetString("LocalInitiateProf")
        Friend ReadOnly Property NoScheduleKnownGenerateOne As String = ResourceManager.GetString("NoScheduleKnownGenerateOne")
        Friend ReadOnly Property WorkingOnTheSameCycle As String = ResourceManager.GetString("WorkingOnTheSameCycle")
        Friend ReadOnly Property ProfXTo As String = ResourceManager.GetString("ProfXTo")
        Friend ReadOnly Property AssumedToBeDueScheduleNext As String = ResourceManager.GetString("AssumedToBeDueScheduleNext")
        Friend ReadOnly Property LocalNotYetDue As String = ResourceManager.GetString("LocalNotYetDue")
        Friend ReadOnly Property JobLocalCycleEmpty As String = ResourceManager.GetString("JobLocalCycleEmpty")
        Friend ReadOnly Property ExOnSelect As String = ResourceManager.GetString("ExOnSelect")
        Friend ReadOnly Property InitCheckWS As String = ResourceManager.GetString("InitCheckWS")
        Friend ReadOnly Property WSTryGetMessage As String = ResourceManager.GetString("WSTryGetMessage")
        Friend ReadOnly Property WSReestablish As String = ResourceManager.GetString("WSReestablish")
        Friend ReadOnly Property CheckingWebService As String = ResourceManager.GetString("CheckingWebService")
        Friend ReadOnly Property WSCheckFailed As String = ResourceManager.GetString("WSCheckFailed")
        Friend ReadOnly Property MgrHandlerForReciprocalKeyInstall As String = ResourceManager.GetString("MgrHandlerForReciprocalKeyInstall")

    End Module

End Namespace
