' Screen for writing off discounted invoices and cheques, built on the generic "My List" screen.
' The constructor sets up an advanced search that is limited to discounted titles and opens it
' straight away. The user then moves titles into Minha Lista, where adding enforces a single
' account kind: cheques or non-cheques. Executing the action validates the selection, puts the
' selected total into the data controller's Linha and opens a confirmation control. Confirming
' writes the write-off, logs each title, closes the control and removes the titles from both
' lists.
Imports S9_Telas.Ex_Campo_Referencia_Telas
Imports S9_Classes.Classe_Permissoes_Util
Imports System.Runtime.InteropServices
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports JaltaRio_Funcoes
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes
Imports System.Windows.Controls
Imports System.Windows
Imports JaltaRioControls
Imports System.Windows.Media.Animation
Imports S9_Funcoes.Animacoes
Imports Xceed.Wpf.DataGrid
Public Class Tela_Minha_Lista_Baixa_Descontados
    Inherits Tela_Minha_Lista(Of Financeiro_Contas, IFinanceiro_Contas, Classe_Financeiro_Contas_Baixa_Descontados_v2)
    Implements IVerifica_Permissao_Tela_Configuracao_Busca

#Region "Variaveis e objetos"

    ''' <summary>
    ''' Declared WithEvents so the Handles clause on _Tela_Busca_Cancelou_Pesquisa can attach to its
    ''' search events.
    ''' </summary>
    Private WithEvents _Tela_Busca As AccountsSearchScreen

    'UserControl de Baixar Descontados
    Private _Financeiro_Baixa_Descontados_Tela As UC_Financeiro_Baixa_Descontados

    ''' <summary>
    ''' Kept between clicks so the help popup is not opened again while an earlier one is still in
    ''' use (see Clicou_Helpa_Tela).
    ''' </summary>
    Private Ajuda As Ajuda_Baixa_Duplicatas_Cheques

#End Region

#Region "Membros Herdados"

    ''' <summary>
    ''' Text handed to the base list screen for its messages about removing items, worded for this
    ''' screen's titles.
    ''' </summary>
    Public Overrides ReadOnly Property Parte_Frase_Remover_Sem_Itens As String
        Get
            Return "uma fatura ou cheque"
        End Get
    End Property

#End Region

#Region "Construtor"

    Public Sub New(Controlador_Busca As Classe_Financeiro_Contas_Baixa_Descontados_v2)
        ' The two lambdas hand the base class the value field (Valor_Total) and the ordering key
        ' (Ordem) of each title; "Baixar" and "Cancelar" are the button captions.
        MyBase.New(Enumerador.Tela_Origem_Logs.Minha_Lista_Financeiro_Contas_Baixa_Descontados,
                   Controlador_Busca,
                   "Baixa de Faturas e Cheques Descontados",
                   "Baixar",
                   "Minha_Lista_Manutencao_Grid",
                   Function(C) C.Valor_Total,
                   Function(C) C.Ordem,
                   Nothing,
                   Nothing,
                   Nothing,
                   Nothing,
                   "Cancelar")

        'Eventos Datagrid
        Me.AddHandler(JaltaRioDataGridCell.Coluna_Botao_ClickEvent, New JaltaRioDataGridCell.Coluna_Botao_ClickEventHandler(AddressOf DataGrid_Botao_Clicou))

        'Defina aqui se vai ter como fazer uma busca avanÁada
        Me.Disponibilidade_Help_Tela = True
        ' The options menu is turned off here, which is why Clicou_Menu_Configurar is left empty.
        Me.Disponibilidade_Menu_Opcoes = False
        Me.Disponibilidade_Botao_Buscar = True
        Me.Mostra_Icone_Corporate = True
        Me.Mostrar_Minha_Lista = True

        'Define tela busca avanÁada
        _Tela_Busca = New AccountsSearchScreen(Controlador_Busca, Me, True, Me.Tela_Raiz, Me.Tela_Em_Si, 0)
        ' The filter must be restricted before the next line shows the search screen, so even the
        ' first search only offers discounted titles.
        Configurar_Filtro(Me._Tela_Busca)

        ' Opens the search as soon as the screen is built, so the user starts by picking titles.
        B_Nova_Busca_Click()
    End Sub

#End Region

#Region "MÈtodos comuns"

    Private Sub Baixa_Descontados_Tela_Confirmou()
        ' The write runs first. If it throws, none of the logging, hiding or list removal below
        ' happens, the titles stay selected, and the catch reports the error.
        Try

            'Grava Baixa Descontados
            Me.Controlador.Controlador_Dados.Gravar_Baixa_Descontados(Me.Controlador.Lista_Selecionados)

            'LOG
            For Each Item In Me.Controlador.Lista_Selecionados
                ' Format uses the current culture, so a value of 1234.5 shows as "1.234,50" under
                ' pt-BR and as "1,234.50" under en-US.
                Dim Descricao As String = "Baixou Cheque/Fatura. Cliente: " & Item.Codigo_Cliente & ". Descrição: " & Item.Descricao & ". Valor: " & Format(Item.Valor_Base, "###,###,##0.00") &
                    ". Emissão: " & Format(Item.Data_Emissao, "dd/MM/yyyy") & ". Vencimento: " & Format(Item.Data_Vencimento, "dd/MM/yyyy")
                ' One log entry is written per title, and only after the whole write-off has been
                ' saved.
                S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Controle_Financeiro_Financeiro_Contas,
                             S9_Classe_Dados.Util.Log.Enum.Telas.Consulta_Financeiro_Contas,
                             S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Nenhum,
                             Descricao)
            Next

            'Remove da Minha Lista
            Modulo_Animacoes.Ocultar_Tela(_Financeiro_Baixa_Descontados_Tela, 300, 0, True, AddressOf AtribuirFocoAposOcultarTelaDescontados, False, Nothing)

            'Remove da Lista de Controle
            Observable.RemoveRange(Me.Controlador.Lista_Filtrada, Me.Controlador.Lista_Selecionados)
            ' Minha Lista held the titles written off when it had any (Lista_Selecionados), so it leaves empty.
            Me.Controlador.Minha_Lista.Clear()
            ' Runs after the lists are emptied, so the panel is redrawn with no items.
            Me.Mostra_Esconde_Minha_Lista(True)

        Catch ex As Exception

            ' The dialog focuses the Confirmar button by default. It focuses a field instead only
            ' when that field is named by a blank-field validation error.
            Dim Objeto As DependencyObject = Me._Financeiro_Baixa_Descontados_Tela.B_Confirmar
            If TypeOf ex Is Campo_Obrigatorio_Branco Then
                Dim Campo_Validacao As String = DirectCast(ex, Campo_Obrigatorio_Branco).Nome_Campo
                ' The match is on the exact field name carried by the exception. A blank field
                ' with any other name keeps the error on the Confirmar button and marks no
                ' control.
                If Campo_Validacao = "Data Recebimento" Then
                    CType(Me._Financeiro_Baixa_Descontados_Tela.DatePicker_Data_Recebimento, JaltaRioTextBox).Mensagem_Erro = ex.Message
                    Objeto = Me._Financeiro_Baixa_Descontados_Tela.DatePicker_Data_Recebimento
                ElseIf Campo_Validacao = "Plano de Contas 3" Then
                    Me._Financeiro_Baixa_Descontados_Tela.TextBox_Plano3.Mensagem_Erro = ex.Message
                    Objeto = Me._Financeiro_Baixa_Descontados_Tela.TextBox_Plano3
                End If
            End If
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Objeto, Nothing, "", TextAlignment.Center, False, True, False)

        End Try
    End Sub

#End Region

#Region "Eventos Datagrid"
    ''' <summary>
    ''' Handles button cells in both grids. The column header text picks the action, so renaming a
    ''' header silently turns its button off.
    ''' </summary>
    Private Sub DataGrid_Botao_Clicou(sender As Object, e As Botao_Clicado_EventArgs)
        Dim NSeq = CType(e.Item, IFinanceiro_Contas)
        Dim tela_info As Tela_Informacoes
        Select Case CType(e.Coluna, System.Windows.Controls.DataGridColumn).Header
            Case "Cli / For"
                ' Opens the customer/supplier details for the title's Ordem_Cli_For, not for the
                ' title itself.
                tela_info = New Tela_Informacoes(NSeq.Ordem_Cli_For, sender, Ambiente.Estilo_Borda_Fundo_Modulos.Verde)
                Modulo_Animacoes.Exibir_Tela(tela_info, Me.Tela_Raiz, Me.Tela_Em_Si, True, 200, 0, True, Nothing, Nothing, True, Nothing)
            Case "Origem"
                ' Tela_Origem holds the stored code of the origin screen. Each Case compares it
                ' with Ler_Codigo of an enumerator value, and a code with no Case opens nothing.
                Select Case NSeq.Tela_Origem
                    Case Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.Pagamento_Por_Produto_De_Producao),
                          Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.Pedido_De_Producao),
                          Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.Conta_De_Fornecedor),
                          Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.Pagtos_Cartao),
                          Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.Pagamento_Frete),
                          Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.Fatura)
                        ' All six purchase, payment and invoice origins share one linked view of
                        ' the account, keyed by the title's Ordem.
                        Dim Tela As New Tela_Link_Financeiro_Contas(NSeq.Ordem, True, False, False, False)
                        Modulo_Animacoes.Exibir_Tela(Tela, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
                    Case Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.Caixa)
                        Dim Tela As New Tela_Link_Caixa(NSeq.Ordem, False)
                        Modulo_Animacoes.Exibir_Tela(Tela, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
                    Case Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.Movimento)
                        Dim Tela As New Tela_Link_Movimento(NSeq.Ordem, True, True)
                        Modulo_Animacoes.Exibir_Tela(Tela, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
                    Case Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.Credito_Debito_Devolucao),
                         Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.Credito_Debito)
                        Dim Tela As New Tela_Link_Credito_Cliente(NSeq.Ordem, True, True)
                        Modulo_Animacoes.Exibir_Tela(Tela, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
                    Case Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.Conta_Caderno)
                        Dim tela As New Tela_Link_Conta_Caderno(NSeq.Ordem, True)
                        Modulo_Animacoes.Exibir_Tela(tela, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
                End Select
        End Select
    End Sub
#End Region

#Region "Eventos Menu e Help"
    Protected Overrides Sub B_Nova_Busca_Click()
        Modulo_Animacoes.Exibir_Tela(_Tela_Busca, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Sub

    ''' <summary>
    ''' Sets up the search before its first use. It narrows the situations to discounted titles,
    ''' removes date, product and history fields plus conventional sales account types, and in the
    ''' Shop version makes the custodial supplier filter mandatory.
    ''' </summary>
    Protected Sub Configurar_Filtro(Filtro_Busca As AccountsSearchScreen)
        'DesmarcaTodos
        Filtro_Busca.Permite_Cancelado = False
        ' Every situation option is switched off and the situation panel is hidden and locked. The
        ' only situation left is the discounted flag set just below.
        Filtro_Busca.Permite_Custodiado = False
        Filtro_Busca.Permite_Depositado = False
        Filtro_Busca.Permite_Descontado_Baixado = False
        Filtro_Busca.Permite_Devolvido = False
        Filtro_Busca.Permite_Em_Aberto = False
        Filtro_Busca.Permite_Forma_Grupo_Cartoes = False
        Filtro_Busca.Permite_Formas_Pagamento_Cartao_Credito = False
        Filtro_Busca.Permite_Quitado = False
        Filtro_Busca.Permite_Repassado = False
        Filtro_Busca.Permite_Somente_Renegociados = False
        Filtro_Busca.Exibir_Situacoes = False
        Filtro_Busca.Permite_Alterar_Situacoes = False
        ' The search takes the titles this screen writes off: discounted and not written off yet.
        Filtro_Busca.Controlador.Pesquisa_Filtro.Situacao_Descontado = True

        'Obtem o filtro
        With Filtro_Busca.Controlador.Pesquisa_Filtro.Controlador_Financeiro_Contas_Filtros_Configuracoes

            'Remove as opÁıses
            .Campos_Remover.Add(Enumerador.Financeiro.Itens_Filtro_Pesquisa.Sugestoes)
            .Campos_Remover.Add(Enumerador.Financeiro.Itens_Filtro_Pesquisa.Ultimas_Pesquisas)
            .Campos_Remover.Add(Enumerador.Financeiro.Itens_Filtro_Pesquisa.Numeros_De_Serie)
            .Campos_Remover.Add(Enumerador.Financeiro.Itens_Filtro_Pesquisa.Produtos_Filtro)
            .Campos_Remover.Add(Enumerador.Financeiro.Itens_Filtro_Pesquisa.Data_Emissao)
            .Campos_Remover.Add(Enumerador.Financeiro.Itens_Filtro_Pesquisa.Dates_Entrada_Na_Loja)
            .Campos_Remover.Add(Enumerador.Financeiro.Itens_Filtro_Pesquisa.Data_Pagamento)
            .Campos_Remover.Add(Enumerador.Financeiro.Itens_Filtro_Pesquisa.Data_Vencimento)
            .Campos_Remover.Add(Enumerador.Financeiro.Itens_Filtro_Pesquisa.Datas_Saida)

            ' Titles of the conventional sales account group are never offered in this search.
            .Tipos_Remover.Add(Enumerador.Financeiro.Tipos_De_Conta_Grupo.Convencionais_Vendas)

            ' Both refresh calls come after all removals are added, so they apply the full lists
            ' of fields and types.
            .Atualiza_Filtro_Pesquisa()
            .Atualiza_Tipos_De_Conta()
        End With
        ' Only when the running version is Shop is the custodial-supplier option added as fixed
        ' and made a required filter.
        If Ambiente.Sistema.Instancia.Versao_ACP_Rodando = Ambiente.Versao_Shop.Shop Then
            Filtro_Busca.Adiciona_Opcoes_Fixas(Enumerador.Financeiro.Itens_Filtro_Pesquisa.Exibir_Fornecedor_Custodiado)
            Filtro_Busca.Controlador.Pesquisa_Filtro.Por_Fornecedor_Custodia_Obrigatorio = True
        End If
    End Sub

    ''' <summary>
    ''' Guards the base "add to My List" action. It refuses an empty selection and refuses to mix
    ''' cheque and non-cheque titles in Minha Lista.
    ''' </summary>
    Protected Overrides Sub B_Adicionar_Click()

        If Me.Controlador.Lista_Filtrada_Selecionados.Count = 0 Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Selecione ao menos um registro para incluir na lista.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        'valida o tipo de conta
        If Me.Controlador.Minha_Lista.Count > 0 Then
            ' And binds tighter than OrElse, so this reads (list is cheque and selection is not)
            ' or (list is not cheque and selection is). Only the first item of each list is
            ' compared. For example, a list starting with a Boleto plus a selection starting with
            ' a Cheque is rejected, while Boleto plus Carteira passes.
            If Controlador.Minha_Lista.First.Tipo_Conta = Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tipos_Conta.Cheque) And Controlador.Lista_Filtrada_Selecionados.First.Tipo_Conta <> Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tipos_Conta.Cheque) OrElse _
                Controlador.Minha_Lista.First.Tipo_Conta <> Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tipos_Conta.Cheque) And Controlador.Lista_Filtrada_Selecionados.First.Tipo_Conta = Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tipos_Conta.Cheque) Then
                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Apenas um tipo de conta pode ser adicionado à 'Minha Lista'.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
                Exit Sub
            End If
        End If

        ' The base class performs the actual move into Minha Lista once both checks pass.
        MyBase.B_Adicionar_Click()
    End Sub

    ''' <summary>
    ''' Empty override: this screen opens its search through B_Nova_Busca_Click.
    ''' </summary>
    Public Overrides Sub Clicou_Buscar()
    End Sub

    Public Overrides Sub Clicou_Cancelar()

    End Sub

    ''' <summary>
    ''' Runs the write-off action in a fixed order: corporate custody check, non-empty selection,
    ''' every title in the Aberto_Descontado situation, and every title of type Cheque, Carteira,
    ''' Boleto or Carnê. Only then does it open the confirmation control.
    ''' </summary>
    Public Overrides Sub Clicou_Executar_Acao()
        ' Validar_Corporate is reached through a cast to Classe_Financeiro_Contas_v2. An exception
        ' from it, or from a failed cast, ends in the catch dialog before any other check runs.
        Try
            'Valida se Ès lojas em custÛdia permitiria baixa do pedido
            CType(Controlador.Controlador_Dados, Classe_Financeiro_Contas_v2).Validar_Corporate()

            'Valida se existe algum item selecionado
            If Controlador.Lista_Selecionados.Count = 0 Then
                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Selecione ao menos uma fatura ou cheque para realizar o desconto.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Me.B_Receber, Nothing, "", TextAlignment.Center, False, True, False)
                Exit Sub
            End If

            'Valida se os itens selecionados possuem apenas o tipo 'Descontado'.
            If (From Item In Controlador.Lista_Selecionados
                Where Not Ex_Enumeradores.Ler_Item(Of Enumerador.Financeiro.Situacao_Conta, String)(Item.Situacao, False) = Enumerador.Financeiro.Situacao_Conta.Aberto_Descontado).Count > 0 Then
                ' Situacao holds a stored code that is converted to the enumerator before
                ' comparing. A single title in any other situation blocks the whole action.
                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Selecione somente faturas ou cheques com a situação 'Descontado'.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Me.B_Receber, Nothing, "", TextAlignment.Center, False, True, False)
                Exit Sub
            End If

            'Valida se os itens selecionados possuem tipo de caixa vaÌdo
            Dim Verificar_Tipo_Caixa = From Item In Controlador.Lista_Selecionados
                                       Where Not (Ex_Enumeradores.Ler_Item(Of Enumerador.Financeiro.Tipos_Conta, String)(Item.Tipo_Conta, False) = Enumerador.Financeiro.Tipos_Conta.Cheque _
                                       OrElse Ex_Enumeradores.Ler_Item(Of Enumerador.Financeiro.Tipos_Conta, String)(Item.Tipo_Conta, False) = Enumerador.Financeiro.Tipos_Conta.Carteira _
                                       OrElse Ex_Enumeradores.Ler_Item(Of Enumerador.Financeiro.Tipos_Conta, String)(Item.Tipo_Conta, False) = Enumerador.Financeiro.Tipos_Conta.Boleto _
                                       OrElse Ex_Enumeradores.Ler_Item(Of Enumerador.Financeiro.Tipos_Conta, String)(Item.Tipo_Conta, False) = Enumerador.Financeiro.Tipos_Conta.Carne)
            ' The query is built from the four allowed account types. Any title outside them, for
            ' example a card account, makes the count non-zero.
            If Verificar_Tipo_Caixa.Count > 0 Then
                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Selecione somente contas do tipo 'Cheque', 'Carteira', 'Boleto' ou 'Carnê'.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Me.B_Receber, Nothing, "", TextAlignment.Center, False, True, False)
                Exit Sub
            End If

            'passando somatoria da lista para o financeiro e codigo caixa
            Me.Controlador.Controlador_Dados.Linha.Valor_Base = Controlador.Valor_Somatoria_Lista_Selecionados

            'Define UserControl baixa a descontar
            _Financeiro_Baixa_Descontados_Tela = New UC_Financeiro_Baixa_Descontados(Me)
            AddHandler _Financeiro_Baixa_Descontados_Tela.Cancelou, AddressOf Baixa_Descontados_Tela_Cancelou
            AddHandler _Financeiro_Baixa_Descontados_Tela.Confirmou, AddressOf Baixa_Descontados_Tela_Confirmou_Click

            ' A new control is built on every execution, so handlers attach to that new instance
            ' only. Linha.Valor_Base already holds the sum of the selected titles when it is
            ' shown.
            Modulo_Animacoes.Exibir_Tela(_Financeiro_Baixa_Descontados_Tela, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Sub

    Public Overrides Sub Clicou_Help_Tela()
        ' A new popup is made only when none exists or the last one closed with an error. In any
        ' other state the click does nothing.
        If Ajuda Is Nothing OrElse Ajuda.Situacao = JaltaRioPopup_Situacao.Fechada_Com_Erro Then
            Ajuda = New Ajuda_Baixa_Duplicatas_Cheques
            Ajuda.Mostrar(Me, Me.B_Ajuda, Nothing)
        End If
    End Sub

    Public Overrides Sub Clicou_Menu_Configurar()

    End Sub

    ''' <summary>
    ''' Both the cancelled and the completed search return focus to the new-search button and
    ''' reapply the hidden columns.
    ''' </summary>
    Private Sub _Tela_Busca_Cancelou_Pesquisa() Handles _Tela_Busca.Cancelou_Pesquisa, _Tela_Busca.Concluiu_Pesquisa
        Me.B_Nova_Busca.Focus()
        Alterar_Visibilidade_Colunas()
    End Sub

    ''' <summary>
    ''' Hides the same columns in both the filtered grid and Minha Lista. A column is matched when
    ''' its Tag equals a Minha_Lista enumerator value, and only the first match per grid is hidden
    ''' for each value.
    ''' </summary>
    Protected Overridable Sub Alterar_Visibilidade_Colunas()

        Dim Lista_Ocultar_Colunas As List(Of Integer) = Nothing

        Lista_Ocultar_Colunas = New List(Of Integer)(New Integer() {
            Enumerador.Tela.Minha_Lista.Cliente_CPF_CNPJ,
            Enumerador.Tela.Minha_Lista.Cliente_Email,
            Enumerador.Tela.Minha_Lista.Cliente_Nome_Razao,
            Enumerador.Tela.Minha_Lista.Cliente_Telefone,
            Enumerador.Tela.Minha_Lista.Valor_Acrescimo,
            Enumerador.Tela.Minha_Lista.Valor_Somatoria_Itens_Selecionados,
            Enumerador.Tela.Minha_Lista.Credito_Cliente,
            Enumerador.Tela.Minha_Lista.Codigo_Documento,
            Enumerador.Tela.Minha_Lista.Centro_Resultado,
            Enumerador.Tela.Minha_Lista.Cliente_Classificacao,
            Enumerador.Tela.Minha_Lista.Telefone_Indisponivel,
            Enumerador.Tela.Minha_Lista.Valor_Base_Conta_Mes_Ano_Selecionado,
            Enumerador.Tela.Minha_Lista.Quantidade_Parcelas_Negociadas,
            Enumerador.Tela.Minha_Lista.Quantidade_Parcelas_Quitadas,
            Enumerador.Tela.Minha_Lista.NumSeq_RecebimentoTEF})

        If Not Lista_Ocultar_Colunas Is Nothing Then
            For Each item In Lista_Ocultar_Colunas
                For Each c As JaltarioDataGridColumn In Me.DataGrid_Lista_Filtrada.Columns
                    ' Tag is compared with the integer enumerator value, so a column without a
                    ' matching Tag stays visible.
                    If c.Tag = item Then
                        c.Visibility = Windows.Visibility.Collapsed
                        Exit For
                    End If
                Next
                For Each c As JaltarioDataGridColumn In Me.DataGrid_Minha_Lista.Columns
                    If c.Tag = item Then
                        c.Visibility = Windows.Visibility.Collapsed
                        Exit For
                    End If
                Next
            Next
        End If
    End Sub


#End Region

#Region "Permissıes de Tela de ConfiguraÁ„o de Busca AvanÁada"

    Public ReadOnly Property Pode_Acessar_Tela_Configuracao_Busca As Boolean Implements IVerifica_Permissao_Tela_Configuracao_Busca.Pode_Acessar_Tela_Configuracao_Busca
        Get
            Return Classe_Permissoes_Telas_Configuracao.BAIXA_DUPLICATAS_CHEQUES_BUSCA
        End Get
    End Property

#End Region

#Region "Eventos Baixa_Descontados"

    ''' <summary>
    ''' Focus goes to Minha Lista when the menu is open and to the filtered grid otherwise, since
    ''' those are the lists the user returns to.
    ''' </summary>
    Private Sub AtribuirFocoAposOcultarTelaDescontados()
        If Me.Menu_Aberto Then
            Me.DataGrid_Minha_Lista.Focus()
        Else
            Me.DataGrid_Lista_Filtrada.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Cancelling hides the control, clears its fields and sends focus back to the receive button.
    ''' Selections and lists are left unchanged.
    ''' </summary>
    Private Sub Baixa_Descontados_Tela_Cancelou()
        Modulo_Animacoes.Ocultar_Tela(_Financeiro_Baixa_Descontados_Tela, 300, 0, True, AddressOf BaixaDescontados_Apos_Ocultar_Ok, False, Nothing)
        _Financeiro_Baixa_Descontados_Tela.Limpa_Campos()
    End Sub

    Private Sub BaixaDescontados_Apos_Ocultar_Ok()
        Me.B_Receber.Focus()
    End Sub

    ''' <summary>
    ''' Fields are cleared after every confirm attempt, whether the write-off succeeded or the error
    ''' dialog was shown, because Baixa_Descontados_Tela_Confirmou handles its own exceptions.
    ''' </summary>
    Private Sub Baixa_Descontados_Tela_Confirmou_Click()
        Baixa_Descontados_Tela_Confirmou()
        _Financeiro_Baixa_Descontados_Tela.Limpa_Campos()
    End Sub

#End Region


End Class
