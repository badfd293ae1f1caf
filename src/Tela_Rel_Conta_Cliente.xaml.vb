' Collects the filters for a customer account report and opens that report: branch, customer,
' customer class, two salespeople and a start and end date. All of these are bound to the
' Controlador instance that serves as the DataContext. Printing goes from btnImprimir_Click to
' Controlador.Pesquisar_Conta_Caderno and finishes in Controlador_Pesquisa_Concluida, which opens
' the report and re-enables the print button. Each of the customer and salesperson lookups builds
' a new Tela_Busca_Simples and animates the host window up to the search's minimum size. Its
' Terminou_Pesquisa handler shrinks the window back to Tela_Raiz's minimum size and copies the
' chosen record into the matching Controlador detail.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Classe_Dados.Util.Log
Imports S9_Classe_Dados.Util.Log.Enum

Public Class Tela_Rel_Conta_Cliente
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

#Region "Propriedades"

    ''' <summary>
    ''' Created when the field is initialised, before the constructor body runs, so it already
    ''' exists when DataContext is set. WithEvents lets Controlador_Pesquisa_Concluida subscribe
    ''' through its Handles clause.
    ''' </summary>
    Public WithEvents Controlador As New S9_Classes.Classe_Conta_Cliente_Relatorio
    ''' <summary>
    ''' Each lookup click assigns a new instance to these WithEvents fields. VB then unhooks the
    ''' Handles-based Terminou_Pesquisa handler from the old instance and hooks it to the new one,
    ''' so only the latest search reports back.
    ''' </summary>
    Private WithEvents _Pesquisa_Cliente As Tela_Busca_Simples(Of
                                            S9_Classe_Dados.S9DbContext,
                                            S9_Classe_Dados.Cli_For,
                                            S9_Classe_Dados.Cli_For_Movimento,
                                            S9_Classes.Classe_Cli_For,
                                            Tela_Cli_For)
    Private WithEvents _Pesquisa_Funcionarios1 As Tela_Busca_Simples(Of
                                            S9_Classe_Dados.S9DbContext,
                                            S9_Classe_Dados.Funcionarios,
                                            S9_Classe_Dados.Funcionarios,
                                            S9_Classes.Classe_Funcionarios,
                                            Tela_Funcionarios)
    Private WithEvents _Pesquisa_Funcionarios2 As Tela_Busca_Simples(Of
                                           S9_Classe_Dados.S9DbContext,
                                           S9_Classe_Dados.Funcionarios,
                                           S9_Classe_Dados.Funcionarios,
                                           S9_Classes.Classe_Funcionarios,
                                           Tela_Funcionarios)

    ''' <summary>
    ''' Passed as the duration argument to every size animation and to every fade-in on this screen.
    ''' </summary>
    Private Tempo As Decimal = 100
#End Region

    Public Sub New()
        InitializeComponent()
        ' Runs after InitializeComponent, so the XAML bindings resolve against Controlador once
        ' the controls exist.
        Me.DataContext = Controlador
    End Sub

#Region "Teclado"
    Private Sub Tela_Rel_Conta_Cliente_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Marked handled up front. Each branch that does not act on the key resets this to False,
        ' so unrelated keys keep routing to other handlers.
        e.Handled = True
        Dim Controlador_Pressionado As Boolean
        ' Bitmask test, so extra modifiers still count. With Ctrl+Shift held, Modifiers is Control
        ' Or Shift, and And-ing it with Control gives Control, so the test is True.
        Controlador_Pressionado = ((Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control)

        Select Case e.Key

            Case Key.P
                If Controlador_Pressionado = True Then
                    ' btnImprimir_Click disables this button while a print is in progress.
                    ' Checking IsEnabled stops Ctrl+P from starting a second print before the
                    ' first one finishes.
                    If btnImprimir.IsEnabled Then
                        btnImprimir_Click()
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

#End Region

#Region "Carregar"

    Private Sub Tela_Rel_Conta_Cliente_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local keeps its value across calls on this instance. WPF can raise Loaded again
        ' when the control is re-added to the visual tree, and this flag limits the initial focus
        ' on Text_Filial to the first load.
        Static Carregado As Boolean = False

        If Carregado = True Then

            Exit Sub
        End If

        Carregado = True

        Text_Filial.Focus()

    End Sub

#End Region

#Region "Imprimir"
    ''' <summary>
    ''' Has no parameters, which VB's relaxed delegates allow for a Handles clause, so the KeyDown
    ''' handler can also call it directly. Each catch re-enables the button. On success it stays
    ''' disabled until Controlador_Pesquisa_Concluida turns it back on.
    ''' </summary>
    Private Sub btnImprimir_Click() Handles btnImprimir.Click
        btnImprimir.IsEnabled = False
        Dim Mensagem_Erro As String = ""
        Dim Campo As Object = Nothing

        Try
            Controlador.Pesquisar_Conta_Caderno()
            Dim descricao As String =
                $"Imprimiu relatório - {JaltaRio_Funcoes.Ex_Enumeradores.Ler_Nome(Controlador.Tipo)}"
            ' Reached only when Pesquisar_Conta_Caderno did not throw, so failed validations are
            ' never logged as a printed report. The description adds the display name of
            ' Controlador.Tipo.
            Log.Escrever(Modulo.Relatorio_Financeiro,
                     Telas.Relatorio_Conta_Cliente_Caderno,
                     Acao_INTERMEDIARIO.Visualizar,
                     descricao)

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco

            ' Only "Data Inicial" and "Data Final" are mapped. Each one puts the message on its
            ' date picker and passes that picker to the dialog. Any other field name leaves Campo
            ' as Nothing and Mensagem_Erro as "".
            Select Case ex.Nome_Campo
                Case "Data Inicial"
                    Dtp_Inicial.Mensagem_Erro = ex.Message
                    Mensagem_Erro = ex.Message
                    Campo = Dtp_Inicial

                Case "Data Final"
                    Dtp_Final.Mensagem_Erro = ex.Message
                    Mensagem_Erro = ex.Message
                    Campo = Dtp_Final
            End Select

            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Mensagem_Erro, Nothing, Nothing, _
                                                False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.G, Nothing,
                                                Campo)

            btnImprimir.IsEnabled = True
        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Incorreto

            ' Unlike the branch above, the dialog here takes ex.Message directly. An unmapped
            ' field name still shows the text and only loses the control passed as Campo.
            Select Case ex.Nome_Campo
                Case "Filial Acesso"
                    Text_Filial.Mensagem_Erro = ex.Message
                    Campo = Text_Filial

            End Select

            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing,
                                                False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.G, Nothing,
                                                Campo)

            btnImprimir.IsEnabled = True
        Catch ex As Exception
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing,
                                                False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.G, Nothing,
                                                btnImprimir)
            btnImprimir.IsEnabled = True
        End Try
    End Sub
#End Region

#Region "Pesquisar"
    Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida
        ' Marks the event handled before either branch runs, including the error path that exits
        ' early.
        e.Handled = True

        If e.Exception IsNot Nothing Then
            ' The callback moves keyboard focus to the next element once the dialog is dealt with.
            ' The button is re-enabled because the print attempt ended here.
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message, Nothing, Nothing,
                                      False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.G, Nothing, Nothing,
                                      Sub() MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)))
            btnImprimir.IsEnabled = True
            Exit Sub
        End If

        ' A circular wait indicator is shown while the report is opened; the opening work runs in
        ' the callback passed to Exibir_Tela.
        Dim Espera As New S9_Funcoes.Espera_Circular

        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Espera, Tela_Raiz, _
                    Tela_Em_Si, False, 100, 0, True,
                      Async Sub()
                          Dim Filail_Logo As String = ""
                          Filail_Logo = S9_Ambiente.Ambiente.Filial_Atual.Instancia.Logotipo_Pequena

                          ' The report work is queued on this screen's Dispatcher, so Controlador
                          ' and the button are touched on the UI thread whichever thread runs the
                          ' callback.
                          Dispatcher.BeginInvoke(
                            Sub()
                                ' Assigned before Abrir_Relatorio so the value is already in place
                                ' when the report opens.
                                S9_Classes.Relatorio.Retorno_Foco = btnImprimir
                                Controlador.Abrir_Relatorio()
                                btnImprimir.IsEnabled = True
                            End Sub)
                      End Sub)

    End Sub
#End Region

#Region "Selecionar"

#Region "Filial"

    Private Sub Text_Filial_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Filial.Clicou_Lupa

        ' Seeds the branch search with the current Text_Filial text. The other lookups follow the
        ' same argument pattern, each naming the next field in the chain Filial, Cliente,
        ' Classe_Cliente, Vendedor1, Vendedor2, Dtp_Inicial.
        Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Text_Cliente,
                     Nothing, Text_Filial.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing,
                     New Thickness(10, 50, 10, 10), Text_Filial, False, False,
                     S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, Nothing, 0, False, True, True, "")

    End Sub
#End Region

#Region "Cliente"
    Private Sub Text_Cliente_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Cliente.Clicou_Lupa
        _Pesquisa_Cliente =
         New Tela_Busca_Simples(Of
                                            S9_Classe_Dados.S9DbContext,
                                            S9_Classe_Dados.Cli_For,
                                            S9_Classe_Dados.Cli_For_Movimento,
                                            S9_Classes.Classe_Cli_For,
                                            Tela_Cli_For)(
                                            "Clientes - Busca",
                                            New String() {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
                                            "Estilo_Expander_Busca_Financeiro",
                                            "Estilo_Borda_Externa_Financeiro", "Nome",
                                            New CustomerSupplierSearchFilterView())

        ' Photo loading follows the template the user switches to and is on only for the complete
        ' layout.
        AddHandler _Pesquisa_Cliente.Alterou_Template,
            Sub(send As Object, Nome_Template As String) _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")

        ' VB reads the second "=" as a comparison. Pesquisar_Fotos therefore becomes True only
        ' when Layout_Inicial is "Busca_Completa_CliFor"; for example, "Busca_Simples_CliFor"
        ' gives False.
        Me._Pesquisa_Cliente.Controlador.Pesquisar_Fotos =
                Me._Pesquisa_Cliente.Layout_Inicial = "Busca_Completa_CliFor"

        With DirectCast(Me._Pesquisa_Cliente.Controlador.Controlador_Filtro, S9_Classes.Classe_Configuracoes_Filtros_Cli_For)
            ' Clears the filter before narrowing it, so the search covers only active records of
            ' the customer type, three per page, whatever an earlier filter held.
            .Limpar_Propriedades()
            .Tipo_Cliente = True
            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = False
            .Tipo_Funcionario = False
            .Todos_Ativo_Inativo = False
            .Ativo = True
            .Registros_Pagina = 3
        End With

        ' These minimums serve both as the animation targets and as the final sizes written in the
        ' completion callbacks below.
        Me._Pesquisa_Cliente.MinHeight = 432
        Me._Pesquisa_Cliente.MinWidth = 908

        With Me
            ' Height is animated first, and its completion widens the host. The width animation's
            ' completion then opens the search. Only a JaltaRioJanela_Host gets its size set
            ' directly.
            S9_Funcoes.Modulo_Animacoes.Animar_Altura(.Janela_Responsavel, Me._Pesquisa_Cliente.MinHeight,
                                          (.Tempo), (0),
                                          Sub()

                                              .Height = Me._Pesquisa_Cliente.MinHeight

                                              If TypeOf .Janela_Responsavel Is JaltaRioControls.JaltaRioJanela_Host Then
                                                  .Janela_Responsavel.Width = _Pesquisa_Cliente.MinWidth
                                              End If

                                          End Sub)
            S9_Funcoes.Modulo_Animacoes.Animar_Largura(.Janela_Responsavel, _Pesquisa_Cliente.MinWidth,
                                (.Tempo), (0),
                                Sub()
                                    Me._Pesquisa_Cliente.Opacity = 0
                                    Me._Pesquisa_Cliente.Abrir_Selecao(Me.Tela_Raiz, Me.Tela_Em_Si, Me.Text_Classe_Cliente,
                                                                     Text_Cliente.Text, New Thickness(10, 50, 10, 50),
                                                                     Me.Text_Cliente, False, True, True, True, True)
                                    JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(Me._Pesquisa_Cliente, Tempo)
                                    .Width = _Pesquisa_Cliente.MinWidth
                                    If TypeOf .Janela_Responsavel Is JaltaRioControls.JaltaRioJanela_Host Then
                                        .Janela_Responsavel.Height = _Pesquisa_Cliente.MinHeight
                                    End If
                                End Sub)
        End With

    End Sub
    ''' <summary>
    ''' The window shrinks back to Tela_Raiz's minimum size before the cancel check, so it is
    ''' restored whether or not a customer was chosen.
    ''' </summary>
    Private Sub _Pesquisa_Cliente_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As S9_Classe_Dados.Cli_For_Movimento) Handles _Pesquisa_Cliente.Terminou_Pesquisa

        With Me
            S9_Funcoes.Modulo_Animacoes.Animar_Altura(Me.Janela_Responsavel, Me.Tela_Raiz.MinHeight,
                                              Tempo, 0,
                                              Sub() Me.Height = Me.Tela_Raiz.MinHeight, True)

            S9_Funcoes.Modulo_Animacoes.Animar_Largura(Me.Janela_Responsavel, Me.Tela_Raiz.MinWidth,
                                Tempo, 0, Sub() Me.Width = Me.Tela_Raiz.MinWidth, True)

            ' Nothing is written when the search is cancelled or returns no entity, so the current
            ' customer detail stays as it was.
            If Cancelado = True Or Entidade_Selecionada Is Nothing Then
                Exit Sub
            End If

        End With

        With Me.Controlador.Detalhe_Cliente

            ' The three values are written between setting Desabilita_Buscas to True and back to
            ' False, so whatever the detail does when these change runs with the flag set.
            .Desabilita_Buscas = True
            ' The handler receives a Cli_For_Movimento, and DirectCast throws InvalidCastException
            ' if that object is not a Cli_For.
            .Valor_Salvar = DirectCast(Entidade_Selecionada, S9_Classe_Dados.Cli_For).Ordem
            .Valor_Chave = DirectCast(Entidade_Selecionada, S9_Classe_Dados.Cli_For).Codigo
            .Valor_Detalhe = DirectCast(Entidade_Selecionada, S9_Classe_Dados.Cli_For).Nome
            .Desabilita_Buscas = False

        End With


    End Sub
#End Region

#Region "Classes de Clientes"

    ''' <summary>
    ''' Starts the class search from the current Text_Classe_Cliente text, with Text_Vendedor1 as
    ''' the next field in the chain.
    ''' </summary>
    Private Sub Text_Classe_Cliente_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Classe_Cliente.Clicou_Lupa

        Controlador.Detalhe_Classe_Cliente.Selecionar(Tela_Raiz, Tela_Em_Si, "Classes de Clientes - Busca", Text_Vendedor1,
                     Nothing, Text_Classe_Cliente.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing,
                     New Thickness(10, 50, 10, 10), Text_Classe_Cliente, False, False,
                     S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, Nothing, 0, False, True, True, "")

    End Sub

#End Region

#Region "Vendedores"

#Region "Vendedor1"
    Private Sub Text_Vendedor1_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Vendedor1.Clicou_Lupa

        ' Built again on every click, with the salesperson filter view and the Financeiro styles,
        ' like the customer search.
        _Pesquisa_Funcionarios1 =
                New Tela_Busca_Simples(Of
                                            S9_Classe_Dados.S9DbContext,
                                            S9_Classe_Dados.Funcionarios,
                                            S9_Classe_Dados.Funcionarios,
                                            S9_Classes.Classe_Funcionarios,
                                            Tela_Funcionarios
                                            )("Funcionários  - Busca",
                                              New String() {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios",
                                                            "Busca_Completa_Funcionarios"},
                                              "Estilo_Expander_Busca_Financeiro",
                                              "Estilo_Borda_Externa_Financeiro", "Nome",
                                              New Tela_Funcionarios_Busca_Filtro)

        AddHandler _Pesquisa_Funcionarios1.Alterou_Template,
            Sub(send As Object, Nome_Template As String) _Pesquisa_Funcionarios1.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_Funcionarios")

        ' Unlike the customer filter, Limpar_Propriedades is not called. Only the salesperson
        ' flags and the page size are set, and any other filter property keeps its previous value.
        With DirectCast(_Pesquisa_Funcionarios1.Controlador.Controlador_Filtro, S9_Classes.Classe_Configuracoes_Filtros_Funcionarios)
            .Vendedor = True
            .Tecnico = False
            .Vendedor_Tecnico = False
            .Todos_Vendedor_Tecnico = False
            .Registros_Pagina = 3
        End With

        ' The salesperson search needs 100 more height than the customer search; the width is the
        ' same 908.
        Me._Pesquisa_Funcionarios1.MinHeight = 532
        Me._Pesquisa_Funcionarios1.MinWidth = 908

        With Me
            ' Uses the same height-then-width sequence as the customer lookup, with these search
            ' minimums as the targets.
            S9_Funcoes.Modulo_Animacoes.Animar_Altura(Me.Janela_Responsavel, Me._Pesquisa_Funcionarios1.MinHeight,
                                (Tempo), 0,
                                    Sub()
                                        Me.Height = _Pesquisa_Funcionarios1.MinHeight
                                        If TypeOf Me.Janela_Responsavel Is JaltaRioControls.JaltaRioJanela_Host Then
                                            Me.Janela_Responsavel.Width = _Pesquisa_Funcionarios1.MinWidth
                                        End If

                                    End Sub)
            S9_Funcoes.Modulo_Animacoes.Animar_Largura(Me.Janela_Responsavel, Me._Pesquisa_Funcionarios1.MinWidth,
                               (Tempo), 0,
                               Sub()
                                   Me._Pesquisa_Funcionarios1.Opacity = 0
                                   ' Text_Vendedor2 is the next field in the chain, and the
                                   ' selection starts from the current Text_Vendedor1 text.
                                   Me._Pesquisa_Funcionarios1.Abrir_Selecao(Me.Tela_Raiz, Me.Tela_Em_Si, Me.Text_Vendedor2,
                                                                           Text_Vendedor1.Text, New Thickness(10, 50, 10, 10),
                                                                           Me.Text_Vendedor1, False, True, True, True, True)
                                   JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(Me._Pesquisa_Funcionarios1, Tempo)
                                   Me.Width = Me._Pesquisa_Funcionarios1.MinWidth
                                   If TypeOf Me.Janela_Responsavel Is JaltaRioControls.JaltaRioJanela_Host Then
                                       Me.Janela_Responsavel.Height = _Pesquisa_Funcionarios1.MinHeight
                                   End If
                               End Sub)
        End With

    End Sub
#End Region

#Region "Vendedor2"
    Private Sub Text_Vendedor2_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Vendedor2.Clicou_Lupa

        ' A separate instance and field from Vendedor1, so each salesperson field gets its own
        ' Terminou_Pesquisa handler and its own Controlador detail.
        _Pesquisa_Funcionarios2 =
                New Tela_Busca_Simples(Of
                                            S9_Classe_Dados.S9DbContext,
                                            S9_Classe_Dados.Funcionarios,
                                            S9_Classe_Dados.Funcionarios,
                                            S9_Classes.Classe_Funcionarios,
                                            Tela_Funcionarios
                                            ) _
                                            ("Funcionários  - Busca",
                                             New String() {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios",
                                                           "Busca_Completa_Funcionarios"},
                                             "Estilo_Expander_Busca_Financeiro",
                                             "Estilo_Borda_Externa_Financeiro", "Nome",
                                             New Tela_Funcionarios_Busca_Filtro)

        AddHandler _Pesquisa_Funcionarios2.Alterou_Template,
            Sub(send As Object, Nome_Template As String) _Pesquisa_Funcionarios2.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_Funcionarios")

        With DirectCast(_Pesquisa_Funcionarios2.Controlador.Controlador_Filtro, S9_Classes.Classe_Configuracoes_Filtros_Funcionarios)
            .Vendedor = True
            .Tecnico = False
            .Vendedor_Tecnico = False
            .Todos_Vendedor_Tecnico = False
            .Registros_Pagina = 3
        End With

        Me._Pesquisa_Funcionarios2.MinHeight = 532
        Me._Pesquisa_Funcionarios2.MinWidth = 908

        With Me

            S9_Funcoes.Modulo_Animacoes.Animar_Altura(Me.Janela_Responsavel, Me._Pesquisa_Funcionarios2.MinHeight,
                               (Tempo), 0,
                                   Sub()
                                       Me.Height = _Pesquisa_Funcionarios2.MinHeight
                                       If TypeOf Me.Janela_Responsavel Is JaltaRioControls.JaltaRioJanela_Host Then
                                           Me.Janela_Responsavel.Width = _Pesquisa_Funcionarios2.MinWidth
                                       End If
                                   End Sub)

            S9_Funcoes.Modulo_Animacoes.Animar_Largura(Me.Janela_Responsavel, Me._Pesquisa_Funcionarios2.MinWidth,
                               (Tempo), 0,
                               Sub()
                                   Me._Pesquisa_Funcionarios2.Opacity = 0
                                   ' As the last lookup in the chain, it names Dtp_Inicial as the
                                   ' next field.
                                   Me._Pesquisa_Funcionarios2.Abrir_Selecao(Me.Tela_Raiz, Me.Tela_Em_Si, Me.Dtp_Inicial,
                                                                          Text_Vendedor2.Text, New Thickness(10, 50, 10, 10),
                                                                          Me.Text_Vendedor2, False, True, True, True, True)
                                   JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(Me._Pesquisa_Funcionarios2, Tempo)
                                   Me.Width = Me._Pesquisa_Funcionarios2.MinWidth

                                   If TypeOf Me.Janela_Responsavel Is JaltaRioControls.JaltaRioJanela_Host Then
                                       Me.Janela_Responsavel.Height = _Pesquisa_Funcionarios2.MinHeight
                                   End If

                               End Sub)

        End With

    End Sub
#End Region

    ''' <summary>
    ''' Mirrors the customer handler, but the entity is already a Funcionarios, so no cast is
    ''' needed.
    ''' </summary>
    Private Sub _Pesquisa_Funcionarios1_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As S9_Classe_Dados.Funcionarios) Handles _Pesquisa_Funcionarios1.Terminou_Pesquisa

        With Me
            S9_Funcoes.Modulo_Animacoes.Animar_Altura(Me.Janela_Responsavel, Me.Tela_Raiz.MinHeight,
                                              Tempo, 0,
                                              Sub() Me.Height = Me.Tela_Raiz.MinHeight, True)

            S9_Funcoes.Modulo_Animacoes.Animar_Largura(Me.Janela_Responsavel, Me.Tela_Raiz.MinWidth,
                                Tempo, 0, Sub() Me.Width = Me.Tela_Raiz.MinWidth, True)

            If Cancelado = True Or Entidade_Selecionada Is Nothing Then
                Exit Sub
            End If

        End With

        With Me.Controlador.Detalhe_Vendedor1

            .Desabilita_Buscas = True
            .Valor_Salvar = Entidade_Selecionada.Ordem
            .Valor_Chave = Entidade_Selecionada.Codigo
            ' The salesperson detail shows Apelido, where the customer detail shows Nome.
            .Valor_Detalhe = Entidade_Selecionada.Apelido
            .Desabilita_Buscas = False

        End With


    End Sub
    ''' <summary>
    ''' Same steps as the Vendedor1 handler, but it writes into Detalhe_Vendedor2.
    ''' </summary>
    Private Sub _Pesquisa_Funcionarios2_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As S9_Classe_Dados.Funcionarios) Handles _Pesquisa_Funcionarios2.Terminou_Pesquisa

        With Me
            S9_Funcoes.Modulo_Animacoes.Animar_Altura(Me.Janela_Responsavel, Me.Tela_Raiz.MinHeight,
                                              Tempo, 0,
                                              Sub() Me.Height = Me.Tela_Raiz.MinHeight, True)

            S9_Funcoes.Modulo_Animacoes.Animar_Largura(Me.Janela_Responsavel, Me.Tela_Raiz.MinWidth,
                               Tempo, 0, Sub() Me.Width = Me.Tela_Raiz.MinWidth, True)

            If Cancelado = True Or Entidade_Selecionada Is Nothing Then
                Exit Sub
            End If

        End With

        With Me.Controlador.Detalhe_Vendedor2

            .Desabilita_Buscas = True
            .Valor_Salvar = Entidade_Selecionada.Ordem
            .Valor_Chave = Entidade_Selecionada.Codigo
            .Valor_Detalhe = Entidade_Selecionada.Apelido
            .Desabilita_Buscas = False

        End With


    End Sub
#End Region

#End Region

#Region "Geral"
    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        ' Marking the tunnelling event handled stops the double-click from reaching the controls
        ' inside Botoes_Controle_Tela or raising their bubbling MouseDoubleClick.
        e.Handled = True
    End Sub
#End Region

#Region "Sincronização"
    Private Sub Dtp_Final_Data_Selecionada_Changed(sender As Object, e As RoutedEventArgs) Handles Dtp_Final.Data_Selecionada_Changed

        ' Choosing a final date clears the start-date error and warning left by the print
        ' validation. This happens only when an error is showing, so a warning on its own is left
        ' alone.
        If String.IsNullOrEmpty(Dtp_Inicial.Mensagem_Erro) = False Then
            Dtp_Inicial.Mensagem_Erro = ""
            Dtp_Inicial.Mensagem_Atencao = ""
        End If

    End Sub
#End Region

End Class
