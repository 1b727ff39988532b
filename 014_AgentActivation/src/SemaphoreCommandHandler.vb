#Region "Imports statements"

Imports DalmeBex.Common.Communication
Imports DalmeBex.Common.Communication.Activation.WebService
Imports DalmeBex.Common.Communication.Semaphore.WebService
Imports DalmeBex.Common.Communication.Semaphore
Imports DalmeBex.DCA
Imports System.IO

#End Region

''' <summary>
''' The class runs remote commands for the agent. It pulls commands from a semaphore web service and
''' files them in a shared CommandStore under received, queued, being-processed, succeeded and
''' failed sets. It runs the ones that are due and reports each status change back to the service.
''' All connection data and storage are Shared, so every instance uses them together; only
''' CommandsEnabled belongs to a single instance.
''' </summary>
Public Class SemaphoreCommandHandler
    ''' <summary>
    ''' Per-instance switch. When it is False, DispatchCommand still runs deactivation and still
    ''' handles unknown types. Every other known type leaves DispatchCommand returning False, so
    ''' ExecuteCommands files that command under Failed.
    ''' </summary>
    Protected CommandsEnabled As Boolean = False

    'Semaphore data storage
    Protected Shared ServerUrl As String = String.Empty
    ''' <summary>
    ''' These Shared values are overwritten by each call to the public constructor. The most
    ''' recently built handler therefore decides the product code, activation key and update URL
    ''' that every instance uses.
    ''' </summary>
    Protected Shared UpdateProductCode As String = String.Empty
    Protected Shared ActivationKey As String = String.Empty
    Protected Shared UpdateBaseUrl As String = String.Empty
    ''' <summary>
    ''' Stays Nothing until the public constructor runs. ReportStatus calls it inside a Try, so a
    ''' missing client produces a NotDefined log entry instead of an exception.
    ''' </summary>
    Protected Shared SemaphoreClient As SemaphoreServiceClient = Nothing
    ''' <summary>
    ''' Created once per process by the Shared initializer. Every method here reads and moves
    ''' commands through this single store, and it is persisted only when Save is called.
    ''' </summary>
    Protected Shared CommandStore As New SemaphoreDataStorage

    'Logging
    Protected Shared DebugLogWriter As StreamWriter

#Region "Constructor"
    ''' <summary>
    ''' Leaves the Shared fields as they are and CommandsEnabled at False. A derived class built
    ''' through this constructor depends on an earlier public construction for the client and keys.
    ''' </summary>
    Protected Sub New()

    End Sub

    ''' <summary>
    ''' CommandsEnabled defaults to True here, unlike the protected constructor, so a caller must
    ''' pass False explicitly to restrict the handler to deactivation and unsupported-type handling.
    ''' </summary>
    Public Sub New(ByVal serverUrlValue As String, ByVal updateProductCodeValue As String,
                   ByVal activationKeyValue As String, ByVal updateBaseUrlValue As String,
                   Optional ByVal commandsEnabledValue As Boolean = True)

        ' The assignment is to Shared fields, so constructing a second handler changes the URL and
        ' keys for all existing instances as well.
        ServerUrl = serverUrlValue
        UpdateProductCode = updateProductCodeValue
        ActivationKey = activationKeyValue
        UpdateBaseUrl = updateBaseUrlValue

        'Get the DCASettings instance
        Dim mSettings As DCASettings = DCASettings.GetInstance()

        'Create the semaphore caller object
        SemaphoreClient = New SemaphoreServiceClient(New DCASemaphoreWS.DCASemaphore,
                                                     ServerUrl,
                                                     mSettings.WebServiceTimeout,
                                                     mSettings.ProxySettings)

        ' Only this per-instance flag comes from the arguments without being shared. The client
        ' built above depends on the Shared ServerUrl just assigned.
        CommandsEnabled = commandsEnabledValue

    End Sub
#End Region


#Region "Semaphore Management"
    ''' <summary>
    ''' Entry point for one polling cycle, in a fixed order. First, leftovers in BeingProcessed from
    ''' a previous run are settled. Then new commands are fetched, the due ones are collected, and
    ''' those are executed. Reconciling first means an update started in an earlier run is judged
    ''' before any new command can change the store.
    ''' </summary>
    Public Overridable Function ExecutePendingCommands() As Boolean

        ' Starts as False, so every exception path, and a Nothing list from CollectReadyCommands,
        ' makes the method return False.
        Dim aSucceeded As Boolean = False

        Try

            'Settle the commands left in processing by a previous run
            Dim bReconciled As Boolean = ReconcileInFlightUpdates()

            'Read semaphore commands
            If FetchCommands() Then

                'Collect the commands that are ready for execution
                Dim aCommandList As List(Of SemaphoreCommandData) = CollectReadyCommands()

                'Execute the command list
                If aCommandList IsNot Nothing Then
                    ' A Nothing list means queuing or collecting failed. An empty list still goes
                    ' through ExecuteCommands, which sorts nothing, saves the store and returns
                    ' True.
                    aSucceeded = ExecuteCommands(aCommandList)
                End If

            End If

        Catch ex As Exception
            ' FetchCommands reports a failed or unreachable service by throwing
            ' SemaphoreProcessingException, and this Catch turns that into False.
            aSucceeded = False
        End Try

        Return aSucceeded

    End Function

    Protected Overridable Function ReconcileInFlightUpdates() As Boolean

        Dim aSucceeded As Boolean = False

        Try

            If CommandStore.BeingProcessed IsNot Nothing Then

                'Any being processed is moved to succeeded or failed
                For Each oSemaphoreCommand As SemaphoreCommandData In CommandStore.BeingProcessed.Values

                    ' Entries that are Nothing are skipped and stay in BeingProcessed.
                    If oSemaphoreCommand IsNot Nothing Then

                        ' The branch is chosen by TypeID, but the Update path also needs the
                        ' TryCast below to succeed before it can read the stored version.
                        Select Case oSemaphoreCommand.TypeID

                            Case SemaphoreCommandTypeEnum.Update

                                ' TryCast yields Nothing instead of throwing when TypeID says
                                ' Update but the object is another class. That case is handled in
                                ' the Else branch below.
                                Dim aUpdateCommand As SemaphoreCommandUpdateData = TryCast(oSemaphoreCommand, SemaphoreCommandUpdateData)

                                If aUpdateCommand IsNot Nothing Then
                                    ' An empty AssemblyVersionOld means the update never reached
                                    ' the installer, so it counts as failed. The same holds when
                                    ' the stored version equals the one running now.
                                    If String.IsNullOrEmpty(aUpdateCommand.AssemblyVersionOld) = False AndAlso
                                       aUpdateCommand.AssemblyVersionOld <> My.Application.Info.Version.ToString Then
                                        'move to succeeded
                                        CommandStore.RemoveBeingProcessed(oSemaphoreCommand)
                                        ' The command is removed before it is added, so it sits in
                                        ' exactly one set. ReportStatus then also sets its
                                        ' StatusID.
                                        CommandStore.AddSucceeded(oSemaphoreCommand)

                                        'Report the status
                                        ReportStatus(oSemaphoreCommand, SemaphoreCommandStatusEnum.ExecutionSucceeded,
                                                     "Old: " & aUpdateCommand.AssemblyVersionOld & ", New: " & My.Application.Info.Version.ToString & ".")

                                    Else
                                        'move to failed
                                        CommandStore.RemoveBeingProcessed(oSemaphoreCommand)
                                        ' The failure message includes the stored old version,
                                        ' which may be empty when the installer was never reached.
                                        CommandStore.AddFailed(oSemaphoreCommand)

                                        'Report the status
                                        ReportStatus(oSemaphoreCommand, SemaphoreCommandStatusEnum.ExecutionFailed,
                                                     "Remains Unupdated. Old: " & aUpdateCommand.AssemblyVersionOld & ".")
                                    End If
                                Else
                                    ' TypeID claimed Update, but the object could not be read as
                                    ' an update, so there is no version to compare and it is
                                    ' failed.
                                    CommandStore.RemoveBeingProcessed(oSemaphoreCommand)
                                    CommandStore.AddFailed(oSemaphoreCommand)
                                    'report status as unsuccessful since the command could not be cast
                                    ReportStatus(oSemaphoreCommand, SemaphoreCommandStatusEnum.ExecutionFailed, "Could not cast update command")
                                End If

                            ' Commands of any other type cannot be checked after an interrupted
                            ' run, so they are moved to Failed rather than run again.
                            Case Else
                                CommandStore.RemoveBeingProcessed(oSemaphoreCommand)
                                CommandStore.AddFailed(oSemaphoreCommand)
                                'report status as unsucessful
                                ReportStatus(oSemaphoreCommand, SemaphoreCommandStatusEnum.ExecutionFailed, "Could not execute received")

                        End Select

                    End If

                Next

            End If

        Catch ex As Exception

        End Try

        Return aSucceeded

    End Function

    ''' <summary>
    ''' Calls the web service once and files each returned command in Received. A command whose Id
    ''' the store already knows is reported Cancelled and never queued twice, so a command the
    ''' server sends again is not rerun. An error on one command cancels only that command. The
    ''' method either returns True or throws SemaphoreProcessingException.
    ''' </summary>
    Protected Overridable Function FetchCommands() As Boolean

        Dim oServiceResponse As SemaphoreResponse_GetSemaphoreCommandsForExecution = Nothing

        Try

            'Call the semaphore web service to get the semaphore commands
            oServiceResponse = SemaphoreClient.ReadSemaphoreCommands()

            ' A response that is Nothing or not Succeeded takes the Else branch and becomes an
            ' exception.
            If oServiceResponse IsNot Nothing AndAlso oServiceResponse.Succeeded Then

                'Iterate through retrieved semaphore commands
                For Each oSemaphoreCommand As SemaphoreCommandData In oServiceResponse.SemaphoreCommands
                    ' Each command gets its own Try, so one bad entry is reported Cancelled and
                    ' the loop goes on to the next.
                    Try

                        ' Duplicates are detected by Id through the store's AllCommands lookup,
                        ' not only within Received.
                        If Not CommandStore.AllCommands.ContainsKey(oSemaphoreCommand.Id) Then

                            ' Used only in the log line. It stays empty when the command is
                            ' neither run-as-soon-as-possible nor scheduled.
                            Dim runTime As String = ""

                            ' The ASAP check wins over IsScheduled. A command flagged both ways
                            ' logs "By: Now." and its RunTime is not shown.
                            If oSemaphoreCommand.IsRunASAP Then
                                runTime = "By: Now."

                            ElseIf oSemaphoreCommand.IsScheduled Then
                                runTime = oSemaphoreCommand.RunTime.ToString
                            End If
                            ' Write2 is called with True and 0, the same arguments as every other
                            ' log call in this class.
                            Logger.Write2("Succesfully received " & oSemaphoreCommand.Id.ToString & " of type " & oSemaphoreCommand.TypeID.ToString & " and scheduled for: " & runTime & ".", True, 0)
                            ' The command is stored before it is reported, so the Received log
                            ' entry that ReportStatus adds refers to a command already in the
                            ' store.
                            CommandStore.AddReceived(oSemaphoreCommand)
                            ReportStatus(oSemaphoreCommand, SemaphoreCommandStatusEnum.Received, "")
                        Else
                            'SemaphoreCommandData command already exists
                            ReportStatus(oSemaphoreCommand, SemaphoreCommandStatusEnum.Cancelled,
                                         "SemaphoreCommandData command " & oSemaphoreCommand.Id.ToString & " already exists in the DCA command storage. It will not be executed.")
                        End If

                    Catch ex As Exception

                        ' The exception text is flattened into one string with ELEMENT_SEPARATOR
                        ' between the lines from FormatExceptionMessage.
                        ReportStatus(oSemaphoreCommand, SemaphoreCommandStatusEnum.Cancelled,
                                     String.Join(ELEMENT_SEPARATOR, Logger.FormatExceptionMessage("Error adding Semaphore command " & oSemaphoreCommand.Id.ToString & " to the storage.", ex).ToArray))
                    End Try

                Next

                ' The store is saved once, after every returned command has been handled.
                Dim oFuncResponse As Boolean = CommandStore.Save

            Else
                ' This throw sits inside the Try, so the Catch below immediately wraps it in a
                ' SemaphoreProcessingException for the caller.
                Throw New ApplicationException("Received semaphore response failed. Result: " & oServiceResponse.Result.ToString &
                                               ", Result Comment: " & oServiceResponse.ResultComment & ".")
            End If

        Catch ex As Exception
            ' ExecutePendingCommands catches this and returns False for the cycle.
            Throw New SemaphoreProcessingException("Could not get the semaphore commands from the web service.", ex)
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Moves scheduled commands from Received to Queued, which leaves Received holding only
    ''' commands meant to run right away. It works in two passes, collecting first and moving
    ''' afterwards, so Received is not changed while its Values are being enumerated. It returns
    ''' True once the moves and the save finished without an exception.
    ''' </summary>
    Protected Overridable Function QueueScheduledCommands() As Boolean

        Dim aSucceeded As Boolean = False

        Dim aCommandList As New List(Of SemaphoreCommandData)

        Try

            'Retrieve commands that are non immediate
            For Each oNewSemaphoreCommand As SemaphoreCommandData In CommandStore.Received.Values

                If oNewSemaphoreCommand IsNot Nothing Then
                    ' Commands that are not IsScheduled stay in Received. CollectReadyCommands
                    ' then treats them as immediate.
                    If oNewSemaphoreCommand.IsScheduled Then
                        aCommandList.Add(oNewSemaphoreCommand)
                    End If
                End If

            Next

            'Move non immediate to queued storage
            For Each oNonImmediateCommand In aCommandList

                ' The command is removed before it is added, so it exists in only one set at a
                ' time.
                CommandStore.RemoveReceived(oNonImmediateCommand)
                CommandStore.AddQueued(oNonImmediateCommand)

                ' Each moved command is reported to the server as Queued.
                ReportStatus(oNonImmediateCommand, SemaphoreCommandStatusEnum.Queued, "")

            Next

            'Write command storage to disk
            Dim oSaveSucceeded As Boolean = CommandStore.Save

            'Succeeded
            aSucceeded = True

        Catch ex As Exception
        End Try

        ' If any step throws, the empty Catch leaves this False. CollectReadyCommands then gives
        ' up and returns Nothing.
        Return aSucceeded

    End Function

    ''' <summary>
    ''' Builds the list of commands to run this cycle. It first queues scheduled commands, then
    ''' takes every non-null command left in Received plus each queued command whose IsReadyToRun is
    ''' True. Nothing is moved between sets here; ExecuteCommands does that. The result is Nothing
    ''' when queuing or enumeration fails.
    ''' </summary>
    Protected Overridable Function CollectReadyCommands() As List(Of SemaphoreCommandData)

        Dim aCommandList As New List(Of SemaphoreCommandData)

        Try

            'Update command storage
            If Not QueueScheduledCommands() Then
                ' The outer Catch turns this exception into a Nothing result.
                Throw New SemaphoreProcessingException("Has failed.")
            End If

            'Retrieve all commands that are ready for execution
            Try

                'Applicable immediate commands
                For Each oCommand As SemaphoreCommandData In CommandStore.Received.Values
                    If oCommand IsNot Nothing Then
                        ' Every command left in Received is included without a time check, because
                        ' the scheduled ones were already moved to Queued.
                        aCommandList.Add(oCommand)
                    End If
                Next

                'Applicable non immediate command that are ready
                For Each oCommand As SemaphoreCommandData In CommandStore.Queued.Values
                    If oCommand IsNot Nothing Then
                        ' Queued commands that are not yet due stay where they are and are checked
                        ' again in a later cycle.
                        If oCommand.IsReadyToRun Then
                            aCommandList.Add(oCommand)
                        End If
                    End If
                Next
            Catch ex As Exception
                ' The inner Catch rethrows so that the outer Catch produces the Nothing result.
                Throw New SemaphoreProcessingException("Could not initialize immediate & due command list.")
            End Try

        Catch ex As Exception
            aCommandList = Nothing
        End Try

        Return aCommandList

    End Function

    ''' <summary>
    ''' Runs the collected commands in sorted order. For each one it reports ExecutionStarted, moves
    ''' the command into BeingProcessed, dispatches it, and then files it under Succeeded or Failed.
    ''' One failure does not stop the rest, but it makes the whole result False. The store is saved
    ''' once, after the loop.
    ''' </summary>
    Protected Overridable Function ExecuteCommands(ByVal commandList As List(Of SemaphoreCommandData)) As Boolean

        Dim aSucceeded As Boolean = True

        Try

            ' A Nothing list throws the exception below, which the outer Catch turns into False.
            If commandList IsNot Nothing Then

                'Sort the list so it is executed chronologically
                commandList.Sort()

                'Execute any command that is ready for execution
                For Each oCommand In commandList

                    ' The Try is per command, so an exception in moving or dispatching affects
                    ' only that command. Such a command can remain in BeingProcessed for the next
                    ' reconcile.
                    Try

                        If oCommand IsNot Nothing Then

                            ' ReportStatus sets StatusID to ExecutionStarted here. The handler
                            ' overwrites it with the final status, and the Select below reads that
                            ' status.
                            Dim oReportCommandStatus As SemaphoreCommandData = ReportStatus(oCommand, SemaphoreCommandStatusEnum.ExecutionStarted, "Command processing ...")

                            'Does the command belong to the work queue structure
                            If CommandStore.Received.ContainsKey(oCommand.Id) Then
                                ' At this point a command is in either Received or Queued. The
                                ' ElseIf covers the queued ones.
                                CommandStore.RemoveReceived(oCommand)

                            ElseIf CommandStore.Queued.ContainsKey(oCommand.Id) Then
                                CommandStore.RemoveQueued(oCommand)

                            End If

                            ' The store is saved only after the loop, but while this run lasts the
                            ' command is marked as in progress. ReconcileInFlightUpdates reads
                            ' BeingProcessed on a later run.
                            CommandStore.AddBeingProcessed(oCommand)

                            ' Start handling each command

                            Logger.Write2("", True, 0)
                            ' The empty log call just before this writes a blank separator line
                            ' between commands.
                            Logger.Write2("Processing " & oCommand.Id.ToString & " of type " & oCommand.TypeID.ToString & ".", True, 0)

                            'Take action depending on the command

                            If DispatchCommand(oCommand) Then

                                'If succeeded then try to remove the command
                                If CommandStore.BeingProcessed.ContainsKey(oCommand.Id) Then
                                    ' The ContainsKey guard is needed because a handler such as
                                    ' ApplySoftwareUpdate replaces the stored entry while it runs.
                                    CommandStore.RemoveBeingProcessed(oCommand)
                                End If

                                ' A True return from DispatchCommand does not mean success; the
                                ' StatusID the handler reported picks the set. Example: a failed
                                ' MIB walk reports ExecutionFailed but returns True, so it lands
                                ' in Failed through this branch.
                                Select Case oCommand.StatusID

                                    Case SemaphoreCommandStatusEnum.ExecutionFailed

                                        CommandStore.AddFailed(oCommand)
                                        ' A command that ran but reported failure makes the
                                        ' overall result False, like one that threw.
                                        aSucceeded = False

                                        Logger.Write2("Failed " & oCommand.Id.ToString & ".", True, 0)

                                    ' NotSupportedCommandType is filed with successes, so a
                                    ' command this agent cannot handle is recorded as done rather
                                    ' than tried again.
                                    Case SemaphoreCommandStatusEnum.NotSupportedCommandType, SemaphoreCommandStatusEnum.ExecutionSucceeded

                                        'Move to Successful
                                        CommandStore.AddSucceeded(oCommand)

                                        Logger.Write2("Succesfully executed " & oCommand.Id.ToString & ".", True, 0)

                                End Select

                            Else

                                ' A False return happens when the handler failed, when it threw,
                                ' or when CommandsEnabled blocked it. Whatever status was
                                ' reported, the command goes to Failed.
                                If CommandStore.BeingProcessed.ContainsKey(oCommand.Id) Then
                                    CommandStore.RemoveBeingProcessed(oCommand)
                                End If

                                CommandStore.AddFailed(oCommand)

                                Logger.Write2("Failed " & oCommand.Id.ToString & ".", True, 0)

                            End If

                        End If

                    Catch ex As Exception
                        ' The exception is dropped after marking the cycle as failed, and the loop
                        ' moves on to the next command.
                        aSucceeded = False
                    End Try

                Next

                'SAVING WORK
                Dim bSaveSucceeded As Boolean = CommandStore.Save

            Else
                ' The outer Catch absorbs this, so a Nothing list yields False without saving the
                ' store.
                Throw New ArgumentNullException("Command list received was empty.")
            End If

        Catch ex As Exception
            aSucceeded = False
        End Try

        Return aSucceeded

    End Function

    ''' <summary>
    ''' Chooses the handler by the runtime class name, compared with GetType(...).Name, not by
    ''' TypeID. A class derived from a known command type therefore falls to Case Else. Unknown
    ''' types return True with NotSupportedCommandType, so ExecuteCommands retires them as done. An
    ''' exception is reported with the error text and returns False.
    ''' </summary>
    Protected Overridable Function DispatchCommand(ByVal command As SemaphoreCommandData) As Boolean

        Dim aCommandExecuted As Boolean = False

        Try

            ' This is the short class name without the namespace, for example
            ' "SemaphoreCommandUpdateData".
            Dim commandType As String = command.GetType.Name

            Select Case commandType

                Case GetType(SemaphoreCommandDeactivateData).Name

                    ' Deactivation is the only known command that runs even when CommandsEnabled
                    ' is False.
                    aCommandExecuted = DeactivateDevice(command)

                Case GetType(SemaphoreCommandMIBWalkData).Name

                    ' When commands are disabled, aCommandExecuted stays False and no final status
                    ' is reported here. The command is left with ExecutionStarted and is filed
                    ' under Failed.
                    If CommandsEnabled Then aCommandExecuted = ExecuteMibWalk(command)

                Case GetType(SemaphoreCommandMIBWriteData).Name

                    If CommandsEnabled Then aCommandExecuted = ExecuteMibWrite(command)

                Case GetType(SemaphoreCommandRedirectData).Name

                    If CommandsEnabled Then aCommandExecuted = ApplyRedirect(command)

                Case GetType(SemaphoreCommandUninstallData).Name

                    If CommandsEnabled Then aCommandExecuted = UninstallAgent(command)

                Case GetType(SemaphoreCommandUpdateConfigData).Name

                    If CommandsEnabled Then aCommandExecuted = UpdateConfig(command)

                Case GetType(SemaphoreCommandUpdateData).Name

                    If CommandsEnabled Then aCommandExecuted = ApplySoftwareUpdate(command)

                Case GetType(SemaphoreCommandUpdateFirmwareData).Name

                    If CommandsEnabled Then aCommandExecuted = UpdateFirmware(command)

                Case GetType(SemaphoreCommandUpdateSettingData).Name

                    If CommandsEnabled Then aCommandExecuted = UpdateSetting(command)

                Case Else

                    ' Returning True lets ExecuteCommands take the command out of BeingProcessed.
                    ' The NotSupportedCommandType status then files it with the successes.
                    aCommandExecuted = True 'So that it is removed from the command storage.

                    'Report the command as not applicable
                    ReportStatus(command, SemaphoreCommandStatusEnum.NotSupportedCommandType,
                                 "Command type is not fit for the current process or agent, and will be removed from the semaphore: " & command.GetType.Name & ".")

            End Select

        Catch ex As Exception

            ' The report is wrapped in its own Try, so a failure while reporting cannot escape the
            ' handler.
            Try
                ReportStatus(command, SemaphoreCommandStatusEnum.NotSupportedCommandType,
                             String.Join(ELEMENT_SEPARATOR, Logger.FormatExceptionMessage("Agent failed with error", ex).ToArray))
            Catch exReport As Exception
            End Try

            aCommandExecuted = False

        End Try

        Return aCommandExecuted

    End Function

    ''' <summary>
    ''' Deactivates the agent with the activation service. It builds a proxy from the Shared
    ''' ActivationKey and the settings' timeout and proxy, calls DeActivate, and reports and returns
    ''' according to the response's Succeeded flag. Any exception is reported with the error text
    ''' and returns False.
    ''' </summary>
    Protected Overridable Function DeactivateDevice(ByVal command As SemaphoreCommandDeactivateData) As Boolean

        Dim aCommandSucceeded As Boolean = False

        Try

            'Get the activation web service caller from the DCASettings
            'Try to de-activate DCA

            Dim oDCASettings As DCASettings = DCASettings.GetInstance

            ' The proxy is built for a single call and is not kept after this method returns.
            Dim oResponse As ActivationResponse = New ActivationWebServiceProxy(
                New DCAActivation.DCAActivation,
                ActivationKey,
                oDCASettings.WebServiceTimeout,
                oDCASettings.ProxySettings).DeActivate()

            Select Case oResponse.Succeeded

                Case True

                    'Succeeded
                    ReportStatus(command, SemaphoreCommandStatusEnum.ExecutionSucceeded, "Deactivation successful.")

                    aCommandSucceeded = True

                Case Else

                    ' The service's ResultComment is appended so the server sees why deactivation
                    ' was refused.
                    ReportStatus(command, SemaphoreCommandStatusEnum.ExecutionFailed, "De-activation has failed. " & oResponse.ResultComment)

                    aCommandSucceeded = False

            End Select

        Catch ex As Exception

            Try
                ' The status sent here is NotSupportedCommandType, but the False return is what
                ' makes ExecuteCommands file the command under Failed.
                ReportStatus(command, SemaphoreCommandStatusEnum.NotSupportedCommandType,
                             String.Join(ELEMENT_SEPARATOR, Logger.FormatExceptionMessage("Agent failed with error", ex).ToArray))
            Catch exReport As Exception
            End Try

            aCommandSucceeded = False

        End Try

        Return aCommandSucceeded

    End Function

    ''' <summary>
    ''' Runs an SNMP walk against the command's IP address. Community strings, timeout and retries
    ''' come from all profiles merged, and SNMPv3 credentials come from the authentication profile.
    ''' Results are streamed through the splitWalkOut event into WriteWalk, which writes to the
    ''' Shared DebugLogWriter. That writer must be opened by StartWalkLog before SNMP_Walk starts.
    ''' </summary>
    Protected Overridable Function ExecuteMibWalk(ByVal command As SemaphoreCommandMIBWalkData) As Boolean

        Dim aCommandSucceeded As Boolean = False

        Try

            'Generate community string list
            Dim oSNMPDefaults As ScanSettings = GetCommonSnmpSettings()

            ' Only the authentication profile supplies the SNMPv3 settings, while the community
            ' strings come from every profile.
            Dim oProfile As DCASettings.Profile = DCASettings.GetInstance.Profiles(DCAConstStrings.CONST_AUTHENTICATION_ENTRY)

            ' The merged community strings are passed as an array, so a device that answers to any
            ' profile's string can be walked.
            Dim aSNMPWalk As New SnmpDiscovery(command.IPAddress, oProfile.SNMP3Enabled,
                                               oProfile.SNMP3Context, oProfile.SNMP3Authentication, oProfile.SNMP3Hash,
                                               oProfile.SNMP3Privacy, oProfile.SNMP3Encryption, oProfile.SNMP3User,
                                               oProfile.SNMP3UserPassword, oProfile.SNMP3EncryptionPassword,
                                               oSNMPDefaults.CommunityStrings.ToArray(), oSNMPDefaults.Timeout, oSNMPDefaults.Retries)

            Try

                'Start logging walk
                AddHandler aSNMPWalk.splitWalkOut, AddressOf WriteWalk

                'Conduct the walk
                StartWalkLog(command.IPAddress.ToString)
                ' A marker line is written before the walk output, and its counterpart follows
                ' after the walk.
                DebugLogWriter.WriteLine(CONST_SNMPWALK)
                ' WriteWalk writes each result batch through the handler added above while this
                ' call runs.
                Dim aSuccess As Boolean = aSNMPWalk.SNMP_Walk()

                'Appending the walk results to those tested
                Dim aFilePath As String = CType(DebugLogWriter.BaseStream, FileStream).Name
                ' The file path was read from the stream before Close, because the stream cannot
                ' be queried once it is closed. The path is needed to delete a failed walk's file.
                DebugLogWriter.WriteLine(CONST_ENDSNMPWALK)

                'Trying to close the log file so that it can be renamed as required
                DebugLogWriter.Close()
                ' Clearing the Shared writer means the next walk must open its own file through
                ' StartWalkLog.
                DebugLogWriter = Nothing

                'Try and delete the file
                If aSuccess = False Then
                    Try
                        ' The log file is kept only for a successful walk. Delete errors are
                        ' ignored.
                        File.Delete(aFilePath)
                    Catch
                    End Try
                End If

                'check if uploaded successfuly
                ReportStatus(command, CType(IIf(aSuccess, SemaphoreCommandStatusEnum.ExecutionSucceeded, SemaphoreCommandStatusEnum.ExecutionFailed), SemaphoreCommandStatusEnum),
                             CStr(IIf(aSuccess, "Success.", "Could not conduct SNMP Walk.")))

                ' The result is True even when the walk failed. The ExecutionFailed status
                ' reported just above is what sends it to Failed in ExecuteCommands.
                aCommandSucceeded = True

            Catch ex As Exception

                Logger.Write2(ex.Message.ToString, True, 0)
                ' This inner Catch only logs; it reports no status, so the command keeps
                ' ExecutionStarted and is filed as failed.
                aCommandSucceeded = False

            End Try

            oProfile = Nothing

        Catch ex As Exception

            Try
                ReportStatus(command, SemaphoreCommandStatusEnum.NotSupportedCommandType,
                             String.Join(ELEMENT_SEPARATOR, Logger.FormatExceptionMessage("Agent failed with error", ex).ToArray))
            Catch exReport As Exception
            End Try

            aCommandSucceeded = False

        End Try

        Return aCommandSucceeded

    End Function
    ''' <summary>
    ''' Handles one batch of walk results. Each entry is written as key, data type and returned
    ''' value separated by WALKSEPARATOR and ended by ELEMENT_SEPARATOR. Example: key K with type T
    ''' and value V becomes K, sep, T, sep, V, element separator. It is Shared because the writer it
    ''' uses is Shared, and errors are swallowed so the walk keeps going.
    ''' </summary>
    Private Shared Sub WriteWalk(ByVal line As Dictionary(Of String, ScanEntry))

        Dim walkLine As ScanEntry

        Try

            For Each currentLine In line

                walkLine = currentLine.Value

                ' Nothing is flushed here; the output reaches the file when ExecuteMibWalk closes
                ' the writer.
                DebugLogWriter.Write(currentLine.Key & WALKSEPARATOR & walkLine.DataType & WALKSEPARATOR & walkLine.ReturnedValue & ELEMENT_SEPARATOR)

            Next

        Catch

        End Try

    End Sub

    ''' <summary>
    ''' Opens the walk log file and puts it in the Shared DebugLogWriter. The path is the
    ''' application base directory, then CONST_MAL, the folder name (the device IP), CONST_TXTFILE,
    ''' the current time formatted with CONST_DATEFORMAT, and the extension.
    ''' </summary>
    Private Shared Sub StartWalkLog(ByVal folderName As String)

        'Set variables
        Dim newDirectory As String = AppDomain.CurrentDomain.BaseDirectory & CONST_MAL
        Dim filePath As String = newDirectory & folderName & CONST_TXTFILE & Format(Now, CONST_DATEFORMAT) & CONST_TXTFILE_EXTENTION
        ' The directory is taken from the full path, so any separators inside the constants or
        ' folderName decide which folders are created.
        Dim directoryPath = New FileInfo(filePath).DirectoryName

        ' CreateDirectory also creates any missing parent folders.
        If Not Directory.Exists(directoryPath) Then Dim dirInfo = Directory.CreateDirectory(directoryPath)

        'Determine if file exists
        Dim fs As New FileStream(filePath, FileMode.OpenOrCreate)
        ' With OpenOrCreate an existing file with the same name is written from its start and not
        ' appended to. The time in the name keeps separate walks apart.
        DebugLogWriter = New StreamWriter(fs)

    End Sub
    ''' <summary>
    ''' Writes to one OID on a device and checks the result by reading it back. Agent parameters
    ''' come from the authentication profile and the merged timeout. The value read back is compared
    ''' with command.Community after trimming and upper-casing both. Example: a read-back of "
    ''' public " matches "PUBLIC".
    ''' </summary>
    Protected Overridable Function ExecuteMibWrite(ByVal command As SemaphoreCommandMIBWriteData) As Boolean

        Dim aCommandSucceeded As Boolean = False

        Try

            Dim aip As String = command.IPAddress.ToString
            Dim aoid As String = command.OID
            Dim aWriteCommunity As String = command.Community
            Dim avalue As String = command.Value

            Dim oSNMPDefaults As ScanSettings = GetCommonSnmpSettings()
            ' The client is created with the largest retry count found in any profile.
            Dim SNMP As SnmpAgentClient = New SnmpAgentClient(oSNMPDefaults.Retries)

            Dim aParams As Object
            Dim aSNMPValue As String

            'Trying to get a parameter object
            Dim oProfile As DCASettings.Profile = DCASettings.GetInstance.Profiles(DCAConstStrings.CONST_AUTHENTICATION_ENTRY)

            ' The trailing argument labels the caller as CLASS_NAME followed by "WriteSNMP3()".
            aParams = SNMP.CreateAgentParameters(aip, oSNMPDefaults.Timeout, oProfile.SNMP3Enabled, oProfile.SNMP3Context,
                                               oProfile.SNMP3Authentication, oProfile.SNMP3Hash, oProfile.SNMP3Privacy,
                                               oProfile.SNMP3Encryption,
                                               oProfile.SNMP3User, oProfile.SNMP3UserPassword,
                                               oProfile.SNMP3EncryptionPassword, CLASS_NAME & "WriteSNMP3()")
            ' A missing parameter object becomes an exception, which the outer Catch reports with
            ' the error text.
            If aParams Is Nothing Then
                Throw New Exception(CLASS_NAME & "WriteSNMP3(): There is no SNMP Param object.")
            End If
            oProfile = Nothing

            'Write to the device
            Dim bSucceeded As Boolean = SNMP.SetOidValue(aParams, aoid, aWriteCommunity, oSNMPDefaults.Timeout, SnmpAgentClient.SmiType.OctetString)

            aSNMPValue = SNMP.GetRawValue(aip, aoid, avalue, oSNMPDefaults.Timeout, False, False, False, False, MibStatus.ValueState.Unknown)
            ' The client is disposed before the status is reported, once the write and read are
            ' done.
            SNMP.Dispose()

            'Check value set
            If aSNMPValue.Trim.ToUpper = aWriteCommunity.Trim.ToUpper Then aCommandSucceeded = True


            ' A mismatch reports ExecutionFailed and returns False, so ExecuteCommands files the
            ' command under Failed.
            If aCommandSucceeded Then
                'Report result of semaphore
                ReportStatus(command, SemaphoreCommandStatusEnum.ExecutionSucceeded, "Success.")
            Else
                'Report result of semaphore
                ReportStatus(command, SemaphoreCommandStatusEnum.ExecutionFailed, "Could not write to the device. Check the logs.")
            End If

        Catch ex As Exception

            Try
                ReportStatus(command, SemaphoreCommandStatusEnum.NotSupportedCommandType,
                             String.Join(ELEMENT_SEPARATOR, Logger.FormatExceptionMessage("Agent failed with error", ex).ToArray))
            Catch exReport As Exception
            End Try

            aCommandSucceeded = False

        End Try

        Return aCommandSucceeded

    End Function

    ''' <summary>
    ''' Points the agent at a new web service URL by setting WebServiceURL on the settings singleton
    ''' and committing it. The Shared ServerUrl and SemaphoreClient are not touched. Semaphore calls
    ''' keep using the URL given to the constructor until a new handler is built.
    ''' </summary>
    Protected Overridable Function ApplyRedirect(ByVal command As SemaphoreCommandRedirectData) As Boolean


        Dim aSucceeded As Boolean = True

        Try

            'If success
            If (aSucceeded) Then
                ' The inner Try reports ExecutionFailed for errors in changing or saving the URL.
                ' The outer Catch only sees errors outside it.
                Try

                    'Change the DCA url
                    DCASettings.GetInstance.WebServiceURL = command.ServerUrl.ToString()
                    ' Commit writes the singleton's values, including the new URL, to the settings
                    ' store.
                    Dim bSaved As Boolean = DCASettings.Commit()

                    'Report result of semaphore
                    ReportStatus(command, SemaphoreCommandStatusEnum.ExecutionSucceeded, "Successfully assigned new DCA url to the settings file.")

                Catch ex As Exception
                    ' On this path the result is False, so the command lands in Failed.
                    ReportStatus(command, SemaphoreCommandStatusEnum.ExecutionFailed,
                                 String.Join(ELEMENT_SEPARATOR, Logger.FormatExceptionMessage("Redirect failed and threw an exception.", ex).ToArray))

                    aSucceeded = False
                End Try

            End If

        Catch ex As Exception

            Try
                ReportStatus(command, SemaphoreCommandStatusEnum.NotSupportedCommandType,
                             String.Join(ELEMENT_SEPARATOR, Logger.FormatExceptionMessage("Agent failed with error", ex).ToArray))
            Catch exReport As Exception
            End Try

            aSucceeded = False

        End Try

        Return aSucceeded

    End Function

    ''' <summary>
    ''' Deactivates and removes the agent. ExecutionSucceeded is reported before DeActivate is
    ''' called, and a later failure sends a second, ExecutionFailed report. When deactivation
    ''' succeeds, the settings are reset and committed, the uninstall command is run hidden, and the
    ''' service is stopped. True is returned only when every step completes.
    ''' </summary>
    Protected Overridable Function UninstallAgent(ByVal command As SemaphoreCommandUninstallData) As Boolean

        Dim aCommandSucceeded As Boolean = False

        Try

            'Get the activation web service caller from the DCASettings
            'Try to de-activate DCA

            Dim oDCASettings As DCASettings = DCASettings.GetInstance

            Dim mActvationServiceCaller As New ActivationWebServiceProxy(
                New DCAActivation.DCAActivation,
                ActivationKey,
                oDCASettings.WebServiceTimeout,
                oDCASettings.ProxySettings)

            ' This report goes out while the handler can still reach the service. The service stop
            ' below may end the process.
            ReportStatus(command, SemaphoreCommandStatusEnum.ExecutionSucceeded, "DCA is set for de-activation.")

            Dim oActivationResponse As ActivationResponse = mActvationServiceCaller.DeActivate()

            Select Case oActivationResponse.Succeeded

                Case True

                    Try

                        'Change the DCA settings to inactive and set of for re-activation 
                        DCASettings.GetInstance.EncryptionKey = ""
                        ' Clearing the key and marking the agent NotActivated makes the committed
                        ' settings describe an agent that must be activated again.
                        DCASettings.GetInstance.DCAActivationState = DCASettings.ActivationState.NotActivated
                        Dim bCommitResult As Boolean = DCASettings.Commit()

                        'Uninstall
                        Dim aProcessID As Integer = Shell(CONST_UNINITALLCALL, AppWinStyle.Hide, True, 2000)

                        'Stop the DCA service
                        ServiceController.StopService(CONST_DCAREGISTRYENTRY, True)

                        'Report stop succesful
                        aCommandSucceeded = True

                    Catch
                        ' Any failure after a successful deactivation ends here. The message
                        ' carries the deactivation service's ResultComment, and the result stays
                        ' False.
                        ReportStatus(command, SemaphoreCommandStatusEnum.ExecutionFailed,
                                     "De-activation has failed. " & oActivationResponse.ResultComment)
                    End Try

                Case Else

                    ' A refused deactivation leaves the settings and the installation as they
                    ' were.
                    ReportStatus(command, SemaphoreCommandStatusEnum.ExecutionFailed,
                                 "De-activation has failed. " & oActivationResponse.ResultComment)


            End Select

        Catch ex As Exception

            Try
                ReportStatus(command, SemaphoreCommandStatusEnum.NotSupportedCommandType,
                             String.Join(ELEMENT_SEPARATOR, Logger.FormatExceptionMessage("Agent failed with error", ex).ToArray))
            Catch exReport As Exception
            End Try

            aCommandSucceeded = False

        End Try

        Return aCommandSucceeded

    End Function

    ''' <summary>
    ''' Replaces the settings file with one downloaded from command.FileUrl. The current file is
    ''' first copied to CONST_TEMPSETTINGS_FILE_NAME. After a download the settings singleton is
    ''' cleared, re-read and committed. The backup is restored only when aCommandSucceeded ends
    ''' False, which happens only on the exception path.
    ''' </summary>
    Protected Overridable Function UpdateConfig(ByVal command As SemaphoreCommandUpdateConfigData) As Boolean

        Dim aCommandSucceeded As Boolean = False


        Try

            'Get the current settings and save them
            'If the file exists then
            If File.Exists(AppPaths.GetDataDirectory() & DCA_SETTINGSFILENAME) Then
                ' Passing True lets the copy overwrite a backup left by an earlier update.
                File.Copy(AppPaths.GetDataDirectory() & DCA_SETTINGSFILENAME, AppPaths.GetDataDirectory() & CONST_TEMPSETTINGS_FILE_NAME, True)
            End If

            'Get the revised settings
            If DownloadFileFromInternet(command.FileUrl.ToString, AppPaths.GetDataDirectory() & DCA_SETTINGSFILENAME) Then

                'Assign settings values
                DCASettings.ClearSettings()
                ' ClearSettings runs first, so ReadSettings builds the singleton from scratch
                ' before Commit writes it out.
                DCASettings.GetInstance.ReadSettings(AppPaths.GetDataDirectory() & CONST_UPDATES_FILE)
                Dim SaveConfigSucceeded As Boolean = DCASettings.Commit()

                'Report success of update settings command status
                ReportStatus(command, SemaphoreCommandStatusEnum.ExecutionSucceeded, "Success.")

                aCommandSucceeded = True

            Else
                ReportStatus(command, SemaphoreCommandStatusEnum.ExecutionFailed,
                             "Could not download the config file from the internet location.")
                ' This returns True although the download failed. The command is filed under
                ' Failed through its ExecutionFailed status, and the restore block below is
                ' skipped. DownloadFileFromInternet has already moved the previous file back on
                ' failure.
                aCommandSucceeded = True
            End If

        Catch ex As Exception

            Try
                ReportStatus(command, SemaphoreCommandStatusEnum.NotSupportedCommandType,
                             String.Join(ELEMENT_SEPARATOR, Logger.FormatExceptionMessage("Agent failed with error", ex).ToArray))
            Catch exReport As Exception
            End Try

            aCommandSucceeded = False

        End Try

        ' The restore has its own Try, so a problem while restoring is only logged and the result
        ' is unchanged.
        Try
            'If the update failed then restore the backed up settings file
            If aCommandSucceeded = False Then
                ' When no settings file existed to back up, this Copy has no source. It throws,
                ' and the Catch below logs it.
                File.Copy(AppPaths.GetDataDirectory() & CONST_TEMPSETTINGS_FILE_NAME, AppPaths.GetDataDirectory() & DCA_SETTINGSFILENAME, True)
                File.Delete(AppPaths.GetDataDirectory() & CONST_TEMPSETTINGS_FILE_NAME)
                DCASettings.ClearSettings()
                DCASettings.GetInstance.ReadSettings(AppPaths.GetDataDirectory() & CONST_UPDATES_FILE)
                Dim SaveConfigSucceeded As Boolean = DCASettings.Commit()
            End If
        Catch ex As Exception
            Logger.Write2("Could not revert old settings file to new one. Error: " & ex.Message, True, 0)
        End Try

        Return aCommandSucceeded

    End Function

    ''' <summary>
    ''' Downloads a URL to filepath. Any existing file is first renamed to filepath, then
    ''' CONST_TXTFILE, two timestamps and ".tmp". On failure the renamed file is moved back. On
    ''' success the renamed copy stays on disk. The timestamps use the 12-hour hh format; the second
    ''' adds seven fraction digits, which keeps names from colliding within a second.
    ''' </summary>
    Private Function DownloadFileFromInternet(ByVal weburl As String, ByVal filepath As String) As Boolean

        Dim aWebClient As New System.Net.WebClient
        Dim aOldFilePath As String = ""
        Dim aSucceeded As Boolean = False

        Try

            'Save the old file if exist by renaming it
            aOldFilePath = filepath & CONST_TXTFILE & Format(Now, "yyyy-MM-dd_hh-mm-ss") & " - " & Format(Now, "yyyy-MM-dd_hh-mm-ss.fffffff") & ".tmp"

            ' When no file exists there is nothing to rename, and aOldFilePath names a file that
            ' is never created.
            If File.Exists(filepath) Then
                File.Move(filepath, aOldFilePath)
            End If

            ' DownloadFile blocks until the whole file is written at filepath.
            aWebClient.DownloadFile(weburl, filepath)

            aSucceeded = True

        Catch
            Try
                ' When the rename never happened, the .tmp file does not exist and nothing is
                ' moved back.
                If File.Exists(aOldFilePath) Then
                    File.Move(aOldFilePath, filepath)
                End If
            Catch
            End Try

        End Try

        Return aSucceeded

    End Function

    ''' <summary>
    ''' Installs a newer agent build when UpdateChecker reports one. It downloads the update files
    ''' and records the running version in command.AssemblyVersionOld. It then puts this command
    ''' object into BeingProcessed, reports progress, and runs the installer. A Current status
    ''' counts as success, and any other status counts as failure.
    ''' </summary>
    Protected Overridable Function ApplySoftwareUpdate(ByVal command As SemaphoreCommandUpdateData) As Boolean

        Dim aCommandSucceeded As Boolean = False

        Try

            Dim oDCASettings As DCASettings = DCASettings.GetInstance
            Dim aServiceName As String = CONST_DCAREGISTRYENTRY
            ' The release type comes from the settings, so UpdateChecker decides availability for
            ' that release type.
            Dim aReleaseType As UpdateChecker.ReleaseType = oDCASettings.ReleaseType

            ' Updates the DCA if available.
            Dim mDCAUpdater As New UpdateChecker(UpdateBaseUrl,
                                                 UpdateProductCode,
                                                 aServiceName,
                                                 aReleaseType,
                                                 oDCASettings.ProxySettings)

            'Update is available
            If (mDCAUpdater.Status = UpdateChecker.VersionStatus.UpdateAvailable) Then

                'Get the DCA updates
                If mDCAUpdater.DownloadUpdateFiles() Then

                    ' This is the value ReconcileInFlightUpdates compares with the running version
                    ' on a later run. It must be set before RunInstaller.
                    command.AssemblyVersionOld = My.Application.Info.Version.ToString

                    'Move item to be processed
                    If CommandStore.BeingProcessed.ContainsKey(command.Id) Then
                        ' The stored entry is replaced with this command object so the store holds
                        ' the instance that carries AssemblyVersionOld.
                        CommandStore.RemoveBeingProcessed(CommandStore.BeingProcessed(command.Id))
                        CommandStore.AddBeingProcessed(command)
                    End If

                    'Report progress
                    Dim oReportCommandStatus As SemaphoreCommandData = ReportStatus(command, SemaphoreCommandStatusEnum.ExecutionStarted, "Downloaded successfully. Applying update.")

                    ' Success here means the installer reported success. Whether the new version
                    ' is actually running is judged later by ReconcileInFlightUpdates.
                    If mDCAUpdater.RunInstaller(False) Then
                        'Report success of update command status
                        ReportStatus(command, SemaphoreCommandStatusEnum.ExecutionSucceeded, "Success.")
                        aCommandSucceeded = True
                    Else
                        'Report failure of update command status
                        ReportStatus(command, SemaphoreCommandStatusEnum.ExecutionFailed, "Updates could not be applied.")
                        aCommandSucceeded = False
                    End If


                Else
                    'report failure of update command status
                    ReportStatus(command, SemaphoreCommandStatusEnum.ExecutionFailed, "Could not download updates.")
                    aCommandSucceeded = False
                End If

                'Not available
            ElseIf mDCAUpdater.Status = UpdateChecker.VersionStatus.Current Then
                'Report success of update command status
                ReportStatus(command, SemaphoreCommandStatusEnum.ExecutionSucceeded, "Updated succesfully.")
                ' When the agent is already current, the command is reported as succeeded without
                ' downloading anything.
                aCommandSucceeded = True

            Else
                'Report failure of update command status
                ReportStatus(command, SemaphoreCommandStatusEnum.ExecutionFailed, "Could not download updates.")
                aCommandSucceeded = False
            End If

        Catch ex As Exception

            Try
                ReportStatus(command, SemaphoreCommandStatusEnum.NotSupportedCommandType,
                             String.Join(ELEMENT_SEPARATOR, Logger.FormatExceptionMessage("Agent failed with error", ex).ToArray))
            Catch exReport As Exception
            End Try

            aCommandSucceeded = False

        End Try

        Return aCommandSucceeded

    End Function

    ''' <summary>
    ''' Updates a device's firmware. It scans the device at the command's IP with only the command's
    ''' community string. It needs the firmware version, model name, model and serial entries to be
    ''' present and non-null. Vendor-detail entries and one firmware-type-to-file-location mapping
    ''' go to PrinterFirmwareUpdater, and the command succeeds only when every returned result is
    ''' Success.
    ''' </summary>
    Protected Overridable Function UpdateFirmware(ByVal command As SemaphoreCommandUpdateFirmwareData) As Boolean

        Dim aCommandSucceeded As Boolean = False

        Try

            'Variables
            Dim ipAddress As Net.IPAddress = command.IPAddress

            'Get SNMP Defaults
            Dim oSNMPDefaults As ScanSettings = GetCommonSnmpSettings()

            ' SNMPv3 credentials come from the authentication profile, while timeout and retries
            ' come from the merged settings.
            Dim oProfile As DCASettings.Profile = DCASettings.GetInstance.Profiles(DCAConstStrings.CONST_AUTHENTICATION_ENTRY)

            'Create ScanController to scan the valid IP for the community strings
            Dim cls_ScanCtrl As New ScanEngine.Network.cls_ScanController(New String() {ipAddress.ToString}, oSNMPDefaults.Timeout, 1,
                New String() {command.Community}, False, oSNMPDefaults.Retries, True, oSNMPDefaults.WebPageTimeout, oProfile.SNMP3Enabled,
                oProfile.SNMP3Context, oProfile.SNMP3Authentication, oProfile.SNMP3Hash, oProfile.SNMP3Privacy,
                oProfile.SNMP3Encryption, oProfile.SNMP3User, oProfile.SNMP3UserPassword, oProfile.SNMP3EncryptionPassword)

            'Get the values
            Dim dictVal As Dictionary(Of String, ScanItem) = cls_ScanCtrl.CreateScanDict(cls_ScanCtrl.Scan_IP(ipAddress))

            'If the scan was succesful
            If (dictVal IsNot Nothing) Then

                'If the necessary values are present then
                If (dictVal.ContainsKey(DCAConstStrings.CONST_KEY_FIRMWARE_VERSION) AndAlso
                 dictVal.ContainsKey(DCAConstStrings.CONST_KEY_MODEL_NAME) AndAlso
                 dictVal.ContainsKey(DCAConstStrings.CONST_MODEL) AndAlso
                 dictVal.ContainsKey(DCAConstStrings.CONST_KEY_SERIAL_NO)) Then

                    'If none of the values are null then
                    If (dictVal(DCAConstStrings.CONST_KEY_FIRMWARE_VERSION) IsNot Nothing AndAlso
                     dictVal(DCAConstStrings.CONST_KEY_MODEL_NAME) IsNot Nothing AndAlso
                     dictVal(DCAConstStrings.CONST_MODEL) IsNot Nothing AndAlso
                     dictVal(DCAConstStrings.CONST_KEY_SERIAL_NO) IsNot Nothing) Then


                        'Create XML file
                        Dim DictVendorDetails As New Dictionary(Of String, String)
                        ' The map below is filled with exactly one pair, from command.FirmwareType
                        ' to its file location.
                        Dim dictClassFiles As Dictionary(Of String, String)
                        Dim kvpVal As KeyValuePair(Of String, ScanItem)

                        'Get the update details list
                        For Each kvpVal In dictVal
                            'If it is a vender detail add to XML file

                            If kvpVal.Key.Trim.ToUpper.StartsWith(CONST_GET_VENDOR_DETAILS) Then
                                ' The keys come from dictVal and are therefore unique, so Add
                                ' cannot fail on a duplicate. The match uses the trimmed,
                                ' upper-cased key.
                                DictVendorDetails.Add(kvpVal.Key, CStr(kvpVal.Value.Value))
                            End If

                        Next kvpVal

                        dictClassFiles = New Dictionary(Of String, String)
                        dictClassFiles.Add(command.FirmwareType, command.FileLocation.ToString)

                        'Call MIB update
                        Dim dcaMibUpdates As New PrinterFirmwareUpdater(CStr(dictVal(DCAConstStrings.CONST_MODEL).Value), CStr(dictVal(DCAConstStrings.CONST_KEY_SERIAL_NO).Value),
                                           ipAddress, DictVendorDetails, dictClassFiles, command.User, command.Password, DCASettings.GetInstance.ProxySettings)

                        ' One result is returned per update the updater performed, and all of them
                        ' are checked below.
                        Dim aMibUpdateResult() As PrinterFirmwareUpdater.UpdateResult = dcaMibUpdates.GetResults()

                        'Check and set commands status
                        aCommandSucceeded = True            'Start with a succesful assumption
                        Dim bMessage As String = String.Empty

                        ' The first result that is not Success fails the command. Example: Success
                        ' then a failure stops at the second item. An empty array leaves the
                        ' starting True in place.
                        For Each mibResult In aMibUpdateResult
                            If mibResult <> PrinterFirmwareUpdater.UpdateResult.Success Then
                                aCommandSucceeded = False

                                Exit For
                            End If
                        Next

                        ' The reported status matches the returned Boolean, so ExecuteCommands
                        ' files the command under Succeeded or Failed.
                        If aCommandSucceeded Then

                            'Report success of update command status
                            ReportStatus(command, SemaphoreCommandStatusEnum.ExecutionSucceeded, "Success.")
                        Else
                            'Report failure of update command status
                            ReportStatus(command, SemaphoreCommandStatusEnum.ExecutionFailed, "Firmware update failed.")
                        End If

                    Else
                        'report failure of update command status
                        ReportStatus(command, SemaphoreCommandStatusEnum.ExecutionFailed, "Could not read the required values from the device.")
                    End If

                Else
                    'report failure of update command status
                    ReportStatus(command, SemaphoreCommandStatusEnum.ExecutionFailed, "Could not read the required values from the device.")
                End If

            Else
                'report failure of update command status
                ReportStatus(command, SemaphoreCommandStatusEnum.ExecutionFailed, "Could not read the required values from the device.")
            End If

            oProfile = Nothing

        Catch ex As Exception

            Try
                ReportStatus(command, SemaphoreCommandStatusEnum.NotSupportedCommandType,
                             String.Join(ELEMENT_SEPARATOR, Logger.FormatExceptionMessage("Agent failed with error", ex).ToArray))
            Catch exReport As Exception
            End Try

            aCommandSucceeded = False
        End Try

        Return aCommandSucceeded

    End Function

    ''' <summary>
    ''' Writes one setting, identified by key, value and profile, through
    ''' DCASettings.WriteSingleXMLValue. Success means only that the call did not throw. An
    ''' exception is reported with the error text and returns False.
    ''' </summary>
    Protected Overridable Function UpdateSetting(ByVal command As SemaphoreCommandUpdateSettingData) As Boolean

        Dim aCommandSucceeded As Boolean = False

        Try

            Dim updateSettingCommand As SemaphoreCommandUpdateSettingData = command

            'write single entry
            DCASettings.WriteSingleXMLValue(updateSettingCommand.Key,
                                            updateSettingCommand.Value,
                                            updateSettingCommand.Profile)

            updateSettingCommand = Nothing

            'report success
            ReportStatus(command, SemaphoreCommandStatusEnum.ExecutionSucceeded, "Success.")

            aCommandSucceeded = True

        Catch ex As Exception

            Try
                ReportStatus(command, SemaphoreCommandStatusEnum.NotSupportedCommandType,
                             String.Join(ELEMENT_SEPARATOR, Logger.FormatExceptionMessage("Agent failed with error", ex).ToArray))
            Catch exReport As Exception
            End Try

            aCommandSucceeded = False
        End Try

        Return aCommandSucceeded

    End Function
#End Region

    ''' <summary>
    ''' Sets the command's StatusID, sends the status to the service, and always adds a log record
    ''' to CommandStore. The record is built before the call with a new Guid, the command Id, the
    ''' current time, the status and the message. If the call fails, the record's status becomes
    ''' NotDefined and its message becomes the error text. The same command instance is returned; a
    ''' Nothing command throws before the Try.
    ''' </summary>
    Protected Shared Function ReportStatus(ByVal command As SemaphoreCommandData, ByVal status As SemaphoreCommandStatusEnum, ByVal message As String) As SemaphoreCommandData

        Dim oNewSemaphoreCommand As SemaphoreCommandData = Nothing

        Dim oCommandReport As New SemaphoreCommandStatusReportData(Guid.NewGuid, command.Id, Date.Now, status, message, String.Empty, String.Empty)

        Try

            'Mark the command
            command.StatusID = status

            ' StatusID was set just before this call, so ExecuteCommands sees the new status even
            ' when the service is unreachable.
            Dim oReportResponse As SemaphoreResponse_ReportCommandStatus = SemaphoreClient.ReportSemaphoreCommandStatus(command, message)

        Catch ex As Exception

            ' The log entry shows that the report did not reach the service. The command keeps the
            ' status it was given.
            oCommandReport.CommandStatusId = SemaphoreCommandStatusEnum.NotDefined
            oCommandReport.Message = String.Join(ELEMENT_SEPARATOR, Logger.FormatExceptionMessage("The web service was not accepting status updates at this time. " &
                                                                                                  "The update was of status type: " & status.ToString &
                                                                                                  " for the command id: " & command.Id.ToString & ".", ex).ToArray)

        Finally

            ' The Finally block logs in both cases, so CommandStore has an entry for every status
            ' change attempted.
            Dim temp As List(Of SemaphoreCommandStatusReportData) = CommandStore.AddLogEntry(oCommandReport)

            ' The returned object is the argument itself, not a copy.
            oNewSemaphoreCommand = command

        End Try

        Return oNewSemaphoreCommand

    End Function

    ''' <summary>
    ''' Returns the host part of ServerUrl. It is empty when the URL is unset or cannot be parsed,
    ''' because the Uri constructor's exception is swallowed.
    ''' </summary>
    Protected ReadOnly Property ServerHost() As String
        Get
            Dim uriHostName As String = String.Empty

            Try
                If Not String.IsNullOrEmpty(ServerUrl) Then
                    Dim uri As Uri = New Uri(ServerUrl)
                    uriHostName = uri.Host
                End If
            Catch ex As Exception
            End Try

            Return uriHostName
        End Get
    End Property

    ''' <summary>
    ''' The value 80 is returned only when ServerUrl is empty or invalid. For a valid URL without an
    ''' explicit port, Uri.Port gives the scheme's default, for example 443 for https.
    ''' </summary>
    Protected ReadOnly Property ServerPort() As Integer
        Get
            Dim uriPort As Integer = 80

            Try
                If Not String.IsNullOrEmpty(ServerUrl) Then
                    Dim uri As Uri = New Uri(ServerUrl)
                    uriPort = uri.Port
                End If
            Catch ex As Exception
            End Try

            Return uriPort
        End Get
    End Property

    ''' <summary>
    ''' Merges SNMP settings across all profiles. It keeps the largest retries, SNMP timeout and web
    ''' page timeout, and the union of community strings in the order first seen. Example: profiles
    ''' with retries 1 and 3 and timeouts 2000 and 500 give retries 3 and timeout 2000. With no
    ''' profiles every value stays 0 and the list stays empty.
    ''' </summary>
    Private Function GetCommonSnmpSettings() As ScanSettings

        'Get SNMP Defaults
        Dim oSettings As DCASettings = DCASettings.GetInstance

        Dim aCommonSettings As New ScanSettings

        'Go through each profile setting
        For Each profileName In DCASettings.ProfileNameList

            ' Each name from ProfileNameList is looked up in Profiles, the same collection the
            ' handlers index with the authentication entry.
            Dim aProfile As DCASettings.Profile = oSettings.Profiles(profileName)

            'Getting largest SNMP retries setting
            If aProfile.SNMPRetries > aCommonSettings.Retries Then
                aCommonSettings.Retries = aProfile.SNMPRetries
            End If

            'Getting largest SNMP Timeout setting
            If aProfile.SNMPTimeout > aCommonSettings.Timeout Then
                aCommonSettings.Timeout = aProfile.SNMPTimeout
            End If

            'Getting largest Page Timeout setting
            If aProfile.WebPageTimeout > aCommonSettings.WebPageTimeout Then
                aCommonSettings.WebPageTimeout = aProfile.WebPageTimeout
            End If

            'Gather up unique community strings from all profiles into returned list
            For Each communityString As String In aProfile.CommunityStrings
                ' List.Contains compares strings case-sensitively, so "public" and "PUBLIC" are
                ' both kept.
                If Not aCommonSettings.CommunityStrings.Contains(communityString) Then
                    aCommonSettings.CommunityStrings.Add(communityString)
                End If
            Next

            'Release this object when done.
            aProfile = Nothing

        Next

        Return aCommonSettings

    End Function

#Region "Internal helper classes: ScanSettings"
    ''' <summary>
    ''' Holds the merged values. The numbers start at 0, so any positive profile value wins the
    ''' larger-than comparisons in GetCommonSnmpSettings.
    ''' </summary>
    Private Class ScanSettings
        Public Retries As Int32 = 0
        Public Timeout As Integer = 0
        Public WebPageTimeout As Integer = 0
        Public CommunityStrings As New List(Of String)
    End Class
#End Region

End Class
