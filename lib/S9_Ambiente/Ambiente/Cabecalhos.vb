Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Media

Partial Public Module Ambiente

    ''' <summary>
    ''' Estilos do cabeçalho das telas de cadastro, lidos por x:Static (Ambiente+Cabecalhos.X): a borda
    ''' redonda que envolve o ícone de ajuda do cabeçalho (Borda_Icone) e o ícone em si, um texto
    ''' clicável com a dica no Tag (Fonte_Icone). Cores dos recursos de S9_Recursos (Cor_Fonte #333333,
    ''' Cor_Sec_Titulo #607D8B).
    ''' </summary>
    Public Class Cabecalhos

        Public Shared ReadOnly Property Borda_Icone As Style = Criar_Borda_Icone()

        Public Shared ReadOnly Property Fonte_Icone As Style = Criar_Fonte_Icone()

        Private Shared Function Criar_Borda_Icone() As Style
            Dim Estilo As New Style(GetType(Border))
            Estilo.Setters.Add(New Setter(Border.WidthProperty, 30.0))
            Estilo.Setters.Add(New Setter(Border.HeightProperty, 30.0))
            Estilo.Setters.Add(New Setter(Border.CornerRadiusProperty, New CornerRadius(15)))
            Estilo.Setters.Add(New Setter(Border.BorderThicknessProperty, New Thickness(1)))
            Estilo.Setters.Add(New Setter(Border.BorderBrushProperty, Congelado(Color.FromRgb(&H60, &H7D, &H8B))))
            Estilo.Setters.Add(New Setter(Border.MarginProperty, New Thickness(0, 8, 8, 0)))
            Estilo.Setters.Add(New Setter(Border.VerticalAlignmentProperty, VerticalAlignment.Center))
            Estilo.Seal()
            Return Estilo
        End Function

        Private Shared Function Criar_Fonte_Icone() As Style
            Dim Estilo As New Style(GetType(ContentControl))
            Estilo.Setters.Add(New Setter(Control.FontSizeProperty, 16.0))
            Estilo.Setters.Add(New Setter(Control.FontWeightProperty, FontWeights.SemiBold))
            Estilo.Setters.Add(New Setter(Control.ForegroundProperty, Congelado(Color.FromRgb(&H33, &H33, &H33))))
            Estilo.Setters.Add(New Setter(Control.HorizontalAlignmentProperty, HorizontalAlignment.Center))
            Estilo.Setters.Add(New Setter(Control.VerticalAlignmentProperty, VerticalAlignment.Center))
            Estilo.Setters.Add(New Setter(FrameworkElement.CursorProperty, Cursors.Hand))
            Estilo.Setters.Add(New Setter(FrameworkElement.ToolTipProperty, New Binding("Tag") With {.RelativeSource = RelativeSource.Self}))
            Estilo.Seal()
            Return Estilo
        End Function

        Private Shared Function Congelado(Cor As Color) As Brush
            Dim Pincel As New SolidColorBrush(Cor)
            Pincel.Freeze()
            Return Pincel
        End Function

    End Class

End Module
