' A dockable WPF screen that collects the filters for a report of products to buy on demand and
' then prints it. The controller is the DataContext, so bound fields write straight into it. Each
' lookup icon opens a search through one of the controller's detail objects and names the field
' that comes next, chaining branch 1 → 2 → 3 → supplier and manufacturer → class → subclass →
' group → family → enabled extra searches → checkbox. The supplier lookup instead builds a generic
' search window whose chosen entity is copied back into the controller.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Utilitarios_Dados
Imports S9_Classe_Dados.S9DbContext
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Ambiente.Ambiente
Imports S9_Funcoes
Imports S9_Excecao
Imports S9_Utilitarios.aUsuariosPermitidos
Imports S9_Utilitarios
Imports S9_Recursos
Imports JaltaRioControls
Imports S9_Utilitarios_Dados.Valores_Padroes

Public Class Tela_Rel_Produtos_Comprar_Demanda
    Inherits JaltaRioTela_Acoplavel

#Region "Variáveis Padrões Relatório"
    ''' <summary>
    ''' Holds the filter values and runs the printing. It is also the DataContext, so every binding
    ''' on the screen reads and writes this one instance.
    ''' </summary>
    Public WithEvents _Controlador As New Classe_Produtos_Comprar_Demanda_Relatorio
    ''' <summary>
    ''' Spinner that Imprimir shows before the report call and closes in its Finally block.
    ''' </summary>
    Dim Tela_Espera As New Espera_Circular
#End Region

#Region "Atributos"
    ''' <summary>
    ''' A new window is assigned on each supplier lookup. Because the field is WithEvents, the
    ''' Terminou_Pesquisa handler follows whichever instance is current.
    ''' </summary>
    Private WithEvents _Pesquisa_Cliente As Tela_Busca_Simples(Of _
                                                               S9DbContext, _
                                                               Cli_For, _
                                                               Cli_For_Movimento, _
                                                               Classe_Cli_For, _
                                                               Tela_Cli_For)

    ''' <summary>
    ''' Set on the first Loaded so initial focus is applied only once; WPF can raise Loaded again
    ''' when the element re-enters the visual tree.
    ''' </summary>
    Private _initialFocusDone As Boolean
#End Region

#Region "Construtor"
    Public Sub New()

        InitializeComponent()

        Me.DataContext = _Controlador
    End Sub
#End Region

#Region "Funções"
    ''' <summary>
    ''' Async Sub, so callers continue without waiting. Failures are therefore caught here and shown
    ''' as a message, and Finally closes the spinner whether printing succeeded or not.
    ''' </summary>
    Private Async Sub Imprimir()
        Tela_Espera.Mostrar(Me)

        Try
            Await _Controlador.Imprimir_Relatorio(NOME_RELATORIO_SELECIONADO, Classe_Global_Relatorios_Especificos)

        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message)
        Finally

            Tela_Espera.Fechar()

        End Try
    End Sub
#End Region

#Region "Botões"

    Private Sub btnImprimir_Click(sender As Object, e As RoutedEventArgs) Handles btnImprimir.Click
        Imprimir()
    End Sub

    Private Sub Tela_Rel_Produtos_Comprar_Demanda_KeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Assume the key is consumed; branches that don't use it reset Handled so the key keeps
        ' routing.
        e.Handled = True

        ' Bitwise test, so Ctrl+Shift+P or Ctrl+Alt+P also counts as Ctrl+P.
        Dim Controle As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key
            Case Key.P
                If Controle Then
                    ' Mirrors the button's enabled state, so the shortcut can't print when the
                    ' button couldn't.
                    If btnImprimir.IsEnabled Then
                        Imprimir()
                    End If
                Else
                    e.Handled = False
                End If

            Case Key.Escape
                Botoes_Controle_Tela.Fechar()

            Case Else
                e.Handled = False

        End Select
    End Sub


    ''' <summary>
    ''' Remembers the last help popup so that repeated clicks don't stack copies.
    ''' </summary>
    Dim _activeHelpPopup As ComprarDemandaHelpPopup
    Private Sub Ajuda_Rel_Produtos_Comprar_Demanda_Click(sender As Object, e As RoutedEventArgs) Handles Ajuda_Rel_Produtos_Comprar_Demanda.Click
        ' A new popup opens only if none exists yet or the previous one has reached the Resultado
        ' state.
        If _activeHelpPopup Is Nothing OrElse
            _activeHelpPopup.Situacao = JaltaRioPopup_Situacao.Resultado Then

            _activeHelpPopup = New ComprarDemandaHelpPopup
            _activeHelpPopup.Mostrar(Me, Ajuda_Rel_Produtos_Comprar_Demanda)
        End If
    End Sub

#End Region

#Region "Detalhes Sub_Tabelas"

    Private Sub Text_Filial_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Filial1.Clicou_Lupa
        ' Text_Filial2 is passed as the field that follows this one, along with the typed text as
        ' the starting search term.
        _Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, _
                                               "Filiais - Busca", Text_Filial2, , Text_Filial1.Text, , , , , , , , Text_Filial1)
    End Sub

    Private Sub Text_Fornecedor_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Fornecedor.Clicou_Lupa
        'Pesquisa Grid_Cliente

        Dim aTela_cliente As New CustomerSupplierSearchFilterView
        ' The filter view here serves only for picking, so its save and clear buttons are hidden.
        aTela_cliente.B_Gravar.Visibility = System.Windows.Visibility.Hidden
        aTela_cliente.B_Limpar.Visibility = System.Windows.Visibility.Hidden

        ' Offers three layouts, with Nome and the "Últimos Acessados" label. The window is built
        ' anew on each click, discarding any earlier one.
        _Pesquisa_Cliente = New Tela_Busca_Simples(Of S9DbContext, _
                                                    Cli_For, _
                                                    Cli_For_Movimento, _
                                                    Classe_Cli_For, _
                                                    Tela_Cli_For) _
            ("Fornecedores - Busca", _
            {"Busca_Simples_CliFor", _
             "Busca_Media_CliFor", _
             "Busca_Completa_CliFor"}, _
             "Estilo_Expander_Busca_Movimento", _
                   "Estilo_Borda_Externa_Movimento", _
                   "Nome", _
             aTela_cliente, , , , , , "", "Últimos Acessados", , True, , _
                   , , New Classe_Cli_For(False, False))

        'tirar fotos
        AddHandler _Pesquisa_Cliente.Alterou_Template,
            Sub(send, Nome_Template)
                ' Photos are searched only while the complete layout is active.
                _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_CliFor"
            End Sub

        ' Sets the same flag for the opening layout, because the handler above fires only when the
        ' template changes.
        _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = _Pesquisa_Cliente.Layout_Inicial = "Busca_Completa_CliFor"

        With _Pesquisa_Cliente.Controlador.Controlador_Filtro
            ' Clears earlier criteria, then restricts results to active suppliers only.
            .Limpar_Propriedades()

            .Tipo_Cliente = False
            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = True
            .Tipo_Funcionario = False
            .Todos_Ativo_Inativo = False

            .Ativo = True

            ' Shows three records per page.
            .Registros_Pagina = 3

        End With

        ' Passes Text_Trinta_Dias as the field after the supplier, the thickness as margins and
        ' the typed text as the starting term.
        _Pesquisa_Cliente.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, _
                            Text_Trinta_Dias, Text_Fornecedor.Text, New Thickness(30.0R, 25.0R, 30.0R, 25.0R), _
                            Text_Fornecedor)
    End Sub

    Private Sub _Pesquisa_Cliente_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Cliente.Terminou_Pesquisa
        ' A cancelled search or an empty selection leaves the current supplier untouched.
        If Cancelado Or Entidade_Selecionada Is Nothing Then Exit Sub

        ' The writes happen between setting Desabilita_Buscas to True and back to False. Ordem
        ' goes to Valor_Salvar, while Codigo and Nome fill key and detail. The casts throw if the
        ' entity isn't a Cli_For.
        With _Controlador.Detalhe_Fornecedor
            .Desabilita_Buscas = True
            .Valor_Salvar = CType(Entidade_Selecionada, Cli_For).Ordem

            .Valor_Chave = CType(Entidade_Selecionada, Cli_For).Codigo
            .Valor_Detalhe = CType(Entidade_Selecionada, Cli_For).Nome
            .Desabilita_Buscas = False
        End With
    End Sub

    Private Sub Text_Filial2_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Filial2.Clicou_Lupa

        ' The branch chain continues with Text_Filial3.
        _Controlador.Detalhe_Filial2.Selecionar(Tela_Raiz, Tela_Em_Si, _
                                               "Filiais - Busca", Text_Filial3, , Text_Filial2.Text, , , , , , , , Text_Filial2)


    End Sub

    Private Sub Text_Filial3_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Filial3.Clicou_Lupa
        ' The last branch lookup hands on to the supplier field, joining the two chains.
        _Controlador.Detalhe_Filial3.Selecionar(Tela_Raiz, Tela_Em_Si, _
                                               "Filiais - Busca", Text_Fornecedor, , Text_Filial3.Text, , , , , , , , Text_Filial3)
    End Sub

#End Region

#Region "Carregamento"
    Private Sub Tela_Rel_Produtos_Comprar_Demanda_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        If _initialFocusDone Then Exit Sub

        _initialFocusDone = True

        ' Focus starts on the first branch filter.
        Text_Filial1.Focus()

    End Sub

#End Region

#Region "Caracteristicas/Produto"
    Private Sub Text_Fabricante_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Fabricante.Clicou_Lupa
        ' The product chain starts here: manufacturer, then class, subclass, group and family.
        _Controlador.Detalhe_Fabricante.Selecionar(Tela_Raiz, Tela_Em_Si, "Fabricantes - Busca", Text_Classe, , Text_Fabricante.Text, , , , , , , , Text_Fabricante)
    End Sub

    Private Sub Text_Classe_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Classe.Clicou_Lupa
        _Controlador.Detalhe_Classe.Selecionar(Tela_Raiz, Tela_Em_Si, "Classes - Busca", Text_Subclasse, , Text_Classe.Text, , , , , , , , Text_Classe)
    End Sub

    Private Sub Text_Subclasse_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Subclasse.Clicou_Lupa

        _Controlador.Detalhe_SubClasse.Selecionar(Tela_Raiz, Tela_Em_Si, "Subclasses - Busca", Text_Grupo, , Text_Subclasse.Text, , , , , , , , Text_Subclasse)

    End Sub

    Private Sub Text_Grupo_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Grupo.Clicou_Lupa

        _Controlador.Detalhe_Grupo.Selecionar(Tela_Raiz, Tela_Em_Si, "Grupos - Busca", Text_Familia, , Text_Grupo.Text, , , , , , , , Text_Grupo)

    End Sub

    Private Sub Text_Familia_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Familia.Clicou_Lupa
        ' The checkbox is the default next field. The checks run from 3 down to 1, so the
        ' lowest-numbered enabled search wins; with 1 off and 2 and 3 on, Text_Pesquisa2 is
        ' chosen.
        Dim aPergunta1 As Object = Chk_Mostrar_Prod_Nao_Compra

        If USAR_PESQUISAS Then
            If USAR_PESQUISA3 Then aPergunta1 = Text_Pesquisa3
            If USAR_PESQUISA2 Then aPergunta1 = Text_Pesquisa2
            If USAR_PESQUISA1 Then aPergunta1 = Text_Pesquisa1
        End If
        _Controlador.Detalhe_Familia.Selecionar(Tela_Raiz, Tela_Em_Si, "Famílias - Busca", aPergunta1, , Text_Familia.Text, , , , , , , , Text_Familia)
    End Sub

    Private Sub Text_Pesquisa1_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Pesquisa1.Clicou_Lupa
        ' Same rule without search 1: Text_Pesquisa2 if enabled, else Text_Pesquisa3, else the
        ' checkbox.
        Dim aPergunta1 As Object = Chk_Mostrar_Prod_Nao_Compra

        If USAR_PESQUISAS Then
            If USAR_PESQUISA3 Then aPergunta1 = Text_Pesquisa3
            If USAR_PESQUISA2 Then aPergunta1 = Text_Pesquisa2
        End If

        _Controlador.Detalhe_Pesquisa1.Selecionar(Tela_Raiz, Tela_Em_Si, PESQUISA_1 + " - Busca", aPergunta1, , Text_Pesquisa1.Text, , , , , , , , Text_Pesquisa1)
    End Sub

    Private Sub Text_Pesquisa2_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Pesquisa2.Clicou_Lupa
        Dim aPergunta2 As Object = Chk_Mostrar_Prod_Nao_Compra

        ' Only search 3 can follow search 2; otherwise the checkbox follows.
        If USAR_PESQUISAS AndAlso USAR_PESQUISA3 Then aPergunta2 = Text_Pesquisa3

        _Controlador.Detalhe_Pesquisa2.Selecionar(Tela_Raiz, Tela_Em_Si, PESQUISA_2 + " - Busca", aPergunta2, , Text_Pesquisa2.Text, , , , , , , , Text_Pesquisa2)

    End Sub

    Private Sub Text_Pesquisa3_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Pesquisa3.Clicou_Lupa
        ' The last product filter always hands on to the checkbox.
        _Controlador.Detalhe_Pesquisa3.Selecionar(Tela_Raiz, Tela_Em_Si, PESQUISA_3 + " - Busca", Chk_Mostrar_Prod_Nao_Compra, , Text_Pesquisa3.Text, , , , , , , , Text_Pesquisa3)
    End Sub

#End Region

#Region "Acoplar/Desacoplar"

    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        ' When undocked, double-clicks on the control buttons are swallowed here. When docked,
        ' they pass on to whatever handles them.
        If Me.Acoplado = False Then
            e.Handled = True
            Exit Sub
        End If

        e.Handled = False
    End Sub


#End Region

End Class
