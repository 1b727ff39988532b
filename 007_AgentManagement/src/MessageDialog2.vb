' Builds a captioned dialog that shows a message image, with a title-bar icon that comes from an
' Icon, is converted from a bitmap, or is left out. Each public constructor initializes the
' designer controls and then hands off to SetupDialog.
Partial Public Class MessageDialog2

    Private Declare Auto Function DestroyIcon Lib "user32.dll" (ByVal hIcon As IntPtr) As Boolean
    ' Off Windows (Mono's libgdiplus) the handle GetHicon returns is a copy of the GDI+ image.
    Private Declare Function GdipDisposeImage Lib "gdiplus.dll" (ByVal image As IntPtr) As Integer

    Private Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The image must be a Bitmap or DirectCast throws; its top-left pixel colour is made
    ''' transparent before the conversion.
    ''' </summary>
    Public Sub New(ByVal dialogIcon As Image, ByVal caption As String, ByVal messageImage As Image)
        InitializeComponent()
        Dim iconBitmap As Bitmap = DirectCast(dialogIcon, Bitmap)
        iconBitmap.MakeTransparent(iconBitmap.GetPixel(0, 0))
        ' GetHicon allocates a native handle that Icon.FromHandle does not own, so the icon is
        ' cloned before the wrapper is disposed and the handle is freed in Finally.
        Dim hIcon As IntPtr = iconBitmap.GetHicon()
        Try
            Using tempIcon As System.Drawing.Icon = System.Drawing.Icon.FromHandle(hIcon)
                SetupDialog(DirectCast(tempIcon.Clone(), System.Drawing.Icon), caption, messageImage)
            End Using
        Finally
            If Environment.OSVersion.Platform = PlatformID.Win32NT Then
                DestroyIcon(hIcon)
            Else
                GdipDisposeImage(hIcon)
            End If
        End Try
    End Sub

    Public Sub New(ByVal dialogIcon As System.Drawing.Icon, ByVal caption As String, ByVal messageImage As Image)
        InitializeComponent()
        SetupDialog(dialogIcon, caption, messageImage)
    End Sub

    Public Sub New(ByVal caption As String, ByVal messageImage As Image)
        InitializeComponent()
        SetupDialog(Nothing, caption, messageImage)
    End Sub

    Private Sub SetupDialog(ByVal dialogIcon As System.Drawing.Icon, ByVal caption As String, ByVal messageImage As Image)
        ' Without an icon the border becomes FixedDialog, which shows no title-bar icon.
        If dialogIcon Is Nothing Then
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Else
            Me.Icon = dialogIcon
        End If
        Me.Text = caption
        pbMessageIcon.Image = messageImage
        Me.BringToFront()
    End Sub

End Class
