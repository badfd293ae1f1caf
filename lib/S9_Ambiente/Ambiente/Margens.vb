Imports System.Windows
Imports System.Windows.Controls

Partial Public Module Ambiente

    ''' <summary>
    ''' Estilos de espaçamento dos botões das telas, lidos por x:Static (Ambiente+Margens.X):
    ''' Botao_1_Comprido é o botão comprido de uma linha (largura mínima, margem e preenchimento
    ''' padrão).
    ''' </summary>
    Public Class Margens

        Public Shared ReadOnly Property Botao_1_Comprido As Style = Criar_Botao_1_Comprido()

        Private Shared Function Criar_Botao_1_Comprido() As Style
            Dim Estilo As New Style(GetType(Button))
            Estilo.Setters.Add(New Setter(FrameworkElement.MinWidthProperty, 150.0))
            Estilo.Setters.Add(New Setter(FrameworkElement.HeightProperty, 30.0))
            Estilo.Setters.Add(New Setter(FrameworkElement.MarginProperty, New Thickness(0, 3, 0, 3)))
            Estilo.Setters.Add(New Setter(Control.PaddingProperty, New Thickness(10, 0, 10, 0)))
            Estilo.Seal()
            Return Estilo
        End Function

    End Class

End Module
