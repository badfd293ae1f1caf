Imports System.Windows
Imports System.Windows.Controls

''' <summary>Tooltip of a button: what it does (Texto_Descricao) and its shortcut keys (Teclas_De_Atalho), e.g. "Confirmar  F2".</summary>
Public Class Dica_Tecla_De_Atalho
    Inherits UserControl

    Public Shared ReadOnly Texto_DescricaoProperty As DependencyProperty =
        DependencyProperty.Register("Texto_Descricao", GetType(String), GetType(Dica_Tecla_De_Atalho), New PropertyMetadata(""))

    Public Shared ReadOnly Teclas_De_AtalhoProperty As DependencyProperty =
        DependencyProperty.Register("Teclas_De_Atalho", GetType(String), GetType(Dica_Tecla_De_Atalho), New PropertyMetadata(""))

    Public Property Texto_Descricao As String
        Get
            Return CStr(GetValue(Texto_DescricaoProperty))
        End Get
        Set(value As String)
            SetValue(Texto_DescricaoProperty, value)
        End Set
    End Property

    Public Property Teclas_De_Atalho As String
        Get
            Return CStr(GetValue(Teclas_De_AtalhoProperty))
        End Get
        Set(value As String)
            SetValue(Teclas_De_AtalhoProperty, value)
        End Set
    End Property

    Public Sub New()
        Dim Descricao As New TextBlock
        Descricao.SetBinding(TextBlock.TextProperty, New Data.Binding("Texto_Descricao") With {.Source = Me})
        Dim Teclas As New TextBlock With {.FontWeight = FontWeights.Bold, .Margin = New Thickness(12, 0, 0, 0)}
        Teclas.SetBinding(TextBlock.TextProperty, New Data.Binding("Teclas_De_Atalho") With {.Source = Me})
        Dim Linha As New StackPanel With {.Orientation = Orientation.Horizontal}
        Linha.Children.Add(Descricao)
        Linha.Children.Add(Teclas)
        Content = Linha
    End Sub
End Class
