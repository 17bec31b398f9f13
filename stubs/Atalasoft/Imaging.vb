' Stand-in for the imaging SDK's Atalasoft.Imaging, which no package registry serves. It keeps the
' members the marriage license image step calls and does their work with System.Drawing: the
' image source reads each page of a (multi-page) TIFF in turn, and an image is saved as a
' single-page TIFF file. Files are read through streams, since Image.FromFile does not take the
' program's backslash paths under Mono.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO

Namespace Global.Atalasoft.Imaging

    ''' <summary>
    ''' The pages of one image file, acquired in order.
    ''' </summary>
    Public Class FileSystemImageSource
        Private ReadOnly mFile As System.Drawing.Image
        Private mNext As Integer

        Public Sub New(ByVal fileName As String, ByVal loadAll As Boolean)
            mFile = System.Drawing.Image.FromStream(New MemoryStream(File.ReadAllBytes(fileName)))
        End Sub

        Public Function HasMoreImages() As Boolean
            Return mNext < mFile.GetFrameCount(FrameDimension.Page)
        End Function

        Public Function AcquireNext() As AtalaImage
            mFile.SelectActiveFrame(FrameDimension.Page, mNext)
            mNext += 1
            Return New AtalaImage(New Bitmap(mFile))
        End Function

        Public Sub Release(ByVal image As AtalaImage)
            image.Page.Dispose()
        End Sub
    End Class

    Public Class AtalaImage
        Friend ReadOnly Page As Bitmap

        Friend Sub New(ByVal page As Bitmap)
            Me.Page = page
        End Sub

        Public Sub Save(ByVal fileName As String, ByVal encoder As Codec.TiffEncoder, ByVal progress As Object)
            Using stream As New FileStream(fileName, FileMode.Create)
                Page.Save(stream, ImageFormat.Tiff)
            End Using
        End Sub
    End Class

End Namespace

Namespace Global.Atalasoft.Imaging.Codec

    ''' <summary>
    ''' Compression schemes, numbered as TIFF's Compression tag numbers them.
    ''' </summary>
    Public Enum TiffCompression
        NoCompression = 1
        ModifiedHuffman = 2
        Group3Fax = 3
        Group4Fax = 4
        Lzw = 5
    End Enum

    ''' <summary>
    ''' System.Drawing writes the pages as it writes any TIFF, so the compression is not applied.
    ''' </summary>
    Public Class TiffEncoder
        Public Sub New(ByVal compression As TiffCompression)
        End Sub
    End Class

End Namespace
