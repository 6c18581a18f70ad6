Imports System.IO

''' <summary>
''' Makes the pictures that ExpList shows in its Thumbnail view.
''' </summary>
Public Class Thumbnail

    Public Const Size As Integer = 96

    ''' <summary>
    ''' For an image file that System.Drawing reads, a copy scaled to fit 96x96; Nothing for
    ''' anything else. The file is closed again before this returns.
    ''' </summary>
    Public Shared Function ExtractThumbNail(ByVal item As CShItem) As Image
        If item.IsFolder OrElse Not IsImageFile(item.Path) Then Return Nothing
        Try
            Using stream As New FileStream(item.Path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                Using picture As Image = Image.FromStream(stream)
                    Dim scale As Double = Math.Min(Size / picture.Width, Size / picture.Height)
                    Return New Bitmap(picture, Math.Max(1, CInt(picture.Width * scale)), Math.Max(1, CInt(picture.Height * scale)))
                End Using
            End Using
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Whether one of System.Drawing's decoders claims the file's extension.
    ''' </summary>
    Private Shared Function IsImageFile(ByVal path As String) As Boolean
        Dim extension As String = "*" & System.IO.Path.GetExtension(path).ToUpper
        For Each codec As Imaging.ImageCodecInfo In Imaging.ImageCodecInfo.GetImageDecoders()
            If Array.IndexOf(codec.FilenameExtension.ToUpper.Split(";"c), extension) >= 0 Then Return True
        Next
        Return False
    End Function

End Class
