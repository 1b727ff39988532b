Imports DalmeBex.DCA.GUI

Partial Class MainForm
    Inherits System.Windows.Forms.Form
    Implements IMainView

    Public Sub New()
        Try
            Dim args As List(Of String) = New List(Of String)(Environment.GetCommandLineArgs())
            If args IsNot Nothing Then
                Localizer.DebugMode = args.Contains("languagedebug")
            End If
        Catch ex As Exception
        End Try
        Localizer.LanguageFolder = AppPaths.GetDataDirectory() & "\Languages"
        If IO.File.Exists(Localizer.LanguageFolder) Then
            IO.File.Delete(Localizer.LanguageFolder)
        End If
        If Not IO.Directory.Exists(Localizer.LanguageFolder) Then
            IO.Directory.CreateDirectory(Localizer.LanguageFolder)
        End If
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (_components Is Nothing) Then
                    _components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    Private _collectionOne As Collection = New Collection
    Private _collectionTwo As Collection = New Collection
    Private _captionTexts As Collection = New Collection
    Private _collectionFour As Collection = New Collection
    Private _collectionFive As Collection = New Collection
    Private _images As GUIImages.ImageSet = GUIImages.Images
    Private _pushUser As String = ""
    Private _pushDomain As String = ""
    Private _pushPassword As String = ""
    Private Shared _hideProgress As Boolean = False
    Private Shared _log As AppLogger = New AppLogger("PrinterDCA", "_Default")

End Class
