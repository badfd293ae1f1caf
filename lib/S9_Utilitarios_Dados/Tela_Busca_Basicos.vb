Imports System.Linq.Expressions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The basic search panel: shown over Tela_Raiz (Tela_Em_Si is disabled meanwhile), it lists the
''' rows of table T that meet the filters and the typed text, and hands the chosen rows (as T2)
''' to Selecionou_Entidade (T2 names the table's base row type). Closing it without a choice raises Fechou_Janela only.
''' Coluna_Ordenar names the fields read and the order of the list; Colunas_Visiveis gives the
''' titles of the first of them shown as columns (or Colunas gives the columns themselves);
''' Campo_Texto is the field the typed text searches (empty: every field listed).
''' </summary>
Public Class Tela_Busca_Basicos(Of T As Class, T2 As Class)
    Inherits Tela_Busca_Basicos

    Public Event Selecionou_Entidade(Entidades_Selecionadas As List(Of T))
    Public Event Adiciona_Filtro(e As Tela_Busca_Basica_Adiciona_FiltroEventArgs(Of T))

    Private ReadOnly _Aviso As New TextBlock

    Private ReadOnly _Tela_Raiz As Panel
    Private ReadOnly _Tela_Em_Si As UIElement
    Private ReadOnly _Controle_Foco As UIElement
    Private ReadOnly _Controle_Retorno As UIElement
    Private ReadOnly _Expressao_Inicial As Linq.Expressions.Expression(Of Func(Of T, Boolean))
    Private ReadOnly _Det As Linq.Expressions.Expression(Of Func(Of T, Boolean))
    Private ReadOnly _Campos As String()
    Private ReadOnly _Campo_Texto As String
    Private ReadOnly _Filtro_Inteligente As Boolean
    Private ReadOnly _Modelo As S9DbContext.Modelo_Base
    Private _Fechando As Boolean

    ''' <summary>The most rows one search lists.</summary>
    Public Property Limite_Registros As Integer = 500

    Public Sub New(Tela_Raiz As Panel,
                   Tela_Em_Si As UIElement,
                   Tela_Descricao As String,
                   Optional Controle_Foco As UIElement = Nothing,
                   Optional controle_ref_tamanho As FrameworkElement = Nothing,
                   Optional Texto_Busca As String = "",
                   Optional Expressao_Inicial As Linq.Expressions.Expression(Of Func(Of T, Boolean)) = Nothing,
                   Optional Det As Linq.Expressions.Expression(Of Func(Of T, Boolean)) = Nothing,
                   Optional Coluna_Ordenar As String() = Nothing,
                   Optional Campo_Texto As String = "",
                   Optional Colunas_Visiveis As String() = Nothing,
                   Optional Larguras As Double() = Nothing,
                   Optional Margem As Thickness = Nothing,
                   Optional Controle_Retorno As UIElement = Nothing,
                   Optional Selecao_Multipla As Boolean = False,
                   Optional Permitir_Visoes As Boolean = False,
                   Optional Colunas As IEnumerable(Of DataGridColumn) = Nothing,
                   Optional Tela_Pai As Object = Nothing,
                   Optional Borda_Fundo As Ambiente.Estilo_Borda_Fundo_Modulos = Ambiente.Estilo_Borda_Fundo_Modulos.Padrao,
                   Optional Tamanho_Celula As Integer = 0,
                   Optional Xpo_Permitir_Carga_Inicial As Boolean = True,
                   Optional Mostrar_Botao_Selecionar As Boolean = True,
                   Optional Permitir_Filtro_Inteligente As Boolean = True,
                   Optional Texto_Aviso As String = "",
                   Optional Tela_Filtro As Object = Nothing,
                   Optional Detalhar As S9DbContext.Modelo_Base = S9DbContext.Modelo_Base.Principal,
                   Optional Classes_Nunca_Serializar As Type() = Nothing,
                   Optional Busca_Codigo_Prod_Serv As UIElement = Nothing,
                   Optional Filtro_Inicial As Linq.Expressions.Expression(Of Func(Of T, Boolean)) = Nothing,
                   Optional Detalhe_da_Busca As String = Nothing,
                   Optional Valor_Padrao_Filtros As String() = Nothing,
                   Optional Detalhe_da_Bsuca_Tam As Thickness? = Nothing,
                   Optional Controle_Busca As UIElement = Nothing,
                   Optional Grid_Colunas As IEnumerable(Of DataGridColumn) = Nothing,
                   Optional Versao_Selecionada As Ambiente.Estilo_Borda_Fundo_Modulos? = Nothing,
                   Optional Tipo_Filtro_Inicial_Padrao As S9DbContext.Modelo_Base? = Nothing,
                   Optional UC_Filtro_Consulta As Object = Nothing,
                   Optional Modelo As S9DbContext.Modelo_Base? = Nothing)

        ' The screens name some arguments in other ways; each takes the place of its argument above.
        Controle_Foco = If(Busca_Codigo_Prod_Serv, Controle_Foco)
        Expressao_Inicial = If(Filtro_Inicial, Expressao_Inicial)
        Campo_Texto = If(Detalhe_da_Busca, Campo_Texto)
        Coluna_Ordenar = If(Valor_Padrao_Filtros, Coluna_Ordenar)
        Margem = If(Detalhe_da_Bsuca_Tam, Margem)
        Controle_Retorno = If(Controle_Busca, Controle_Retorno)
        Colunas = If(Grid_Colunas, Colunas)
        If Versao_Selecionada.HasValue Then Borda_Fundo = Versao_Selecionada.Value
        Detalhar = If(Tipo_Filtro_Inicial_Padrao, If(Modelo, Detalhar))
        Tela_Filtro = If(UC_Filtro_Consulta, Tela_Filtro)

        _Tela_Raiz = Tela_Raiz
        _Tela_Em_Si = Tela_Em_Si
        _Controle_Foco = Controle_Foco
        _Controle_Retorno = If(Controle_Retorno, Controle_Foco)
        _Expressao_Inicial = Expressao_Inicial
        _Det = Det
        _Campos = If(Coluna_Ordenar, {})
        _Campo_Texto = Campo_Texto
        _Filtro_Inteligente = Permitir_Filtro_Inteligente
        _Modelo = Detalhar

        Montar_Tela(Tela_Descricao, Texto_Aviso, Tela_Filtro, Colunas, Colunas_Visiveis, Larguras, Selecao_Multipla, Tamanho_Celula, Mostrar_Botao_Selecionar)
        Me.Texto_Busca.Text = If(Texto_Busca, "")

        ' Thickness is a structure: Nothing is an all-zero margin, which takes the usual one.
        Padding = If(Margem = Nothing, New Thickness(30, 25, 30, 25), Margem)
        If controle_ref_tamanho IsNot Nothing Then
            MinWidth = controle_ref_tamanho.ActualWidth
            MinHeight = controle_ref_tamanho.ActualHeight
        End If

        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Me, _Tela_Raiz, _Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Me.Texto_Busca)

        If Xpo_Permitir_Carga_Inicial Then Pesquisar()
    End Sub

    Private Sub Montar_Tela(Titulo As String, Texto_Aviso As String, Tela_Filtro As Object, Colunas As IEnumerable(Of DataGridColumn),
                            Colunas_Visiveis As String(), Larguras As Double(), Selecao_Multipla As Boolean, Tamanho_Celula As Integer,
                            Mostrar_Botao_Selecionar As Boolean)
        Dim Grade As New Grid With {.Background = Media.Brushes.White}
        For i = 0 To 5
            Grade.RowDefinitions.Add(New RowDefinition With {.Height = If(i = 4, New GridLength(1, GridUnitType.Star), GridLength.Auto)})
        Next

        Botoes_Cabecalho.Titulo = Titulo
        Botoes_Cabecalho.Mostra_Acoplar_Desacoplar = False
        Botoes_Cabecalho.Mostra_Minimizar = False
        Botoes_Cabecalho.Mostra_Maximizar_Restaurar = False
        AddHandler Botoes_Cabecalho.Antes_Fechar, Sub(s, e)
                                                      e.Cancelar = True
                                                      Fechar(Nothing)
                                                  End Sub
        Grid.SetRow(Botoes_Cabecalho, 0)
        Grade.Children.Add(Botoes_Cabecalho)

        _Aviso.Text = Texto_Aviso
        _Aviso.TextWrapping = TextWrapping.Wrap
        _Aviso.Margin = New Thickness(5)
        _Aviso.Visibility = If(String.IsNullOrEmpty(Texto_Aviso), Visibility.Collapsed, Visibility.Visible)
        Grid.SetRow(_Aviso, 1)
        Grade.Children.Add(_Aviso)

        Texto_Busca.Margin = New Thickness(5)
        AddHandler Texto_Busca.KeyDown, AddressOf Texto_Busca_KeyDown
        Grid.SetRow(Texto_Busca, 2)
        Grade.Children.Add(Texto_Busca)

        If Tela_Filtro IsNot Nothing Then
            Dim Filtro_Host As New ContentControl With {.Content = Tela_Filtro, .Margin = New Thickness(5, 0, 5, 0)}
            Grid.SetRow(Filtro_Host, 3)
            Grade.Children.Add(Filtro_Host)
        End If

        Lista_Cadastrados.AutoGenerateColumns = False
        Lista_Cadastrados.IsReadOnly = True
        Lista_Cadastrados.Margin = New Thickness(5)
        Lista_Cadastrados.SelectionMode = If(Selecao_Multipla, DataGridSelectionMode.Extended, DataGridSelectionMode.Single)
        If Tamanho_Celula > 0 Then Lista_Cadastrados.RowHeight = Tamanho_Celula
        If Colunas IsNot Nothing AndAlso Colunas.Any() Then
            For Each C In Colunas
                Lista_Cadastrados.Columns.Add(C)
            Next
        Else
            Dim Titulos = If(Colunas_Visiveis, _Campos)
            For i = 0 To Math.Min(Titulos.Length, _Campos.Length) - 1
                Dim Coluna As New DataGridTextColumn With {.Header = Titulos(i), .Binding = New Data.Binding(_Campos(i))}
                If Larguras IsNot Nothing AndAlso i < Larguras.Length AndAlso Larguras(i) > 0 Then Coluna.Width = New DataGridLength(Larguras(i))
                Lista_Cadastrados.Columns.Add(Coluna)
            Next
        End If
        AddHandler Lista_Cadastrados.MouseDoubleClick, Sub() Selecionar()
        AddHandler Lista_Cadastrados.PreviewKeyDown, AddressOf Lista_Cadastrados_PreviewKeyDown
        Grid.SetRow(Lista_Cadastrados, 4)
        Grade.Children.Add(Lista_Cadastrados)

        Dim Botoes As New StackPanel With {.Orientation = Orientation.Horizontal, .HorizontalAlignment = HorizontalAlignment.Right, .Margin = New Thickness(5)}
        B_Selecionar.Content = "Selecionar"
        B_Selecionar.Margin = New Thickness(5, 0, 0, 0)
        B_Selecionar.Visibility = If(Mostrar_Botao_Selecionar, Visibility.Visible, Visibility.Collapsed)
        AddHandler B_Selecionar.Click, Sub() Selecionar()
        B_Cancelar.Content = "Cancelar"
        B_Cancelar.Margin = New Thickness(5, 0, 0, 0)
        AddHandler B_Cancelar.Click, Sub() Fechar(Nothing)
        Botoes.Children.Add(B_Selecionar)
        Botoes.Children.Add(B_Cancelar)
        Grid.SetRow(Botoes, 5)
        Grade.Children.Add(Botoes)

        Content = New Border With {.Child = Grade, .BorderThickness = New Thickness(1), .BorderBrush = Media.Brushes.Gray}
        AddHandler PreviewKeyDown, AddressOf Tela_PreviewKeyDown
    End Sub

    ''' <summary>
    ''' The filters of this search and the one Adiciona_Filtro gives, with the typed text.
    ''' </summary>
    Public Function Montar_Consulta(Consulta As IQueryable(Of T)) As IQueryable(Of T)
        Dim Args As New Tela_Busca_Basica_Adiciona_FiltroEventArgs(Of T)
        RaiseEvent Adiciona_Filtro(Args)

        Dim Campos_Texto As IEnumerable(Of String) = If(String.IsNullOrEmpty(_Campo_Texto), _Campos, {_Campo_Texto})
        Consulta = Filtrar(Consulta, _Expressao_Inicial, _Det, Args.Filtro, Contem(Of T)(Campos_Texto, Texto_Busca.Text, Not _Filtro_Inteligente))
        Return OrderBy.Aplicar(Consulta, _Campos.Where(Function(C) Not C.Equals("Ordem", StringComparison.OrdinalIgnoreCase)).Select(Function(C) New OrderBy(OrderBy.order.asc, C)))
    End Function

    Public Overrides Sub Pesquisar()
        Try
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID, Modelo:=_Modelo)
                Lista_Cadastrados.ItemsSource = Montar_Consulta(Contexto.Set(Of T)().AsNoTracking()).Take(Limite_Registros).ToList()
            End Using
            Texto_Busca.Mensagem_Erro = ""
            If Lista_Cadastrados.Items.Count > 0 Then Lista_Cadastrados.SelectedIndex = 0
        Catch ex As Exception
            Lista_Cadastrados.ItemsSource = Nothing
            Texto_Busca.Mensagem_Erro = ex.Message
        End Try
        B_Selecionar.IsEnabled = Lista_Cadastrados.Items.Count > 0
    End Sub

    Private Sub Texto_Busca_KeyDown(sender As Object, e As KeyEventArgs)
        Select Case e.Key
            Case Key.Enter
                Pesquisar()
                If Lista_Cadastrados.Items.Count > 0 Then Lista_Cadastrados.Focus()
                e.Handled = True
            Case Key.Down
                If Lista_Cadastrados.Items.Count > 0 Then Lista_Cadastrados.Focus()
                e.Handled = True
        End Select
    End Sub

    Private Sub Lista_Cadastrados_PreviewKeyDown(sender As Object, e As KeyEventArgs)
        If e.Key = Key.Enter Then
            Selecionar()
            e.Handled = True
        End If
    End Sub

    Private Sub Tela_PreviewKeyDown(sender As Object, e As KeyEventArgs)
        If e.Key = Key.Escape Then
            Fechar(Nothing)
            e.Handled = True
        End If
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
