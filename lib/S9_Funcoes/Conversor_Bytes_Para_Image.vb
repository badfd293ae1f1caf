Imports System.Globalization
Imports System.IO
Imports System.Windows.Data
Imports System.Windows.Markup
Imports System.Windows.Media.Imaging

''' <summary>Shows a picture kept in the database (bytes, or the text form the photo fields use) as an image.</summary>
Public Class Conversor_Bytes_Para_Image
    Inherits MarkupExtension
    Implements IValueConverter

    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        Return Me
    End Function

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim Bytes As Byte() = TryCast(value, Byte())
        If Bytes Is Nothing AndAlso TypeOf value Is String AndAlso CStr(value) <> "" Then
            Try
                Bytes = System.Convert.FromBase64String(CStr(value))
            Catch ex As FormatException
                Return Nothing
            End Try
        End If
        If Bytes Is Nothing OrElse Bytes.Length = 0 Then Return Nothing
        Try
            Dim Imagem As New BitmapImage
            Using Fluxo As New MemoryStream(Bytes)
                Imagem.BeginInit()
                Imagem.CacheOption = BitmapCacheOption.OnLoad
                Imagem.StreamSource = Fluxo
                Imagem.EndInit()
            End Using
            Imagem.Freeze()
            Return Imagem
        Catch ex As Exception When TypeOf ex Is NotSupportedException OrElse TypeOf ex Is FileFormatException
            Return Nothing
        End Try
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function
End Class
