' Defines the serializable data for semaphore commands. SemaphoreCommandData holds one command's
' identity, DCAId, type, lifecycle timestamps, result and status, and works out from RunTime
' whether the command is scheduled or ready to run. The other classes are id-and-name lookup pairs
' for results, statuses and types, and a status report record tied to a command through CommandID.
' Dates left unset hold SqlDateTime.MinValue, and the scheduling properties read that value as
' "run as soon as possible". Assigning Transferred, Executed, executionResultId or StatusID also
' restamps LastUpdated with the current UTC time.
Imports System.Xml.Serialization

Namespace DalmeBex.Common.Communication.Semaphore

    ''' <summary>
    ''' XmlInclude registers each listed type with XmlSerializer when it handles this class.
    ''' XmlSerializer throws on a runtime type derived from this class that is not registered, so a
    ''' new subclass must be added to this list.
    ''' </summary>
    <Serializable(), _
        XmlInclude(GetType(SemaphoreCommandResultData)), _
        XmlInclude(GetType(SemaphoreCommandDeactivateData)), _
        XmlInclude(GetType(SemaphoreCommandGuardianData)), _
        XmlInclude(GetType(SemaphoreCommandMIBWalkData)), _
        XmlInclude(GetType(SemaphoreCommandMIBWriteData)), _
        XmlInclude(GetType(SemaphoreCommandRedirectData)), _
        XmlInclude(GetType(SemaphoreCommandTypeData)), _
        XmlInclude(GetType(SemaphoreCommandUninstallData)), _
        XmlInclude(GetType(SemaphoreCommandUpdateData)), _
        XmlInclude(GetType(SemaphoreCommandUpdateConfigData)), _
        XmlInclude(GetType(SemaphoreCommandUpdateFirmwareData)), _
        XmlInclude(GetType(SemaphoreCommandUpdateSettingData))> _
    Public Class SemaphoreCommandData
        Inherits BaseObjects.Serialization.Package
        Implements IComparable(Of SemaphoreCommandData)

#Region "Variables"
        ''' <summary>
        ''' Guid.Empty and SqlDateTime.MinValue mark "not set". SqlDateTime.MinValue is the earliest
        ''' value a SQL Server datetime column accepts, so these defaults can be stored without a
        ''' range error.
        ''' </summary>
        Protected _id As Guid = Guid.Empty
        Protected _created As Date = SqlTypes.SqlDateTime.MinValue.Value
        Protected _lastUpdated As Date = SqlTypes.SqlDateTime.MinValue.Value
        Protected _dcaId As Guid = Guid.Empty
        Protected _typeId As SemaphoreCommandTypeEnum = SemaphoreCommandTypeEnum.NotDefined
        ''' <summary>
        ''' The nullable dates start at the sentinel, not Nothing, so HasValue is True by default.
        ''' CompareTo and IsRunASAP therefore see the sentinel rather than an empty value.
        ''' </summary>
        Protected _transferred As Nullable(Of Date) = SqlTypes.SqlDateTime.MinValue.Value
        Protected _executed As Nullable(Of Date) = SqlTypes.SqlDateTime.MinValue.Value
        Protected _executionResultId As SemaphoreCommandResultEnum = SemaphoreCommandResultEnum.NotDefined
        Protected _statusId As SemaphoreCommandStatusEnum = SemaphoreCommandStatusEnum.NotDefined
        Protected _runTime As Nullable(Of Date) = SqlTypes.SqlDateTime.MinValue.Value
#End Region

#Region "Constructors"
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Assigns the fields directly and skips the setters, so the given lastupdated is kept and
        ''' not replaced by the current time. This suits rebuilding a command from stored values.
        ''' </summary>
        Public Sub New(ByVal id As Guid, ByVal created As Date, ByVal lastupdated As Date, ByVal dcaId As Guid, ByVal typeId As SemaphoreCommandTypeEnum, ByVal transferred As Nullable(Of Date), ByVal executed As Nullable(Of Date), ByVal execResultId As SemaphoreCommandResultEnum, ByVal statusid As SemaphoreCommandStatusEnum, ByVal runtime As Nullable(Of Date))
            Me._id = id
            Me._created = created
            Me._lastUpdated = lastupdated
            Me._dcaId = dcaId
            Me._typeId = typeId
            Me._transferred = transferred
            Me._executed = executed
            Me._executionResultId = execResultId
            Me._statusId = statusid
            Me._runTime = runtime
        End Sub
#End Region

#Region "Overrides"
        ''' <summary>
        ''' Calls the base first, then gives the command a new Guid and stamps Created and
        ''' LastUpdated from two separate UtcNow reads, which can differ slightly. The remaining
        ''' fields return to their "not set" markers.
        ''' </summary>
        Protected Overrides Sub InitializeSettings()
            MyBase.InitializeSettings()
            Me._id = Guid.NewGuid
            Me._created = DateTime.UtcNow
            Me._lastUpdated = DateTime.UtcNow
            Me._dcaId = Guid.Empty
            Me._typeId = SemaphoreCommandTypeEnum.NotDefined
            Me._transferred = SqlTypes.SqlDateTime.MinValue.Value
            Me._executed = SqlTypes.SqlDateTime.MinValue.Value
            Me._executionResultId = SemaphoreCommandResultEnum.NotDefined
            Me._statusId = SemaphoreCommandStatusEnum.NotDefined
            Me._runTime = SqlTypes.SqlDateTime.MinValue.Value
        End Sub
#End Region

#Region "Properties"
        Public Property Id() As Guid
            Get
                Return _id
            End Get
            Set(ByVal Value As Guid)
                _id = Value
            End Set
        End Property

        Public Property Created() As Date
            Get
                Return _created
            End Get
            Set(ByVal Value As Date)
                _created = Value
            End Set
        End Property

        Public Property LastUpdated() As Date
            Get
                Return _lastUpdated
            End Get
            Set(ByVal Value As Date)
                _lastUpdated = Value
            End Set
        End Property

        Public Property DCAId() As Guid
            Get
                Return _dcaId
            End Get
            Set(ByVal Value As Guid)
                _dcaId = Value
            End Set
        End Property

        Public Property TypeID() As SemaphoreCommandTypeEnum
            Get
                Return _typeId
            End Get
            Set(ByVal Value As SemaphoreCommandTypeEnum)
                _typeId = Value
            End Set
        End Property

        ''' <summary>
        ''' This setter, and the setters of Executed, executionResultId and StatusID, overwrite
        ''' _lastUpdated with the current UTC time. A LastUpdated value assigned before any of them
        ''' is therefore lost.
        ''' </summary>
        Public Property Transferred() As Nullable(Of Date)
            Get
                Return _transferred
            End Get
            Set(ByVal Value As Nullable(Of Date))
                _transferred = Value
                _lastUpdated = DateTime.UtcNow
            End Set
        End Property

        Public Property Executed() As Nullable(Of Date)
            Get
                Return _executed
            End Get
            Set(ByVal Value As Nullable(Of Date))
                _executed = Value
                _lastUpdated = DateTime.UtcNow
            End Set
        End Property

        Public Property executionResultId() As SemaphoreCommandResultEnum
            Get
                Return _executionResultId
            End Get
            Set(ByVal Value As SemaphoreCommandResultEnum)
                _executionResultId = Value
                _lastUpdated = DateTime.UtcNow
            End Set
        End Property

        Public Property StatusID() As SemaphoreCommandStatusEnum
            Get
                Return _statusId
            End Get
            Set(ByVal Value As SemaphoreCommandStatusEnum)
                _statusId = Value
                _lastUpdated = DateTime.UtcNow
            End Set
        End Property

        ''' <summary>
        ''' Unlike the lifecycle setters, changing RunTime leaves LastUpdated untouched.
        ''' </summary>
        Public Property RunTime() As Nullable(Of Date)
            Get
                Return _runTime
            End Get
            Set(ByVal Value As Nullable(Of Date))
                _runTime = Value
            End Set
        End Property

        ''' <summary>
        ''' XmlIgnore keeps these computed flags out of the XML; they are derived from RunTime every
        ''' time they are read.
        ''' </summary>
        <XmlIgnore()> _
        Public ReadOnly Property IsRunASAP() As Boolean
            Get
                ' A RunTime still equal to the SqlDateTime.MinValue sentinel means no schedule was
                ' set, which is read as "run as soon as possible".
                Return RunTime = SqlTypes.SqlDateTime.MinValue.Value
            End Get
        End Property

        <XmlIgnore()> _
        Public ReadOnly Property IsReadyToRun() As Boolean
            Get
                ' RunTime is compared against UTC time, so it must hold a UTC value for the result
                ' to be right.
                Dim CurrentDate As Date = Date.UtcNow
                ' Ready when RunTime lies in the past or is the sentinel. With the clock at 10:05
                ' UTC, a RunTime of 10:00 gives True and a RunTime of 10:10 gives False.
                Return ((New Nullable(Of Boolean)(RunTime < CurrentDate)) Or (New Nullable(Of Boolean)(IsRunASAP)))
            End Get
        End Property

        <XmlIgnore()> _
        Public ReadOnly Property IsScheduled() As Boolean
            Get
                ' Any RunTime other than the sentinel counts as scheduled, even one already in the
                ' past.
                Return Not IsRunASAP
            End Get
        End Property
#End Region

#Region "IComparable(Of SemaphoreCommandData) Methods"
        ''' <summary>
        ''' Orders commands by RunTime alone, which is what List.Sort uses by default. Sentinel
        ''' (ASAP) commands sort ahead of scheduled ones because the sentinel is the earliest date.
        ''' Two commands with the same RunTime compare equal whatever their Id.
        ''' </summary>
        Public Function CompareTo(ByVal other As SemaphoreCommandData) As Integer Implements IComparable(Of SemaphoreCommandData).CompareTo
            If Not (other Is Nothing) Then
                Dim result As Integer = 0
                ' If either RunTime is Nothing, result stays 0, so such a command ties with every
                ' other command.
                If Me.RunTime.HasValue AndAlso other.RunTime.HasValue Then
                    result = Me.RunTime.Value.CompareTo(other.RunTime.Value)
                End If
                Return result
            End If
            ' A Nothing argument also yields 0 rather than an ordering.
            Return 0
        End Function
#End Region

    End Class

    ''' <summary>
    ''' Pairs a command result enum value with a display name, for example to fill a lookup list.
    ''' Name defaults to an empty string.
    ''' </summary>
    <Serializable()> _
    Public Class SemaphoreCommandResultData

#Region "Variables"
        Protected _name As String = String.Empty
        Protected _id As SemaphoreCommandResultEnum = SemaphoreCommandResultEnum.NotDefined
#End Region

#Region "Constructors"
        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal id As SemaphoreCommandResultEnum, ByVal name As String)
            Me._id = id
            Me._name = name
        End Sub
#End Region

#Region "Properties"
        Public Property ID() As SemaphoreCommandResultEnum
            Get
                Return _id
            End Get
            Set(ByVal Value As SemaphoreCommandResultEnum)
                _id = Value
            End Set
        End Property

        Public Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal Value As String)
                _name = Value
            End Set
        End Property
#End Region

    End Class

    ''' <summary>
    ''' The same id-and-name pair, for command status values.
    ''' </summary>
    <Serializable()> _
    Public Class SemaphoreCommandStatusData

#Region "Variables"
        Protected _name As String = String.Empty
        Protected _id As SemaphoreCommandStatusEnum = SemaphoreCommandStatusEnum.NotDefined
#End Region

#Region "Constructors"
        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal id As SemaphoreCommandStatusEnum, ByVal name As String)
            Me._id = id
            Me._name = name
        End Sub
#End Region

#Region "Properties"
        Public Property ID() As SemaphoreCommandStatusEnum
            Get
                Return _id
            End Get
            Set(ByVal Value As SemaphoreCommandStatusEnum)
                _id = Value
            End Set
        End Property

        Public Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal Value As String)
                _name = Value
            End Set
        End Property
#End Region

    End Class

    ''' <summary>
    ''' One status report for a command. CommandID links it to SemaphoreCommandData.Id, and each
    ''' report records the status reached at ReportDate.
    ''' </summary>
    <Serializable()> _
    Public Class SemaphoreCommandStatusReportData


#Region "Variables"
        Protected _id As Guid = Guid.Empty
        Protected _commandId As Guid = Guid.Empty
        ''' <summary>
        ''' The report date uses the same SqlDateTime.MinValue "not set" marker as the command
        ''' class.
        ''' </summary>
        Protected _reportDate As Date = SqlTypes.SqlDateTime.MinValue.Value
        Protected _commandStatusId As SemaphoreCommandStatusEnum = SemaphoreCommandStatusEnum.NotDefined
        Protected _message As String = String.Empty
        Protected _comment As String = String.Empty
        ''' <summary>
        ''' Message, Comment and Data default to empty strings. They hold Nothing only if Nothing is
        ''' passed to the constructor or assigned to the property.
        ''' </summary>
        Protected _data As String = String.Empty
#End Region

#Region "Constructors"
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Assigns every field as given, with no validation or defaulting of empty ids.
        ''' </summary>
        Public Sub New(ByVal id As Guid, ByVal commandid As Guid, ByVal reportDate As Date, ByVal statusId As SemaphoreCommandStatusEnum, ByVal message As String, ByVal comment As String, ByVal data As String)
            Me._id = id
            Me._commandId = commandid
            Me._reportDate = reportDate
            Me._commandStatusId = statusId
            Me._message = message
            Me._comment = comment
            Me._data = data
        End Sub
#End Region

#Region "Properties"
        Public Property ID() As Guid
            Get
                Return _id
            End Get
            Set(ByVal Value As Guid)
                _id = Value
            End Set
        End Property

        Public Property CommandID() As Guid
            Get
                Return _commandId
            End Get
            Set(ByVal Value As Guid)
                _commandId = Value
            End Set
        End Property

        Public Property ReportDate() As Date
            Get
                Return _reportDate
            End Get
            Set(ByVal Value As Date)
                _reportDate = Value
            End Set
        End Property

        Public Property CommandStatusId() As SemaphoreCommandStatusEnum
            Get
                Return _commandStatusId
            End Get
            Set(ByVal Value As SemaphoreCommandStatusEnum)
                _commandStatusId = Value
            End Set
        End Property

        Public Property Message() As String
            Get
                Return _message
            End Get
            Set(ByVal Value As String)
                _message = Value
            End Set
        End Property

        Public Property Comment() As String
            Get
                Return _comment
            End Get
            Set(ByVal Value As String)
                _comment = Value
            End Set
        End Property

        Public Property Data() As String
            Get
                Return _data
            End Get
            Set(ByVal Value As String)
                _data = Value
            End Set
        End Property

#End Region

    End Class

    ''' <summary>
    ''' The id-and-name pair for command types, matching the TypeID held by SemaphoreCommandData.
    ''' </summary>
    <Serializable()> _
    Public Class SemaphoreCommandTypeData

#Region "Variables"
        Protected _name As String = String.Empty
        Protected _id As SemaphoreCommandTypeEnum = SemaphoreCommandTypeEnum.NotDefined
#End Region

#Region "Constructors"
        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal id As SemaphoreCommandTypeEnum, ByVal name As String)
            Me._id = id
            Me._name = name
        End Sub
#End Region

#Region "Properties"
        Public Property ID() As SemaphoreCommandTypeEnum
            Get
                Return _id
            End Get
            Set(ByVal Value As SemaphoreCommandTypeEnum)
                _id = Value
            End Set
        End Property

        Public Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal Value As String)
                _name = Value
            End Set
        End Property
#End Region

    End Class

End Namespace
