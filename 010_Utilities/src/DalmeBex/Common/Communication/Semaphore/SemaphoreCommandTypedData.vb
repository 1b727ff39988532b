Imports System.Xml.Serialization

Namespace DalmeBex.Common.Communication.Semaphore

    ' The command data of each SemaphoreCommandTypeEnum, as SemaphoreCommandHandler reads it.
    ' Addresses and URLs travel as text, since XmlSerializer cannot write IPAddress or Uri.

    <Serializable()> _
    Public Class SemaphoreCommandUpdateData
        Inherits SemaphoreCommandData

        ''' <summary>The agent version before the update; set when the update is applied.</summary>
        Public Property AssemblyVersionOld As String = String.Empty
    End Class

    <Serializable()> _
    Public Class SemaphoreCommandUninstallData
        Inherits SemaphoreCommandData
    End Class

    <Serializable()> _
    Public Class SemaphoreCommandRedirectData
        Inherits SemaphoreCommandData

        Public Property ServerUrlText As String = String.Empty

        <XmlIgnore()> _
        Public Property ServerUrl As Uri
            Get
                Return New Uri(ServerUrlText)
            End Get
            Set(ByVal value As Uri)
                ServerUrlText = value.ToString()
            End Set
        End Property
    End Class

    <Serializable()> _
    Public Class SemaphoreCommandUpdateConfigData
        Inherits SemaphoreCommandData

        Public Property FileUrlText As String = String.Empty

        <XmlIgnore()> _
        Public Property FileUrl As Uri
            Get
                Return New Uri(FileUrlText)
            End Get
            Set(ByVal value As Uri)
                FileUrlText = value.ToString()
            End Set
        End Property
    End Class

    <Serializable()> _
    Public Class SemaphoreCommandUpdateSettingData
        Inherits SemaphoreCommandData

        Public Property Key As String = String.Empty
        Public Property Value As String = String.Empty
        Public Property Profile As String = String.Empty
    End Class

    <Serializable()> _
    Public Class SemaphoreCommandMIBWalkData
        Inherits SemaphoreCommandData

        Public Property Address As String = String.Empty

        <XmlIgnore()> _
        Public Property IPAddress As System.Net.IPAddress
            Get
                Return System.Net.IPAddress.Parse(Address)
            End Get
            Set(ByVal value As System.Net.IPAddress)
                Address = value.ToString()
            End Set
        End Property
    End Class

    <Serializable()> _
    Public Class SemaphoreCommandMIBWriteData
        Inherits SemaphoreCommandData

        Public Property Address As String = String.Empty

        <XmlIgnore()> _
        Public Property IPAddress As System.Net.IPAddress
            Get
                Return System.Net.IPAddress.Parse(Address)
            End Get
            Set(ByVal value As System.Net.IPAddress)
                Address = value.ToString()
            End Set
        End Property
        Public Property OID As String = String.Empty
        Public Property Community As String = String.Empty
        Public Property Value As String = String.Empty
    End Class

    <Serializable()> _
    Public Class SemaphoreCommandUpdateFirmwareData
        Inherits SemaphoreCommandData

        Public Property Address As String = String.Empty

        <XmlIgnore()> _
        Public Property IPAddress As System.Net.IPAddress
            Get
                Return System.Net.IPAddress.Parse(Address)
            End Get
            Set(ByVal value As System.Net.IPAddress)
                Address = value.ToString()
            End Set
        End Property
        Public Property Community As String = String.Empty
        Public Property FirmwareType As String = String.Empty
        Public Property User As String = String.Empty
        Public Property Password As String = String.Empty
        Public Property FileLocationText As String = String.Empty

        <XmlIgnore()> _
        Public Property FileLocation As Uri
            Get
                Return New Uri(FileLocationText)
            End Get
            Set(ByVal value As Uri)
                FileLocationText = value.ToString()
            End Set
        End Property
    End Class

    ''' <summary>A semaphore command could not be fetched, stored or run.</summary>
    Public Class SemaphoreProcessingException
        Inherits Exception

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(ByVal message As String, ByVal innerException As Exception)
            MyBase.New(message, innerException)
        End Sub
    End Class

End Namespace
