' Handles the user actions on the accounts-payable/receivable maintenance screen. These actions
' open the screen an installment came from, search, correct, reactivate, start a new entry and
' switch between entries in the results grid. Most of them take an IFinanceiro_Contas, from the
' event item, the grid or Controlador.Linha, and show a linked screen over Tela_Raiz/Tela_Em_Si
' through Exibir_Tela. The dirty checker _DChecker guards search, new entry, correction and grid
' selection, so unsaved changes are not dropped silently. The _Aguardar_Terminio_Escolha_Conta
' flag is raised while an entry loads, so selection events raised during that load do not start
' another one.
Imports System.Windows
Imports S9_Ambiente
Imports S9_Ambiente.BOTOES
Imports S9_Ambiente.Enumerador
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util.Log
Imports LogEnum = S9_Classe_Dados.Util.Log.[Enum]
Imports S9_Classes
Imports S9_DirtyChecker
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes.Dialogo
Imports S9_Funcoes.Modulo_Animacoes
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports JaltaRioControls.JaltaRioControls

Partial Public Class AccountEntryScreen
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

#Region " Declarações "

#Region " Telas Diversas "
#End Region

    ''' <summary>
    ''' Shown by the preview-selection handler when picking another row would discard unsaved
    ''' changes; answering no cancels the selection.
    ''' </summary>
    Const Frase_Descartar_Lancamento As String = "As alterações não foram gravadas. Deseja carregar outro lançamento mesmo assim?"

#End Region

#Region " Controles "
#End Region

#Region " Eventos de Clique dos Botões "

    ''' <summary>
    ''' Routes the clicked installment to the screen that created it, by comparing its Tela_Origem
    ''' code with Ler_Codigo of each origin value. An origin not listed in any Case matches nothing,
    ''' and the click does nothing.
    ''' </summary>
    Private Sub Origem_Clicada(sender As Object, e As JaltaRioControls.Botao_Clicado_EventArgs)
        Dim Parcela As IFinanceiro_Contas = e.Item

        Select Case Parcela.Tela_Origem
            Case Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.A_Receber_Juridico_Repasse_Cliente),
                 Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.A_Receber_Negociador)

                ' These two origins have no screen to open, so the user only gets a notice.
                S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção",
                                        "Esta conta foi gravado manualmente na tela de lançamentos.")

            Case Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.A_Pagar_Prestacao_Compra_Cartao_Credito),
                 Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.A_Receber_Prestacao_Venda_Cartao_Credito),
                 Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.A_Receber_Cheque_Proprio),
                 Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.Mobile_Vendas),
                 Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.A_Receber_Frete),
                 Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.A_Pagar_Frete),
                 Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.A_Receber_Cheque_Conta_Loja),
                 Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.A_Pagar_Parcela_CNAB_Remessa)

                ' Card installments, own and store cheques, mobile sales, freight and CNAB
                ' remittance all reopen a financial-account screen on the installment's own Ordem.
                Chamar_Tela_Financeiro(Parcela.Ordem, False)

            Case Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.Financeiro_Caixa)
                ' Caixa
                Dim Tel_Caixa As New Tela_Link_Caixa(Parcela.Ordem, False)
                Exibir_Tela(Tel_Caixa, Me.Tela_Raiz, Me.Tela_Em_Si)

            Case Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.A_Pagar_Manual),
                 Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.A_Receber_Manual)

                ' Manual entries belong to a movement. The ordinary movement lookup runs first and
                ' the freight lookup is the fallback; only when both return Nothing is the user
                ' warned and the handler left.
                Dim Movimentos = Me.Controlador.Localiza_Movimento(Parcela)

                If Movimentos Is Nothing Then
                    Movimentos = Me.Controlador.Localiza_Movimento_Frete(Parcela)
                End If

                If Movimentos Is Nothing Then
                    S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Não foi possível localizar o movimento referente a esta conta.")
                    Return
                End If

                ' The movement's Ordem, not the installment's, decides what the movement screen
                ' loads.
                Chamar_Tela_Movimento(Movimentos.Ordem)

            Case Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.Financeiro_Credito_Cliente),
                 Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.A_Receber_Credito_Cliente)

                ' Both customer-credit origins open the same customer-credit link screen.
                Dim Tel_Credito_Cli As New Tela_Link_Credito_Cliente(Parcela.Ordem, True, True)
                Exibir_Tela(Tel_Credito_Cli, Me.Tela_Raiz, Me.Tela_Em_Si)

            Case Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.Financeiro_Lancamento_Conta_Caderno),
                 Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.Caixa_Lancamento_Conta_Caderno)

                Dim Tela_Caderno As New Tela_Link_Conta_Caderno(Parcela.Ordem, True)
                Exibir_Tela(Tela_Caderno, Me.Tela_Raiz, Me.Tela_Em_Si)

            Case Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.Financeiro_Vale_Funcionario)
                Dim Tel_Vale_Funcionario As New Tela_Link_Vale_Funcionarios(Parcela.Ordem, True)
                Exibir_Tela(Tel_Vale_Funcionario, Me.Tela_Raiz, Me.Tela_Em_Si)

            Case Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.A_Pagar_Custodia_Acordo_Bancario)
                Dim Tel_Custodia As New Tela_Link_Conta_Bancaria(Parcela.Ordem, True, True, False, False, False)
                Exibir_Tela(Tel_Custodia, Me.Tela_Raiz, Me.Tela_Em_Si)

        End Select

    End Sub

    ''' <summary>
    ''' Opens the financial-account link screen for the given account Ordem over the current root
    ''' screen.
    ''' </summary>
    Private Sub Chamar_Tela_Financeiro(ByVal Ordem_Financeiro As Integer, ByVal Forcar_Mostrar_Dados_Cheque As Boolean)
        Dim Tela As New Tela_Link_Financeiro_Contas(Ordem_Financeiro, True, False, False, False)

        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Tela, Tela_Raiz, Tela_Em_Si)

    End Sub

    ''' <summary>A passed-on cheque: shows where it was passed on from (its movement or its account).</summary>
    Private Sub Chamar_Tela_Dados_Repasse(ByVal Repasse As IFinanceiro_Contas)
        ' With no selection, Repasse is Nothing and the call does nothing.
        If Repasse IsNot Nothing Then Verificar_Origem_Repasse(Repasse.Ordem)
    End Sub

    Private Sub Chamar_Tela_Movimento(ByVal Ordem_Movimento As Integer)
        Dim Tela As New Tela_Link_Movimento(Ordem_Movimento, True, False)
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Tela, Tela_Raiz, Tela_Em_Si)

        ' The movement screen is restyled after it is shown. Its border and header take the
        ' financial module's styles, and the customer, branch, seller and commissioned names get
        ' the B_Link style.
        Tela.Borda_Externa.Style = Me.Resources("Estilo_Borda_Externa_Financeiro")
        Tela.Faixa_Separa_Cabecalho.Style = Me.Resources("Estilo_Faixa_Separa_Cabecalho_Escritorio")

        Tela.B_Nome_Cliente.Style = Me.Resources("B_Link")
        Tela.B_Nome_Filial.Style = Me.Resources("B_Link")
        Tela.B_Nome_Vendedor_1.Style = Me.Resources("B_Link")
        Tela.B_Nome_Vendedor_2.Style = Me.Resources("B_Link")
        Tela.B_Nome_Comissionado.Style = Me.Resources("B_Link")

    End Sub

    Private Sub Cliente_Clicado(sender As Object, e As JaltaRioControls.Botao_Clicado_EventArgs)
        Dim Parcela As IFinanceiro_Contas = e.Item
        ' sender is passed on as an anchor only when it is a FrameworkElement; otherwise
        ' Tela_Informacoes receives Nothing.
        Dim OBJ_Sender As FrameworkElement = Nothing
        If TypeOf sender Is FrameworkElement Then
            OBJ_Sender = sender
        End If
        Dim Tela As New Tela_Informacoes(Parcela.Ordem_Cli_For, OBJ_Sender, Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro)
        Tela.Borda_Externa.Style = Me.Resources("Estilo_Borda_Externa_Financeiro")
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Tela, Tela_Raiz, Tela_Em_Si, , 200)

    End Sub

    Private Sub Fornecedor_Custodia_Desconto_Clicado(sender As Object, e As JaltaRioControls.Botao_Clicado_EventArgs)
        Dim Parcela As IFinanceiro_Contas = e.Item
        ' Opens the same information screen as Cliente_Clicado, but for the custody/discount
        ' supplier's Ordem instead of the customer/supplier.
        Dim Tela As New Tela_Informacoes(Parcela.Ordem_Fornecedor_Custodia_Desconto, sender, Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro)
        Tela.Borda_Externa.Style = Me.Resources("Estilo_Borda_Externa_Financeiro")
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Tela, Tela_Raiz, Tela_Em_Si, , 200)

    End Sub

    Private Sub Forma_Pagamento_Repassado_Clicado()
        ' Reads the grid's current selection rather than an event item; Nothing here is ignored by
        ' Chamar_Tela_Dados_Repasse.
        Dim Repasse As IFinanceiro_Contas = DataGrid_Resultados.SelectedItem
        Chamar_Tela_Dados_Repasse(Repasse)

    End Sub

#End Region

    Private Sub B_Buscar_Click()
        ' Returns at once if the user declines to drop unsaved changes.
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?") Then Return

        ' The search screen and its controller are built only on first use and then reused, so the
        ' same Pesquisa_Filtro carries over between openings. The handlers are attached only in
        ' this branch, so each is added once.
        If _Tela_Busca Is Nothing Then
            Me.Controlador_Busca = New Classe_Financeiro_Contas_Manutencao_Busca(Controlador.Tipo_RecPag, Me.Controlador.Tela_Origem)
            _Tela_Busca = New AccountsSearchScreen(Me.Controlador_Busca, Nothing, False, Me.Tela_Raiz, Me.Tela_Em_Si, 500)
            Configurar_Tela_Busca()
            AddHandler _Tela_Busca.Cancelou_Pesquisa, AddressOf ScheduleSearchHide
            AddHandler _Tela_Busca.Concluiu_Pesquisa, AddressOf Busca_Parcelas_Selecionadas

        End If

        Exibir_Tela(_Tela_Busca, Me.Tela_Raiz, Me.Tela_Em_Si, , , , , AddressOf FocusSearchBranch)

    End Sub

    Private Sub Configurar_Tela_Busca()
        ' Open items are the default filter. For payables, the cheque-state filters (custody,
        ' deposited, discounted, returned, passed on) are turned off on the search screen, so only
        ' receivables offer them.
        Me.Controlador_Busca.Pesquisa_Filtro.Situacao_Em_Aberto = True

        If Controlador.Tipo_RecPag = Enumerador.Financeiro.Pagar_Receber.Pagar Then
            Me._Tela_Busca.Permite_Custodiado = False
            Me._Tela_Busca.Permite_Depositado = False
            Me._Tela_Busca.Permite_Descontado = False
            Me._Tela_Busca.Permite_Descontado_Baixado = False
            Me._Tela_Busca.Permite_Devolvido = False
            Me._Tela_Busca.Permite_Repassado = False

        End If
    End Sub

    ''' <summary>
    ''' Runs when the search finishes. The grid refresh is queued on the dispatcher, so it runs
    ''' after the search screen's event has returned instead of inside it.
    ''' </summary>
    Private Sub Busca_Parcelas_Selecionadas()
        ' Senão damos um erro de referencia nula
        Me.Dispatcher.BeginInvoke(New UiCallback(AddressOf UpdateResultsAndColumns))

    End Sub

#Region " Toolbar Rápida "

    Private Sub B_Correcao_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles B_Correcao.Click
        ' A correction needs saved data. With pending changes the user is told to save first, and
        ' the handler stops before the permission check.
        If _DChecker.IsDirty Then
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "Existem alterações não gravadas. Antes de corrigir a conta, é necessário gravar as alterações.", , ,
                   , "", , , B_Gravar)
            Return

        End If

        Try
            ' A refusal arrives as an exception; the catch shows its message and opens nothing.
            Controlador.Validar_Permissao_Para_Corrigir()

            If _Tela_Corrigir Is Nothing Then
                ' Created on the first correction and reused on later clicks.
                _Tela_Corrigir = New Tela_Contas_Pagar_Receber_Lancamento_Correcao()
            End If

            Exibir_Tela(_Tela_Corrigir, Me.Tela_Raiz, Me.Tela_Em_Si, , , , , AddressOf ResetDirtyCheck)

        Catch ex As Exception
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message, , , , "", , , B_Buscar)

        End Try


    End Sub

    Private Sub Reativar_Conta_MouseUp(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Reativar_Conta.MouseUp
        Try
            Controlador.Reativar_Conta()

            ' The log line is built only after Reativar_Conta returns, so a failed reactivation is
            ' shown to the user and nothing is logged. _Tela_Enum picks both the label (Fornecedor
            ' for payables, Cliente otherwise) and the log screen. With the ###,###,##0.00 format,
            ' a base value of 1234.5 is written as 1,234.50, using the current culture's
            ' separators.
            Dim Msg_Log = "Reativou a conta. Filial: " & Controlador.Detalhe_Filial.Valor_Chave & ". Descrição: " & Controlador.Linha.Descricao & If(_Tela_Enum = Enumerador.Tela_Origem_Logs.Contas_Pagar_Manutencao, ". Fornecedor: ", ". Cliente: ") & Controlador.Detalhe_Cli_For.Valor_Chave & ". Valor: " & Format$(Controlador.Linha.Valor_Base, "###,###,##0.00")
            Log.Escrever(LogEnum.Modulo.Contas_Pagar_Receber, If(_Tela_Enum = Enumerador.Tela_Origem_Logs.Contas_Pagar_Manutencao, LogEnum.Telas.Contas_Pagar_Manutencao, LogEnum.Telas.Contas_Receber_Manutencao), LogEnum.Acao_INTERMEDIARIO.Reativar_Conta, Msg_Log)

        Catch ex As Exception
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message)

        End Try

    End Sub


    Private Sub B_Novo_Click()
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?") Then Return
        ' The checker is paused while the controller creates the blank line and the form is reset,
        ' so those changes are not taken as user edits. Start then tracks changes from the new
        ' blank state.
        _DChecker.Pausado = True

        Funcoes.Limpa_Mensagens_Erro(Me)
        Me.Controlador.Nova_Linha()

        Me.Slider_Menu.Seleciona_UserControl(Me.UC_Geral, Me.UC_Geral.Filial)
        ' Clearing the grid selection leaves no row tied to the blank entry; SelectionChanged then
        ' returns early because SelectedItem is Nothing.
        Me.DataGrid_Resultados.SelectedIndex = -1

        _DChecker.Start()

    End Sub

#End Region


    Private Sub DataGrid_Resultados_Alterou_Ordenacao(sender As Object, e As JaltaRioControls.Alterou_OrdenacaoEventArgs) Handles DataGrid_Resultados.Alterou_Ordenacao

        ' When the grid is sorted by the code or name of cash, branch, chart-of-accounts level 3
        ' or cost centre, the column gets the template that highlights the sorted part. Only
        ' template columns change, and any other sort path keeps the current template.
        If TypeOf (e.Coluna) Is JaltaRioDataGridColuna_Template Then
            Dim Coluna As JaltaRioDataGridColuna_Template = e.Coluna

            If e.SortMemberPath = "Codigo_Caixa" Then
                Coluna.CellTemplate = CType(Me.FindResource("Template_Caixa_Destaque_Codigo"), DataTemplate)

            ElseIf e.SortMemberPath = "Nome_Caixa" Then
                Coluna.CellTemplate = CType(Me.FindResource("Template_Caixa_Destaque_Nome"), DataTemplate)

            ElseIf e.SortMemberPath = "Codigo_Filial" Then
                Coluna.CellTemplate = CType(Me.FindResource("Template_Filial_Destaque_Codigo"), DataTemplate)

            ElseIf e.SortMemberPath = "Nome_Filial" Then
                Coluna.CellTemplate = CType(Me.FindResource("Template_Filial_Destaque_Nome"), DataTemplate)

            ElseIf e.SortMemberPath = "Codigo_Plano_Contas3" Then
                Coluna.CellTemplate = CType(Me.FindResource("Template_Plano3_Destaque_Codigo"), DataTemplate)

            ElseIf e.SortMemberPath = "Nome_Plano_Contas3" Then
                Coluna.CellTemplate = CType(Me.FindResource("Template_Plano3_Destaque_Nome"), DataTemplate)

            ElseIf e.SortMemberPath = "Codigo_Centro_Custo" Then
                Coluna.CellTemplate = CType(Me.FindResource("Template_Centro_Custo_Destaque_Codigo"), DataTemplate)

            ElseIf e.SortMemberPath = "Nome_Centro_Custo" Then
                Coluna.CellTemplate = CType(Me.FindResource("Template_Centro_Custo_Destaque_Nome"), DataTemplate)

            End If

        End If

    End Sub

    Private Sub DataGrid_Resultados_PreviewSelecionChanged(sender As Object, e As JaltaRioControls.PreviewSelectionChangedEventArgs) Handles DataGrid_Resultados.PreviewSelecionChanged
        ' Runs before the grid changes selection and can veto it. A cleared selection, a load in
        ' progress or the entry already loaded (same Ordem) pass without a prompt. Otherwise the
        ' user must confirm dropping changes, and declining sets e.Cancelar so the previous row
        ' stays selected.
        If e.Nova_Selecao Is Nothing Then Return
        If _Aguardar_Terminio_Escolha_Conta Then Return
        If Me.Controlador.Linha IsNot Nothing Then
            If Me.Controlador.Linha.Ordem = DirectCast(e.Nova_Selecao, IFinanceiro_Contas).Ordem Then
                Exit Sub
            End If
        End If

        If Not _DChecker.Confirma_Cancelar_Alteracoes(Me.B_Gravar, Frase_Descartar_Lancamento) Then
            e.Cancelar = True

        End If

    End Sub

    Private Sub DataGrid_Resultados_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles DataGrid_Resultados.SelectionChanged
        ' A Nothing selection, such as after B_Novo sets SelectedIndex to -1, does not reload
        ' anything.
        If Me.DataGrid_Resultados.SelectedItem Is Nothing Then Return

        If _Aguardar_Terminio_Escolha_Conta Then Return

        Atualizar_Item()

    End Sub

    Private Async Sub Atualizar_Item()
        If _Aguardar_Terminio_Escolha_Conta Then Return
        ' The flag is raised before loading and lowered afterwards. Selection events raised during
        ' the load are therefore ignored by both grid handlers and by any nested call here.
        _Aguardar_Terminio_Escolha_Conta = True

        Editar_Item_Lista()
        Carregar_Informacoes_Cobranca()

        _Aguardar_Terminio_Escolha_Conta = False

    End Sub

    Private Async Sub Carregar_Informacoes_Cobranca()

    End Sub

End Class
