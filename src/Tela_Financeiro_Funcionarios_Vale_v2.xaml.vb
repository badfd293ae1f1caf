' Manages employee vouchers on a dockable WPF screen: searching them, launching new ones, settling
' selected ones and deleting a single one. A Classe_Financeiro_Vale_Funcionario controller is the
' DataContext and holds the shared state. That state includes the chosen employee in
' Detalhe_Funcionario, the current row in Linha, the results in Lista and the grid selection in
' Lista_Selecionados. A new voucher goes through four steps: B_Novo opens UC_Lancamento_Vale_v2,
' its Confirmou opens a restricted ReceiptPaymentScreen, that screen's Confirmou runs
' Processar_Efetivacao, and Gravar_Vale then writes the voucher before the search is re-run.
' Searches finish through the controller's Pesquisa_Concluida event, which hides the spinner set
' up in Button_Consulta_Click.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Ambiente
Imports S9_Funcoes
Imports S9_Funcoes.Funcoes
Imports S9_Funcoes.Seguranca
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados
Imports S9_Classes
Imports JaltaRio_Classe_Dados
Imports S9_Excecao.Excecoes
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports System.Collections.ObjectModel

Partial Public Class DockableScreen2
    Inherits JaltaRioTela_Acoplavel
    Implements INotifyPropertyChanged

#Region " Enumeradores "

    ''' <summary>
    ''' Identifies this screen to the F1 help lookup and to every entry written by Grava_Log.
    ''' </summary>
    Public ReadOnly Property Tela_Enum As Enumerador.Tela_Origem_Logs
        Get
            Return Enumerador.Tela_Origem_Logs.Vale_Funcionario
        End Get
    End Property

#End Region

#Region " Eventos "

#Region " Property Changed "

    ''' <summary>
    ''' Raised only by Controlador_Alterou_Funcionario, for Habilita_Novo, so that bindings on that
    ''' property re-read it.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#End Region

#End Region

#Region " Classes "

    ''' <summary>
    ''' WithEvents lets the Handles clauses below receive Pesquisa_Concluida and Alterou_Funcionario
    ''' once the constructor assigns this field.
    ''' </summary>
    Public WithEvents Controlador As Classe_Financeiro_Vale_Funcionario

    ''' <summary>
    ''' Set when a search starts in Button_Consulta_Click. Concluiu_Busca hides it and sets it back
    ''' to Nothing.
    ''' </summary>
    Private WithEvents _Espera_Circular As Espera_Circular

    ''' <summary>
    ''' A new instance is built for each confirmed voucher launch. Processar_Efetivacao reads its
    ''' controller to record the payment.
    ''' </summary>
    Private WithEvents _Tela_Pagamento As ReceiptPaymentScreen

    ''' <summary>
    ''' Rebuilt on each successful B_Novo click. Processar_Efetivacao hides it after the voucher is
    ''' written.
    ''' </summary>
    Private WithEvents _Lancamento_Vale As UC_Lancamento_Vale_v2

    ''' <summary>
    ''' Rebuilt on each B_Baixar click. Both of its outcomes hide it and return focus to B_Novo.
    ''' </summary>
    Private WithEvents _Baixa_Vale As UC_Baixa_Vale_v2

    ''' <summary>
    ''' Rebuilt on each magnifier click. Its Terminou_Pesquisa copies the chosen employee into the
    ''' controller.
    ''' </summary>
    Private WithEvents _Pesquisa_Funcionarios As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)

#End Region

#Region " Variaveis "

    Private Tempo As Decimal = 100

#End Region

#Region " Eventos "

#Region " Eventos - Apos_Imprimir"

    Public Event Apos_Imprimir()

#End Region

#End Region

#Region " Propriedades "

    ''' <summary>
    ''' Read once, when the screen instance is created. Menu_Opcoes_Click checks it before opening
    ''' the configuration panel.
    ''' </summary>
    Private _Permite_Abrir_Configuracao As Boolean = Classe_Permissoes_Telas_Configuracao.VALES_FUNCIONARIOS

    ''' <summary>
    ''' True only when an employee is chosen, meaning the detail's saved key is positive. It returns
    ''' False while the controller or its detail is still Nothing. For example, Valor_Salvar = 0
    ''' gives False and Valor_Salvar = 7 gives True.
    ''' </summary>
    Public ReadOnly Property Habilita_Novo As Boolean
        Get
            If Controlador Is Nothing Then Return False
            If Controlador.Detalhe_Funcionario Is Nothing Then Return False
            Return Controlador.Detalhe_Funcionario.Valor_Salvar > 0
        End Get
    End Property

#End Region

#Region " Construtor "

    Public Sub New()

        InitializeComponent()

        ' The controller is created before DataContext is set so that bindings resolve against it
        ' from the start.
        Controlador = New Classe_Financeiro_Vale_Funcionario()

        Me.DataContext = Controlador

    End Sub

#End Region

#Region " Verifica_Corporate_Plus "

    ''' <summary>
    ''' When Corporate is not enabled in the environment, builds a warning dialog and returns False.
    ''' Lancamento_Vale_Confirmou then opens no payment screen.
    ''' </summary>
    Private Function Verifica_Corporate_Plus() As Boolean

        If Not Ambiente.Seguranca.Habilita_Corporate Then

            Dim Dialogo_Aviso As Dialogo = New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", "Tela disponível apenas para clientes Corporate / Corporate Plus", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, Nothing, False, "", True, False)

            Return False

        End If

        Return True

    End Function

#End Region

#Region " Concluiu_Busca "

    ''' <summary>
    ''' The work is queued on the dispatcher so the spinner and dialogs are touched from the UI
    ''' thread, whichever thread raised the completion. The spinner field is set to Nothing so the
    ''' next search creates a new one.
    ''' </summary>
    Private Sub Concluiu_Busca(Optional Ocorreu_Erro As Boolean = False)

        Me.Dispatcher.BeginInvoke(New UiCallback(
            Sub()

                Ocultar_Tela(_Espera_Circular, 300, 0, True, Nothing, False, Nothing)

                _Espera_Circular = Nothing

                ' After an error the "no records" notice is skipped, because the error message has
                ' already been shown.
                If Not Ocorreu_Erro AndAlso Controlador.Lista.Count <= 0 Then
                    Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Vales", "Nenhum registro encontrado.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
                End If

                Button_Consulta.Focus()

            End Sub))

    End Sub

#End Region

#Region " Configurar_Formas_Pagamento "

    ''' <summary>
    ''' Limits the payment screen to what a voucher payout accepts. It turns off store account,
    ''' credit card, customer checks, credit, product exchange, voucher, boleto, carnê and wallet.
    ''' It blocks paying or receiving more than the total, allows one at-sight check at a time, and
    ''' hides the summary, the credit and instalment tabs, the settlement date grid and the change
    ''' footer. Call it after building the screen and before showing it.
    ''' </summary>
    Protected Sub Configurar_Formas_Pagamento(Tela_Pagamento As ReceiptPaymentScreen)

        Dim Ordem_Funcionario As Integer

        Tela_Pagamento.Controlador.Configuracoes.Permite_Conta_Caderno = False

        Tela_Pagamento.Controlador.Configuracoes.Permite_Cartao_Credito = False

        Tela_Pagamento.Controlador.Configuracoes.Permite_Cheque_Cliente = False

        Tela_Pagamento.Controlador.Configuracoes.Permite_Credito = False

        Tela_Pagamento.Controlador.Configuracoes.Permite_Troca_Produto = False

        Tela_Pagamento.Controlador.Configuracoes.Permite_Vale = False

        Tela_Pagamento.Controlador.Configuracoes.Permite_Boleto = False

        Tela_Pagamento.Controlador.Configuracoes.Permite_Carne = False

        Tela_Pagamento.Controlador.Configuracoes.Permite_Carteira = False

        Tela_Pagamento.Permite_Resumo = False

        Tela_Pagamento.Exibe_Aba_Credito = False

        Tela_Pagamento.Exibe_Aba_Parcelamento = False

        Tela_Pagamento.Controlador.Transforma_Troco_Em_Credito = False

        Tela_Pagamento.Controlador.Configuracoes.Permite_Pagamento_Maior_Que_Total = False

        Tela_Pagamento.Controlador.Configuracoes.Permite_Recebimento_Maior_Que_Total = False

        Tela_Pagamento.Exibe_Grid_Data_Quitacao = False

        Tela_Pagamento.Exibe_Troco_Rodape = False

        Tela_Pagamento.Controlador.Configuracoes.Permite_Cheque_Pre = False

        Tela_Pagamento.Permite_Alterar_Intervalo_Cheque = False

        Tela_Pagamento.Controlador.Controlador_Cheques.Permite_Apenas_Um_Cheque_Por_Vez = True

        Tela_Pagamento.Controlador.Controlador_Cheques.Permite_Apenas_Cheques_A_Vista = True

        ' Copied into a local so the lookup lambda compares against a plain Integer.
        Ordem_Funcionario = Controlador.Detalhe_Funcionario.Valor_Salvar


        ' Finds the employee by Ordem in the controller's context and gives its linked
        ' customer/supplier key to the payment screen. An employee row must exist for the chosen
        ' Ordem.
        Tela_Pagamento.Controlador.Detalhe_Cli_For.Valor_Salvar = Controlador.Contexto_Linha.Set(Of Funcionarios)().FirstOrDefault(Function(F) F.Ordem = Ordem_Funcionario).Ordem_Cli_For

        ' The payment is posted to the default account plan taken from this screen's
        ' configuration.
        Tela_Pagamento.Controlador.Detalhe_Plano_Contas3.Valor_Salvar = Me.Controlador.Controlador_Configuracao.ORDEM_PLANO_CONTAS3_PADRAO_RECDESP

    End Sub

#End Region

#Region " Menu_Opcoes_Click "

    ''' <summary>
    ''' Only MENU_CONFIGURAR_TELA does anything; every other menu entry falls through to the empty
    ''' Case Else.
    ''' </summary>
    Private Sub Menu_Opcoes_Click(sender As Object, e As RoutedEventArgs)

        Dim Acao As String = Menus.Retorna_Menu_Clicado(e.OriginalSource)

        Dim Tela_Configurar As UC_Financeiro_Funcionarios_Vale_Configuracao

        Select Case Acao

            Case "MENU_CONFIGURAR_TELA"

                If Not _Permite_Abrir_Configuracao Then

                    Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para abrir a tela de configurações.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, Menu_Opcoes, Nothing, "", TextAlignment.Center, False, True, False)

                    Exit Sub

                End If


                ' The opening of the configuration panel is logged only after the permission check
                ' passes.
                Util.Log.Log.Escrever(Util.Log.[Enum].Modulo.Financeiro, Util.Log.[Enum].Telas.FINANCEIRO_VALES_FUNCIONARIOS_CONFIGURACAO, Util.Log.[Enum].Acao_BASICO.ABRIR_TELA_CONFIGURAR)

                ' The panel receives the controller's configuration object, so it works on the
                ' same instance this screen uses, for example for
                ' ORDEM_PLANO_CONTAS3_PADRAO_RECDESP.
                Tela_Configurar = New UC_Financeiro_Funcionarios_Vale_Configuracao(Controlador.Controlador_Configuracao)

                ' When the configuration panel closes, focus goes back to the employee field.
                AddHandler Tela_Configurar.Fechou_Tela,
                    Sub()

                        Funcionario.Focus()

                    End Sub

                Exibir_Tela(Tela_Configurar, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Tela_Configurar.Busca_Plano_Contas)

            Case Else

        End Select

    End Sub

#End Region

#Region " B_Apagar_Click "

    ''' <summary>
    ''' Requires the Apagar right on "Lancamento_Baixa_Vales_Funcionarios" and exactly one selected
    ''' row. The confirmation handler then deletes Controlador.Linha, logs the removal and re-runs
    ''' the search.
    ''' </summary>
    Private Sub B_Apagar_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar.Click

        If Not Seguranca.Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Lancamento_Baixa_Vales_Funcionarios", Seguranca.Classe_Segurancas.Tipo_Funcao.Apagar, B_Apagar, "", True) Then Exit Sub

        Dim Ordem_Funcionario_Vale As Integer

        Dim Mensagem As String

        ' Selecting no rows or two or more rows both end here. Settling uses the selection without
        ' this limit.
        If Controlador.Lista_Selecionados.Count <> 1 Then

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Selecione uma conta para apagar.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, B_Apagar, Nothing, "", TextAlignment.Center, False, True, False)

            Exit Sub

        End If

        Ordem_Funcionario_Vale = Controlador.Lista_Selecionados.First().Ordem

        ' If Acha1 returns False for the selected Ordem, the user is told and nothing is deleted.
        If Not Controlador.Acha1(Function(A) A.Ordem = Ordem_Funcionario_Vale, Nothing, True) Then

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Conta não encontrar ou apagada.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, B_Apagar, Nothing, "", TextAlignment.Center, False, True, False)

            Exit Sub

        End If

        Mensagem = "Deseja realmente apagar essa conta?"

        ' The warning is placed before the question with a blank line between them, giving "Poderá
        ' causar problemas…", an empty line, then "Deseja realmente apagar essa conta?".
        Mensagem = "Poderá causar problemas em caixas e relatórios." & vbNewLine & vbNewLine & Mensagem

        Dim Dialogo_Confirmacao As Dialogo

        Dialogo_Confirmacao = New Dialogo(Tela_Raiz, Tela_Em_Si, "Apagar", Mensagem, New String() {"Sim", "Não"}, New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Grande, Nothing, B_Apagar, False, "", True, False)

        AddHandler Dialogo_Confirmacao.Dialogo_Concluido,
            Sub(Dialogo As Dialogo, ev As Dialogo_Concluido_EventArgs)

                ' Only the "Não" answer stops here; any other result goes on to delete.
                If Dialogo.Botao_Selecionado = "Não" Then Exit Sub

                Try

                    ' The Ordem and description are captured before Apagar_Linha so the log can
                    ' still name the removed row.
                    Dim Linha_Log_Apagar As String = Controlador.Linha.Ordem & " - " & Controlador.Linha.Descricao

                    Controlador.Apagar_Linha()

                    Grava_Log("Apagou registro: " & Linha_Log_Apagar, Funcoes_Util_Dados.Tipo_Log.Apagar)

                    Controlador.Limpar_Campos()

                    ' The search is re-run so the grid no longer lists the deleted row.
                    Controlador.Executa_Pesquisa(Nothing, 0, True, False, False, False, False)

                Catch ex As Exception

                    ' Any failure while deleting, logging or refreshing is shown in a dialog; the
                    ' steps already done are not undone here.
                    S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, B_Apagar, Nothing, "", TextAlignment.Center, False, True, False)

                End Try

            End Sub

    End Sub

#End Region

#Region " Funcionario_Clicou_Lupa "

    ''' <summary>
    ''' Builds a search popup with three templates, using "Nome" as the search field and a
    ''' recent-items list. The typed employee text is passed in as the starting query.
    ''' </summary>
    Private Sub Funcionario_Clicou_Lupa() Handles Funcionario.Clicou_Lupa

        _Pesquisa_Funcionarios = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)(
                             "Funcionários - Busca",
                             {
                                 "Busca_Simples_Funcionarios",
                                 "Busca_Media_Funcionarios",
                                 "Busca_Completa_Funcionarios"},
                                 "Estilo_Expander_Busca_Financeiro",
                                 "Estilo_Borda_Externa_Financeiro",
                             "Nome",
                            New Tela_Funcionarios_Busca_Filtro(),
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
                                 Ambiente.Versao_Shop.Todas,
                                 New Classe_Funcionarios(False, False),
                                 Nothing,
                                 Nothing,
                                 "",
                                 Nothing)

        AddHandler _Pesquisa_Funcionarios.Alterou_Template,
            Sub(send, Nome_Template)

                ' Photos are fetched only when the complete template is active, so the simple and
                ' medium views skip them.
                _Pesquisa_Funcionarios.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_Funcionarios")

            End Sub

        _Pesquisa_Funcionarios.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Button_Consulta, Funcionario.Text, New Thickness(30, 25, 30, 25), Funcionario, False, True, True, True, True)

    End Sub

    ''' <summary>
    ''' A cancelled search, or one that ends with no entity, leaves the employee field as it was.
    ''' </summary>
    Private Sub _Pesquisa_Funcionarios_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Funcionarios.Terminou_Pesquisa

        If Not Cancelado Then

            If Entidade_Selecionada Is Nothing Then Exit Sub

            ' Buscas are turned off while key, code and nickname are written, so that setting the
            ' values does not start the field's own lookup; they are turned back on afterwards.
            Controlador.Detalhe_Funcionario.Desabilita_Buscas = True

            Controlador.Detalhe_Funcionario.Valor_Salvar = Entidade_Selecionada.Ordem

            Controlador.Detalhe_Funcionario.Valor_Chave = Entidade_Selecionada.Codigo

            Controlador.Detalhe_Funcionario.Valor_Detalhe = Entidade_Selecionada.Apelido

            Controlador.Detalhe_Funcionario.Desabilita_Buscas = False

        End If

    End Sub

#End Region

#Region " B_Novo_Click "

    ''' <summary>
    ''' Requires the Inserir right. A Campo_Obrigatorio_Branco error from the validation marks the
    ''' employee field with the message and sends focus there. Other errors send focus back to
    ''' B_Novo.
    ''' </summary>
    Private Sub B_Novo_Click(sender As Object, e As RoutedEventArgs) Handles B_Novo.Click

        If Not Seguranca.Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Lancamento_Baixa_Vales_Funcionarios", Seguranca.Classe_Segurancas.Tipo_Funcao.Inserir, Me.B_Novo, "", True) Then Exit Sub

        Try

            Controlador.Validar_Fornecedor_Funcionario()

            ' The panel edits a new voucher of the employee chosen.
            Controlador.Nova_Linha_Vale()

            ' A new panel is built each time, so no state carries over from an earlier launch.
            _Lancamento_Vale = New UC_Lancamento_Vale_v2()

            Exibir_Tela(_Lancamento_Vale, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

        Catch ex As Validacao.Campo_Obrigatorio_Branco

            Dim Objeto_Foco As Object = Funcionario

            Funcionario.Mensagem_Erro = ex.Message

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, Objeto_Foco, Nothing, "", TextAlignment.Center, False, True, False)

        Catch ex As Exception

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, B_Novo, Nothing, "", TextAlignment.Center, False, True, False)

        End Try

    End Sub

#End Region

#Region " B_Baixar_Click "

    ''' <summary>
    ''' Public so the F2 key can call it. It uses the Inserir right, not a separate right for
    ''' settling.
    ''' </summary>
    Public Sub B_Baixar_Click() Handles B_Baixar.Click

        If Not Seguranca.Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Lancamento_Baixa_Vales_Funcionarios", Seguranca.Classe_Segurancas.Tipo_Funcao.Inserir, Me.B_Baixar, "", True) Then Exit Sub

        Try

            ' Pode_Dar_Baixa signals by throwing. A Campo_Incorreto error is shown with focus on
            ' B_Baixar, and anything else is shown as an error.
            Controlador.Pode_Dar_Baixa()

            _Baixa_Vale = New UC_Baixa_Vale_v2

            ' The panel opens with focus on its settlement description.
            Exibir_Tela(_Baixa_Vale, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Sub() _Baixa_Vale.Descricao_Baixa.Focus(), Nothing, True, Nothing)

        Catch ex As Validacao.Campo_Incorreto

            Dim Objeto_Foco As Object = B_Baixar

            If ex.Nome_Campo = "Baixado" Then
                Objeto_Foco = B_Baixar
            End If

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, Objeto_Foco, Nothing, "", TextAlignment.Center, False, True, False)

        Catch ex As Exception

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, B_Baixar, Nothing, "", TextAlignment.Center, False, True, False)

        End Try

    End Sub

#End Region

#Region " Button_Consulta_Click "

    ''' <summary>
    ''' Waits for the connection check, then reads the employee field. Empty text searches with 0,
    ''' "12" searches for 12, and text such as "Ana" is rejected before any search starts.
    ''' </summary>
    Private Async Sub Button_Consulta_Click(sender As Object, e As RoutedEventArgs) Handles Button_Consulta.Click

        Await Verificar_Conexao_Async()

        Dim Ordem_Funcionario As Integer = 0

        If Funcionario.Text <> "" Then

            If Not Integer.TryParse(Funcionario.Text, Ordem_Funcionario) Then

                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Funcionário inválido.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, Funcionario, Nothing, "", TextAlignment.Center, False, True, False)

                Exit Sub

            End If

        End If

        ' The spinner is shown before Pesquisar so that Concluiu_Busca has something to hide when
        ' Pesquisa_Concluida arrives.
        _Espera_Circular = Exibir_Espera(Tela_Raiz, Tela_Em_Si, 300, 0, True)


        ' Only the employee key is passed; the other parameters keep their defaults.
        Controlador.Pesquisar(, Ordem_Funcionario,)

    End Sub

#End Region

#Region " Chamadas do Controlador "

#Region " Controlador_Pesquisa_Concluida "

    ''' <summary>
    ''' Marks the event as handled. When there is an exception, the message and the clean-up run in
    ''' one dispatcher callback, so the spinner is removed after the error dialog is raised and no
    ''' "no records" notice follows.
    ''' </summary>
    Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida

        e.Handled = True

        If Not e.Exception Is Nothing Then

            Me.Dispatcher.BeginInvoke(New UiCallback(
                Sub()

                    Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)

                    Concluiu_Busca(True)

                End Sub))

        Else

            Concluiu_Busca()

        End If

    End Sub

#End Region

#End Region

#Region " Tela_Vales_Funcionarios_KeyDown "

    ''' <summary>
    ''' F1 opens help for this screen. F2 settles only while B_Baixar is enabled. F5 is swallowed
    ''' with no action. Escape closes the screen.
    ''' </summary>
    Private Sub Tela_Vales_Funcionarios_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        Select Case e.Key

            Case Key.F1

                Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)

            Case Key.F2
                e.Handled = True
                If B_Baixar.IsEnabled Then
                    B_Baixar_Click()
                End If


            Case Key.F5
                e.Handled = True

            Case Key.Escape
                e.Handled = True
                Botoes_Controle_Tela.Fechar()
        End Select

    End Sub

#End Region

#Region " B_Ajuda_Vales_MouseUp "

    ''' <summary>
    ''' The Static local keeps the popup between clicks. A new one is created only when none exists
    ''' or the last one is closed, so repeated clicks do not stack popups.
    ''' </summary>
    Private Sub B_Ajuda_Vales_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Vales.MouseUp

        Static _helpPopup As Ajuda_Vales_Funcionarios

        If _helpPopup Is Nothing OrElse _helpPopup.Situacao = JaltaRioPopup_Situacao.Fechado Then

            _helpPopup = New Ajuda_Vales_Funcionarios()

            _helpPopup.Mostrar(Me, B_Ajuda_Vales, Nothing)

        End If

    End Sub

#End Region

#Region " Lancamento_Vale_Confirmou "

    ''' <summary>
    ''' Stops at the Corporate check. Otherwise it opens a payment screen for paying the launched
    ''' voucher's employee and value, carries the description over, and logs the launch using the
    ''' dd/MM/yyyy due date.
    ''' </summary>
    Private Sub Lancamento_Vale_Confirmou() Handles _Lancamento_Vale.Confirmou

        Dim Msg As String

        If Verifica_Corporate_Plus() Then

            _Tela_Pagamento = New ReceiptPaymentScreen(Enumerador.Financeiro.Pagar_Receber.Pagar, Enumerador.Financeiro.Tela_De_Origem.Lancamento_Baixa_Vales_Funcionario, Controlador.Linha.Ordem_Funcionario, 0, Controlador.Linha.Valor)

            Configurar_Formas_Pagamento(_Tela_Pagamento)

            _Tela_Pagamento.Controlador.Descricao_Historico = Controlador.Linha.Descricao

            Exibir_Tela(_Tela_Pagamento, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Sub() _Tela_Pagamento.Caixa_Busca.Focus(), Nothing, True, Nothing)

            _Tela_Pagamento.Focus()

            Msg = "Gravando novo registro. Funcionário: " & Controlador.Detalhe_Funcionario.Valor_Chave & ". Descrição: " & Controlador.Linha.Descricao & ". Vencimento: " & Format(Controlador.Linha.Data_Vencimento, "dd/MM/yyyy") & ". Valor: " & Controlador.Linha.Valor

            Util.Log.Log.Escrever(Util.Log.[Enum].Modulo.Financeiro, Util.Log.[Enum].Telas.FINANCEIRO_VALES_FUNCIONARIOS, Util.Log.[Enum].Acao_INTERMEDIARIO.INSERIR, Msg)

            ' The handler is attached to this payment screen instance. Cancelling the payment
            ' tells the launch panel, which stays open.
            AddHandler _Tela_Pagamento.Cancelou,
                Sub()

                    _Lancamento_Vale.Cancelou_Pagamento()

                End Sub

        End If

    End Sub

#End Region

#Region " Setar_Foco_Funcionario "

    ''' <summary>
    ''' Public so other parts can return focus here; Processar_Efetivacao uses it once the payment
    ''' screen is hidden.
    ''' </summary>
    Public Sub Setar_Foco_Funcionario()

        Funcionario.Focus()

    End Sub

#End Region

#Region " Lancamento_Vale_Cancelou "

    ''' <summary>
    ''' Hides the launch panel without writing anything and returns focus to B_Novo.
    ''' </summary>
    Private Sub Lancamento_Vale_Cancelou() Handles _Lancamento_Vale.Cancelou

        Ocultar_Tela(_Lancamento_Vale, 300, 0, True,
            Sub()

                B_Novo.Focus()

            End Sub, False, Nothing)

    End Sub

#End Region

#Region " Controlador_Alterou_Funcionario "

    ''' <summary>
    ''' Turns the controller's employee change into a PropertyChanged for Habilita_Novo, which
    ''' depends on that employee.
    ''' </summary>
    Private Sub Controlador_Alterou_Funcionario() Handles Controlador.Alterou_Funcionario

        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Habilita_Novo"))

    End Sub

#End Region

#Region " Baixa_Confirmou "

    ''' <summary>
    ''' Efetuar_Baixa runs first. One log entry is then written per selected voucher, with the value
    ''' formatted "###,###,##0.00" (1234.5 shows as 1,234.50 under an en-US culture). If the
    ''' settlement throws, nothing is logged and the panel stays open.
    ''' </summary>
    Private Sub Baixa_Confirmou() Handles _Baixa_Vale.Confirmou

        Dim Msg As String

        Try

            Controlador.Efetuar_Baixa()

            For Each Vale In Controlador.Lista_Selecionados

                Msg = "Baixou a conta do funcionário " & Controlador.Detalhe_Funcionario.Valor_Chave & ". Descrição: " & Vale.Descricao & ". Valor: " & Format(Vale.Valor, "###,###,##0.00")

                Util.Log.Log.Escrever(Util.Log.[Enum].Modulo.Financeiro, Util.Log.[Enum].Telas.FINANCEIRO_VALES_FUNCIONARIOS, Util.Log.[Enum].Acao_INTERMEDIARIO.INSERIR, Msg)

            Next

            Ocultar_Tela(_Baixa_Vale, 300, 0, True,
                Sub()

                    B_Novo.Focus()

                End Sub, False, Nothing)


        Catch ex As Exception

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)

        End Try

    End Sub

#End Region

#Region " Baixa_Cancelou "

    ''' <summary>
    ''' Closes the settlement panel without settling and returns focus to B_Novo.
    ''' </summary>
    Private Sub Baixa_Cancelou() Handles _Baixa_Vale.Cancelou

        Ocultar_Tela(_Baixa_Vale, 300, 0, True,
            Sub()

                B_Novo.Focus()

            End Sub, False, Nothing)

    End Sub

#End Region

#Region " Formas_Recebimento_Pagamento_Confirmou "

    ''' <summary>
    ''' Hands off to an Async Sub so the connection check is awaited without blocking the handler.
    ''' </summary>
    Private Sub Formas_Recebimento_Pagamento_Confirmou() Handles _Tela_Pagamento.Confirmou

        Processar_Efetivacao()

    End Sub

    ''' <summary>
    ''' The order matters: the voucher is written, then the launch panel is hidden, the fields are
    ''' cleared and the search re-run, and the payment screen is hidden last with focus going to the
    ''' employee field.
    ''' </summary>
    Private Async Sub Processar_Efetivacao()

        Await Verificar_Conexao_Async()

        ' The voucher and its payment are written; what fails is shown and the payment screen stays open.
        Try
            Controlador.Gravar_Vale(_Tela_Pagamento.Controlador)
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End Try

        Ocultar_Tela(_Lancamento_Vale, 300, 0, True, Nothing, False, Nothing)

        Controlador.Limpar_Campos()

        ' Button_Consulta_Click does not read its event arguments, so Nothing is passed. Being
        ' Async Sub, it is not awaited, and the payment screen is hidden while the refresh is
        ' still running.
        Button_Consulta_Click(Me, Nothing)

        Ocultar_Tela(_Tela_Pagamento, 300, 0, True,
            Sub()

                Setar_Foco_Funcionario()

            End Sub, False, Nothing)

    End Sub

#End Region

#Region " Tela_Financeiro_Funcionarios_Vale_v2_Loaded "

    Private Sub Tela_Financeiro_Funcionarios_Vale_v2_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' A Static local in an instance method exists once per screen, so only the first Loaded of
        ' each screen moves focus, even though WPF can raise Loaded again.
        Static _focusApplied As Boolean = False

        If _focusApplied Then Exit Sub

        _focusApplied = True

        Me.Funcionario.Focus()

    End Sub

#End Region

#Region " Grid "

    ''' <summary>
    ''' Clears the old collection and then replaces it with one built from the grid's current
    ''' selection. An empty selection leaves an empty collection, which deletion and settlement then
    ''' read.
    ''' </summary>
    Private Sub DataGrid_Resultados_SelectionChanged() Handles DataGrid_Resultados.SelectionChanged

        Controlador.Lista_Selecionados.Clear()

        Controlador.Lista_Selecionados = New ObservableCollection(Of View_Funcionarios_Vales)

        If DataGrid_Resultados.SelectedItems.Count > 0 Then

            Controlador.Lista_Selecionados = Observable.ToObservableCollection(Of View_Funcionarios_Vales)(DataGrid_Resultados.SelectedItems)

        End If

    End Sub

#Region " Forma_Clicada "

    ''' <summary>
    ''' Opens a detail window for the financial account behind the clicked row. The window depends
    ''' on the payment type name: credit card, check or store account. Any other type is ignored.
    ''' </summary>
    Private Sub Forma_Clicada(ByVal sender As Object, ByVal e As JaltaRioControls.Botao_Clicado_EventArgs)

        Dim Item_Selecionado As View_Funcionarios_Vales = CType(e.Item, View_Funcionarios_Vales)

        Dim Form As Tela_Link_Financeiro_Contas

        Dim ContaBancaria As Tela_Link_Conta_Bancaria

        Dim TeladeVarias As Tela_Link_Varias_Contas

        ' Ler_Nome turns each enum value into the name stored in Tipo_Formas_Nome, so the match is
        ' by text.
        Select Case Item_Selecionado.Tipo_Formas_Nome

            Case Ler_Nome(Enumerador.Financeiro.Tipos_De_Recebido_Pago.Cartao_Credito)

                Form = New Tela_Link_Financeiro_Contas(Item_Selecionado.Ordem_Financeiro_Contas, True, False, False, False)

                Exibir_Tela(Form, Tela_Raiz, Tela_Em_Si, True, 200, 0, True, Nothing, Nothing, True, Nothing)

            Case Ler_Nome(Enumerador.Financeiro.Tipos_De_Recebido_Pago.Cheque)

                ContaBancaria = New Tela_Link_Conta_Bancaria(Item_Selecionado.Ordem_Financeiro_Contas, True, False, False, True, False)

                Exibir_Tela(ContaBancaria, Tela_Raiz, Tela_Em_Si, True, 200, 0, True, Nothing, Nothing, True, Nothing)

            Case Ler_Nome(Enumerador.Financeiro.Tipos_De_Recebido_Pago.Conta_Caderno)

                TeladeVarias = New Tela_Link_Varias_Contas(Item_Selecionado.Ordem_Financeiro_Contas, Tela_Raiz, True)

                Exibir_Tela(TeladeVarias, Tela_Raiz, Tela_Em_Si, True, 200, 0, True, Nothing, Nothing, True, Nothing)

            Case Else

        End Select

    End Sub

#End Region

#End Region

#Region " Grava_Log "

    ''' <summary>
    ''' Writes an informational log entry for this screen. The record key and description are read
    ''' from Controlador.Linha at the time of the call, along with the current branch.
    ''' </summary>
    Public Sub Grava_Log(Descricao As String, Tipo As Funcoes_Util_Dados.Tipo_Log)

        Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.Financeiro,
                                      Tela_Enum,
                                      Tipo,
                                      Funcoes_Util_Dados.Nivel_Log.Informacao,
                                      Descricao,
                                      Controlador.Linha.Ordem,
                                      0,
                                      Controlador.Linha.Descricao,
                                      Ambiente.Filial_Atual.Instancia.Ordem,
                                      0,
                                      False)


    End Sub

#End Region

End Class
