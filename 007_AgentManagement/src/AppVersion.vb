' Captures the running assembly's file version once, at construction, and exposes it as a
' System.Version through a read-only property.
Imports DalmeBex.Common

Public Class AppVersion

    Private m_version As System.Version

    Public Sub New()
        MyBase.New()

        Dim versionInfo As System.Diagnostics.FileVersionInfo
        versionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location)
        m_version = New System.Version(versionInfo.FileMajorPart, versionInfo.FileMinorPart, versionInfo.FileBuildPart, versionInfo.FilePrivatePart)
    End Sub

    Public ReadOnly Property Version() As System.Version
        Get
            Return m_version
        End Get
    End Property
End Class
