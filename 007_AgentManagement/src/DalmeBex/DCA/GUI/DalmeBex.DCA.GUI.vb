Imports AgentManagement
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Reflection
Imports System.Resources

Namespace Global.DalmeBex.DCA.GUI

    ''' <summary>
    ''' Class for loading resources
    ''' </summary>
    Public Class ResourceLoader
        Private Shared _images As Dictionary(Of String, Image)
        Private Shared _icons As Dictionary(Of String, Icon)
        Private Shared _resources As Dictionary(Of String, String)

        ''' <summary>
        ''' Created on first use by GetInstance, so the dictionaries are only filled when a member
        ''' is first called.
        ''' </summary>
        Private Shared instance As ResourceLoader

        Private Sub New()
            LoadEmbeddedFiles()
        End Sub

        ''' <summary>
        ''' Returns a <c>Dictionary</c> of all nested icons
        ''' </summary>
        Public Shared ReadOnly Property ResourceIcons() As Dictionary(Of String, Icon)
            Get
                GetInstance()
                Return _icons
            End Get
        End Property

        ''' <summary>
        ''' Returns a <c>Icon</c> object referenced by filename in the compiled assembly
        ''' </summary>
        ''' <param name="iconName">name of the embedded icon file</param>
        Public Shared Function getIcon(ByVal iconName As String) As Icon
            GetInstance()
            ' The Dictionary indexer throws KeyNotFoundException if no embedded icon has this
            ' name.
            Return _icons("DalmeBex.DCA.GUI." & iconName)
        End Function

        ''' <summary>
        ''' Returns a <c>Dictionary</c> of all nested images
        ''' </summary>
        Public Shared ReadOnly Property ResourceImages() As Dictionary(Of String, Image)
            Get
                GetInstance()
                Return _images
            End Get
        End Property

        ''' <summary>
        ''' Returns a <c>Image</c> object referenced by filename in the compiled assembly
        ''' </summary>
        ''' <param name="imageName">name of the embedded image file</param>
        Public Shared Function getImage(ByVal imageName As String) As Image
            GetInstance()
            ' The Dictionary indexer throws KeyNotFoundException if no embedded image has this
            ' name.
            Return _images("DalmeBex.DCA.GUI." & imageName)
        End Function

        ''' <summary>
        ''' Returns a <c>string</c> filepath of a resource file
        ''' </summary>
        ''' <param name="fileName">name of the embedded resource file</param>
        Public Shared Function getResFile(ByVal fileName As String) As String
            GetInstance()
            Return _resources("DalmeBex.DCA.GUI." & fileName)
        End Function

        ''' <summary>
        ''' Returns a <c>Dictionary</c> of all nested resource files
        ''' </summary>
        Public Shared ReadOnly Property ResourceFiles() As Dictionary(Of String, String)
            Get
                GetInstance()
                Return _resources
            End Get
        End Property

        Private Sub LoadEmbeddedFiles()
            ' Each manifest name is unique, so Add below never meets a duplicate key.
            Dim resources() As String = Assembly.GetExecutingAssembly.GetManifestResourceNames()

            _images = New Dictionary(Of String, Image)
            _icons = New Dictionary(Of String, Icon)
            _resources = New Dictionary(Of String, String)

            For Each resource As String In resources
                ' Compiled .resx/.resources tables are skipped here; they are not standalone image
                ' or icon files.
                If Not resource.Contains(".resx") AndAlso Not resource.Contains(".resources") Then
                    If resource.Contains(".ico") Then
                        _icons.Add(resource, New Icon(Assembly.GetExecutingAssembly.GetManifestResourceStream(resource)))
                    Else
                        ' Every other embedded file must be a readable image. Otherwise the Bitmap
                        ' constructor throws and loading stops.
                        _images.Add(resource, New Bitmap(Assembly.GetExecutingAssembly.GetManifestResourceStream(resource)))
                    End If
                End If
            Next
        End Sub

        Private Shared Sub GetInstance()
            If instance Is Nothing Then
                instance = New ResourceLoader()
            End If
        End Sub

    End Class
End Namespace
