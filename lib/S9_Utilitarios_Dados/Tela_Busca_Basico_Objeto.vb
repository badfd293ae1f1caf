Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

''' <summary>
''' The basic search panel over rows already in memory (Lista) instead of a table: the typed text
''' keeps the rows whose listed fields contain it; the rows chosen go to Selecionou_Entidade.
''' </summary>
Public Class Tela_Busca_Basico_Objeto(Of T As Class)
    Inherits Tela_Busca_Basicos

    Public Event Selecionou_Entidade(Entidades_Selecionadas As List(Of T))

    Private ReadOnly _Lista As List(Of T)
    Private ReadOnly _Campos As String()
    Private ReadOnly _Controle_Foco As UIElement
    Private ReadOnly _Controle_Retorno As UIElement
    Private _Fechando As Boolean

    Public Sub New(Tela_Raiz As Panel, Tela_Em_Si As UIElement, Titulo As String, Lista As IEnumerable(Of T), Campos As String(),
                   Optional Colunas_Visiveis As String() = Nothing,
                   Optional Controle_Foco As UIElement = Nothing,
                   Optional Controle_Retorno As UIElement = Nothing,
                   Optional Selecao_Multipla As Boolean = False)
        _Lista = If(Lista, Enumerable.Empty(Of T)()).ToList()
        _Campos = If(Campos, {})
        _Controle_Foco = Controle_Foco
        _Controle_Retorno = If(Controle_Retorno, Controle_Foco)

        Dim Grade As New Grid With {.Background = Media.Brushes.White}
        For i = 0 To 3
            Grade.RowDefinitions.Add(New RowDefinition With {.Height = If(i = 2, New GridLength(1, GridUnitType.Star), GridLength.Auto)})
        Next
        Botoes_Cabecalho.Titulo = Titulo
        Botoes_Cabecalho.Mostra_Acoplar_Desacoplar = False
        Botoes_Cabecalho.Mostra_Minimizar = False
        Botoes_Cabecalho.Mostra_Maximizar_Restaurar = False
        AddHandler Botoes_Cabecalho.Antes_Fechar, Sub(s, e)
                                                      e.Cancelar = True
                                                      Cancelar()
                                                  End Sub
        Grade.Children.Add(Botoes_Cabecalho)

        Texto_Busca.Margin = New Thickness(5)
        AddHandler Texto_Busca.TextChanged, Sub() Pesquisar()
        Grid.SetRow(Texto_Busca, 1)
        Grade.Children.Add(Texto_Busca)

        Lista_Cadastrados.AutoGenerateColumns = False
        Lista_Cadastrados.IsReadOnly = True
        Lista_Cadastrados.Margin = New Thickness(5)
        Lista_Cadastrados.SelectionMode = If(Selecao_Multipla, DataGridSelectionMode.Extended, DataGridSelectionMode.Single)
        Dim Titulos = If(Colunas_Visiveis, _Campos)
        For i = 0 To Math.Min(Titulos.Length, _Campos.Length) - 1
            Lista_Cadastrados.Columns.Add(New DataGridTextColumn With {.Header = Titulos(i), .Binding = New Data.Binding(_Campos(i))})
        Next
        AddHandler Lista_Cadastrados.MouseDoubleClick, Sub() Selecionar()
        AddHandler Lista_Cadastrados.PreviewKeyDown, Sub(s, e)
                                                         If e.Key = Key.Enter Then
                                                             Selecionar()
                                                             e.Handled = True
                                                         End If
                                                     End Sub
        Grid.SetRow(Lista_Cadastrados, 2)
        Grade.Children.Add(Lista_Cadastrados)

        Dim Botoes As New StackPanel With {.Orientation = Orientation.Horizontal, .HorizontalAlignment = HorizontalAlignment.Right, .Margin = New Thickness(5)}
        B_Selecionar.Content = "Selecionar"
        B_Cancelar.Content = "Cancelar"
        B_Cancelar.Margin = New Thickness(5, 0, 0, 0)
        AddHandler B_Selecionar.Click, Sub() Selecionar()
        AddHandler B_Cancelar.Click, Sub() Cancelar()
        Botoes.Children.Add(B_Selecionar)
        Botoes.Children.Add(B_Cancelar)
        Grid.SetRow(Botoes, 3)
        Grade.Children.Add(Botoes)

        Content = New Border With {.Child = Grade, .BorderThickness = New Thickness(1), .BorderBrush = Media.Brushes.Gray}
        Padding = New Thickness(30, 25, 30, 25)
        AddHandler PreviewKeyDown, Sub(s, e)
                                       If e.Key = Key.Escape Then
                                           Cancelar()
                                           e.Handled = True
                                       End If
                                   End Sub

        Pesquisar()
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Me, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Texto_Busca)
    End Sub

    ''' <summary>The rows of the list with a listed field containing the typed text (all when empty).</summary>
    Public Overrides Sub Pesquisar()
        Dim Texto = If(Texto_Busca.Text, "").Trim()
        Lista_Cadastrados.ItemsSource = _Lista.Where(Function(L) Texto = "" OrElse
                                                        _Campos.Any(Function(C) Convert.ToString(Ler_Valor(L, C)).IndexOf(Texto, StringComparison.OrdinalIgnoreCase) >= 0)).ToList()
        If Lista_Cadastrados.Items.Count > 0 Then Lista_Cadastrados.SelectedIndex = 0
        B_Selecionar.IsEnabled = Lista_Cadastrados.Items.Count > 0
    End Sub

    Public Overrides Sub Selecionar()
        If Not B_Selecionar.IsEnabled OrElse Lista_Cadastrados.SelectedItems.Count = 0 Then Exit Sub
        Fechar(Lista_Cadastrados.SelectedItems.Cast(Of T)().ToList())
    End Sub

    Public Overrides Sub Cancelar()
        Fechar(Nothing)
    End Sub

    Private Sub Fechar(Selecionados As List(Of T))
        If _Fechando Then Exit Sub
        _Fechando = True
        Dim Foco As UIElement = If(Selecionados Is Nothing, _Controle_Retorno, _Controle_Foco)
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 250, 0, True,
                                                 Sub()
                                                     If Selecionados IsNot Nothing Then
                                                         RaiseEvent Selecionou_Entidade(Selecionados)
                                                     Else
                                                         Avisar_Fechou_Janela()
                                                     End If
                                                     If Foco IsNot Nothing Then Foco.Focus()
                                                 End Sub)
    End Sub

End Class
