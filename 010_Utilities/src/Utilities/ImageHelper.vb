Option Strict On
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Drawing.Drawing2D

Namespace Utilities
Public Class ImageHelper

#Region " Constructor "
  ''' <summary>
  ''' The class exposes only shared members, and the protected constructor blocks direct instances.
  ''' </summary>
  Protected Sub New()
  End Sub
#End Region

#Region " Public Implementations "
  Public Shared Function Resize(ByVal image As Image, _
                                ByVal maxWidth As Integer?, _
                                ByVal maxHeight As Integer?) As Image

    ' A very thin image can round to a zero side: 1000x1 with a maxWidth of 100 gives 100x0.
    ' Bitmap throws on a zero size, so each side is kept at one pixel or more.
    Dim newSize As Size = ImageHelper.ComputeFitSize( _
      image.Width, image.Height, _
      maxWidth, _
      maxHeight _
    )
    newSize = New Size(Math.Max(1, newSize.Width), Math.Max(1, newSize.Height))

    Dim desiredPixelFormat As PixelFormat = image.PixelFormat
    Select Case image.PixelFormat
      Case PixelFormat.Format1bppIndexed
        desiredPixelFormat = PixelFormat.Format16bppArgb1555
      Case PixelFormat.Format4bppIndexed
        desiredPixelFormat = PixelFormat.Format32bppArgb
      Case PixelFormat.Format8bppIndexed
        desiredPixelFormat = PixelFormat.Format32bppArgb
      Case PixelFormat.Indexed
        desiredPixelFormat = PixelFormat.Format32bppArgb
    End Select

    ' The new Bitmap starts transparent. The source image is not disposed here, and the caller
    ' owns both images.
    Dim newImage As New Bitmap(newSize.Width, newSize.Height)
    Using imageGraphics As Graphics = Graphics.FromImage(newImage)

      ' Transparent areas of GIF sources come out white, while other formats keep their
      ' transparency.
      If image.RawFormat.Equals(ImageFormat.Gif) Then
        imageGraphics.Clear(Color.White)
      End If

      imageGraphics.CompositingQuality = CompositingQuality.HighQuality
      imageGraphics.SmoothingMode = SmoothingMode.HighQuality
      imageGraphics.InterpolationMode = InterpolationMode.HighQualityBicubic
      imageGraphics.DrawImage(image, New Rectangle(0, 0, newSize.Width, newSize.Height))
    End Using

    Return newImage

  End Function

  ''' <summary>
  ''' Within the limits specified by the maxWidth and maxHeight values, keeping the width/height
  '''  ratios proportional, computes the size that an element is scaled down to.
  ''' </summary>
  ''' <param name="originalWidth">The original width of an element to be resized in pixels.</param>
  ''' <param name="originalHeight">The original height of an element to be resized in pixels.</param>
  ''' <param name="maxWidth">The maxWidth that is permitted.</param>
  ''' <param name="maxHeight">The maxHeight that is permitted.</param>
  ''' <returns>Size containing the resulting width and height.</returns>
  ''' <remarks></remarks>
  Public Shared Function ComputeFitSize(ByVal originalWidth As Integer, _
                                        ByVal originalHeight As Integer, _
                                        ByVal maxWidth As Integer?, _
                                        ByVal maxHeight As Integer?) As Size

    ' Never enlarges, and a Nothing limit leaves that side unbounded. The height pass works on the
    ' width pass's result: 800x600 with limits 400x200 becomes 400x300, then 267x200.
    Dim newWidth As Integer = originalWidth
    Dim newHeight As Integer = originalHeight

    ' First scale to the maxWidth
    If maxWidth.HasValue Then
      If newWidth > maxWidth.Value Then
        ' Height must be scaled before newWidth is overwritten, because the ratio uses the old
        ' width. The same order applies in the height pass.
        newHeight = CInt(newHeight * (CDbl(maxWidth.Value) / CDbl(newWidth)))
        newWidth = CInt(newWidth * (CDbl(maxWidth.Value) / CDbl(newWidth)))
      End If
    End If

    ' Then scale to the maxHeight.
    If maxHeight.HasValue Then
      If newHeight > maxHeight.Value Then
        newWidth = CInt(newWidth * (CDbl(maxHeight.Value) / CDbl(newHeight)))
        newHeight = CInt(newHeight * (CDbl(maxHeight.Value) / CDbl(newHeight)))
      End If
    End If

    ' Create and return a new size.
    Dim newSize As New Size(newWidth, newHeight)
    Return newSize
  End Function

  Public Shared Function GetExtension(ByVal image As Image) As String
    ' These three helpers must branch the same way: TIFF is treated as JPEG and every other format
    ' as PNG.
    If image.RawFormat.Equals(ImageFormat.Gif) Then
      Return EmbeddedResources.ReadLengthPrefixedString(8230)
    ElseIf image.RawFormat.Equals(ImageFormat.Jpeg) OrElse image.RawFormat.Equals(ImageFormat.Tiff) Then
      Return EmbeddedResources.ReadLengthPrefixedString(8249)
    Else
      Return EmbeddedResources.ReadLengthPrefixedString(8270)
    End If
  End Function

  Public Shared Function GetImageFormat(ByVal image As Image) As ImageFormat
    If image.RawFormat.Equals(ImageFormat.Gif) Then
      Return ImageFormat.Gif
    ElseIf image.RawFormat.Equals(ImageFormat.Jpeg) OrElse image.RawFormat.Equals(ImageFormat.Tiff) Then
      Return ImageFormat.Jpeg
    Else
      Return ImageFormat.Png
    End If
  End Function

  Public Shared Function GetMimeType(ByVal image As Image) As String
    If image.RawFormat.Equals(ImageFormat.Gif) Then
      Return EmbeddedResources.ReadLengthPrefixedString(8289)
    ElseIf image.RawFormat.Equals(ImageFormat.Jpeg) OrElse image.RawFormat.Equals(ImageFormat.Tiff) Then
      Return EmbeddedResources.ReadLengthPrefixedString(8296)
    Else
      Return EmbeddedResources.ReadLengthPrefixedString(8303)
    End If
  End Function

  Public Shared Function Load(ByVal file As String) As Image
    ' Any failure, including a Nothing path, a missing file or a bad download, returns Nothing.
    Try
      If file.StartsWith(EmbeddedResources.ReadLengthPrefixedString(8310)) Then
        Dim webc As New System.Net.WebClient()
        ' The whole response is held in memory.
        Dim ms As New System.IO.MemoryStream(webc.DownloadData(file))
        ' GDI+ needs the stream to stay open for the image's lifetime, so ms is not disposed here.
        Return Drawing.Image.FromStream(ms)
      Else
        ' FromFile keeps the file locked until the returned image is disposed.
        Return Drawing.Image.FromFile(file)
      End If
    Catch : Return Nothing
    End Try
  End Function
#End Region

End Class
End Namespace
