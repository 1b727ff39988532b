Imports System.DirectoryServices
Imports System.Text.RegularExpressions

''' <summary>The computers of the Active Directory domain, for the default scan range.</summary>
Public Class NetworkDeviceLocator
    Public Function GetNetworkComputers() As Object()
        Dim names As New List(Of Object)
        Using searcher As New DirectorySearcher("(objectCategory=computer)")
            For Each found As SearchResult In searcher.FindAll()
                names.Add(found.GetDirectoryEntry().Name.Replace("CN=", ""))
            Next
        End Using
        Return names.ToArray()
    End Function

    Public Function GetComputerName() As String
        Return Environment.MachineName
    End Function
End Class

''' <summary>
''' A user name as typed: "user", "DOMAIN\user" or "user@domain". When the name carries its
''' domain, the domain box isn't needed (DomainIsMissing) and the name's own domain is used.
''' </summary>
Public Class CredentialParser
    Private ReadOnly _user As String = ""
    Private ReadOnly _domain As String = ""

    Public Sub New(ByVal typed As String)
        typed = If(typed, "").Trim()
        If typed.Contains("\") Then
            _domain = typed.Substring(0, typed.IndexOf("\"c))
            _user = typed.Substring(typed.IndexOf("\"c) + 1)
        ElseIf typed.Contains("@") Then
            _user = typed.Substring(0, typed.IndexOf("@"c))
            _domain = typed.Substring(typed.IndexOf("@"c) + 1)
        Else
            _user = typed
        End If
    End Sub

    ''' <summary>The user name starts with a letter.</summary>
    Public ReadOnly Property IsValidSyntax As Boolean
        Get
            Return _user <> "" AndAlso Char.IsLetter(_user(0))
        End Get
    End Property

    Public ReadOnly Property UsernameWithoutDomain As String
        Get
            Return _user
        End Get
    End Property

    Public ReadOnly Property DomainIsMissing As Boolean
        Get
            Return _domain <> ""
        End Get
    End Property

    Public ReadOnly Property DefaultDomainIfDomainMissing As String
        Get
            Return _domain
        End Get
    End Property
End Class
