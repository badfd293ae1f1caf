Imports System.Windows
Imports System.Windows.Controls
Imports S9_Funcoes

''' <summary>
''' The choice of the columns a list shows: one box per column title (columns of the same title, as the found
''' list's and the user's list's, show or hide together), and a button that closes it.
''' </summary>
Public Class Selecao_Colunas
    Inherits UserControl

    ''' <summary>The columns offered.</summary>
    Public Class Configuracao
        Public ReadOnly Property Colunas As List(Of DataGridColumn)

        Public Sub New(Colunas As IEnumerable(Of DataGridColumn))
            Me.Colunas = Colunas.ToList()
        End Sub
    End Class

    Private ReadOnly _Colunas As List(Of DataGridColumn)

    Public Sub New(Colunas As IEnumerable(Of DataGridColumn))
        _Colunas = Colunas.ToList()
        Dim Painel As New StackPanel With {.Margin = New Thickness(12), .MinWidth = 220}
        Painel.Children.Add(New TextBlock With {.Text = "Colunas", .FontSize = 16, .Margin = New Thickness(0, 0, 0, 8)})
        For Each Grupo In _Colunas.Where(Function(C) C.Header IsNot Nothing AndAlso CStr(C.Header.ToString()) <> "").GroupBy(Function(C) C.Header.ToString())
            Dim Do_Grupo = Grupo.ToList()
            Dim Caixa As New CheckBox With {.Content = Grupo.Key, .IsChecked = Do_Grupo.Any(Function(C) C.Visibility = Visibility.Visible), .Margin = New Thickness(0, 2, 0, 2)}
            AddHandler Caixa.Checked, Sub() Do_Grupo.ForEach(Sub(C) C.Visibility = Visibility.Visible)
            AddHandler Caixa.Unchecked, Sub() Do_Grupo.ForEach(Sub(C) C.Visibility = Visibility.Collapsed)
            Painel.Children.Add(Caixa)
        Next
        Dim Fechar As New Button With {.Content = "Fechar", .Margin = New Thickness(0, 8, 0, 0), .HorizontalAlignment = HorizontalAlignment.Right}
        AddHandler Fechar.Click, Sub() Modulo_Animacoes.Ocultar_Tela(Me)
        Painel.Children.Add(Fechar)
        Content = New Border With {.Background = Media.Brushes.White, .HorizontalAlignment = HorizontalAlignment.Center,
                                   .VerticalAlignment = VerticalAlignment.Center, .Child = New ScrollViewer With {.Content = Painel, .VerticalScrollBarVisibility = ScrollBarVisibility.Auto}}
    End Sub

    ''' <summary>Shows the choice of the columns over Tela_Raiz.</summary>
    Public Shared Sub Exibir(Tela_Raiz As Grid, Tela_Em_Si As Grid, Colunas As IEnumerable(Of DataGridColumn))
        Modulo_Animacoes.Exibir_Tela(New Selecao_Colunas(Colunas), Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Sub

End Class
