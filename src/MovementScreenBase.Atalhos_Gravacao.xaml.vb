' Handles the movement screen's keyboard shortcuts and toolbar clicks, and runs the save of a
' movement. One KeyDown handler maps keys to the same routines the buttons call, and most keys act
' only with Alt or Shift held and only while the target control is enabled. Saving is a chain.
' B_Gravar_MouseUp uses _Iniciado_Gravacao to block a second save, shows the wait overlay and
' starts Balao_Gravar. Its Verifica_Sucesso handler either stops so the user can settle payment,
' or calls Realiza_Gravacao, which validates, persists, effects finances and closes the screen.
' The Finally block of Realiza_Gravacao hides the overlay, clears the save flag and, when the save
' did not complete, restores the stock and finance flags captured when it began.
Option Explicit On

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Ambiente.Ambiente
Imports S9_Funcoes
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados
Imports S9_Excecao
Imports S9_Funcoes.Seguranca
Imports S9_Funcoes.Animacoes
Imports S9_Ambiente.Enumerador.Movimento
Imports S9_Ambiente.Enumerador

Partial Public MustInherit Class MovementScreenBase
    Inherits JaltaRioTela_Acoplavel

    ''' <summary>
    ''' Assigning the WithEvents field hooks Terminou_Selecao to the new instance, so the selection
    ''' made on this screen reaches _Tela_Digita_Grade_Terminou_Selecao; the instance from an
    ''' earlier click is unhooked.
    ''' </summary>
    Private Sub B_Digita_Grade_MouseUp(sender As Object, e As RoutedEventArgs) Handles Digita_Grade.MouseUp
        _Tela_Digita_Grade = Instanciar_Tela_Digita_Grade()
        Exibir_Tela(_Tela_Digita_Grade, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Sub

    ''' <summary>
    ''' Decides whether the walk-in customer form must ask for the full address, then opens the
    ''' client editor through Edita_Cli_For.
    ''' </summary>
    Protected Sub B_Informacao_NFCE_MouseUP(sender As Object, e As RoutedEventArgs) _
                                         Handles Informacao_NFCE.MouseUp
        '' INFORMAÇÕES 

        'Se for cliente de balcão, verificar se enviar o endereço separado ao informar o CPF
        If Controlador_Movimento.Controlador_Cli_For.Linha.Cliente_Balcao Then
            ' Reset on every click so a value from an earlier movement never carries over. It
            ' turns True only when the indicator is not home delivery, the NFC-e "send address
            ' above value" setting is on and the summed final price exceeds the threshold.
            ' Example: threshold 200, total 250, counter sale: True; total 150: stays False.
            _Exibir_Endereco_Completo_Dados_Cliente_Balcao = False
            If Controlador_Movimento.Linha.Indicador_Presencial <> Ex_Enumeradores.Ler_Codigo(Tipo_Indicador_Presencial_Nota.Entrega_Domicilio) AndAlso
               Ambiente.NFCe.NFCe_Enviar_Endereco_Valor_Total_Superior AndAlso Controlador_Movimento.Linha.Preco_Final_Somado > Ambiente.NFCe.NFCe_Valor_Condicao_Enviar_Endereco Then
                _Exibir_Endereco_Completo_Dados_Cliente_Balcao = True
            End If
        End If
        Edita_Cli_For()
    End Sub

#Region "Combinação Itens em Grade "

    ''' <summary>
    ''' Hands the products picked on the grid-entry screen to Adicionar_Itens_Digita_Grade in one
    ''' collection.
    ''' </summary>
    Private Sub _Tela_Digita_Grade_Terminou_Selecao(Lista_Produtos_Grade As ObjectModel.ObservableCollection(Of View_Movimento_Prod_Serv)) _
     Handles _Tela_Digita_Grade.Terminou_Selecao

        Adicionar_Itens_Digita_Grade(Lista_Produtos_Grade)

    End Sub

#End Region

    Private Sub B_Config_Tela_MouseDown()
        Chama_Tela_Configuracoes(Tela_Raiz, Tela_Em_Si)
    End Sub

    ''' <summary>
    ''' Works out which control should take focus when an overlay closes. A child movement screen
    ''' found in the visual tree under Tela_Raiz wins, and LastOrDefault takes the last one found.
    ''' Otherwise the host grid of the current tab predicts the next focus to the right.
    ''' </summary>
    Public Function Retorna_Objeto_Foco_Aba_Atual() As Control
        Dim Tela_Filha As ITela_Filha_Movimento = CType(Arvore_Visual.Localiza_Visual_Children_Recursivo(Tela_Raiz, GetType(ITela_Filha_Movimento), Nothing).LastOrDefault(), ITela_Filha_Movimento)
        Dim Retorno_Foco As Object = Nothing
        If Tela_Filha IsNot Nothing Then
            Retorno_Foco = Tela_Filha.Predict_Focus
        Else
            Select Case _Aba_Atual
                Case Abas_Movimento.Devolucao
                    Retorno_Foco = Grid_Host_Devolucao.PredictFocus(FocusNavigationDirection.Right)
                Case Abas_Movimento.Entrega
                    Retorno_Foco = Grid_Host_Entrega.PredictFocus(FocusNavigationDirection.Right)
                Case Abas_Movimento.Prod_Serv
                    Retorno_Foco = Grid_Host_ProdServ.PredictFocus(FocusNavigationDirection.Right)
                Case Abas_Movimento.Recebimento
                    Retorno_Foco = Grid_Host_Recebimento_Pagamento.PredictFocus(FocusNavigationDirection.Right)
                Case Else
                    ' Tabs without a host grid of their own, such as Frete, fall back to
                    ' Grid_Host.
                    Retorno_Foco = Grid_Host.PredictFocus(FocusNavigationDirection.Right)
            End Select
        End If
        ' When nothing can be predicted, B_Gravar is the fallback, so callers get a focus target
        ' instead of Nothing.
        If Retorno_Foco Is Nothing Then
            Retorno_Foco = B_Gravar
        End If
        Return CType(Retorno_Foco, Control)
    End Function

    ''' <summary>
    ''' Focus moves to B_Buscar before any check, so a refused search still leaves focus on the
    ''' button. A user without search permission gets a dialog and nothing else runs.
    ''' </summary>
    Private Sub B_Buscar_MouseUp()
        B_Buscar.Focus()
        If Not Permite_Busca() Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção",
                                      "Seu usuário não tem acesso a essa função.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno_Sem_Titulo, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If
        If Not Confirma_Fechar_Tela() Then
            Exit Sub
        End If
        ' The products tab is enlarged and Busca_Importacao_Itens is cleared before
        ' Buscar_Movimento runs, so this path never searches in item-import mode.
        Aumentar_Aba(Abas_Movimento.Prod_Serv, False)
        Controlador_Movimento.Busca_Importacao_Itens = False
        Buscar_Movimento(Tela_Raiz, Tela_Em_Si, Retorna_Objeto_Foco_Aba_Atual(), Controlador_Movimento, False, True)
    End Sub

    Protected Overridable Sub Abrir_Tela_Atalhos_Troca()

        ' The overlay receives the current focus target so it can hand focus back. Its margin is
        ' set after Exibir_Tela has placed it.
        _Tela_Atalhos_Troca = New Tela_Movimento_Atalho_Troca(Me, Retorna_Objeto_Foco_Aba_Atual(), False)
        Exibir_Tela(_Tela_Atalhos_Troca, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, _Tela_Atalhos_Troca.B_Voltar)
        _Tela_Atalhos_Troca.Margin = New Thickness(87, 75, 87, 45)
    End Sub

    Private Sub Tela_Saidas_V2_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Every key counts as handled at first. Each branch that does not use the key sets
        ' e.Handled back to False so the key keeps its normal routing.
        e.Handled = True
        Dim AltKey As Boolean = ((Keyboard.PrimaryDevice.Modifiers) And ModifierKeys.Alt) = ModifierKeys.Alt
        Dim ShiftKey As Boolean = ((Keyboard.PrimaryDevice.Modifiers) And (ModifierKeys.Shift)) = (ModifierKeys.Shift)
        Dim Control As Boolean = ((Keyboard.PrimaryDevice.Modifiers) And (ModifierKeys.Control)) = (ModifierKeys.Control)
        Dim Chave As Key
        ' While Alt is held, WPF reports Key.System and puts the real key in SystemKey, so Alt+T
        ' and the others can only match after this swap.
        If e.Key = Key.System Then
            Chave = e.SystemKey
        Else
            Chave = e.Key
        End If

        ' While the screen is disabled, for example behind a modal overlay, every key passes
        ' through untouched.
        If Tela_Em_Si.IsEnabled = False Then
            e.Handled = False

            Exit Sub

        End If

        Select Case Chave

            Case Key.F1

                ' Help opens only when no operation type is active. In any other case F1 is still
                ' swallowed.
                If Controlador_Movimento.Tipo_Operacao = Tipos_Operacao.Nenhum Then
                    Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)
                End If

            Case Key.T

                If AltKey Then
                    If B_Totais.IsEnabled Then
                        B_Totais_MouseUp()
                    End If
                Else
                    e.Handled = False
                End If

            Case Key.A

                If AltKey Then
                    If B_Despesas_Acessorias.IsEnabled Then
                        Chamar_Tela_Despesas_Acessorias()
                    End If
                Else
                    e.Handled = False
                End If


            Case Key.N

                If AltKey Then
                    If Informacao_NFSe.IsEnabled Then
                        Chamar_Tela_Dados_NFSe()
                    End If
                Else
                    e.Handled = False
                End If

            Case Key.D

                If AltKey Then
                    If B_Desconto.IsEnabled Then
                        Chamar_Tela_Descontos()
                    End If
                Else
                    e.Handled = False
                End If

            Case Key.V

                If AltKey Then
                    If Obs_Fiscais.IsEnabled Then
                        Obs_Ficais_MouseUp()
                    End If
                Else
                    e.Handled = False
                End If


            Case Key.O

                If AltKey Then
                    If Button_Troca_Operacao.IsEnabled Then
                        Button_Troca_Operacao_Click()
                    End If
                Else
                    e.Handled = False
                End If

            Case Key.C

                ' Alt+C shows or hides the cost in the totals, only for standard operations and
                ' only when the sales permission check allows it. The permissions object is cast
                ' to the sales permissions class for this call.
                If AltKey AndAlso Controlador_Movimento.Tipo_Operacao = Tipos_Operacao.Padrao Then
                    If CType(Controlador_Movimento.Permissoes_Movimento, S9_Classes.Classe_Movimento_Saidas_Permissoes_Func).VENDAS_VER_CUSTO_EM_TOTAIS(Nothing) Then
                        Exibir_Custo = Not Exibir_Custo
                    End If
                Else
                    e.Handled = False
                End If

            Case Key.F2

                ' Shift+F2 switches to the products tab. Plain F2 focuses B_Gravar, then starts
                ' the same save as a click on it.
                If ShiftKey Then
                    If _Aba_Atual <> Abas_Movimento.Prod_Serv Then
                        Aumentar_Aba(Abas_Movimento.Prod_Serv, False)
                    End If
                Else
                    If Tela_Em_Si.IsEnabled Then
                        B_Gravar.Focus()
                        B_Gravar_MouseUp()
                    Else
                        e.Handled = False
                    End If
                End If

            Case Key.F3

                ' Shift+F3 opens the payment tab, plain F3 starts receiving when B_Receber is
                ' shown and enabled, and Alt+F3 passes through.
                If ShiftKey Then
                    If _Aba_Atual <> Abas_Movimento.Recebimento Then
                        Aumentar_Aba(Abas_Movimento.Recebimento, False)
                    End If
                ElseIf Not AltKey Then
                    If B_Receber.IsEnabled AndAlso B_Receber.IsVisible Then
                        B_Receber.Focus()
                        B_Receber_MouseUp()
                    End If

                Else
                    e.Handled = False
                End If

            Case Key.F4

                ' The returns tab exists only for outgoing movements, so on an incoming movement
                ' Shift+F4 does nothing.
                If ShiftKey Then
                    If Controlador_Movimento.Entrada_Saida_Enum = Tipo_Movimento.Saida AndAlso
                        _Aba_Atual <> Abas_Movimento.Devolucao Then
                        Aumentar_Aba(Abas_Movimento.Devolucao, False)
                    End If
                ElseIf Not AltKey Then
                    If B_Estoque.IsEnabled AndAlso B_Estoque.IsVisible Then
                        B_Estoque.Focus()
                        B_Estoque_MouseUp()
                    End If
                Else
                    e.Handled = False
                End If

            Case Key.F5

                ' Shift+F5 opens Entrega for outgoing movements and Frete for incoming ones.
                ' Without Shift, F5 clears the screen.
                If ShiftKey Then
                    If Controlador_Movimento.Entrada_Saida_Enum = Tipo_Movimento.Saida _
                        And _Aba_Atual <> Abas_Movimento.Entrega Then

                        Aumentar_Aba(Abas_Movimento.Entrega, False)

                    ElseIf Controlador_Movimento.Entrada_Saida_Enum = Tipo_Movimento.Entrada _
                        And _Aba_Atual <> Abas_Movimento.Frete Then

                        Aumentar_Aba(Abas_Movimento.Frete, False)

                    End If
                ElseIf B_Limpar.IsEnabled Then
                    B_Limpar_MouseUp()
                Else
                    e.Handled = False
                End If

            Case Key.F6

                ' Shift+F6 switches user. When Chamar_Troca_Usuario declines because the feature
                ' is off, the key passes through.
                If ShiftKey Then
                    If _UC_Movimento_Prod_Serv.IsEnabled Then
                        If Not Chamar_Troca_Usuario() Then
                            e.Handled = False
                        End If
                    End If

                ElseIf Not AltKey AndAlso Not Control Then
                    ' Focus goes to the sequence display first and then to its text box, so the
                    ' entry field gets focus last.
                    If TextBlock_Seq_Geral.IsEnabled Then
                        TextBlockExibicao_Sequencia.Focus()
                        TextBox_Sequencia.Focus()
                    End If

                Else
                    e.Handled = False
                End If

            ' F7 opens the shortcut-swap screen.
            Case Key.F7 And Not Control And Not ShiftKey

                Atalhos_Troca_MouseUp()

            Case Key.F8

                ' Shows or hides the expander that matches the movement's direction.
                If Controlador_Movimento.Entrada_Saida_Enum = Tipo_Movimento.Entrada Then
                    Expander_Entrada.IsExpanded = Not Expander_Entrada.IsExpanded
                Else
                    Expander_Saida.IsExpanded = Not Expander_Saida.IsExpanded
                End If


            Case Key.F9

                ' Uses And rather than AndAlso, so the permission check, which receives a refusal
                ' message naming the current user's nickname, runs even when Fechar_Dia is
                ' disabled or a fiscal routine is running.
                If Controlador_Movimento.Permissoes_Movimento.PODE_FECHAR_CAIXA_ATALHO("O funcionário '" & Usuario_Atual.Instancia.Apelido & "' não tem permissão para fechar o caixa pelo atalho.") And Fechar_Dia.IsEnabled And Not Fiscal.Geral.Executando_Fiscal Then
                    B_Fechar_Dia_MouseUp()
                End If

            Case Key.F10

                ' F10 opens the shortcuts screen only for a standard movement that is already
                ' saved or loaded. A new one gets the warning below instead.
                If Controlador_Movimento.Tipo_Operacao = Tipos_Operacao.Padrao AndAlso Not Controlador_Movimento.Linha_Nova Then
                    Exibir_Tela_Atalho()
                End If

                If Controlador_Movimento.Tipo_Operacao = Tipos_Operacao.Padrao AndAlso Controlador_Movimento.Linha_Nova Then
                    Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Encontre ou grave uma Saída para abrir a tela de atalho.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno_Sem_Titulo, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)

                End If

            Case Key.F11

                ' Shift+F11 opens client/supplier information. Plain F11 checks search permission
                ' here, then calls B_Buscar_MouseUp, which checks it again.
                If ShiftKey Then
                    Abrir_Informacoes_Cli_for()
                ElseIf B_Buscar.IsEnabled Then
                    If Not Permite_Busca() Then
                        Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção",
                                           "Seu usuário não tem permissão para fazer a busca.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno_Sem_Titulo, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
                        ' Leaves e.Handled True, so the refused F11 is swallowed after the dialog.
                        Exit Sub
                    End If
                    B_Buscar.Focus()
                    B_Buscar_MouseUp()
                End If

            Case Key.F12

                ' F12 always brings up the payment tab, then records a quick cash receipt when its
                ' fields are enabled.
                If _Aba_Atual <> Abas_Movimento.Recebimento Then
                    Aumentar_Aba(Abas_Movimento.Recebimento, False)
                End If

                If _UC_Recebimento_Pagamento.Campos_Habilitados Then
                    _UC_Recebimento_Pagamento.Recebimento_Rapido_Dinheiro()

                End If

            Case Else

                e.Handled = False

        End Select

    End Sub

    ''' <summary>
    ''' Returns False, leaving the key to its normal routing, when corporate security or the
    ''' user-switch setting is off. Otherwise it records the previous menu item and asks the main
    ''' window to close every window.
    ''' </summary>
    Protected Function Chamar_Troca_Usuario() As Boolean
        If Not Ambiente.Seguranca.Habilita_Corporate Then Return False
        If Not Controlador_Movimento.Configuracoes_Movimento.HABILITA_TROCAR_USUARIO Then Return False

        Menu_Pai.Item_Anterior = Item_Anterior

        ' The main window's method is found by name at run time. Its name and its four parameters
        ' (three flags and the screen type) must match that window's public method.
        Dim Metodo As System.Reflection.MethodInfo = Application.Current.MainWindow.GetType().GetMethod("Fechar_Todas_Janelas")
        Menu_Pai.Exibindo_Troca_Usuario = CBool(Metodo.Invoke(Application.Current.MainWindow, New Object() {True, True, True, Me.Tipo_Tela}))

        Return True

    End Function

    ''' <summary>
    ''' Opens only when a client or supplier with Ordem above zero is loaded. With zero, nothing
    ''' happens and nothing is logged.
    ''' </summary>
    Protected Overridable Sub Abrir_Informacoes_Cli_for()
        If Controlador_Movimento.Controlador_Cli_For.Linha.Ordem > 0 Then
            Dim Tela_Inf As New Tela_Informacoes(Controlador_Movimento.Controlador_Cli_For.Linha.Ordem, Me.Button_Editar_Detalhe_Cli_For, Estilo_Borda_Fundo_Modulos.Sem_Borda)
            Grava_Log_V2(S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.Abriu_Abas_Auxiliares, "Abriu tela de Informações de Clientes / Fornecedores", True, True)
            ' The information screen is logged first, then detached into its own window under
            ' Menu_Pai.Movimento.
            Tela_Inf.Desacoplar(Menu_Pai, Menu_Pai.Movimento, "Informações de Cliente / Fornecedor")
        End If
    End Sub

    Private Sub _UC_Tela_Inicio_Pressionou_Sair() Handles _UC_Movimento_Inicio.Sair
        Fechar(False)
    End Sub

    Private Sub Tela_Saidas_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged
        ' Sizing waits until the screen is loaded, then re-applies the layout of the current tab
        ' each time the size changes.
        If IsLoaded Then
            Aumentar_Aba(_Aba_Atual, False)
        End If
    End Sub

    ''' <summary>The movement's effected flags as the running save found them (Realiza_Gravacao).</summary>
    Private _Efetivado_Inicio_Gravacao As S9_Classes.Efetivado_Inicio_Gravacao

    ''' <summary>
    ''' Checks that run before persisting. Each one throws, and the Catch blocks in Realiza_Gravacao
    ''' turn the exception into a dialog. The order is: items present, operation chosen and allowed
    ''' for this employee, consignment-only types, effected flags, loan date for fixed assets, and
    ''' SAT rules.
    ''' </summary>
    Protected Overridable Sub Validar_Movimento()
        If Controlador_Movimento.Controlador_Itens.Lista_Sem_Excluidos.Count = 0 Then
            Throw New InvalidOperationException("Lance ao menos um produto ou serviço antes de gravar.")
        End If

        Controlador_Movimento.Verificar_Operacao_Escolhida()
        Controlador_Movimento.Verificar_Operacao_Liberada_Funcionario(Controlador_Movimento.Controlador_Operacoes.Linha.Ordem)

        ' Consignment and return operation types are rejected unless the movement itself was
        ' generated by the consignment process.
        If Not Controlador_Movimento.Retorna_Se_Gerado_Pela_Consignacao Then
            Dim Tipos_Operacao As String() = {Ex_Enumeradores.Ler_Codigo(Operacao_Saida.Consignado_Aberto), Ex_Enumeradores.Ler_Codigo(Operacao_Saida.Consignado_Fechado), Ex_Enumeradores.Ler_Codigo(Operacao_Entrada.Devolucao_Consignacao), Ex_Enumeradores.Ler_Codigo(Operacao_Entrada.Devolucao_Venda)}
            If Tipos_Operacao.Contains(Controlador_Movimento.Controlador_Operacoes.Linha.Tipo) Then
                Throw New InvalidOperationException("Não será possível gravar essa " & Controlador_Movimento.Entrada_Saida_Minusculo & " pois o tipo de operação selecionado é para uso exclusivo da tela de acerto de consignações.")
            End If
        End If

        ' A movement with stock or finances already posted cannot be changed, except in the
        ' receive flow. The flags are those the movement had when this save started: the save itself sets them for an
        ' operation that effects on saving.
        If Not _Iniciado_Receber Then
            ' _Efetivado_Inicio_Gravacao is built at the start of Realiza_Gravacao, so this check
            ' is meaningful only when Validar_Movimento runs inside that save.
            _Efetivado_Inicio_Gravacao.Verificar(Controlador_Movimento.Entrada_Saida_Minusculo)
        End If

        Dim Tipos_Operacao2 As String() = {Ex_Enumeradores.Ler_Codigo(Operacao_Entrada.Ativo_Imobilizado), Ex_Enumeradores.Ler_Codigo(Operacao_Saida.Ativo_Imobilizado)}
        ' Fixed-asset operations, incoming or outgoing, require the loan settlement date. Without
        ' it a field error names that field.
        If Tipos_Operacao2.Contains(Controlador_Movimento.Linha.Tipo_Operacao) Then
            If Not Controlador_Movimento.Linha.Data_Acerto_Emprestimo.HasValue Then
                Throw New Excecoes.Validacao.Campo_Incorreto("Data Acerto de Empréstimo", Nothing)
            End If
        End If

        ' The note model code is parsed into Tipo_Modelo_Nota. Only SAT movements get the extra
        ' SAT validation.
        If Ex_Enumeradores.Ler_Item(Of Tipo_Modelo_Nota, String)(Controlador_Movimento.Linha.Modelo_Nota, False) = Tipo_Modelo_Nota.SAT Then
            S9_Classes.Classe_Movimento_SAT.Valida_Movimento_SAT(Controlador_Movimento, False)
        End If


    End Sub


    Protected Sub B_Gravar_MouseUp()

        ' Blocks a second save, such as a double click or F2 during a save, until an early exit
        ' below or the Finally block of Realiza_Gravacao clears the flag.
        If _Iniciado_Gravacao Then Exit Sub
        _Iniciado_Gravacao = True

        Verifica_Conexao_Base_Dados()

        ' The security check asks for the include right on a new movement and the edit right on an
        ' existing one. On refusal the flag is cleared, so the user can try again.
        If Not Classe_Segurancas.Consultar_Seguranca(
            Usuario_Atual.Instancia.Ordem, Nome_Tela_Seguranca,
            If(Controlador_Movimento.Linha_Nova, Classe_Segurancas.Tipo_Funcao.Incluir, Classe_Segurancas.Tipo_Funcao.Editar),
            B_Gravar, "", True) Then
            Ocultar_Tela(_Espera_Gravacao, 300, 0, True, AddressOf MoveFocusNextSelf, False, Nothing)
            _Espera_Gravacao = Nothing
            _Iniciado_Gravacao = False
            Exit Sub

        End If

        ' The wait overlay stays up until Verifica_Sucesso or the end of Realiza_Gravacao hides
        ' it. The balloon's success check drives the rest of the save.
        _Espera_Gravacao = New Espera_Circular
        Exibir_Tela(_Espera_Gravacao, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
        Balao_Gravar.Iniciar()

    End Sub

    Private Sub Balao_Gravar_Verifica_Sucesso(sender As Object, e As JaltaRioBalaoAviso_Verifica_SucessoEventArgs) Handles Balao_Gravar.Verifica_Sucesso
        ' For operations that effect finances on save, Confirmar_Habilitado is cleared first. If
        ' preparing the payment tab and checking change turn it back on, payment still needs
        ' confirming.
        If Controlador_Movimento.Controlador_Operacoes.Linha.Momento_Efetiva_Financeiro = Ex_Enumeradores.Ler_Codigo(Operacao_Momento_Efetiva_Financeiro.Sim) Then
            _UC_Recebimento_Pagamento.Confirmar_Habilitado = False
            If Not Controlador_Movimento.Linha.Efetivado_Financeiro Then
                Prepara_Aba_Financeiro()
                _UC_Recebimento_Pagamento.Verifica_Troco(True)
            End If

            ' In that case the save stops here: the overlay closes, the balloon is told it failed
            ' and the save flag is cleared.
            If _UC_Recebimento_Pagamento.Confirmar_Habilitado Then
                Ocultar_Tela(_Espera_Gravacao, 300, 0, True, AddressOf MoveFocusToNextControl, False, Nothing)
                _Espera_Gravacao = Nothing
                e.Sucesso = False
                _Iniciado_Gravacao = False
                Exit Sub
            End If
        End If
        e.Cancelar_Animacoes = True
        ' Realiza_Gravacao is an Async Sub, so this handler gets control back at its first Await,
        ' and that method's Try handles its own errors.
        Realiza_Gravacao()
    End Sub

    Protected Overridable Sub Chamar_Proxima_Aba()
        ' Moves to the payment tab when the total differs from what was paid, the fields are
        ' enabled and the operation moves cash. Example: total 100, paid 60: the tab opens. Paid
        ' 100: it stays.
        If _UC_Recebimento_Pagamento.Controlador.Total_Geral <> _UC_Recebimento_Pagamento.Controlador.Valor_Pago_Recebido_Calculado _
            And _UC_Recebimento_Pagamento.Campos_Habilitados _
            AndAlso Controlador_Movimento.Controlador_Operacoes.Linha.Movimenta_Dinheiro Then
            Aumentar_Aba(Abas_Movimento.Recebimento, False)
        End If
    End Sub

    ''' <summary>
    ''' Setting Continuar to False stops the save before any flag is set. Realiza_Gravacao logs the
    ''' movement's sequence and totals when that happens.
    ''' </summary>
    Protected Overridable Sub Antes_Chamar_Gravar_Linha(ByRef Continuar As Boolean)
        'Implementar nas classes filhas caso haja necessidade.
    End Sub

    Protected Overridable Sub Mostrar_Endereco_Entrega()
        'Implementar nas classes filhas caso haja necessidade.
    End Sub

    Private Function Retornar_Balao_Recebimento_Conforme_Situacao() As JaltaRioBalaoAviso
        ' Balao_Receber is used only when the save began from the receive flow and the operation
        ' does not effect finances on save. In every other case messages go to Balao_Gravar.
        If _Iniciado_Receber AndAlso Controlador_Movimento.Controlador_Operacoes.Linha.Momento_Efetiva_Financeiro <> Ex_Enumeradores.Ler_Codigo(Operacao_Momento_Efetiva_Financeiro.Sim) Then
            Return Balao_Receber
        Else
            Return Balao_Gravar
        End If
    End Function

    Protected Overridable Async Sub Realiza_Gravacao()

        Dim Gravou As Boolean = False
        ' Takes the snapshot before anything can change, so the Finally block can restore the
        ' flags whatever step fails.
        _Efetivado_Inicio_Gravacao = New S9_Classes.Efetivado_Inicio_Gravacao(Controlador_Movimento.Linha)
        Try
            Iniciou_Realiza_Gravacao()
            Dim continuar As Boolean = True
            'Exclusive Or Padrão e financeiro são selecionados por padrão, mas Padrão está desabilitado fazendo com que eu preciso deixar exclusivamente o Recebido como seleção teórica.
            Controlador_Movimento.Controlador_Itens.Serializar_Financeiro_Exclusive_Or_Padrao = True

            Antes_Chamar_Gravar_Linha(continuar)

            ' Exits while the movement waits for the end customer. Gravou is still False, so
            ' Finally restores the flags.
            If Controlador_Movimento.Linha.Aguardando_Cliente_Final Then Exit Sub

            If Not continuar Then
                Grava_Log_V2(S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.Valor_Continuar_Falso_Antes_Gravar_Movimento,
                                      Controlador_Movimento.Entrada_Saida & " " &
                                      Controlador_Movimento.Linha.Sequencia & " total produto:" & Controlador_Movimento.Linha.Preco_Total_Prod &
                                      "serviço:" & Controlador_Movimento.Linha.Preco_Total_Serv
                                   )

                Exit Sub
            End If


            ' Stock is marked effected on the movement and its non-deleted products only when
            ' automatic stock is on and the operation effects stock on save. The Finally block
            ' undoes this if the save fails.
            If Efetivar_Estoque_Automatico AndAlso Controlador_Movimento.Controlador_Operacoes.Linha.Momento_Efetiva_Estoque = Ex_Enumeradores.Ler_Codigo(Operacao_Momento_Efetiva_Estoque.Efetiva_Ao_Gravar) Then
                Controlador_Movimento.Linha.Efetivado_Estoque = True
                ' Its items count in the stock with it (a product's stock is what the effected items move).
                S9_Classes.Classe_Movimento.Marcar_Estoque_Efetivado(Controlador_Movimento.Linha, Controlador_Movimento.Controlador_Itens.Lista_Produtos_Sem_Excluidos, True)

            End If


            Dim Campos_V As New Campos_Validos(Me)


            If Not _Iniciado_Receber Then

                ' CPF/CNPJ are checked unless the client is the final consumer, or "ESTOQUE" on a
                ' material requisition. A client change must not be in progress, and the note must
                ' be awaiting sending or cancelled, or financial data must not be under change.
                If Not (Controlador_Movimento.Controlador_Pessoas.Linha.Nome.ToUpper = "CONSUMIDOR FINAL" _
                   Or (Controlador_Movimento.Controlador_Pessoas.Linha.Nome.ToUpper = "ESTOQUE" AndAlso Controlador_Movimento.Controlador_Operacoes.Linha.Tipo_E_Requisicao_Material)) _
                   AndAlso Not _Alterar_Cliente _
                   AndAlso ((Controlador_Movimento.Linha.Status_Nota = Ex_Enumeradores.Ler_Codigo(Status_NFe.Aguardando_Envio) OrElse Controlador_Movimento.Linha.Status_Nota = Ex_Enumeradores.Ler_Codigo(Status_NFe.Cancelada)) OrElse Not _Alterar_Inf_Financeira) _
                   AndAlso Not _Iniciado_Receber Then
                    'Requisições de Material não precisa de CPF

                    If Controlador_Movimento.Linha.Natureza_Movimento = Ex_Enumeradores.Ler_Codigo(Tipo_Destino_Movimento.Fisica) Then
                        Campos_V.CPF()
                    ElseIf Controlador_Movimento.Linha.Natureza_Movimento = Ex_Enumeradores.Ler_Codigo(Tipo_Destino_Movimento.Juridica) Then
                        Campos_V.CNPJ()
                    Else
                        Campos_V.CPF()
                        Campos_V.CNPJ()
                    End If
                End If

                'Verifica se é ECF e está com os numerais fiscais incostistentes
                'Joga a exceção de modo que não grava caso seja uma ECF
                If Not Ambiente.NFCe.Ignorar_Inconsistencia_Produtos_Numeral Then
                    Campos_Validos.Validar_Modelo_Nota_e_Produto_Utiliza_Impressora_Numeral(_V_View_Movimento_Prod_Serv)
                End If

                ' Issue and departure dates and times are validated only outside the receive flow.
                Campos_V.Data_Emissao()
                Campos_V.Hora_Emissao()
                Campos_V.Data_Saida()
                Campos_V.Hora_Saida()

            End If


            ' For finance-on-save operations, the payment tab is prepared before the flag is
            ' computed.
            If Not _Iniciado_Receber _
          AndAlso Controlador_Movimento.Controlador_Operacoes.Linha.Momento_Efetiva_Financeiro = Ex_Enumeradores.Ler_Codigo(Operacao_Momento_Efetiva_Financeiro.Sim) Then
                Prepara_Aba_Financeiro()

                ' Efetivado_Financeiro becomes True when the receipt effects finances. Once True
                ' it stays True.
                If Controlador_Movimento.Recebido_Efetiva_Financeiro() _
                    OrElse Controlador_Movimento.Linha.Efetivado_Financeiro Then
                    Controlador_Movimento.Linha.Efetivado_Financeiro = True
                Else
                    Controlador_Movimento.Linha.Efetivado_Financeiro = False
                End If

                _UC_Recebimento_Pagamento.Controlador.Verificar_Forma_Pagamento_Cartao()

                ' A failed finance check, or a failed transaction-type check in the other branch,
                ' exits quietly. Its message was shown on the balloon chosen by
                ' Retornar_Balao_Recebimento_Conforme_Situacao.
                If Not _UC_Recebimento_Pagamento.Controlador.Valida_Financeiro_Freesoft_Web(Retornar_Balao_Recebimento_Conforme_Situacao) Then Exit Sub

            Else
                If Not Controlador_Movimento.Controlador_Tipo_Transacao_Nfe.Verifica_Tipo_Transacao_NFe(Retornar_Balao_Recebimento_Conforme_Situacao) Then Exit Sub


            End If

            ' Runs after the field checks, so its exceptions reach the same Catch blocks.
            Validar_Movimento()


            ' When persisting fails, the overlay closes and the method exits. Gravou stays False,
            ' so Finally rolls the flags back.
            If Not Grava_Controlador_Movimento Then
                Ocultar_Tela(_Espera_Gravacao, 200, 0, True, Nothing, False)
                _Espera_Gravacao = Nothing
                Exit Sub
            End If
            Await Efetiva_Financeiro_Gravado()
            ' From here the flags are kept, even if logging or closing the screen throws later.
            Gravou = True

            Grava_Log_Gravar()

            ' When Fechar_Tela returns False, the closing log entry and the disposal are skipped.
            If Not Fechar_Tela(Nothing, True) Then Exit Sub

            Grava_Log_V2(S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.Fechar_Movimento,
                                      "Fechou reabriu a tela de movimentação.")

            bw_Gravar.Dispose()

        Catch ex As Excecoes.Validacao.dotNET_Classic_Inarredavel
            Ocultar_Tela(_Espera_Gravacao, 200, 0, True, Nothing, False)
            _Espera_Gravacao = Nothing
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção",
                   ex.Informes, Tamanho_Dialogo:=Tamanhos_Dialogo_Modal.Pequeno_Sem_Titulo, Alinhamento_Mensagem:=TextAlignment.Center)
            Retorna_Se_Tem_Alteracao_Dirty = False

        Catch ex As Excecoes.Validacao.Campo_Incorreto_Importacao_Itens
            Ocultar_Tela(_Espera_Gravacao, 200, 0, True, Nothing, False)
            _Espera_Gravacao = Nothing
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Informes, B_Fechar_Titulo:=True, Cor_Fundo:=Tela_Saidas_V2_Cor_Erro, Tamanho_Dialogo:=Tamanhos_Dialogo_Modal.Pequeno_Sem_Titulo)

            Retorna_Se_Tem_Alteracao_Dirty = False

        Catch ex As InvalidOperationException
            Ocultar_Tela(_Espera_Gravacao, 200, 0, True, Nothing, False)
            _Espera_Gravacao = Nothing
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, B_Fechar_Titulo:=True, Cor_Fundo:=Tela_Saidas_V2_Cor_Erro, Tamanho_Dialogo:=Tamanhos_Dialogo_Modal.Pequeno_Sem_Titulo)
            Retorna_Se_Tem_Alteracao_Dirty = False

        Catch ex As S9_Classes.Exception_Financeiro_Caixa
            Ocultar_Tela(_Espera_Gravacao, 200, 0, True, Nothing, False)
            _Espera_Gravacao = Nothing
            Dim Dialog_Res As Dialogo
            ' Offers "Abrir Caixa" and "Cancelar". The answer is read from the caption of the
            ' button selected.
            Dialog_Res = Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção",
            ex.Message, New String() {"Abrir Caixa", "Cancelar"}, Cor_Fundo:=Tela_Saidas_V2_Cor_Alerta,
                                   Alinhamento_Mensagem:=TextAlignment.Center, Tamanho_Dialogo:=Tamanhos_Dialogo_Modal.Pequeno_Com_Titulo)

            Menu_Pai.Conteudo_Area_Trabalho.BorderThickness = New Thickness(0, 0, 0, 7)
            If Dialog_Res.Botao_Selecionado = "Abrir Caixa" Then
                ' Abrir Caixa está Selecionado, faz algo
                Retorna_Se_Tem_Alteracao_Dirty = False
            Else
                'Cancelar Está Selecionado, faz outra coisa.
                Retorna_Se_Tem_Alteracao_Dirty = False
            End If

        Catch ex As Exception
            Ocultar_Tela(_Espera_Gravacao, 200, 0, True, Nothing, False)
            _Espera_Gravacao = Nothing
            Dialogo.Exibir_Erro(ex, Tela_Raiz, Tela_Em_Si, Tela_Enum)
            Retorna_Se_Tem_Alteracao_Dirty = False

#If Debug Then
            Throw

#End If

        Finally
            ' As the checkout's end of saving: the wait overlay closes and another save may start.
            If _Espera_Gravacao IsNot Nothing Then Ocultar_Tela(_Espera_Gravacao, 200, 0, True, Nothing, False)
            _Espera_Gravacao = Nothing
            _Iniciado_Gravacao = False
            ' A save that did not end leaves the movement as it was: the flags it set are taken back.
            If Not Gravou Then _Efetivado_Inicio_Gravacao.Restaurar(Controlador_Movimento.Linha, Controlador_Movimento.Controlador_Itens.Lista_Produtos_Sem_Excluidos)
            ' Overrides learn whether the save completed. _Iniciado_Receber is reset last, so the
            ' next save starts outside the receive flow.
            Finalizou_Realiza_Gravacao(Gravou)
            _Iniciado_Receber = False
        End Try

    End Sub


    ''' <summary>
    ''' Logs the saved movement's kind, sequence, final total and the product and service totals,
    ''' with both trailing flags False.
    ''' </summary>
    Public Overridable Sub Grava_Log_Gravar()
        Grava_Log_V2(S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.Movimento_Gravado, Controlador_Movimento.Entrada_Saida & " gravada. Seq.:" & Controlador_Movimento.Linha.Sequencia & " Total do Movimento :" & Controlador_Movimento.Linha.Preco_Final_Somado &
                            " $Produtos: " & Controlador_Movimento.Linha.Preco_Total_Prod & " $Serviços" & Controlador_Movimento.Linha.Preco_Total_Serv, False, False)

    End Sub

End Class
