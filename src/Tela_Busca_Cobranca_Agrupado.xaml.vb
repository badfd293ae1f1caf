' Code-behind of a WPF screen that searches collection accounts grouped by customer and opens the
' collection maintenance screen for the group picked. The screen's DataContext is
' Controlador_Busca_Cobranca. The customer, seller and branch lookups write their picks into that
' controller's Filtro, and each filter submenu pushes its typed values into the bound source when
' it closes. A search runs Montar_Informacoes_Filtro and then Buscar_Informacoes behind a circular
' wait screen, and the grouped list is handled once the wait hides. Enter, double-click, the
' Confirmar button or F2 call Abrir_Passo, which loads the chosen customer's accounts into the
' reused Tela_Cobranca screen and selects its first row after the wait hides.
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Ambiente
Imports S9_Funcoes
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Media.Animation
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports JaltaRioControls.JaltaRioTela_Acoplavel
Imports System.Windows.Input
Imports S9_Utilitarios_Dados.Arquivos_Ajuda
Imports S9_Funcoes.Modulo_Animacoes
Imports JaltaRioControls.JaltaRioTextBoxNumerico
Imports System.ComponentModel
Imports S9_Funcoes.Dialogo


Partial Public Class BuscaCobrancaAgrupada

#Region " Declarações "

    ''' <summary>
    ''' Identifies this screen among Tela_Origem_Logs; F1 passes it to Abrir_Ajuda through
    ''' Tela_Enum.
    ''' </summary>
    Private _Tela_Enum As Enumerador.Tela_Origem_Logs = Enumerador.Tela_Origem_Logs.Busca_Nota_Financeiro_Cobranca_Agrupada

    Public ReadOnly Property Tela_Enum As Enumerador.Tela_Origem_Logs
        Get
            Return _Tela_Enum
        End Get
    End Property

    ''' <summary>
    ''' Buscar_Cobranca and Abrir_Passo each store a new wait screen here. OcultarEsperaCircular and
    ''' the error paths hide whichever instance was stored last, so two overlapping operations would
    ''' both act on the later one.
    ''' </summary>
    Private _Espera_Circular As S9_Funcoes.Espera_Circular

    Private WithEvents _Controlador_Busca_Cobranca As Classe_Financeiro_Cobranca_Busca_Agrupada_v2

    Public ReadOnly Property Controlador_Busca_Cobranca As Classe_Financeiro_Cobranca_Busca_Agrupada_v2
        Get
            ' Created on first read. The constructor reads it to set DataContext, so it exists
            ' from construction onward and every later call uses that same controller and its
            ' Filtro.
            If _Controlador_Busca_Cobranca Is Nothing Then
                _Controlador_Busca_Cobranca = New Classe_Financeiro_Cobranca_Busca_Agrupada_v2
            End If
            Return _Controlador_Busca_Cobranca
        End Get
    End Property

    Private WithEvents _Tela_Cobranca As Tela_Cobranca_Manutencao

    Public ReadOnly Property Tela_Cobranca As Tela_Cobranca_Manutencao
        Get
            ' Built once and reused by every Abrir_Passo, so the collection screen and its
            ' controller persist from one group to the next; Tela_Pai is set only here, on
            ' creation.
            If _Tela_Cobranca Is Nothing Then
                _Tela_Cobranca = New Tela_Cobranca_Manutencao
                _Tela_Cobranca.Tela_Pai = Me
            End If
            Return _Tela_Cobranca
        End Get
    End Property

#End Region

#Region " Construtor "

    Sub New()

        InitializeComponent()

        ' Bindings on this screen resolve against the controller, the same object whose Filtro and
        ' Lista_Cobranca_Agrupada the handlers below read and write.
        DataContext = Controlador_Busca_Cobranca

        ' The ways the value typed is compared with the accounts' (Filtro.Valor_Opcao).
        Valor_Opcoes.Tipo_Enum = GetType(Classe_Financeiro_Busca_Lancamentos_Bancarios.Opcoes_Valor)

    End Sub

#End Region

#Region " Métodos "

    ''' <summary>
    ''' Runs the grouped search. The wait screen is awaited until shown, then the controller builds
    ''' the filter and queries, the two awaits running one after the other. On success the wait
    ''' hides and ExibirResultadoCobranca runs as its callback; an error in showing, building or
    ''' searching instead hides the wait and shows the exception message. Being Async Sub, its
    ''' callers return without waiting.
    ''' </summary>
    Private Async Sub Buscar_Cobranca()

        Try

            '// Exibe a tela de espera da consulta.
            _Espera_Circular = New S9_Funcoes.Espera_Circular With {
                .StringFormat = ""
            }
            _Espera_Circular.Mensagem.Text = "Buscando informações..."

            Await Exibir_TelaAsync(_Espera_Circular,
                               Tela_Raiz_Busca_Agrupada,
                               Tela_Em_Si_Agrupada,
                               True,
                               150, 150)

            '// Monta todas as informações e faz a busca das mesmas.
            Await Controlador_Busca_Cobranca.Montar_Informacoes_Filtro()
            Await Controlador_Busca_Cobranca.Buscar_Informacoes()

            ' The result is handled in the hide callback, so the list selection and any notice
            ' happen only after the wait screen is gone.
            Ocultar_Tela(_Espera_Circular,
                         300, 0, True,
                         AddressOf ExibirResultadoCobranca)

        Catch ex As Exception

            Ocultar_Tela(_Espera_Circular,
                         300, 0, True,
                         Sub()
                             Exibir(Tela_Raiz_Busca_Agrupada,
                                    Tela_Em_Si_Agrupada,
                                    "Atenção",
                                    ex.Message,
                                    Nothing,
                                    Nothing,
                                    False,
                                    "",
                                    Tamanhos_Dialogo_Modal.Media,
                                    Nothing,
                                    Nothing,
                                    Nothing,
                                    "",
                                    System.Windows.TextAlignment.Center,
                                    False,
                                    True,
                                    False)
                         End Sub)

        End Try

    End Sub

    ''' <summary>
    ''' Runs after the wait hides. Null and empty lists are treated alike: a notice is shown with
    ''' B_Buscar_Cobranca passed as the control to focus afterwards. Otherwise the first group is
    ''' selected, so Enter or F2 can open it at once.
    ''' </summary>
    Private Sub ExibirResultadoCobranca()

        '// Exibe uma mensagem caso não exista nenhuma informação para exibição.
        If Controlador_Busca_Cobranca.Lista_Cobranca_Agrupada Is Nothing OrElse Controlador_Busca_Cobranca.Lista_Cobranca_Agrupada.Count = 0 Then

            '// Foca o botão Buscar.
            Exibir(Tela_Raiz_Busca_Agrupada,
                   Tela_Em_Si_Agrupada,
                   "Atenção",
                   "Não foram encontradas contas com os passos de cobrança configurados.",
                   Nothing,
                   Nothing,
                   False,
                   "",
                   Tamanhos_Dialogo_Modal.Media,
                   Nothing,
                   B_Buscar_Cobranca,
                   Nothing,
                   "",
                   System.Windows.TextAlignment.Center,
                   False,
                   True,
                   False)

        Else

            '// Caso existam informações, seleciona a primeira.
            Lista_Agrupada.SelectedItem = Controlador_Busca_Cobranca.Lista_Cobranca_Agrupada.FirstOrDefault
            ' Keyboard focus on the list lets Enter reach Lista_Agrupada_KeyDown without a click.
            Lista_Agrupada.Focus()

        End If

    End Sub

    ''' <summary>
    ''' Used by Abrir_Passo's success path: hides the wait screen and, as its callback, selects the
    ''' first account on the collection screen, which has already been shown by then.
    ''' </summary>
    Private Sub OcultarEsperaCircular()

        Ocultar_Tela(_Espera_Circular,
                     300, 0, True,
                     AddressOf SelecionarPrimeiroPasso,
                     False,
                     Nothing)

    End Sub

    ''' <summary>
    ''' Opens the collection screen on the accounts of the customer of the group chosen: the accounts are read behind
    ''' the wait screen, the collection screen is shown, and its first account is selected once the wait screen hides.
    ''' </summary>
    Private Async Sub Abrir_Passo()
        ' TryCast yields Nothing both with no selection and with an item of another type, and the
        ' early exit happens before any wait screen is created. This guard is why Confirmar and F2
        ' do nothing when no group is picked.
        Dim Grupo = TryCast(Lista_Agrupada.SelectedItem, Classe_Financeiro_Cobranca_Busca_Agrupada_v2.Cobranca_Agrupada)
        If Grupo Is Nothing Then Exit Sub
        _Espera_Circular = New S9_Funcoes.Espera_Circular
        Try
            Await Exibir_TelaAsync(_Espera_Circular, Tela_Raiz_Busca_Agrupada, Tela_Em_Si_Agrupada, True, 150, 150)
            ' The customer key is set before Pesquisar_Contas_Em_Cobranca is awaited, and both
            ' happen before Exibir_Tela, so the screen opens with that customer's accounts already
            ' loaded.
            Tela_Cobranca.Controlador.Ordem_Cli_For = Grupo.Ordem_Cli_For
            Await Tela_Cobranca.Controlador.Pesquisar_Contas_Em_Cobranca()
            Exibir_Tela(Tela_Cobranca, Tela_Raiz_Busca_Agrupada, Tela_Em_Si_Agrupada, True, 300, 0, True, Nothing, Nothing, True, Nothing)
            ' The wait is hidden only after Exibir_Tela, so the collection screen is in place when
            ' SelecionarPrimeiroPasso runs as the hide callback.
            OcultarEsperaCircular()
        Catch ex As Exception
            ' A failure while showing the wait, loading or showing the screen hides the wait and
            ' reports the message, passing B_Confirmar as the focus target afterwards.
            Ocultar_Tela(_Espera_Circular, 300, 0, True,
                         Sub() Exibir(Tela_Raiz_Busca_Agrupada, Tela_Em_Si_Agrupada, "Atenção", ex.Message, Nothing, Nothing, False, "",
                                      Tamanhos_Dialogo_Modal.Media, Nothing, B_Confirmar, Nothing, "", System.Windows.TextAlignment.Center, False, True, False))
        End Try
    End Sub

    ''' <summary>
    ''' Selects the collection grid's first account and moves keyboard focus into the grid. It
    ''' relies on Pesquisar_Contas_Em_Cobranca having filled Lista_Contas_Passo.
    ''' </summary>
    Private Sub SelecionarPrimeiroPasso()

        '// Adiciona a primeira linha aos itens selecionados e foca.
        Tela_Cobranca.DataGrid_Cobranca_Cliente.SelectedItems.Add(Tela_Cobranca.Controlador.Lista_Contas_Passo.FirstOrDefault)

        ' Forces a layout pass so the grid has generated its rows before focus is moved into it.
        Tela_Cobranca.DataGrid_Cobranca_Cliente.UpdateLayout()

        Tela_Cobranca.DataGrid_Cobranca_Cliente.Focus()
        ' Focus() alone leaves focus on the grid itself; the traversal request moves it on to the
        ' first focusable element inside it.
        Tela_Cobranca.DataGrid_Cobranca_Cliente.MoveFocus(New TraversalRequest(FocusNavigationDirection.First))

    End Sub

#End Region

#Region " Eventos "

    ''' <summary>
    ''' Loaded can be raised again each time the screen is put back into the visual tree, and each
    ''' time focus returns to the branch field.
    ''' </summary>
    Private Sub Tela_Carregada(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        '// Foca inicialmente o código da filial.
        Filial_Busca.Focus()

    End Sub

#Region " Pesquisas Simples de Clientes e Funcionários "

    ''' <summary>
    ''' Opens the generic customer lookup with three layouts and the customer filter view; the pick
    ''' or the cancel comes back through ClienteSelecionado.
    ''' </summary>
    Private Sub Cliente_Busca_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Cliente_Busca.Clicou_Lupa

        Dim _Tela_Busca = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For, Classe_Cli_For, Tela_Cli_For)(
            "Cliente - Busca",
            {"Busca_Simples_CliFor",
             "Busca_Media_CliFor",
             "Busca_Completa_CliFor"},
            "Estilo_Expander_Busca_Financeiro",
            "Estilo_Borda_Externa_Financeiro",
            "Nome",
            New CustomerSupplierSearchFilterView,
            Nothing,
            Nothing,
            False,
            False,
            Nothing,
            "",
            "Últimos Acessados",
            Nothing,
            True,
            Nothing,
            False,
            Ambiente.Versao_Shop.Mobile,
            New Classe_Cli_For(False, False),
            Nothing,
            Nothing,
            "",
            Nothing)

        ' Photos are searched only while the complete layout is active, so switching back to the
        ' simple or medium layout turns them off again. The lambda captures _Tela_Busca and acts
        ' only on this lookup instance.
        AddHandler _Tela_Busca.Alterou_Template,
            Sub(send As Object, Nome_Template As String)
                _Tela_Busca.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")
            End Sub

        '// Define a pesquisa de fotos conforme o layout inicial.
        _Tela_Busca.Controlador.Pesquisar_Fotos = (_Tela_Busca.Layout_Inicial = "Busca_Completa_CliFor")

        With _Tela_Busca.Controlador.Controlador_Filtro

            ' Cleared first so values left in the lookup's filter are dropped before the type
            ' flags are set: Tipo_Cliente True and the other five False.
            .Limpar_Propriedades()

            '// Esconde o Comissionado, Outros, Revendedor, Fornecedor e Funcionário.
            .Tipo_Cliente = True
            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = False
            .Tipo_Funcionario = False

        End With

        '// Adiciona no evento Terminou_Pesquisa.
        AddHandler _Tela_Busca.Terminou_Pesquisa, AddressOf ClienteSelecionado

        '// Exibe a Tela de seleção.
        _Tela_Busca.Abrir_Selecao(Tela_Raiz_Busca_Agrupada,
                                  Tela_Em_Si_Agrupada,
                                  Cliente_Busca,
                                  Cliente_Busca.Text,
                                  New Thickness(30, 25, 30, 25),
                                  Cliente_Busca,
                                  False,
                                  True,
                                  True,
                                  True,
                                  True)


    End Sub

    Private Sub Vendedor_Busca_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Vendedor_Busca.Clicou_Lupa

        ' Same lookup pattern as the customer one, for employees, without the type flags or the
        ' photo toggle; the result goes to VendedorSelecionado.
        Dim _Tela_Busca = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)(
            "Vendedor - Busca",
            {"Busca_Simples_Funcionarios",
             "Busca_Media_Funcionarios",
             "Busca_Completa_Funcionarios"},
            "Estilo_Expander_Busca_Financeiro",
            "Estilo_Borda_Externa_Financeiro",
            "Nome",
            New Tela_Funcionarios_Busca_Filtro,
            Nothing,
            Nothing,
            False,
            False,
            Nothing,
            "",
            "Últimos Acessados",
            Nothing,
            True,
            Nothing,
            False,
            Ambiente.Versao_Shop.Mobile,
            New Classe_Funcionarios(False, False),
            Nothing,
            Nothing,
            "",
            Nothing)

        '// Adiciona no evento Terminou_Pesquisa.
        AddHandler _Tela_Busca.Terminou_Pesquisa, AddressOf VendedorSelecionado

        '// Exibe a Tela de seleção.
        _Tela_Busca.Abrir_Selecao(Tela_Raiz_Busca_Agrupada,
                                  Tela_Em_Si_Agrupada,
                                  Vendedor_Busca,
                                  Vendedor_Busca.Text,
                                  New Thickness(30, 25, 30, 25),
                                  Vendedor_Busca,
                                  False,
                                  True,
                                  True,
                                  True,
                                  True)

    End Sub

    ''' <summary>
    ''' Receives the customer lookup's result. A cancel sets the key to 0. A pick stores the code as
    ''' key, the name as the detail text and Ordem as the saved value, with Desabilita_Buscas set to
    ''' True while the three are written and to False after. Example: a pick with Codigo 15 and
    ''' Ordem 40 leaves Valor_Chave 15 and Valor_Salvar 40.
    ''' </summary>
    Private Sub ClienteSelecionado(Cancelado As Boolean, Entidade_Selecionada As Cli_For)

        If Cancelado Then

            Controlador_Busca_Cobranca.Filtro.Detalhe_Cliente.Valor_Chave = 0

        Else

            Controlador_Busca_Cobranca.Filtro.Detalhe_Cliente.Desabilita_Buscas = True
            Controlador_Busca_Cobranca.Filtro.Detalhe_Cliente.Valor_Chave = Entidade_Selecionada.Codigo
            Controlador_Busca_Cobranca.Filtro.Detalhe_Cliente.Valor_Detalhe = Entidade_Selecionada.Nome
            Controlador_Busca_Cobranca.Filtro.Detalhe_Cliente.Valor_Salvar = Entidade_Selecionada.Ordem
            Controlador_Busca_Cobranca.Filtro.Detalhe_Cliente.Desabilita_Buscas = False

        End If

    End Sub

    ''' <summary>
    ''' Same as ClienteSelecionado for the seller, except that the detail text is the employee's
    ''' Apelido rather than the name.
    ''' </summary>
    Private Sub VendedorSelecionado(Cancelado As Boolean, Entidade_Selecionada As Funcionarios)

        If Cancelado Then

            Controlador_Busca_Cobranca.Filtro.Detalhe_Vendedor.Valor_Chave = 0

        Else

            Controlador_Busca_Cobranca.Filtro.Detalhe_Vendedor.Desabilita_Buscas = True
            Controlador_Busca_Cobranca.Filtro.Detalhe_Vendedor.Valor_Chave = Entidade_Selecionada.Codigo
            Controlador_Busca_Cobranca.Filtro.Detalhe_Vendedor.Valor_Detalhe = Entidade_Selecionada.Apelido
            Controlador_Busca_Cobranca.Filtro.Detalhe_Vendedor.Valor_Salvar = Entidade_Selecionada.Ordem
            Controlador_Busca_Cobranca.Filtro.Detalhe_Vendedor.Desabilita_Buscas = False

        End If

    End Sub

#End Region

    ''' <summary>
    ''' Evento KeyDown da tela, para abrir a ajuda, confirmar ou fechar a tela.
    ''' </summary>
    Private Sub Tela_Passos_De_Cobranca_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Marked handled up front and released in Case Else, so only F1, F2 and Escape stop here
        ' and every other key keeps routing.
        e.Handled = True

        Select Case e.Key
            Case Key.F1
                '// Abre o Help da cobrança manutenção.
                Abrir_Ajuda(Tela_Enum)
            Case Key.F2
                ' F2 goes through the Confirmar handler and so through Abrir_Passo, which ignores
                ' it when no group is selected.
                B_Confirmar_Click(Nothing, Nothing)
            Case Key.Escape
                ' Escape hides this screen itself.
                Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)
            Case Else
                e.Handled = False
        End Select

    End Sub

    Private Sub Filial_Busca_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Filial_Busca.Clicou_Lupa

        ' The lambda lists only branches whose Ordem and Codigo are both above zero; a row with
        ' Codigo 0 or Ordem 0 is left out of the lookup.
        Controlador_Busca_Cobranca.Filtro.Detalhe_Filial.Selecionar(Tela_Raiz_Busca_Agrupada,
                                                                    Tela_Em_Si_Agrupada,
                                                                    "Filiais - Busca",
                                                                    Filial_Busca,
                                                                    Nothing,
                                                                    "",
                                                                    Function(F) F.Ordem > 0 AndAlso F.Codigo > 0,
                                                                    Nothing,
                                                                    Nothing,
                                                                    "",
                                                                    Nothing,
                                                                    Nothing,
                                                                    Nothing,
                                                                    Nothing,
                                                                    False,
                                                                    False,
                                                                    Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro,
                                                                    Nothing,
                                                                    0,
                                                                    True,
                                                                    True,
                                                                    True,
                                                                    "")

    End Sub

    ''' <summary>
    ''' The click returns at once, because Buscar_Cobranca is Async Sub and reports its own errors.
    ''' </summary>
    Private Sub B_Buscar_Cobranca_Click(sender As Object, e As RoutedEventArgs) Handles B_Buscar_Cobranca.Click

        '// Aqui faz a busca da cobrança.
        Buscar_Cobranca()

    End Sub

#Region " Configuração do Filtro "

#Region " Menu Opções de Cobrança - Pendências / Inclusões "

    ''' <summary>
    ''' The value returned for the clicked item is upper-cased before matching, so the three menu
    ''' names match regardless of case, and any other value does nothing. Each case opens a new
    ''' Tela_Busca_Cobranca_Pendencias with its own search type, parented to this screen and shown
    ''' over it.
    ''' </summary>
    Private Sub Menu_Opcoes_Cobranca_Click(sender As Object, e As RoutedEventArgs)

        Dim _Opcao As String = Funcoes.Menus.Retorna_Menu_Clicado(e.OriginalSource).ToUpper

        Select Case _Opcao

            Case "MENU_PENDENCIAS_HOJE"

                Dim _Tela_Pendencias = New Tela_Busca_Cobranca_Pendencias(Classe_Financeiro_Cobranca_Manutencao_Filtro.Enum_Tipo_Busca_Cobranca.Pendencia_Pago)

                '// Define a tela que está chamando a tela de seleção.
                _Tela_Pendencias.Tela_Pai = Me

                '// Exibe a tela na raiz da busca.
                Exibir_Tela(_Tela_Pendencias,
                            Tela_Raiz_Busca_Agrupada,
                            Tela_Em_Si_Agrupada,
                            True, 300, 0, True, Nothing, Nothing, True, Nothing)

            Case "MENU_PROTESTOS_NAO_RECEBIDOS"

                Dim _Tela_Protestos = New Tela_Busca_Cobranca_Pendencias(Classe_Financeiro_Cobranca_Manutencao_Filtro.Enum_Tipo_Busca_Cobranca.Incluir_Protesto)

                '// Define a tela que está chamando a tela de seleção.
                _Tela_Protestos.Tela_Pai = Me

                '// Exibe a tela na raiz da busca.
                Exibir_Tela(_Tela_Protestos,
                            Tela_Raiz_Busca_Agrupada,
                            Tela_Em_Si_Agrupada,
                            True, 300, 0, True, Nothing, Nothing, True, Nothing)

            Case "MENU_TITULOS_RETIRAR_PROTESTO"

                Dim _Tela_Retirar_Protestos = New Tela_Busca_Cobranca_Pendencias(Classe_Financeiro_Cobranca_Manutencao_Filtro.Enum_Tipo_Busca_Cobranca.Retirar_Protesto)

                '// Define a tela que está chamando a tela de seleção.
                _Tela_Retirar_Protestos.Tela_Pai = Me

                '// Exibe a tela na raiz da busca.
                Exibir_Tela(_Tela_Retirar_Protestos,
                            Tela_Raiz_Busca_Agrupada,
                            Tela_Em_Si_Agrupada,
                            True, 300, 0, True, Nothing, Nothing, True, Nothing)

        End Select

    End Sub

#End Region

#End Region

    ''' <summary>
    ''' Enter opens the selected group; with no selection the key is ignored. Abrir_Passo checks the
    ''' selection again itself.
    ''' </summary>
    Private Sub Lista_Agrupada_KeyDown(sender As Object, e As KeyEventArgs) Handles Lista_Agrupada.KeyDown

        '// Monta a cobrança automática.
        If e.Key = Key.Enter Then

            If Lista_Agrupada.SelectedItem IsNot Nothing Then

                '// Chama a abertura dos novos passos.
                Abrir_Passo()

            End If

        End If

    End Sub

    ''' <summary>
    ''' Opens the group when at least one item is selected. Abrir_Passo reads SelectedItem, so when
    ''' several are selected it uses the first selected one.
    ''' </summary>
    Private Sub Lista_Agrupada_DoubleClick(sender As Object, e As MouseEventArgs) Handles Lista_Agrupada.MouseDoubleClick

        '// Monta a cobrança automática.
        If Lista_Agrupada.SelectedItems.Count > 0 Then

            '// Chama a abertura dos novos passos.
            Abrir_Passo()

        End If

    End Sub

    ''' <summary>
    ''' Also reached from F2 in the screen's KeyDown handler.
    ''' </summary>
    Private Sub B_Confirmar_Click(sender As Object, e As RoutedEventArgs) Handles B_Confirmar.Click

        '// Verifica quais os passos submetidos a cobrança.
        Abrir_Passo()

    End Sub

#Region " Botões de Ação - Demais Filtros, Gravar e Limpar Filtros "

    ''' <summary>
    ''' Saves the current filter list. A failure is shown with its message, focus is handed to
    ''' B_Buscar_Cobranca, and nothing is retried.
    ''' </summary>
    Private Sub B_Gravar_Filtros_Click() Handles B_Gravar_Filtros.Click

        Try

            Controlador_Busca_Cobranca.Filtro.Gravar_Lista()

        Catch ex As Exception

            Exibir(Tela_Raiz_Busca_Agrupada,
                   Tela_Em_Si_Agrupada,
                   "Erro",
                   "Houve o erro abaixo ao gravar os filtros da tela de busca." & vbNewLine & vbNewLine & ex.Message,
                   Nothing,
                   Nothing,
                   False,
                   "",
                   Tamanhos_Dialogo_Modal.Media,
                   Nothing,
                   B_Buscar_Cobranca,
                   Nothing,
                   "",
                   System.Windows.TextAlignment.Center,
                   False,
                   True,
                   False)

        End Try

    End Sub

    Private Sub B_Limpar_Filtros_Click() Handles B_Limpar_Filtros.Click

        ' Resets the controller's Filtro through Limpar_Propriedades, the same call the customer
        ' lookup makes on its own filter before setting the type flags.
        Controlador_Busca_Cobranca.Filtro.Limpar_Propriedades()

    End Sub

#Region " Evento Click dos Botões do Expander "

    ''' <summary>
    ''' Preview runs before the text box sees the key, so Tab is consumed here: focus moves on from
    ''' Expander_Buscar rather than from the text box, and the customer menu is unchecked. Other
    ''' keys are released to the control. The handlers below follow the same pattern, each with its
    ''' own menu.
    ''' </summary>
    Private Sub Busca_Cliente_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Cliente_Busca.PreviewKeyDown

        e.Handled = True

        Select Case e.Key
            Case Key.Tab
                '// Coloca o foco no próximo campo.
                Expander_Buscar.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

                '// Fecha o Menu..
                M_Cliente.IsChecked = False
            Case Else
                e.Handled = False
        End Select

    End Sub

    Private Sub Vendedor_Busca_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Vendedor_Busca.PreviewKeyDown

        e.Handled = True

        Select Case e.Key
            Case Key.Tab
                '// Coloca o foco no próximo campo.
                Expander_Buscar.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

                '// Fecha o Menu..
                M_Vendedor.IsChecked = False
            Case Else
                e.Handled = False
        End Select

    End Sub

    ''' <summary>
    ''' Tab from Cupom unchecks M_Dados_Fiscais, the menu whose close handler also updates Nota.
    ''' </summary>
    Private Sub Cupom_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Cupom.PreviewKeyDown

        e.Handled = True

        Select Case e.Key
            Case Key.Tab
                '// Coloca o foco no próximo campo.
                Expander_Buscar.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

                '// Fecha o Menu..
                M_Dados_Fiscais.IsChecked = False
            Case Else
                e.Handled = False
        End Select

    End Sub

    Private Sub Valor_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Valor.PreviewKeyDown

        e.Handled = True

        Select Case e.Key
            Case Key.Tab
                '// Coloca o foco no próximo campo.
                Expander_Buscar.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

                '// Fecha o Menu..
                M_Valor.IsChecked = False
            Case Else
                e.Handled = False
        End Select

    End Sub

    ''' <summary>
    ''' Tab is handled on the end date field, which unchecks the due-date menu that also holds
    ''' Venc_Inicio.
    ''' </summary>
    Private Sub Venc_Ate_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Venc_Ate.PreviewKeyDown

        e.Handled = True

        Select Case e.Key
            Case Key.Tab
                '// Coloca o foco no próximo campo.
                Expander_Buscar.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

                '// Fecha o Menu..
                M_Vencimento.IsChecked = False
            Case Else
                e.Handled = False
        End Select

    End Sub

    Private Sub Emissao_Ate_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Emissao_Ate.PreviewKeyDown

        e.Handled = True

        Select Case e.Key
            Case Key.Tab
                '// Coloca o foco no próximo campo.
                Expander_Buscar.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

                '// Fecha o Menu..
                M_Emissao.IsChecked = False
            Case Else
                e.Handled = False
        End Select

    End Sub

    Private Sub Sequencia_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Sequencia.PreviewKeyDown

        e.Handled = True

        Select Case e.Key
            Case Key.Tab
                '// Coloca o foco no próximo campo.
                Expander_Buscar.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

                '// Fecha o Menu..
                M_Sequencia.IsChecked = False
            Case Else
                e.Handled = False
        End Select

    End Sub

    Private Sub Nosso_Numero_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Nosso_Numero.PreviewKeyDown

        e.Handled = True

        Select Case e.Key
            Case Key.Tab
                '// Coloca o foco no próximo campo.
                Expander_Buscar.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

                '// Fecha o Menu..
                M_Nosso_Numero.IsChecked = False
            Case Else
                e.Handled = False
        End Select

    End Sub

#End Region

#End Region

    ''' <summary>
    ''' An explicit UpdateSource writes the current text into the bound filter property when the
    ''' submenu closes, so the value is in the filter before a search builds it.
    ''' </summary>
    Private Sub M_Vendedor_SubmenuClosed(sender As Object, e As RoutedEventArgs) Handles M_Vendedor.SubmenuClosed

        Vendedor_Busca.GetBindingExpression(TextBox.TextProperty).UpdateSource()

    End Sub

    ''' <summary>
    ''' Same write for the customer text.
    ''' </summary>
    Private Sub M_Cliente_SubmenuClosed(sender As Object, e As RoutedEventArgs) Handles M_Cliente.SubmenuClosed

        Cliente_Busca.GetBindingExpression(TextBox.TextProperty).UpdateSource()

    End Sub

    ''' <summary>
    ''' Both fiscal-data fields are written, Nota first and then Cupom.
    ''' </summary>
    Private Sub M_Dados_Fiscais_SubmenuClosed(sender As Object, e As RoutedEventArgs) Handles M_Dados_Fiscais.SubmenuClosed

        Nota.GetBindingExpression(TextBox.TextProperty).UpdateSource()
        Cupom.GetBindingExpression(TextBox.TextProperty).UpdateSource()

    End Sub

    Private Sub M_Valor_SubmenuClosed(sender As Object, e As RoutedEventArgs) Handles M_Valor.SubmenuClosed

        ' The comparison option is written before the value, so the filter has both parts of the
        ' value condition.
        Valor_Opcoes.GetBindingExpression(Selector.SelectedValueProperty).UpdateSource()
        Valor.GetBindingExpression(ValorProperty).UpdateSource()

    End Sub

    Private Sub M_Vencimento_SubmenuClosed(sender As Object, e As RoutedEventArgs) Handles M_Vencimento.SubmenuClosed

        ' Date fields are refreshed through their own Atualiza_Data rather than a binding
        ' expression, the start date before the end date.
        Venc_Inicio.Atualiza_Data()
        Venc_Ate.Atualiza_Data()

    End Sub

    Private Sub M_Emissao_SubmenuClosed(sender As Object, e As RoutedEventArgs) Handles M_Emissao.SubmenuClosed

        Emissao_Inicio.Atualiza_Data()
        Emissao_Ate.Atualiza_Data()

    End Sub

    ''' <summary>
    ''' Writes the sequence text into its bound filter property on close.
    ''' </summary>
    Private Sub M_Sequencia_SubmenuClosed(sender As Object, e As RoutedEventArgs) Handles M_Sequencia.SubmenuClosed

        Sequencia.GetBindingExpression(TextBox.TextProperty).UpdateSource()

    End Sub

    ''' <summary>
    ''' Writes the Nosso_Numero text into its bound filter property on close.
    ''' </summary>
    Private Sub M_Nosso_Numero_SubmenuClosed(sender As Object, e As RoutedEventArgs) Handles M_Nosso_Numero.SubmenuClosed

        Nosso_Numero.GetBindingExpression(TextBox.TextProperty).UpdateSource()

    End Sub

#End Region

End Class
