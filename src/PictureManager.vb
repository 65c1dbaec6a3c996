' Loads images from files or byte arrays and recolours them. GetBitmap from a path copies the file
' image into a new 32bpp premultiplied ARGB bitmap and disposes the loaded one, GetBitmap from
' bytes caps the resolution at 96, and RemapColors replaces each pixel's colour while keeping its
' alpha.
Imports System.ComponentModel
Imports System.IO
Imports System.Drawing.Imaging

Friend Class PictureManager
    Public Shared BitmapConverter As System.ComponentModel.TypeConverter = System.ComponentModel.TypeDescriptor.GetConverter(GetType(Bitmap))

    Public Shared Function GetData(url As String) As Byte()
        ' A null or empty path yields an empty array without touching the file system.
        If String.IsNullOrEmpty(url) = True Then Return New Byte() {}

        Using fs = New FileStream(url, FileMode.Open, FileAccess.Read)
            ' The buffer is sized to the whole file; CInt throws when the length exceeds the
            ' Integer range.
            Dim bytes(CInt(fs.Length - 1)) As Byte

            fs.Read(bytes, 0, bytes.Length)

            Return bytes
        End Using
    End Function

    Public Shared Function GetBitmap(url As String) As Bitmap
        Dim bitmap As Bitmap
        Try
            Using tmpBm As Bitmap = New Bitmap(url)
                ' following block always adds a (opaque) alpha channel. We always use 32bppPArgb, even though original
                ' image may have had other pixel format. Other formats have issues with DrawRectPicture and others.
                bitmap = New Bitmap(tmpBm.Width, tmpBm.Height, PixelFormat.Format32bppPArgb)
                Using g As Graphics = Graphics.FromImage(bitmap)
                    g.DrawImage(tmpBm, New Rectangle(0, 0, tmpBm.Width, tmpBm.Height))
                End Using
                Return bitmap
            End Using
        Catch ex As Exception
            MsgBox("unable to load image: " + url)
            Application.Exit()
        End Try

        Return Nothing
    End Function

    Public Shared Function GetBitmap(imageData() As Byte) As Bitmap
        If imageData Is Nothing Then Return Nothing

        Dim bitmap As Bitmap = CType(BitmapConverter.ConvertFrom(imageData), Bitmap)

        ' Only the vertical resolution is checked but both axes are reset, so a 144 dpi image
        ' becomes 96 by 96 dpi.
        If CInt(bitmap.VerticalResolution) > 96 Then
            bitmap.SetResolution(96, 96)
        End If

        Return bitmap
    End Function

    Public Shared Function RemapColors(image As Bitmap, newColor As Color, inplace As Boolean, dispose As Boolean) As Bitmap
        Dim width As Integer = image.Width
        Dim height As Integer = image.Height
        Dim result As Bitmap

        If inplace = True Then
            result = image
        Else
            result = New Bitmap(width, height, PixelFormat.Format32bppPArgb)
        End If

        For x As Integer = 0 To width - 1
            For y As Integer = 0 To height - 1
                Dim argb As Integer = image.GetPixel(x, y).ToArgb()
                ' A zero ARGB pixel is fully transparent and stays so; when working in place it is
                ' left untouched.
                If argb = 0 Then
                    If inplace = False Then
                        result.SetPixel(x, y, Color.Transparent)
                    End If
                Else
                    ' The shift is arithmetic, so an alpha of 128 or more gives a negative value:
                    ' for ARGB &HFF102030 the shift gives -1, and adding 256 restores 255.
                    Dim alpha As Integer = argb >> 24
                    If alpha < 0 Then
                        alpha += 256
                    End If
                    result.SetPixel(x, y, Color.FromArgb(alpha, newColor))
                End If
            Next
        Next

        ' The source is disposed only after all its pixels have been read.
        If dispose Then
            image.Dispose()
        End If

        Return result
    End Function

End Class
