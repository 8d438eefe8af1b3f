' Stand-in for the outside TGA loader that Form1 imports as IconExtract.Paloma: it hands the
' decoding to the NuGet package Pfim and copies the pixels into a Bitmap.
Namespace IconExtract.Paloma
Public Class TargaImage

    ''' <summary>
    ''' Loads a 24-bit or 32-bit TGA file, uncompressed or RLE. Pfim already hands the rows top
    ''' first, whatever the origin in the file's header, so they are copied as they are.
    ''' </summary>
    Public Shared Function LoadTargaImage(path As String) As Bitmap
        Using tga As Pfim.IImage = Pfim.Pfim.FromFile(path)
            Dim format As Imaging.PixelFormat
            Select Case tga.Format
                Case Pfim.ImageFormat.Rgba32
                    format = Imaging.PixelFormat.Format32bppArgb
                Case Pfim.ImageFormat.Rgb24
                    format = Imaging.PixelFormat.Format24bppRgb
                Case Else
                    Throw New NotSupportedException("Unsupported TGA image " & path)
            End Select
            Dim bmp As New Bitmap(tga.Width, tga.Height, format)
            Dim bmd As Imaging.BitmapData = bmp.LockBits(New Rectangle(0, 0, tga.Width, tga.Height), Imaging.ImageLockMode.WriteOnly, format)
            ' Each row is copied alone, since the Bitmap pads its rows to 4 bytes and Pfim may not.
            For y = 0 To tga.Height - 1
                Runtime.InteropServices.Marshal.Copy(tga.Data, y * tga.Stride, bmd.Scan0 + y * bmd.Stride, tga.Width * tga.BitsPerPixel \ 8)
            Next
            bmp.UnlockBits(bmd)
            Return bmp
        End Using
    End Function

End Class
End Namespace
