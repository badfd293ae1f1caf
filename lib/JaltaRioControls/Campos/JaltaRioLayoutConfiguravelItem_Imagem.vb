Imports System.IO
Imports System.Windows.Media.Imaging

''' <summary>Uma imagem posta no layout de impressão; Imagem_String é a imagem em Base64, como o layout a grava.</summary>
Public Class JaltaRioLayoutConfiguravelItem_Imagem
    Inherits JaltaRioLayoutConfiguravelItem

    Private _Imagem_String As String

    Public Sub New(Imagem_String As String)
        Me.Imagem_String = Imagem_String
        HorizontalContentAlignment = HorizontalAlignment.Stretch
        VerticalContentAlignment = VerticalAlignment.Stretch
    End Sub

    Public Property Imagem_String As String
        Get
            Return _Imagem_String
        End Get
        Set(value As String)
            _Imagem_String = value
            Content = New Image With {.Source = Ler_Imagem(value), .Stretch = Stretch.Fill}
        End Set
    End Property

    Private Shared Function Ler_Imagem(Base64 As String) As ImageSource
        If String.IsNullOrEmpty(Base64) Then Return Nothing
        Try
            Dim Figura As New BitmapImage
            Figura.BeginInit()
            Figura.CacheOption = BitmapCacheOption.OnLoad
            Figura.StreamSource = New MemoryStream(Convert.FromBase64String(Base64))
            Figura.EndInit()
            Return Figura
        Catch ex As FormatException
            Return Nothing
        End Try
    End Function

    Public Overrides Function Copiar() As JaltaRioLayoutConfiguravelItem
        Dim Copia As New JaltaRioLayoutConfiguravelItem_Imagem(Imagem_String)
        Dim Figura As Object = Copia.Content
        Copiar_Para(Copia)
        Copia.Content = Figura
        Return Copia
    End Function

End Class
