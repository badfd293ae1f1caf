Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRioControls

''' <summary>
''' The window over Tela_Raiz that lists the items of one product (the sizes and colours of a grade
''' product, the editions of an edition product) for one to be chosen: double click, Enter or
''' Selecionar choose the selected item (Selecionou) and focus Retorno_Foco; Escape or the header's
''' close end without a choice (Fechou_Janela) and focus Retorno_Foco_Cancelamento.
''' </summary>
Public MustInherit Class Tela_Busca_Produtos_Itens(Of T As Class)
    Inherits UserControl

    Public Event Fechou_Janela()

    Public ReadOnly Property Botoes_Cabecalho As New JaltaRioCabecalho
    Public ReadOnly Property Lista_Itens As New JaltaRioDataGrid
    Public ReadOnly Property B_Selecionar As New JaltaRioButton

    Private _Retorno_Foco As UIElement
    Private _Retorno_Foco_Cancelamento As UIElement
    Private _Fechando As Boolean

    ''' <summary>The chosen item, raised by the window of each kind of item.</summary>
    Protected MustOverride Sub Selecionou(Item As T)

    ''' <summary>Builds the window with the items in the given columns and shows it over Tela_Raiz.</summary>
    Protected Sub Exibir(Tela_Raiz As Panel, Tela_Em_Si As UIElement, Retorno_Foco As UIElement, Retorno_Foco_Cancelamento As UIElement,
                         Titulo As String, Itens As IList(Of T), ParamArray Colunas As DataGridColumn())
        _Retorno_Foco = Retorno_Foco
        _Retorno_Foco_Cancelamento = If(Retorno_Foco_Cancelamento, Retorno_Foco)

        Dim Grade As New Grid With {.Background = Media.Brushes.White}
        Grade.RowDefinitions.Add(New RowDefinition With {.Height = GridLength.Auto})
        Grade.RowDefinitions.Add(New RowDefinition With {.Height = New GridLength(1, GridUnitType.Star)})
        Grade.RowDefinitions.Add(New RowDefinition With {.Height = GridLength.Auto})

        Botoes_Cabecalho.Titulo = Titulo
        Botoes_Cabecalho.Mostra_Acoplar_Desacoplar = False
        Botoes_Cabecalho.Mostra_Minimizar = False
        Botoes_Cabecalho.Mostra_Maximizar_Restaurar = False
        AddHandler Botoes_Cabecalho.Antes_Fechar, Sub(s, e)
                                                      e.Cancelar = True
                                                      Fechar(Nothing)
                                                  End Sub
        Grade.Children.Add(Botoes_Cabecalho)

        Lista_Itens.AutoGenerateColumns = False
        Lista_Itens.IsReadOnly = True
        Lista_Itens.SelectionMode = DataGridSelectionMode.Single
        Lista_Itens.Margin = New Thickness(5)
        For Each Nova_Coluna In Colunas
            Lista_Itens.Columns.Add(Nova_Coluna)
        Next
        Lista_Itens.ItemsSource = Itens
        If Itens.Count > 0 Then Lista_Itens.SelectedIndex = 0
        AddHandler Lista_Itens.MouseDoubleClick, Sub() Selecionar()
        AddHandler Lista_Itens.PreviewKeyDown, Sub(s, e)
                                                   If e.Key = Key.Enter Then
                                                       Selecionar()
                                                       e.Handled = True
                                                   End If
                                               End Sub
        Grid.SetRow(Lista_Itens, 1)
        Grade.Children.Add(Lista_Itens)

        B_Selecionar.Content = "Selecionar"
        B_Selecionar.HorizontalAlignment = HorizontalAlignment.Right
        B_Selecionar.Margin = New Thickness(5)
        B_Selecionar.IsEnabled = Itens.Count > 0
        AddHandler B_Selecionar.Click, Sub() Selecionar()
        Grid.SetRow(B_Selecionar, 2)
        Grade.Children.Add(B_Selecionar)

        Content = New Border With {.Child = Grade, .BorderThickness = New Thickness(1), .BorderBrush = Media.Brushes.Gray}
        Padding = New Thickness(60, 40, 60, 40)
        AddHandler PreviewKeyDown, Sub(s, e)
                                       If e.Key = Key.Escape Then
                                           Fechar(Nothing)
                                           e.Handled = True
                                       End If
                                   End Sub

        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Me, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Lista_Itens)
    End Sub

    ''' <summary>A text column of the list.</summary>
    Protected Shared Function Coluna(Titulo As String, Campo As String, Optional Ocupa_Resto As Boolean = False) As DataGridColumn
        Dim Nova As New DataGridTextColumn With {.Header = Titulo, .Binding = New Data.Binding(Campo)}
        If Ocupa_Resto Then Nova.Width = New DataGridLength(1, DataGridLengthUnitType.Star)
        Return Nova
    End Function

    Private Sub Selecionar()
        Dim Item = TryCast(Lista_Itens.SelectedItem, T)
        If Item Is Nothing Then Exit Sub
        Fechar(Item)
    End Sub

    Private Sub Fechar(Escolhido As T)
        If _Fechando Then Exit Sub
        _Fechando = True
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 250, 0, True,
                                                 Sub()
                                                     If Escolhido IsNot Nothing Then
                                                         Selecionou(Escolhido)
                                                         If _Retorno_Foco IsNot Nothing Then _Retorno_Foco.Focus()
                                                     Else
                                                         RaiseEvent Fechou_Janela()
                                                         If _Retorno_Foco_Cancelamento IsNot Nothing Then _Retorno_Foco_Cancelamento.Focus()
                                                     End If
                                                 End Sub)
    End Sub

End Class
