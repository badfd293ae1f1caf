' Stand-in for TXTextControl.Image (TX Text Control): a picture to be placed in a TextControl's document
' (TextControl.Images.Add).
Public Class Image

    Public Sub New(Imagem As System.Drawing.Image)
        Me.Imagem = Imagem
    End Sub

    Public ReadOnly Property Imagem As System.Drawing.Image

    ''' <summary>The picture as a WPF image source.</summary>
    Friend Function Fonte() As Imaging.BitmapSource
        Using Memoria As New IO.MemoryStream()
            Imagem.Save(Memoria, System.Drawing.Imaging.ImageFormat.Png)
            Memoria.Position = 0
            Dim Bitmap As New Imaging.BitmapImage()
            Bitmap.BeginInit()
            Bitmap.CacheOption = Imaging.BitmapCacheOption.OnLoad
            Bitmap.StreamSource = Memoria
            Bitmap.EndInit()
            Bitmap.Freeze()
            Return Bitmap
        End Using
    End Function

End Class
