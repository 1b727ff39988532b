' Keeps a file-backed record of semaphore commands grouped by state (received, queued, scheduled,
' failed, succeeded and being processed), plus a status log and an activation status. Every
' property reads from and writes to the inherited _serializationHelper, while Load and Save move
' the inherited serializedData text between memory and the file at FullFileName. Each Add and
' Remove method reads one collection, changes it, writes it back through the protected setter and
' then calls Save, so every accepted change rewrites the whole file. On default setup, empty
' collections are created and saved when the file is missing or cannot be loaded.
Imports System.IO
Imports DalmeBex.Common.BaseObjects.Serialization
Imports System.Xml.Serialization
Imports Utilities

Namespace DalmeBex.Common.Communication.Semaphore
    ''' <summary>
    ''' A Package subclass whose stored form comes from SymmetricLocalEncryptionSerializationHelper;
    ''' commands are keyed by their Id Guid in every collection. Each Add method checks only its own
    ''' collection, so one Id can sit in several collections at once. Moving a command from one
    ''' state to another therefore takes a Remove on one collection and an Add on the other.
    ''' </summary>
    Public Class SemaphoreDataStorage
        Inherits Package

        ''' <summary>
        ''' Shared and writable, so changing it moves the Load and Save of every instance to another
        ''' file in the application directory; FullFileName joins it to that directory.
        ''' </summary>
        Public Shared FileName As String = "Semaphore4.dat"

#Region " Constructors "
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Hands the existing storage object to the Package copy constructor and adds nothing of
        ''' its own.
        ''' </summary>
        Public Sub New(ByVal dataStoradeIn As SemaphoreDataStorage)
            MyBase.New(dataStoradeIn)
        End Sub
#End Region

#Region " _setDefaultPropertyValuesPackaged "
        ''' <summary>
        ''' Runs the base defaults first, then makes sure the file exists and holds loadable data.
        ''' </summary>
        Protected Overrides Sub _setDefaultPropertyValuesPackaged()
            MyBase._setDefaultPropertyValuesPackaged()
            ' AndAlso skips Load when the file is absent; the block runs when the file is absent
            ' or Load returns False, for example when the file is empty or cannot be opened.
            If Not (File.Exists(FullFileName) AndAlso Load()) Then
                Received = New Dictionary(Of Guid, SemaphoreCommandData)
                Queued = New Dictionary(Of Guid, SemaphoreCommandData)
                Scheduled = New Dictionary(Of Guid, SemaphoreCommandData)
                Failed = New Dictionary(Of Guid, SemaphoreCommandData)
                Succeeded = New Dictionary(Of Guid, SemaphoreCommandData)
                Log = New List(Of SemaphoreCommandStatusReportData)
                ActivationStatus = Activation.ActivationStatusEnum.NotDefined
                BeingProcessed = New Dictionary(Of Guid, SemaphoreCommandData)
                ' Writes the new empty collections to disk so that the Load below reads them back.
                Save()
            End If
            ' Runs in both branches, so when the earlier Load succeeded, the same file is read a
            ' second time; the result is not checked.
            Load()
        End Sub
#End Region

#Region " _getSerializationHelper "
        ''' <summary>
        ''' Supplies the helper for a package built without source data; any failure while
        ''' constructing it is rethrown as PackageException, with the original as the inner
        ''' exception.
        ''' </summary>
        Protected Overrides Function _getSerializationHelper() As SerializationHelperBase
            Dim helper As SerializationHelperBase = Nothing
            Try
                helper = New SymmetricLocalEncryptionSerializationHelper
                Return helper
            Catch e As Exception
                Throw New PackageException("Unable to create SerializationHelper for a Package object. ", e)
            End Try
        End Function

        ''' <summary>
        ''' Same as the parameterless overload, but builds the helper from the serialized text of
        ''' packageIn.
        ''' </summary>
        Protected Overrides Function _getSerializationHelper(ByVal packageIn As Package) As SerializationHelperBase
            Dim helper As SerializationHelperBase = Nothing
            Try
                helper = New SymmetricLocalEncryptionSerializationHelper(packageIn.SerializedData)
                Return helper
            Catch e As Exception
                Throw New PackageException("Unable to create SerializationHelper for a Package object. ", e)
            End Try
        End Function
#End Region

#Region " Received "
        <XmlIgnore()> _
        Public Property [Received]() As Dictionary(Of Guid, SemaphoreCommandData)
            Get
                ' Looks the value up under the key Received with the SerializableDictionary type
                ' and returns it as the Dictionary type that the property declares.
                Return _serializationHelper.GenericProperty("Received", GetType(SerializableDictionary(Of Guid, SemaphoreCommandData)))
            End Get
            Protected Set(ByVal value As Dictionary(Of Guid, SemaphoreCommandData))
                ' Wraps the incoming dictionary in a SerializableDictionary so the helper holds
                ' the same type that the getter asks for.
                Dim serializableDictionary As New SerializableDictionary(Of Guid, SemaphoreCommandData)(value)
                _serializationHelper.GenericProperty("Received", GetType(SerializableDictionary(Of Guid, SemaphoreCommandData))) = serializableDictionary
            End Set
        End Property

        ''' <summary>
        ''' Ignores Nothing and any command whose Id is already present; in those cases StatusID is
        ''' left alone and the file is not written. Example: calling it twice with the same command
        ''' changes state and saves only on the first call.
        ''' </summary>
        Public Sub AddReceived(ByVal commandIn As SemaphoreCommandData)
            Dim receivedCommands As Dictionary(Of Guid, SemaphoreCommandData) = Me.Received()
            If Not (commandIn Is Nothing) AndAlso Not (receivedCommands.ContainsKey(commandIn.Id)) Then
                commandIn.StatusID = SemaphoreCommandStatusEnum.Received
                receivedCommands.Add(commandIn.Id, commandIn)
                ' Writing the dictionary back through the setter puts the change into the helper
                ' before Save writes serializedData out.
                Me.Received() = receivedCommands
                Save()
            End If
        End Sub

        ''' <summary>
        ''' Matches by Id, so a different object with the same Id removes the stored one; Nothing or
        ''' an unknown Id leaves the file unwritten.
        ''' </summary>
        Public Sub RemoveReceived(ByVal commandIn As SemaphoreCommandData)
            Dim receivedCommands As Dictionary(Of Guid, SemaphoreCommandData) = Me.Received()
            If Not (commandIn Is Nothing) AndAlso receivedCommands.ContainsKey(commandIn.Id) Then
                receivedCommands.Remove(commandIn.Id)
                Me.Received() = receivedCommands
                Save()
            End If
        End Sub
#End Region

#Region " Queued "
        <XmlIgnore()> _
        Public Property [Queued]() As Dictionary(Of Guid, SemaphoreCommandData)
            Get
                Return _serializationHelper.GenericProperty("Queued", GetType(SerializableDictionary(Of Guid, SemaphoreCommandData)))
            End Get
            Protected Set(ByVal value As Dictionary(Of Guid, SemaphoreCommandData))
                Dim serializableDictionary As New SerializableDictionary(Of Guid, SemaphoreCommandData)(value)
                _serializationHelper.GenericProperty("Queued", GetType(SerializableDictionary(Of Guid, SemaphoreCommandData))) = serializableDictionary
            End Set
        End Property

        ''' <summary>
        ''' Same null and duplicate rules as AddReceived; an accepted command gets a Queued StatusID
        ''' and is saved at once.
        ''' </summary>
        Public Sub AddQueued(ByVal commandIn As SemaphoreCommandData)
            Dim queuedCommands As Dictionary(Of Guid, SemaphoreCommandData) = Me.Queued()
            If Not (commandIn Is Nothing) AndAlso Not (queuedCommands.ContainsKey(commandIn.Id)) Then
                commandIn.StatusID = SemaphoreCommandStatusEnum.Queued
                queuedCommands.Add(commandIn.Id, commandIn)
                Me.Queued() = queuedCommands
                Save()
            End If
        End Sub

        ''' <summary>
        ''' Same matching rules as RemoveReceived, applied to Queued.
        ''' </summary>
        Public Sub RemoveQueued(ByVal commandIn As SemaphoreCommandData)
            Dim queuedCommands As Dictionary(Of Guid, SemaphoreCommandData) = Me.Queued()
            If Not (commandIn Is Nothing) AndAlso queuedCommands.ContainsKey(commandIn.Id) Then
                queuedCommands.Remove(commandIn.Id)
                Me.Queued() = queuedCommands
                Save()
            End If
        End Sub
#End Region

#Region " Scheduled "
        <XmlIgnore()> _
        Public Property [Scheduled]() As Dictionary(Of Guid, SemaphoreCommandData)
            Get
                Return _serializationHelper.GenericProperty("Scheduled", GetType(SerializableDictionary(Of Guid, SemaphoreCommandData)))
            End Get
            Protected Set(ByVal value As Dictionary(Of Guid, SemaphoreCommandData))
                Dim serializableDictionary As New SerializableDictionary(Of Guid, SemaphoreCommandData)(value)
                _serializationHelper.GenericProperty("Scheduled", GetType(SerializableDictionary(Of Guid, SemaphoreCommandData))) = serializableDictionary
            End Set
        End Property

        ''' <summary>
        ''' Same null and duplicate rules as AddReceived; an accepted command has its StatusID set
        ''' and is saved at once.
        ''' </summary>
        Public Sub AddScheduled(ByVal commandIn As SemaphoreCommandData)
            Dim scheduledCommands As Dictionary(Of Guid, SemaphoreCommandData) = Me.Scheduled()
            If Not (commandIn Is Nothing) AndAlso Not (scheduledCommands.ContainsKey(commandIn.Id)) Then
                commandIn.StatusID = SemaphoreCommandStatusEnum.Queued
                scheduledCommands.Add(commandIn.Id, commandIn)
                Me.Scheduled() = scheduledCommands
                Save()
            End If
        End Sub

        ''' <summary>
        ''' Same matching rules as RemoveReceived, applied to Scheduled.
        ''' </summary>
        Public Sub RemoveScheduled(ByVal commandIn As SemaphoreCommandData)
            Dim scheduledCommands As Dictionary(Of Guid, SemaphoreCommandData) = Me.Scheduled()
            If Not (commandIn Is Nothing) AndAlso scheduledCommands.ContainsKey(commandIn.Id) Then
                scheduledCommands.Remove(commandIn.Id)
                Me.Scheduled() = scheduledCommands
                Save()
            End If
        End Sub
#End Region

#Region " Failed "
        <XmlIgnore()> _
        Public Property [Failed]() As Dictionary(Of Guid, SemaphoreCommandData)
            Get
                Return _serializationHelper.GenericProperty("Failed", GetType(SerializableDictionary(Of Guid, SemaphoreCommandData)))
            End Get
            Protected Set(ByVal value As Dictionary(Of Guid, SemaphoreCommandData))
                Dim serializableDictionary As New SerializableDictionary(Of Guid, SemaphoreCommandData)(value)
                _serializationHelper.GenericProperty("Failed", GetType(SerializableDictionary(Of Guid, SemaphoreCommandData))) = serializableDictionary
            End Set
        End Property

        ''' <summary>
        ''' Same null and duplicate rules as the other Add methods, but StatusID is left unchanged,
        ''' so the command keeps whatever status it arrived with.
        ''' </summary>
        Public Sub AddFailed(ByVal commandIn As SemaphoreCommandData)
            Dim failedCommands As Dictionary(Of Guid, SemaphoreCommandData) = Me.Failed()
            If Not (commandIn Is Nothing) AndAlso Not (failedCommands.ContainsKey(commandIn.Id)) Then
                failedCommands.Add(commandIn.Id, commandIn)
                Me.Failed() = failedCommands
                Save()
            End If
        End Sub

        ''' <summary>
        ''' Same matching rules as RemoveReceived, applied to Failed.
        ''' </summary>
        Public Sub RemoveFailed(ByVal commandIn As SemaphoreCommandData)
            Dim failedCommands As Dictionary(Of Guid, SemaphoreCommandData) = Me.Failed()
            If Not (commandIn Is Nothing) AndAlso failedCommands.ContainsKey(commandIn.Id) Then
                failedCommands.Remove(commandIn.Id)
                Me.Failed() = failedCommands
                Save()
            End If
        End Sub
#End Region

#Region " Succeeded "
        <XmlIgnore()> _
        Public Property [Succeeded]() As Dictionary(Of Guid, SemaphoreCommandData)
            Get
                Return _serializationHelper.GenericProperty("Succeeded", GetType(SerializableDictionary(Of Guid, SemaphoreCommandData)))
            End Get
            Protected Set(ByVal value As Dictionary(Of Guid, SemaphoreCommandData))
                Dim serializableDictionary As New SerializableDictionary(Of Guid, SemaphoreCommandData)(value)
                _serializationHelper.GenericProperty("Succeeded", GetType(SerializableDictionary(Of Guid, SemaphoreCommandData))) = serializableDictionary
            End Set
        End Property

        ''' <summary>
        ''' Same null and duplicate rules as AddReceived; an accepted command is marked
        ''' ExecutionSucceeded before it is stored.
        ''' </summary>
        Public Sub AddSucceeded(ByVal commandIn As SemaphoreCommandData)
            Dim succeededCommands As Dictionary(Of Guid, SemaphoreCommandData) = Me.Succeeded()
            If Not (commandIn Is Nothing) AndAlso Not (succeededCommands.ContainsKey(commandIn.Id)) Then
                commandIn.StatusID = SemaphoreCommandStatusEnum.[ExecutionSucceeded]
                succeededCommands.Add(commandIn.Id, commandIn)
                Me.Succeeded() = succeededCommands
                Save()
            End If
        End Sub

        ''' <summary>
        ''' Same matching rules as RemoveReceived, applied to Succeeded.
        ''' </summary>
        Public Sub RemoveSucceeded(ByVal commandIn As SemaphoreCommandData)
            Dim succeededCommands As Dictionary(Of Guid, SemaphoreCommandData) = Me.Succeeded()
            If Not (commandIn Is Nothing) AndAlso succeededCommands.ContainsKey(commandIn.Id) Then
                succeededCommands.Remove(commandIn.Id)
                Me.Succeeded() = succeededCommands
                Save()
            End If
        End Sub
#End Region

#Region " BeingProcessed "
        <XmlIgnore()> _
        Public Property [BeingProcessed]() As Dictionary(Of Guid, SemaphoreCommandData)
            Get
                Return _serializationHelper.GenericProperty("BeingProcessed", GetType(SerializableDictionary(Of Guid, SemaphoreCommandData)))
            End Get
            Protected Set(ByVal value As Dictionary(Of Guid, SemaphoreCommandData))
                Dim serializableDictionary As New SerializableDictionary(Of Guid, SemaphoreCommandData)(value)
                _serializationHelper.GenericProperty("BeingProcessed", GetType(SerializableDictionary(Of Guid, SemaphoreCommandData))) = serializableDictionary
            End Set
        End Property

        ''' <summary>
        ''' Same null and duplicate rules as AddReceived; an accepted command is marked
        ''' ExecutionStarted before it is stored.
        ''' </summary>
        Public Sub AddBeingProcessed(ByVal commandIn As SemaphoreCommandData)
            Dim processingCommands As Dictionary(Of Guid, SemaphoreCommandData) = Me.BeingProcessed()
            If Not (commandIn Is Nothing) AndAlso Not (processingCommands.ContainsKey(commandIn.Id)) Then
                commandIn.StatusID = SemaphoreCommandStatusEnum.[ExecutionStarted]
                processingCommands.Add(commandIn.Id, commandIn)
                Me.BeingProcessed() = processingCommands
                Save()
            End If
        End Sub

        ''' <summary>
        ''' Same matching rules as RemoveReceived, applied to BeingProcessed.
        ''' </summary>
        Public Sub RemoveBeingProcessed(ByVal commandIn As SemaphoreCommandData)
            Dim processingCommands As Dictionary(Of Guid, SemaphoreCommandData) = Me.BeingProcessed()
            If Not (commandIn Is Nothing) AndAlso processingCommands.ContainsKey(commandIn.Id) Then
                processingCommands.Remove(commandIn.Id)
                Me.BeingProcessed() = processingCommands
                Save()
            End If
        End Sub
#End Region

#Region " Log "
        <XmlIgnore()> _
        Public Property [Log]() As List(Of SemaphoreCommandStatusReportData)
            Get
                ' Unlike the dictionaries, the log is stored as a plain List with no wrapper type.
                Return _serializationHelper.GenericProperty("Log", GetType(List(Of SemaphoreCommandStatusReportData)))
            End Get
            Protected Set(ByVal value As List(Of SemaphoreCommandStatusReportData))
                _serializationHelper.GenericProperty("Log", GetType(List(Of SemaphoreCommandStatusReportData))) = value
            End Set
        End Property

        ''' <summary>
        ''' Appends without a null or duplicate check, so Nothing or a repeated entry is kept. It
        ''' saves after every call and returns the list that was written back; the result of Save is
        ''' ignored.
        ''' </summary>
        Public Function [AddLogEntry](ByVal entry As SemaphoreCommandStatusReportData) As List(Of SemaphoreCommandStatusReportData)
            Dim logEntries As List(Of SemaphoreCommandStatusReportData) = Me.Log()
            logEntries.Add(entry)
            Me.Log() = logEntries
            Save()
            Return logEntries
        End Function
#End Region

#Region " ActivationStatus "
        Public Property ActivationStatus() As Activation.ActivationStatusEnum
            Get
                ' Stored as a single byte under the key ActivationStatus and cast back to the enum
                ' on read.
                Return CType(_serializationHelper.ByteProperty("ActivationStatus"), Activation.ActivationStatusEnum)
            End Get
            Set(ByVal value As Activation.ActivationStatusEnum)
                ' An enum value outside 0 to 255 does not fit a Byte, and the conversion then
                ' throws OverflowException unless overflow checks are turned off.
                _serializationHelper.ByteProperty("ActivationStatus") = CType(value, Byte)
            End Set
        End Property
#End Region

        ''' <summary>
        ''' Builds a new dictionary on every read by merging Received, Queued, Scheduled, Failed and
        ''' Succeeded in that order; BeingProcessed is not merged. When an Id appears in several
        ''' collections, the earliest wins: an Id in both Queued and Failed yields the Queued entry.
        ''' </summary>
        <XmlIgnore()> _
        Public ReadOnly Property AllCommands() As Dictionary(Of Guid, SemaphoreCommandData)
            Get
                Dim all As New Dictionary(Of Guid, SemaphoreCommandData)
                Me._copyDictionary(Received(), all)
                Me._copyDictionary(Queued(), all)
                Me._copyDictionary(Scheduled(), all)
                Me._copyDictionary(Failed(), all)
                Me._copyDictionary(Succeeded(), all)
                Return all
            End Get
        End Property

        ''' <summary>
        ''' Adds each entry of source that destination lacks, filling destination in place. Null
        ''' values are skipped and existing keys are kept, so the first copy of an Id wins; when
        ''' either dictionary is Nothing, nothing happens.
        ''' </summary>
        Protected Sub _copyDictionary(ByVal [source] As Dictionary(Of Guid, SemaphoreCommandData), ByRef destination As Dictionary(Of Guid, SemaphoreCommandData))
            If Not [source] Is Nothing AndAlso Not destination Is Nothing Then
                For Each item As KeyValuePair(Of Guid, SemaphoreCommandData) In [source]
                    If Not (item.Value Is Nothing) AndAlso Not destination.ContainsKey(item.Key) Then
                        destination.Add(item.Key, item.Value)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Reads the whole file into serializedData and returns True only when the file opened and
        ''' held non-empty text. Every exception is swallowed and reported as False; on failure or
        ''' an empty file, serializedData keeps its earlier value.
        ''' </summary>
        Public Overridable Function Load() As Boolean
            Dim fs As FileStream = Nothing
            Dim sr As StreamReader = Nothing
            Dim data As String = String.Empty
            Dim success As Boolean = False
            Try
                Try
                    ' FileMode.Open fails on a missing file; both catch clauses leave fs as
                    ' Nothing, so the read below is skipped.
                    fs = New FileStream(FullFileName, FileMode.Open)
                Catch ex1 As FileNotFoundException
                    success = False
                Catch ex2 As Exception
                    success = False
                End Try
                If Not fs Is Nothing Then
                    sr = New StreamReader(fs)
                    Try
                        data = sr.ReadToEnd
                    Catch ex As Exception
                        data = String.Empty
                    End Try
                    ' An empty file counts as a failed load, which lets the default setup rebuild
                    ' it.
                    If Not String.IsNullOrEmpty(data) Then
                        serializedData = data
                        success = True
                    End If
                End If
            Catch ex As Exception
                success = False
            Finally
                ' Closing the reader also closes the stream beneath it, so the later Close on fs
                ' has no further effect.
                If Not sr Is Nothing Then
                    sr.Close()
                End If
                If Not fs Is Nothing Then
                    fs.Close()
                End If
            End Try
            Return success
        End Function

        ''' <summary>
        ''' Writes serializedData to FullFileName, replacing any existing file because
        ''' FileMode.Create truncates it. Returns True once the text has been handed to the writer;
        ''' errors while opening or writing are caught and give False.
        ''' </summary>
        Public Overridable Function Save() As Boolean
            Dim fs As FileStream = Nothing
            Dim sw As StreamWriter = Nothing
            Dim success As Boolean = False
            Try
                Try
                    fs = New FileStream(FullFileName, FileMode.Create)
                Catch ex1 As FileNotFoundException
                    success = False
                Catch ex2 As Exception
                    success = False
                End Try
                If Not fs Is Nothing Then
                    sw = New StreamWriter(fs)
                    sw.Write(serializedData)
                    success = True
                End If
            Catch ex As Exception
                success = False
            Finally
                ' Closing the StreamWriter flushes its buffered text, so the data reaches the file
                ' only at this point.
                If Not sw Is Nothing Then
                    sw.Close()
                End If
                If Not fs Is Nothing Then
                    fs.Close()
                End If
            End Try
            Return success
        End Function

        Public Shared ReadOnly Property FullFileName() As String
            Get
                ' Joins the application directory and FileName with a backslash; with the default
                ' FileName the path ends in \Semaphore4.dat.
                Return My.Application.Info.DirectoryPath & "\" & FileName
            End Get
        End Property
    End Class
End Namespace
