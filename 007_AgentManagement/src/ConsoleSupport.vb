Imports System.Drawing.Printing
Imports System.Net.NetworkInformation
Imports System.Net.Sockets
Imports DalmeBex.DCA
Imports DalmeBex.DCA.GUI
Imports DalmeBex.DCA.Helpers

''' <summary>What kind of process is running the shared code.</summary>
Public Class AppState
    Public Shared Property IsInteractive As Boolean
    Public Shared Property IsServiceMode As Boolean
End Class

''' <summary>
''' Requests left for the console's next start (the installer leaves PrinterDCA.Activate): a
''' flag file of the request's name in the data directory.
''' </summary>
Public Class StartupEvents
    Private Shared Function FlagFile(ByVal name As String) As String
        Return IO.Path.Combine(AppPaths.GetDataDirectory(), name)
    End Function

    Public Shared Function CheckForStartupEvent(ByVal name As String) As Boolean
        Return IO.File.Exists(FlagFile(name))
    End Function

    Public Shared Sub ClearStartupEvent(ByVal name As String)
        IO.File.Delete(FlagFile(name))
    End Sub
End Class

''' <summary>Runs the uninstall commands of the agent's previous version (Data Collector Agent).</summary>
Public Class UninstallRunner
    ''' <returns>The error, or an empty string when the uninstall ran.</returns>
    Public Shared Function Uninstall(ByVal dataDirectory As String) As String
        Try
            Utilities.RegistryScanner.LaunchMatchingEntries("Data Collector Agent", False)
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function
End Class

''' <summary>The licence check: whether a stored hash is the MD5 of the licence text now shipped.</summary>
Public Class StringEncrypter
    Public Shared Function MD5StringCompare(ByVal storedHash As String) As Boolean
        Return Not String.IsNullOrEmpty(storedHash) AndAlso storedHash = StringFunctions.GetInstance().MD5(Copyright.GetEulaText())
    End Function
End Class

''' <summary>Window helpers; kept to managed calls so they also work where user32 is absent.</summary>
Public Class NativeMethods
    Public Shared Function SetTopMost(ByVal handle As IntPtr) As Boolean
        Dim window As Form = TryCast(Control.FromHandle(handle), Form)
        If window Is Nothing Then Return False
        window.TopMost = True
        Return True
    End Function

    Public Shared Function SetForegroundWindow(ByVal handle As IntPtr) As Boolean
        Dim window As Form = TryCast(Control.FromHandle(handle), Form)
        If window Is Nothing Then Return False
        window.Activate()
        Return True
    End Function
End Class

''' <summary>The pictures the Local Agent Management window uses, from the shared image set.</summary>
Public Class ImageResources
    Public Shared ReadOnly Property IPRanges As Image
        Get
            Return GUIImages.Images.ZoomImage
        End Get
    End Property
    Public Shared ReadOnly Property Warning As Image
        Get
            Return GUIImages.Images.ExclamationLargeImage
        End Get
    End Property
    Public Shared ReadOnly Property Information As Image
        Get
            Return GUIImages.Images.HelpLargeImage
        End Get
    End Property
    Public Shared ReadOnly Property PasswordNoSize As Image
        Get
            Return GUIImages.Images.KeyImage
        End Get
    End Property
    Public Shared ReadOnly Property PasswordLarge As Image
        Get
            Return GUIImages.Images.KeyLargeImage
        End Get
    End Property
    Public Shared ReadOnly Property Password As Image
        Get
            Return GUIImages.Images.KeyImage
        End Get
    End Property
    Public Shared ReadOnly Property ValidCredentials As Image
        Get
            Return GUIImages.Images.AcceptImage
        End Get
    End Property
End Class

Public Class CollectionHelper
    Public Shared Function IsListEmpty(ByVal list As ICollection) As Boolean
        Return list Is Nothing OrElse list.Count = 0
    End Function
End Class

''' <summary>The scan ranges of this machine's networks: a.b.c.1-a.b.c.254 for each local IPv4 address.</summary>
Public Class EndpointDiscovery
    Public Shared Function GetAllEndpoints() As List(Of String)
        Dim ranges As New List(Of String)
        For Each nic As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
            If nic.NetworkInterfaceType = NetworkInterfaceType.Loopback OrElse nic.OperationalStatus <> OperationalStatus.Up Then Continue For
            For Each address As UnicastIPAddressInformation In nic.GetIPProperties().UnicastAddresses
                If address.Address.AddressFamily <> AddressFamily.InterNetwork Then Continue For
                Dim parts As String() = address.Address.ToString().Split("."c)
                Dim prefix As String = String.Join(".", parts, 0, 3) & "."
                If Not ranges.Contains(prefix & "1-" & prefix & "254") Then ranges.Add(prefix & "1-" & prefix & "254")
            Next
        Next
        Return ranges
    End Function
End Class

''' <summary>Prints a text in the font pf, wrapped to the page and continued on further pages.</summary>
Public Class PrintMe
    Inherits PrintDocument

    Public pf As Font = New Font("Arial", 12)
    Private ReadOnly _text As String
    Private _printed As Integer

    Public Sub New(ByVal text As String)
        _text = If(text, "")
    End Sub

    Protected Overrides Sub OnBeginPrint(ByVal e As PrintEventArgs)
        _printed = 0
        MyBase.OnBeginPrint(e)
    End Sub

    Protected Overrides Sub OnPrintPage(ByVal e As PrintPageEventArgs)
        Dim chars, lines As Integer
        Dim bounds As RectangleF = e.MarginBounds
        ' Off Windows (Mono's CUPS printing) the printer graphics draws a unit as a point (1/72 inch)
        ' whatever its PageUnit; the margins are in hundredths of an inch.
        If Environment.OSVersion.Platform <> PlatformID.Win32NT Then
            bounds = New RectangleF(bounds.X * 0.72F, bounds.Y * 0.72F, bounds.Width * 0.72F, bounds.Height * 0.72F)
        End If
        e.Graphics.MeasureString(_text.Substring(_printed), pf, bounds.Size, StringFormat.GenericTypographic, chars, lines)
        e.Graphics.DrawString(_text.Substring(_printed, chars), pf, Brushes.Black, bounds, StringFormat.GenericTypographic)
        _printed += chars
        e.HasMorePages = _printed < _text.Length
        MyBase.OnPrintPage(e)
    End Sub
End Class
