' Holds a single shared set of branding values (product name, corporate names, splash and wizard
' logos, main icon) for the GUI. The first call to GetInstance creates the object and then tries
' to load a signed file from the install's support folder. If that file checks out, the object
' deserialized from it replaces the shared instance. In every other case, and on any exception,
' built-in defaults are written into the already created instance. Each picture is kept twice: as
' a drawing object for the UI and as a base64 string for XML. Every setter refreshes the other
' form, so the two stay in step.
Imports AgentManagement
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO

Namespace Global.DalmeBex.DCA.GUI
<Serializable()> _
Public Class DCABranding
    Private Shared instance As DCABranding
    Private Sub New()

    End Sub
    ''' <summary>
    ''' The instance must be assigned before LoadXML runs, because SetDefaults writes into whatever
    ''' instance already holds. LoadXML may swap in the deserialized object, so callers should take
    ''' the reference only from this return value.
    ''' </summary>
    Public Shared Function GetInstance() As DCABranding
        If instance Is Nothing Then
            instance = New DCABranding
            LoadXML()
        End If
        Return instance
    End Function
    Private _DCAName As String
    Public Property DCAName() As String
        Get
            Return _DCAName
        End Get
        Set(ByVal value As String)
            _DCAName = value
        End Set
    End Property
    Private _CorporateName As String
    Public Property LegalCorporateName() As String
        Get
            Return _CorporateName
        End Get
        Set(ByVal Value As String)
            _CorporateName = Value
        End Set
    End Property
    Private _ShortName As String
    Public Property ShortCorporateName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal Value As String)
            _ShortName = Value
        End Set
    End Property
    Private _CorporateAbbr As String
    Public Property CorporateAcronym() As String
        Get
            Return _CorporateAbbr
        End Get
        Set(ByVal Value As String)
            _CorporateAbbr = Value
        End Set
    End Property
    ''' <summary>
    ''' The serializer reads and writes this base64 text under the element name SplashLogo. Its
    ''' setter decodes the text into _SplashLogo, so a deserialized object comes with usable images.
    ''' </summary>
    Private _SplashLogoXML As String
    <XmlElement("SplashLogo")> _
    Public Property SplashLogoXML() As String
        Get
            Return _SplashLogoXML
        End Get
        Set(ByVal value As String)
            _SplashLogoXML = value
            _SplashLogo = ConvertString(value, GetType(Image))
        End Set
    End Property
    Private _WizardLogoXML As String
    <XmlElement("WizardLogo")> _
    Public Property WizardLogoXML() As String
        Get
            Return _WizardLogoXML
        End Get
        Set(ByVal value As String)
            _WizardLogoXML = value
            _WizardLogo = ConvertString(value, GetType(Image))
        End Set
    End Property
    Private _MainIconXML As String
    <XmlElement("MainIcon")> _
    Public Property MainIconXML() As String
        Get
            Return _MainIconXML
        End Get
        Set(ByVal value As String)
            _MainIconXML = value
            _MainIcon = ConvertString(value, GetType(Icon))
        End Set
    End Property
    ''' <summary>
    ''' This image is excluded from XML and reaches the file only through SplashLogoXML. Setting it
    ''' re-encodes the image into that string.
    ''' </summary>
    Private _SplashLogo As Image
    <XmlIgnore()> _
    Public Property SplashLogo() As Image
        Get
            Return _SplashLogo
        End Get
        Set(ByVal Value As Image)
            _SplashLogo = Value
            _SplashLogoXML = ConvertString(value, GetType(Image))
        End Set
    End Property
    Private _WizardLogo As Image
    <XmlIgnore()> _
    Public Property WizardLogo() As Image
        Get
            Return _WizardLogo
        End Get
        Set(ByVal Value As Image)
            _WizardLogo = Value
            _WizardLogoXML = ConvertString(value, GetType(Image))
        End Set
    End Property
    Private _MainIcon As Icon
    <XmlIgnore()> _
    Public Property MainIcon() As Icon
        Get
            Return _MainIcon
        End Get
        Set(ByVal value As Icon)
            _MainIcon = value
            _MainIconXML = ConvertString(value, GetType(Icon))
        End Set
    End Property

    ''' <summary>
    ''' Encodes a drawing object as base64 text. An Image is saved in its own RawFormat, so a PNG
    ''' stays PNG, and an Icon uses Icon.Save. Any exception, such as a Nothing value, yields "". A
    ''' type that is neither Image nor Icon leaves the stream empty, and encoding an empty array
    ''' also gives "".
    ''' </summary>
    Private Function ConvertString(ByVal value As Object, ByVal type As Type) As String
        Try
            Using stream As New MemoryStream()
                If type Is GetType(System.Drawing.Image) Then
                    CType(value, Image).Save(stream, value.RawFormat)
                ElseIf type Is GetType(System.Drawing.Icon) Then
                    CType(value, Icon).Save(stream)
                End If
                Return Convert.ToBase64String(stream.ToArray())
            End Using
        Catch ex As Exception
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Reverses the encoding above. It returns Nothing when the text is not valid base64, when the
    ''' bytes are not a readable image or icon, or when the type is neither Image nor Icon. For
    ''' example, "" decodes to zero bytes, building the picture from them throws, and the result is
    ''' Nothing.
    ''' </summary>
    Private Function ConvertString(ByVal base64 As String, ByVal type As Type) As Object
        Try
            Dim bytes As Byte() = Convert.FromBase64String(base64)
            If type Is GetType(System.Drawing.Icon) Then
                Return New Icon(New MemoryStream(bytes))
            ElseIf type Is GetType(System.Drawing.Image) Then
                Return Image.FromStream(New MemoryStream(bytes))
            End If
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' This text is passed to DeserializeKey, and the result is used as the public key when
    ''' verifying the branding file.
    ''' </summary>
    Private Const keypub As String = "PAA/AHgAbQBsACAAdgBlAHIAcwBpAG8AbgA9ACIAMQAuADAAIgAgAGUAbgBjAG8AZABpAG4AZwA9ACIAdQB0AGYALQAxADYAIgA/AD4ADQAKADwAUgBTAEEAUABhAHIAYQBtAGUAdABlAHIAcwAgAHgAbQBsAG4AcwA6AHgAcwBpAD0AIgBoAHQAdABwADoALwAvAHcAdwB3AC4AdwAzAC4AbwByAGcALwAyADAAMAAxAC8AWABNAEwAUwBjAGgAZQBtAGEALQBpAG4AcwB0AGEAbgBjAGUAIgAgAHgAbQBsAG4AcwA6AHgAcwBkAD0AIgBoAHQAdABwADoALwAvAHcAdwB3AC4AdwAzAC4AbwByAGcALwAyADAAMAAxAC8AWABNAEwAUwBjAGgAZQBtAGEAIgA+AA0ACgAgACAAPABFAHgAcABvAG4AZQBuAHQAPgBBAFEAQQBCADwALwBFAHgAcABvAG4AZQBuAHQAPgANAAoAIAAgADwATQBvAGQAdQBsAHUAcwA+AHcAdgBEAHIAMgB3AHIAKwBTAGUAbABUAEgAaQBHAE8ASwBVAE0AOQBZAEEAeQBnAGgAUgAzAGQAdQBjAE0AaAArAHYATABJAGoAbQBXAHAAVABqAHMASABMADgAVwBFAFEANABKAHMAQgBwAG0AVwBqAGkAVQAyAHcAdQAxAG0ARQBIAG0AcQBkAEQANwB4AFMAVAB2AEsAcABYAHkAQwBoAEgAMgB1AEgARABPADgAagBWAG0ARQBVAGgANwBZAEgAaAB3AHQASwBMAEsAVQBtAGQAYwBTAEsAdgBEAHcAdwBGADMAYgAzAG0AZwBvAEEAQgBxAEkAZwBDAEUANQBoADAAaQArAHMAagBvAGYAcQB6AHMASQAvAE4ANQBKAHkAbAB6AEkATAA0AFQAbwA5AHoAMgB5ADEAagArADIAcgBmAFIAbABkAEEATgBxAHMAZAAwAD0APAAvAE0AbwBkAHUAbAB1AHMAPgANAAoAPAAvAFIAUwBBAFAAYQByAGEAbQBlAHQAZQByAHMAPgA="
    ''' <summary>
    ''' Both a missing support folder and a missing PrinterDCA.pfb fall back to defaults without
    ''' trying to read anything.
    ''' </summary>
    Private Shared Sub LoadXML()
        Dim path As String = AppPaths.GetBaseInstallDir() + "\support\PrinterDCA.pfb"
        Try


            If System.IO.Directory.Exists(AppPaths.GetBaseInstallDir() + "\support") Then
                If Not System.IO.File.Exists(path) Then
                    SetDefaults()
                    Exit Sub
                End If
            Else
                SetDefaults()
                Exit Sub
            End If
            Dim stream As New StreamReader(path)
            Dim params As Utilities.SignedDataHelper.RsaKeyPair
            params.PublicParameters = Utilities.SignedDataHelper.DeserializeKey(keypub)
            ' VerifyAndExtract is given the whole file text and the public key and asked for a
            ' DCABranding. On success its result becomes the shared instance. Any exception it
            ' throws is caught below and leads to defaults.
            instance = DirectCast(New Utilities.SignedDataHelper().VerifyAndExtract(stream.ReadToEnd(), params.PublicParameters, GetType(DCABranding)), DCABranding)
        Catch ex As Exception
            SetDefaults()
        End Try
    End Sub

    ''' <summary>
    ''' Values are assigned through the public properties, so each picture setter also fills its
    ''' base64 string. That keeps the default instance complete enough to serialize.
    ''' </summary>
    Private Shared Sub SetDefaults()
        Dim inst As DCABranding = instance
        inst.CorporateAcronym = "DalmeBex Inc."
        inst.DCAName = "Printer DCA"
        inst.LegalCorporateName = "DalmeBex Inc."
        inst.ShortCorporateName = "DalmeBex Inc."
        inst.MainIcon = ResourceLoader.getIcon("toolbox.ico")
        inst.SplashLogo = ResourceLoader.getImage("dcasplash.png")
        inst.WizardLogo = ResourceLoader.getImage("wizLogo.jpg")
    End Sub
End Class
End Namespace
