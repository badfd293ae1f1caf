' Drives a dockable report screen for orders, whose XAML binds to a report controller through its
' DataContext. Magnifier clicks on the branch, supplier, client and product fields open lookups.
' For all but the branch, the screen first grows to the lookup's minimum size with a height
' animation and then a width animation, and the lookup opens when the width animation completes.
' When a lookup ends, the screen shrinks back to Tela_Raiz's minimum size and the chosen entity's
' values go into the matching controller detail. Printing checks the Corporate permission and
' starts the controller's search. The search-completed handler then shows either the error or a
' wait screen, and after that the report.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRio_Funcoes

Public Class Tela_Rel_Encomendas
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

#Region "Variaveis"

    ''' <summary>
    ''' Report controller, also the DataContext. WithEvents lets Pesquisa_Concluida reach the
    ''' handler below, which follows the print button's search with the report.
    ''' </summary>
    Private WithEvents Controlador As New S9_Classes.Classe_Encomendas_Relatorio

    ''' <summary>
    ''' Wait indicator shown by Controlador_Pesquisa_Concluida before the report opens.
    ''' </summary>
    Private Tela_Espera As New S9_Funcoes.Espera_Circular

    ''' <summary>
    ''' Duration passed to every grow and shrink animation of the supplier and client lookups. The
    ''' product lookup passes the literal 100 instead.
    ''' </summary>
    Private Tempo As Decimal = 100

    Private _Buscando_Prod_Serv As Boolean = False

    Private _Buscando_Codigo As Boolean

#End Region

    Public Sub New()
        InitializeComponent()
        ' Bindings in the XAML resolve against the controller, so field values typed on screen
        ' land in its properties without code here.
        Me.DataContext = Controlador
    End Sub

#Region "Eventos da tela"

#Region "Pesquisa Filial"

    ''' <summary>
    ''' The branch lookup is delegated entirely to the controller's detail object. Unlike the other
    ''' lookups, it does not resize or animate the screen here.
    ''' </summary>
    Private Sub Text_Filial_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Filial.Clicou_Lupa
        Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Text_Fornecedor, Nothing, Text_Filial.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(10, 40, 10, 10), Nothing, False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, False, True, True, "")
    End Sub

#End Region

#Region "Pesquisa Fornecedor"

    ''' <summary>
    ''' Held as a WithEvents field, not a local, so _Pesquisa_Fornecedor_Terminou_Pesquisa can
    ''' receive its result. A new instance replaces it on every magnifier click.
    ''' </summary>
    Private WithEvents _Pesquisa_Fornecedor As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Cli_For, S9_Classe_Dados.Cli_For_Movimento, S9_Classes.Classe_Cli_For, Tela_Cli_For)

    ''' <summary>
    ''' Builds a fresh supplier lookup each time, restricted by its filter to active suppliers, and
    ''' grows the screen to fit it before showing it.
    ''' </summary>
    Private Sub Text_Fornecedor_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Fornecedor.Clicou_Lupa

        _Pesquisa_Fornecedor = New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Cli_For, S9_Classe_Dados.Cli_For_Movimento, S9_Classes.Classe_Cli_For, Tela_Cli_For)("Fornecedores - Busca", New String() {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New CustomerSupplierSearchFilterView(), Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, S9_Ambiente.Ambiente.Versao_Shop.Todas, New S9_Classes.Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)

        ' Photos are searched only while the complete template is shown. Switching templates
        ' toggles that flag, so lighter layouts skip photo loading.
        AddHandler _Pesquisa_Fornecedor.Alterou_Template, Sub(send, Nome_Template)
                                                              _Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")
                                                          End Sub

        ' Sets the flag once from the starting layout, because Alterou_Template fires only on
        ' later template changes.
        _Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = _Pesquisa_Fornecedor.Layout_Inicial = "Busca_Completa_CliFor"

        With _Pesquisa_Fornecedor.Controlador.Controlador_Filtro
            ' Clears the filter first, so only the flags set below apply and nothing left over
            ' from the controller's defaults is kept.
            .Limpar_Propriedades()

            .Tipo_Cliente = False
            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = True
            .Tipo_Funcionario = False
            .Todos_Ativo_Inativo = False
            .Ativo = True
            .Registros_Pagina = 3
        End With

        _Pesquisa_Fornecedor.MinHeight = 532
        _Pesquisa_Fornecedor.MinWidth = 908

        ' The host window is captured here so both animation callbacks below can resize it.
        Dim Janela As Window = Janela_Responsavel

        ' The height animation runs first. On completion it pins Me.Height, because the
        ' animation's end value is not left in place by the call (its last argument is False).
        ' When the host is a JaltaRioJanela_Host, it also sets the window width.
        S9_Funcoes.Modulo_Animacoes.Animar_Altura(Me, Me.ActualHeight, _Pesquisa_Fornecedor.MinHeight, Nothing, Tempo, 0, Sub()
                                                                                                                                Me.Height = _Pesquisa_Fornecedor.MinHeight
                                                                                                                                If TypeOf Janela Is JaltaRioControls.JaltaRioJanela_Host Then
                                                                                                                                    Janela.Width = _Pesquisa_Fornecedor.MinWidth
                                                                                                                                End If
                                                                                                                            End Sub, False)
        ' The lookup is opened only when the width animation completes, after the screen has room.
        ' It starts at opacity 0, and Exibir then fades it in over the same Tempo.
        S9_Funcoes.Modulo_Animacoes.Animar_Largura(Me, Me.ActualWidth, _Pesquisa_Fornecedor.MinWidth, Nothing, Tempo, 0, Sub()
                                                                                                                               _Pesquisa_Fornecedor.Opacity = 0
                                                                                                                               _Pesquisa_Fornecedor.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Text_Cliente, Text_Fornecedor.Text, New Thickness(10, 40, 10, 10), Text_Fornecedor, False, True, True, True, True)
                                                                                                                               _Pesquisa_Fornecedor.Exibir(Tempo, 0, Nothing, True)
                                                                                                                               Me.Width = _Pesquisa_Fornecedor.MinWidth
                                                                                                                               If TypeOf Janela Is JaltaRioControls.JaltaRioJanela_Host Then
                                                                                                                                   Janela.Height = _Pesquisa_Fornecedor.MinHeight
                                                                                                                               End If
                                                                                                                           End Sub, False)
    End Sub

#End Region

#Region "Pesquisa clientes"

    ''' <summary>
    ''' Client lookup kept as a field so its Terminou_Pesquisa handler can fire. Each magnifier
    ''' click replaces it.
    ''' </summary>
    Private WithEvents _Pesquisa_Cliente As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Cli_For, S9_Classe_Dados.Cli_For_Movimento, S9_Classes.Classe_Cli_For, Tela_Cli_For)
    ''' <summary>
    ''' Mirrors the supplier lookup, except that its filter allows only clients and it passes
    ''' Text_Produto to Abrir_Selecao where the supplier lookup passes Text_Cliente.
    ''' </summary>
    Private Sub Text_Cliente_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Cliente.Clicou_Lupa

        _Pesquisa_Cliente = New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Cli_For, S9_Classe_Dados.Cli_For_Movimento, S9_Classes.Classe_Cli_For, Tela_Cli_For)("Clientes - Busca", New String() {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New CustomerSupplierSearchFilterView(), Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, S9_Ambiente.Ambiente.Versao_Shop.Todas, New S9_Classes.Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)

        AddHandler _Pesquisa_Cliente.Alterou_Template, Sub(send, Nome_Template)
                                                           _Pesquisa_Cliente.Controlador.Pesquisar_Fotos =
                                                           (Nome_Template = "Busca_Completa_CliFor")
                                                       End Sub

        ' Matches the photo flag to the initial layout before any Alterou_Template event has
        ' fired.
        _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = _Pesquisa_Cliente.Layout_Inicial = "Busca_Completa_CliFor"

        With _Pesquisa_Cliente.Controlador.Controlador_Filtro
            ' Resets the filter before enabling only the client type, active records and three per
            ' page.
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

        _Pesquisa_Cliente.MinHeight = 532
        _Pesquisa_Cliente.MinWidth = 908

        Dim Janela As Window = Janela_Responsavel

        ' Grows the height first and pins it on completion, widening the host window if it is a
        ' JaltaRioJanela_Host.
        S9_Funcoes.Modulo_Animacoes.Animar_Altura(Me, Me.ActualHeight, _Pesquisa_Cliente.MinHeight, Nothing, Tempo, 0, Sub()
                                                                                                                            Me.Height = _Pesquisa_Cliente.MinHeight
                                                                                                                            If TypeOf Janela Is JaltaRioControls.JaltaRioJanela_Host Then
                                                                                                                                Janela.Width = _Pesquisa_Cliente.MinWidth
                                                                                                                            End If
                                                                                                                        End Sub, False)
        ' Opens and fades in the client lookup after the width animation finishes, then pins the
        ' width and sets the host window's height.
        S9_Funcoes.Modulo_Animacoes.Animar_Largura(Me, Me.ActualWidth, _Pesquisa_Cliente.MinWidth, Nothing, Tempo, 0, Sub()
                                                                                                                           _Pesquisa_Cliente.Opacity = 0
                                                                                                                           _Pesquisa_Cliente.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Text_Produto, Text_Cliente.Text, New Thickness(10, 40, 10, 10), Text_Cliente, False, True, True, True, True)
                                                                                                                           _Pesquisa_Cliente.Exibir(Tempo, 0, Nothing, True)
                                                                                                                           Me.Width = _Pesquisa_Cliente.MinWidth
                                                                                                                           If TypeOf Janela Is JaltaRioControls.JaltaRioJanela_Host Then
                                                                                                                               Janela.Height = _Pesquisa_Cliente.MinHeight
                                                                                                                           End If
                                                                                                                       End Sub, False)

    End Sub

#End Region

#Region "Pesquisa Produto"

    ''' <summary>
    ''' Product lookup, typed on Prod_Serv_Busca so the result handler can read Ordem, Codigo and
    ''' Nome from the selection.
    ''' </summary>
    Private WithEvents _Pesquisa_Prod_Serv As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Prod_Serv,
S9_Classe_Dados.Prod_Serv_Busca, S9_Classes.Classe_ProdServ,
Tela_ProdServ)

    ''' <summary>
    ''' Opens the product lookup with its own filter view and an extra text filter control. It sizes
    ''' the screen by the lookup's Altura_Minima and Largura_Minima rather than by MinHeight and
    ''' MinWidth.
    ''' </summary>
    Private Sub Text_Produto_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Produto.Clicou_Lupa

        _Pesquisa_Prod_Serv = New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Prod_Serv, S9_Classe_Dados.Prod_Serv_Busca,
        S9_Classes.Classe_ProdServ, Tela_ProdServ)("Produtos - Busca", New String() {"Busca_Simples_ProdServ",
                                                                                     "Busca_Media_ProdServ",
                                                                                     "Busca_Completa_ProdServ"},
                                                   "Estilo_Expander_Busca_Movimento",
                                                   "Estilo_Borda_Externa_Movimento", "Nome",
                                                   New Tela_ProdServ_Busca_Filtro(),
                                                   Nothing, Nothing, False, False,
                   New UC_ProdServ_Filtro_Texto_Adicional(), "",
                   "Últimos Acessados", Nothing, True, Nothing, False, S9_Ambiente.Ambiente.Versao_Shop.Todas, New S9_Classes.Classe_ProdServ(False, False),
                   Nothing, Nothing, "", Nothing)

        ' No Limpar_Propriedades call here. Every product type is enabled except services, so the
        ' search returns goods only, whatever the other filter properties hold.
        With _Pesquisa_Prod_Serv.Controlador.Controlador_Filtro
            .Tipo_Edicao = True
            .Tipo_Grade = True
            .Tipo_Lote = True
            .Tipo_Normal = True
            .Tipo_Serie = True
            .Tipo_Servico = False
        End With

        Dim Janela As Window = Janela_Responsavel

        ' Same grow sequence as the other lookups, with 100 passed directly as the duration
        ' instead of the Tempo field.
        S9_Funcoes.Modulo_Animacoes.Animar_Altura(Me, Me.ActualHeight, _Pesquisa_Prod_Serv.Altura_Minima,
                                Nothing, 100, 0, Sub()
                                                     Me.Height = _Pesquisa_Prod_Serv.Altura_Minima
                                                     If TypeOf Janela Is JaltaRioControls.JaltaRioJanela_Host Then
                                                         Janela.Width = _Pesquisa_Prod_Serv.Largura_Minima
                                                     End If
                                                 End Sub, False)
        S9_Funcoes.Modulo_Animacoes.Animar_Largura(Me, Me.ActualWidth, _Pesquisa_Prod_Serv.Largura_Minima, Nothing, 100,
                                 0, Sub()
                                        _Pesquisa_Prod_Serv.Opacity = 0
                                        ' Botoes_Controle_Tela.Mostrar_Chanfro is passed through,
                                        ' so the lookup takes this screen's chamfer setting
                                        ' instead of a fixed True.
                                        _Pesquisa_Prod_Serv.Abrir_Selecao(Tela_Raiz,
                                                                          Tela_Em_Si, Check_Trocar,
                                                                          Text_Produto.Text, New Thickness(10, 40, 10, 10),
                                                                          Text_Produto, False,
                                                                          Botoes_Controle_Tela.Mostrar_Chanfro, True, True, True)
                                        _Pesquisa_Prod_Serv.Exibir(100, 0, Nothing, True)
                                        Me.Width = _Pesquisa_Prod_Serv.Largura_Minima
                                        If TypeOf Janela Is JaltaRioControls.JaltaRioJanela_Host Then
                                            Janela.Height = _Pesquisa_Prod_Serv.Altura_Minima
                                        End If
                                    End Sub, False)

    End Sub

    ''' <summary>
    ''' Always shrinks the screen back first, then fills the product detail only for a
    ''' non-cancelled, non-null selection.
    ''' </summary>
    Private Sub _Pesquisa_Prod_Serv_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As S9_Classe_Dados.Prod_Serv_Busca) Handles _Pesquisa_Prod_Serv.Terminou_Pesquisa

        ' Local that hides the Tempo field. Both hold 100, so the shrink runs as long as the grow.
        Dim Tempo As Decimal = 100

        ' Passing True as the last argument here, where the grow calls pass False, goes with
        ' shrinking back to Tela_Raiz's minimum size. The completion callback also pins the final
        ' size explicitly.
        S9_Funcoes.Modulo_Animacoes.Animar_Altura(Me, Me.ActualHeight, Tela_Raiz.MinHeight, Nothing, Tempo, 0, Sub()
                                                                                                                    Me.Height = Tela_Raiz.MinHeight
                                                                                                                End Sub, True)
        S9_Funcoes.Modulo_Animacoes.Animar_Largura(Me, Me.ActualWidth, Tela_Raiz.MinWidth, Nothing, Tempo, 0, Sub()
                                                                                                                   Me.Width = Tela_Raiz.MinWidth
                                                                                                               End Sub, True)

        If Not Cancelado Then
            ' A completed lookup with no selected row leaves the current product detail untouched.
            If Entidade_Selecionada Is Nothing Then Exit Sub

            ' Desabilita_Buscas is raised only while the three values are written and lowered
            ' right after. Searches the detail gates on this flag therefore stay off while Ordem,
            ' Codigo and Nome are set one after another.
            Controlador.Detalhe_Prod_Serv.Desabilita_Buscas = True

            ' Ordem is the stored value, Codigo the key shown and Nome the description. Supplier
            ' and client results set only Valor_Salvar.
            Controlador.Detalhe_Prod_Serv.Valor_Salvar = Entidade_Selecionada.Ordem
            Controlador.Detalhe_Prod_Serv.Valor_Chave = Entidade_Selecionada.Codigo
            Controlador.Detalhe_Prod_Serv.Valor_Detalhe = Entidade_Selecionada.Nome

            Controlador.Detalhe_Prod_Serv.Desabilita_Buscas = False
        End If


    End Sub

#End Region

#End Region

#Region "Botoes Menu"

#Region "Imprimir"

    ''' <summary>
    ''' Takes no parameters so the Ctrl+P handler can call it directly. Handles still binds it to
    ''' Click.
    ''' </summary>
    Private Sub btnImprimir_Click() Handles btnImprimir.Click

        ' Dialogs anchor to the print button unless a validation error names a specific field.
        Dim Objeto_Pai = CType(btnImprimir, Control)

        Try

            ' Without the Corporate permission the search never runs. Throwing here sends control
            ' to the permission catch, which shows the fixed Corporate-only message.
            If Not S9_Ambiente.Ambiente.Seguranca.Habilita_Corporate Then
                Throw New S9_Excecao.Excecoes.Permissao.Funcionario_Acao_Nao_Permitada("Corporate")
            End If

            ' Runs the order search. The report itself is opened by
            ' Controlador_Pesquisa_Concluida, not here.
            Controlador.Pesquisar_Encomendas()

            ' The log entry is written only if Pesquisar_Encomendas returned without throwing.
            Dim Log As String = "Imprimiu relatório"

            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.Relatorios,
                                                  S9_Classe_Dados.Util.Log.[Enum].Telas.Relatorio_Encomendas,
                                                  S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.Relatorio, Log)


        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Corporate

            ' Only the "Trocar Codigo" field gets special treatment: the error is shown on
            ' cbo_Trocar, and the dialog anchors there instead of to the button.
            If ex.Nome_Campo = "Trocar Codigo" Then
                Objeto_Pai = cbo_Trocar
                cbo_Trocar.Mensagem_Erro = ex.Message
            End If

            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Minimo, Nothing, Objeto_Pai, Nothing, "", TextAlignment.Center, False, True, False)

        Catch ex As S9_Excecao.Excecoes.Permissao.Funcionario_Acao_Nao_Permitada

            ' The exception's own text is replaced by a fixed message about the Corporate
            ' versions.
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Este relatório é exclusivo das versões Corporate / Corporate Plus.", Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Minimo, Nothing, Objeto_Pai, Nothing, "", TextAlignment.Center, False, True, False)

        Catch ex As Exception

            ' Any other failure shows its raw message under the title "Erro", anchored to the
            ' print button.
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Minimo, Nothing, Objeto_Pai, Nothing, "", TextAlignment.Center, False, True, False)

        End Try
    End Sub

    ''' <summary>
    ''' Completes the print flow: search errors come through e.Exception rather than as thrown
    ''' exceptions, and success leads to the report.
    ''' </summary>
    Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida

        ' Marks the event as dealt with by this screen before choosing between error and report.
        e.Handled = True

        If e.Exception IsNot Nothing Then
            ' After the error dialog closes, focus moves to the next element so the keyboard user
            ' is not left on a control that has gone.
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Minimo, Nothing, Nothing, Sub() Me.MoveFocus(New System.Windows.Input.TraversalRequest(Windows.Input.FocusNavigationDirection.Next)), "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        ' Shows the wait screen first. In its completion callback the report is queued with
        ' Dispatcher.BeginInvoke, so it opens on a later dispatcher pass instead of inside the
        ' animation callback.
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si, False, 300, 0, True, Sub()
                                                                                                             Me.Dispatcher.BeginInvoke(Sub()
                                                                                                                                           ' btnImprimir is recorded as Retorno_Foco before
                                                                                                                                           ' Abrir_Relatorio runs, so it is set by the time the
                                                                                                                                           ' report opens.
                                                                                                                                           S9_Classes.Relatorio.Retorno_Foco = btnImprimir
                                                                                                                                           Controlador.Abrir_Relatorio()
                                                                                                                                       End Sub)
                                                                                                         End Sub, Nothing, True, Nothing)
    End Sub

#End Region

#End Region

#Region "Eventos da tela"


    ''' <summary>
    ''' Starts by treating every key as handled and resets Handled to False for keys it does not act
    ''' on, so those keep routing normally.
    ''' </summary>
    Private Sub Tela_Rel_Encomendas_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        e.Handled = True

        ' Tests the Control bit with And, so extra modifiers still count. With Ctrl+Shift held,
        ' Modifiers And Control equals Control, which gives True.
        Dim Ctrl As Boolean =
                (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key
            Case Key.P
                If Ctrl = True Then
                    ' Printing by shortcut respects the button's enabled state, just as a mouse
                    ' click would.
                    If btnImprimir.IsEnabled Then
                        btnImprimir_Click()
                    End If
                    ' Leaves the Select with Handled still True, so a handled Ctrl+P does not
                    ' reach other handlers.
                    Exit Select
                Else
                    e.Handled = False
                End If
                e.Handled = False
            Case Key.Escape
                ' Escape is consumed and closes the screen through its control buttons.
                Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False
        End Select

    End Sub

    ''' <summary>
    ''' Gives the branch field initial focus on the first Loaded only.
    ''' </summary>
    Private Sub Tela_Rel_Encomendas_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Static keeps the flag across calls. WPF raises Loaded again whenever the element
        ' re-enters the visual tree, as happens when the screen is re-docked, and that later load
        ' keeps the user's focus.
        Static FocusDone As Boolean = False

        If FocusDone Then Exit Sub

        FocusDone = True

        Text_Filial.Focus()

    End Sub

    ''' <summary>
    ''' Runs when the layout combo releases mouse capture, so the price controls update after a
    ''' choice is made with the mouse.
    ''' </summary>
    Private Sub cboLayout_LostMouseCapture(sender As Object, e As Input.MouseEventArgs) Handles cboLayout.LostMouseCapture

        ' Compares the additional values read from the enumerators. The price combo and tab are
        ' visible only for the synthetic layout; any other layout collapses them.
        If Ex_Enumeradores.Ler_Adicional(Controlador.Layout) = Ex_Enumeradores.Ler_Adicional(S9_Ambiente.Enumerador.Relatorios.Tipo_Relatorio_Encomendas_Layout.Sintetico) Then

            cboPreco.Visibility = Visibility.Visible
            Tab_Preco.Visibility = Visibility.Visible

        Else

            cboPreco.Visibility = Visibility.Collapsed
            Tab_Preco.Visibility = Visibility.Collapsed

        End If

    End Sub

#End Region

#Region "Fechar Tela"

    ''' <summary>
    ''' Shrinks the screen back to Tela_Raiz's minimum even when the lookup was cancelled, then
    ''' stores the chosen supplier's Ordem.
    ''' </summary>
    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As S9_Classe_Dados.Cli_For_Movimento) Handles _Pesquisa_Fornecedor.Terminou_Pesquisa

        S9_Funcoes.Modulo_Animacoes.Animar_Altura(Me, Me.ActualHeight, Tela_Raiz.MinHeight, Nothing, Tempo, 0, Sub()
                                                                                                                    Me.Height = Tela_Raiz.MinHeight
                                                                                                                End Sub, True)
        S9_Funcoes.Modulo_Animacoes.Animar_Largura(Me, Me.ActualWidth, Tela_Raiz.MinWidth, Nothing, Tempo, 0, Sub()
                                                                                                                   Me.Width = Tela_Raiz.MinWidth
                                                                                                               End Sub, True)

        ' Or evaluates both sides, which is harmless here because the null check itself cannot
        ' fail.
        If Cancelado Or Entidade_Selecionada Is Nothing Then Exit Sub

        ' Only Valor_Salvar is written. The supplier detail receives no Desabilita_Buscas toggling
        ' or key and description values, unlike the product detail.
        Controlador.Detalhe_Fornecedor.Valor_Salvar = Entidade_Selecionada.Ordem

    End Sub

    ''' <summary>
    ''' Same restore-and-store sequence as the supplier handler, applied to the client detail.
    ''' </summary>
    Private Sub _Pesquisa_Cliente_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As S9_Classe_Dados.Cli_For_Movimento) Handles _Pesquisa_Cliente.Terminou_Pesquisa

        S9_Funcoes.Modulo_Animacoes.Animar_Altura(Me, Me.ActualHeight, Tela_Raiz.MinHeight, Nothing, Tempo, 0, Sub()
                                                                                                                    Me.Height = Tela_Raiz.MinHeight
                                                                                                                End Sub, True)
        S9_Funcoes.Modulo_Animacoes.Animar_Largura(Me, Me.ActualWidth, Tela_Raiz.MinWidth, Nothing, Tempo, 0, Sub()
                                                                                                                   Me.Width = Tela_Raiz.MinWidth
                                                                                                               End Sub, True)

        ' A cancelled lookup or an empty selection leaves the client detail unchanged after the
        ' size is restored.
        If Cancelado Or Entidade_Selecionada Is Nothing Then Exit Sub

        Controlador.Detalhe_Cliente.Valor_Salvar = Entidade_Selecionada.Ordem

    End Sub

    ''' <summary>
    ''' Before docking into a JaltaRioJanela_Host, the host window's resizing is turned off. Other
    ''' window types keep their resize mode.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_Antes_Acoplar(sender As Object, e As JaltaRioControls.ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Acoplar

        If TypeOf Janela_Responsavel Is JaltaRioControls.JaltaRioJanela_Host Then
            Janela_Responsavel.ResizeMode = ResizeMode.NoResize
        End If
    End Sub

    ''' <summary>
    ''' Double-clicks on the control buttons are swallowed while the screen is undocked, and passed
    ''' on only when Acoplado is True.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        If Not Acoplado Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub


#End Region

End Class
