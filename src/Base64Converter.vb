' Converts images to base64 text and back. WPF bitmaps are re-encoded as JPEG or PNG, and
' System.Drawing images are saved in the caller's ImageFormat. In each case an encoder writes into
' a memory stream whose bytes become the base64 string. The reverse path decodes base64 into a
' BitmapImage.
Imports System.IO
Imports System.Drawing.Imaging
Imports System.Windows.Media.Imaging

Public Class Base64Converter
    Public Class imageConversion
        Public Function ConvertImageToBase64(bmp As BitmapImage, format As String)
            ' The match is exact and case-sensitive, so "jpeg" or any other value produces PNG
            ' output.
            If format = "JPEG" Then
                Using m As New MemoryStream
                    Dim je As New JpegBitmapEncoder()
                    je.Frames.Add(BitmapFrame.Create(bmp))
                    je.Save(m)
                    ' ToArray copies the whole buffer whatever the stream position, so the stream
                    ' needs no rewind after Save.
                    Dim imageBytes As Byte() = m.ToArray()

                    Return Convert.ToBase64String(imageBytes)
                End Using
            Else
                Using m As New MemoryStream
                    Dim je As New PngBitmapEncoder()
                    je.Frames.Add(BitmapFrame.Create(bmp))
                    je.Save(m)
                    Dim imageBytes As Byte() = m.ToArray()

                    Return Convert.ToBase64String(imageBytes)
                End Using
            End If

        End Function
        Public Function ConvertFileToBase64(realImage As System.Drawing.Image, format As ImageFormat) As String

            Using m As New MemoryStream

                realImage.Save(m, format)
                Dim imageBytes As Byte() = m.ToArray()

                Dim base64String As String = Convert.ToBase64String(imageBytes)
                Return base64String
            End Using
        End Function
        ''' <summary>
        ''' With no declared return type this returns Object, so callers receive the BitmapImage
        ''' untyped.
        ''' </summary>
        Public Function ConvertImageToBitmap(base64Image As String)
            ' Text that is not valid base64 throws a FormatException here, and nothing in this
            ' method catches it.
            Dim stream As Byte() = Convert.FromBase64String(base64Image)

            Dim bitmap As BitmapImage = New BitmapImage()
            bitmap.BeginInit()
            bitmap.StreamSource = New MemoryStream(stream)
            bitmap.EndInit()

            Return bitmap
        End Function
    End Class
    End Class
