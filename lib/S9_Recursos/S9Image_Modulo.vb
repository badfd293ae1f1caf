Imports System.Windows.Media.Imaging

''' <summary>
''' Ícone do módulo (Financeiro, Movimento, Cadastro ...) indicado pelo nome do estilo de borda/fundo
''' do módulo, lido de S9_Recursos/Imagens/Modulos/&lt;nome&gt;.png.
''' </summary>
Public Class S9Image_Modulo
    Inherits Image

    Public Shared ReadOnly Estilo_Borda_Fundo_ModulosProperty As DependencyProperty =
        DependencyProperty.Register("Estilo_Borda_Fundo_Modulos", GetType(Object), GetType(S9Image_Modulo),
                                    New PropertyMetadata(Nothing, AddressOf Alterou_Modulo))

    Public Property Estilo_Borda_Fundo_Modulos As Object
        Get
            Return GetValue(Estilo_Borda_Fundo_ModulosProperty)
        End Get
        Set(value As Object)
            SetValue(Estilo_Borda_Fundo_ModulosProperty, value)
        End Set
    End Property

    Public Sub New()
        Width = 24
        Height = 24
        Stretch = Stretch.Uniform
    End Sub

    Private Shared Sub Alterou_Modulo(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Imagem = DirectCast(d, S9Image_Modulo)
        Imagem.Source = Icone_Modulo(If(e.NewValue Is Nothing, "", e.NewValue.ToString()))
    End Sub

    ''' <summary>A imagem do módulo, ou Nothing quando o módulo não tem ícone.</summary>
    Public Shared Function Icone_Modulo(Nome_Modulo As String) As ImageSource
        If String.IsNullOrEmpty(Nome_Modulo) Then Return Nothing
        Try
            Dim Imagem As New BitmapImage()
            Imagem.BeginInit()
            Imagem.UriSource = New Uri("pack://application:,,,/S9_Recursos;component/Imagens/Modulos/" & Nome_Modulo & ".png")
            Imagem.CacheOption = BitmapCacheOption.OnLoad
            Imagem.EndInit()
            Imagem.Freeze()
            Return Imagem
        Catch ex As IO.IOException
            Return Nothing
        End Try
    End Function

End Class
