Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' Lists the items (size and colour) of the grade product whose code is given, over Tela_Raiz;
''' the item chosen goes to Selecionou_Grade and the focus to Retorno_Foco. Closing without a
''' choice raises Fechou_Janela and focuses Retorno_Foco_Cancelamento.
''' </summary>
Public Class Tela_Busca_Produtos_Grade
    Inherits UserControl

    Public Event Selecionou_Grade(Grade_Selecionada As View_Prod_Serv_Grade)
    Public Event Fechou_Janela()

    ''' <summary>The product and its items.</summary>
    Public Class Classe_Grade
        Public Property Produto_Pai As Prod_Serv
        Public Property Lista As New List(Of View_Prod_Serv_Grade)
    End Class

    Public _Controlador As New Classe_Grade

    Public ReadOnly Property Botoes_Cabecalho As New JaltaRioCabecalho
    Public ReadOnly Property Lista_Grades As New JaltaRioDataGrid
    Public ReadOnly Property B_Selecionar As New JaltaRioButton

    Private ReadOnly _Retorno_Foco As UIElement
    Private ReadOnly _Retorno_Foco_Cancelamento As UIElement
    Private _Fechando As Boolean

    Public Sub New(Tela_Raiz As Panel, Tela_Em_Si As UIElement, Retorno_Foco As UIElement, Codigo As String,
                   Optional Retorno_Foco_Cancelamento As UIElement = Nothing,
                   Optional Borda As Ambiente.Estilo_Borda_Fundo_Modulos = Ambiente.Estilo_Borda_Fundo_Modulos.Padrao)
        _Retorno_Foco = Retorno_Foco
        _Retorno_Foco_Cancelamento = If(Retorno_Foco_Cancelamento, Retorno_Foco)

        Carregar(Codigo)

        Dim Grade As New Grid With {.Background = Media.Brushes.White}
        Grade.RowDefinitions.Add(New RowDefinition With {.Height = GridLength.Auto})
        Grade.RowDefinitions.Add(New RowDefinition With {.Height = New GridLength(1, GridUnitType.Star)})
        Grade.RowDefinitions.Add(New RowDefinition With {.Height = GridLength.Auto})

        Botoes_Cabecalho.Titulo = "Grade - " & If(_Controlador.Produto_Pai Is Nothing, Codigo, _Controlador.Produto_Pai.Nome)
        Botoes_Cabecalho.Mostra_Acoplar_Desacoplar = False
        Botoes_Cabecalho.Mostra_Minimizar = False
        Botoes_Cabecalho.Mostra_Maximizar_Restaurar = False
        AddHandler Botoes_Cabecalho.Antes_Fechar, Sub(s, e)
                                                      e.Cancelar = True
                                                      Fechar(Nothing)
                                                  End Sub
        Grade.Children.Add(Botoes_Cabecalho)

        Lista_Grades.AutoGenerateColumns = False
        Lista_Grades.IsReadOnly = True
        Lista_Grades.SelectionMode = DataGridSelectionMode.Single
        Lista_Grades.Margin = New Thickness(5)
        Lista_Grades.Columns.Add(New DataGridTextColumn With {.Header = "Código", .Binding = New Data.Binding("Codigo")})
        Lista_Grades.Columns.Add(New DataGridTextColumn With {.Header = "Tamanho", .Binding = New Data.Binding("Nome_Tamanho")})
        Lista_Grades.Columns.Add(New DataGridTextColumn With {.Header = "Cor", .Binding = New Data.Binding("Nome_Cor"), .Width = New DataGridLength(1, DataGridLengthUnitType.Star)})
        Lista_Grades.ItemsSource = _Controlador.Lista
        If _Controlador.Lista.Count > 0 Then Lista_Grades.SelectedIndex = 0
        AddHandler Lista_Grades.MouseDoubleClick, Sub() Selecionar()
        AddHandler Lista_Grades.PreviewKeyDown, Sub(s, e)
                                                    If e.Key = Key.Enter Then
                                                        Selecionar()
                                                        e.Handled = True
                                                    End If
                                                End Sub
        Grid.SetRow(Lista_Grades, 1)
        Grade.Children.Add(Lista_Grades)

        B_Selecionar.Content = "Selecionar"
        B_Selecionar.HorizontalAlignment = HorizontalAlignment.Right
        B_Selecionar.Margin = New Thickness(5)
        B_Selecionar.IsEnabled = _Controlador.Lista.Count > 0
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

        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Me, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Lista_Grades)
    End Sub

    ''' <summary>Reads the product of the code (its own code, or one of its items' codes) and its items.</summary>
    Private Sub Carregar(Codigo As String)
        Dim Limpo = Funcoes_Util_Dados.Limpa_Codigo_Produto(Codigo)
        Try
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Produto = Contexto.Set(Of Prod_Serv)().AsNoTracking().FirstOrDefault(Function(P) P.Codigo = Limpo)
                If Produto Is Nothing Then
                    Dim Item = Contexto.Set(Of View_Prod_Serv_Grade)().AsNoTracking().FirstOrDefault(Function(G) G.Codigo = Limpo)
                    If Item IsNot Nothing Then
                        Dim Ordem_Produto = If(Item.Ordem_Prod_Serv, 0)
                        Produto = Contexto.Set(Of Prod_Serv)().AsNoTracking().FirstOrDefault(Function(P) P.Ordem = Ordem_Produto)
                    End If
                End If
                _Controlador.Produto_Pai = Produto
                If Produto IsNot Nothing Then
                    Dim Ordem As Integer? = Produto.Ordem
                    _Controlador.Lista = Contexto.Set(Of View_Prod_Serv_Grade)().AsNoTracking().
                        Where(Function(G) G.Ordem_Prod_Serv = Ordem).OrderBy(Function(G) G.Codigo_Tamanho).ThenBy(Function(G) G.Codigo_Cor).ToList()
                End If
            End Using
        Catch ex As Exception
            Trace.WriteLine("Grade não carregada: " & ex.Message)
        End Try
    End Sub

    Private Sub Selecionar()
        Dim Item = TryCast(Lista_Grades.SelectedItem, View_Prod_Serv_Grade)
        If Item Is Nothing Then Exit Sub
        Fechar(Item)
    End Sub

    Private Sub Fechar(Escolhida As View_Prod_Serv_Grade)
        If _Fechando Then Exit Sub
        _Fechando = True
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 250, 0, True,
                                                 Sub()
                                                     If Escolhida IsNot Nothing Then
                                                         RaiseEvent Selecionou_Grade(Escolhida)
                                                         If _Retorno_Foco IsNot Nothing Then _Retorno_Foco.Focus()
                                                     Else
                                                         RaiseEvent Fechou_Janela()
                                                         If _Retorno_Foco_Cancelamento IsNot Nothing Then _Retorno_Foco_Cancelamento.Focus()
                                                     End If
                                                 End Sub)
    End Sub

End Class
