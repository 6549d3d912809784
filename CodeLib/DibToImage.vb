Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' Turns a CF_DIB buffer (BITMAPINFOHEADER, colour table, pixels), as a drop or the clipboard gives
''' it, into an Image: a BITMAPFILEHEADER is put in front and the result is read as a .bmp file.
''' </summary>
Public Class DibToImage
    Public Shared Function WithStream(ByVal dib As IntPtr) As Image
        Dim headerSize As Integer = Marshal.ReadInt32(dib, 0)
        Dim width As Integer = Marshal.ReadInt32(dib, 4)
        Dim height As Integer = Math.Abs(Marshal.ReadInt32(dib, 8))
        Dim bitCount As Integer = Marshal.ReadInt16(dib, 14)
        Dim compression As Integer = Marshal.ReadInt32(dib, 16)
        Dim imageSize As Integer = Marshal.ReadInt32(dib, 20)
        Dim colorsUsed As Integer = Marshal.ReadInt32(dib, 32)

        ' Up to 8 bits per pixel a colour table follows the header; BI_BITFIELDS (3) adds three
        ' masks after a plain 40-byte header. Rows are padded to 4 bytes when no size is given.
        If colorsUsed = 0 AndAlso bitCount <= 8 Then colorsUsed = 1 << bitCount
        Dim bitsOffset As Integer = headerSize + colorsUsed * 4
        If compression = 3 AndAlso headerSize = 40 Then bitsOffset += 12
        If imageSize = 0 Then imageSize = ((width * bitCount + 31) \ 32) * 4 * height

        Dim dibLength As Integer = bitsOffset + imageSize
        Dim file(14 + dibLength - 1) As Byte
        file(0) = 66 ' "B"
        file(1) = 77 ' "M"
        BitConverter.GetBytes(file.Length).CopyTo(file, 2)
        BitConverter.GetBytes(14 + bitsOffset).CopyTo(file, 10)
        Marshal.Copy(dib, file, 14, dibLength)
        ' The stream stays with the image, which reads from it for its whole life.
        Return Image.FromStream(New MemoryStream(file))
    End Function
End Class
