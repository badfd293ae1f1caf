' Adapts the shared devolution list screen for returning deposited cheques. The constructor passes
' the base its log origin, controller, action label, screen name and a value selector, and the
' overrides supply the cheque wording, filter setup and hidden columns. Clicou_Executar_Acao
' checks the selection in a fixed order: only deposited cheques, then Verifica_Consolidado. Only
' then does it call the base, and it pre-fills _Tela_Dev_Cheques with a cash register, a chart
' account and a bank account when that screen exists. The Cancelou and Confirmou events of that
' screen come back here to clear the fields or to confirm.
Imports System.ComponentModel
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Classe_Dados.Util.Log
Imports S9_Classe_Dados.Util.Log.[Enum]
Imports JaltaRioControls
Imports S9_Classes

Partial Public Class Tela_Financeiro_Minha_Lista_Devolucao_Depositados
    Inherits Tela_Financeiro_Minha_Lista_Devolucao


#Region "Construtor"

    Public Sub New(ByVal Controlador As S9_Classes.Classe_Financeiro_Contas_Manutencao_Devolucoes_Depositados_v2)

        ' The base receives F.Valor_Total as the selector for each item's value.
        MyBase.New(Enumerador.Tela_Origem_Logs.Devolucao_Deposito_De_Cheque_Minha_Lista,
                   Controlador,
                   "Devolver",
                   "Minha_Lista_Devolucao_Depositados",
                   Function(F) F.Valor_Total)

        Titulo_Tela = "Devolução de Cheques"

        Titulo_Grid.Text = "Cheques Encontrados"

        ' The handler is attached to the whole screen, so button clicks routed up from cells in
        ' either grid reach DataGrid_Botao_Clicou.
        Me.AddHandler(JaltaRioDataGridCell.Coluna_Botao_ClickEvent, New JaltaRioDataGridCell.Coluna_Botao_ClickEventHandler(AddressOf DataGrid_Botao_Clicou))


    End Sub

#End Region


#Region "Frases"

    Public Overrides ReadOnly Property Parte_Frase_Tooltip_Remover As String
        Get
            Return "Remover cheque da lista"
        End Get
    End Property

    Public Overrides ReadOnly Property Parte_Frase_Remover_Sem_Itens As String
        Get
            Return "um cheque"
        End Get
    End Property

    Public Overrides ReadOnly Property Parte_Frase_Remover As String
        Get
            Return "o(s) cheque(s) selecionado(s)"
        End Get
    End Property

    Public Overrides ReadOnly Property Parte_Frase_Remover_Todos As String
        Get
            Return "de cheque"
        End Get
    End Property

#End Region


#Region "Metodos"

    ''' <summary>
    ''' Hides the columns tagged 7 and 9 in both the filtered grid and the user's list grid, so the
    ''' two grids keep the same layout.
    ''' </summary>
    Protected Overrides Sub Alterar_Visibilidade_Colunas()

        Dim Lista As List(Of Integer) = Nothing

        Lista = {7, 9}.ToList

        If Lista IsNot Nothing Then
            For Each Item In Lista

                For Each Coluna As JaltarioDataGridColumn In DataGrid_Lista_Filtrada.Columns

                    ' Tag is an object compared with the integer at run time. Exit For stops at
                    ' the first match, so if two columns share a tag only the first one is
                    ' collapsed.
                    If Coluna.Tag = Item Then
                        Coluna.Visibility = Windows.Visibility.Collapsed
                        Exit For
                    End If

                Next

                For Each Coluna As JaltarioDataGridColumn In DataGrid_Minha_Lista.Columns

                    If Coluna.Tag = Item Then
                        Coluna.Visibility = Windows.Visibility.Collapsed
                        Exit For
                    End If

                Next

            Next
        End If


    End Sub

#End Region

#Region "Controle de Tela de Devolução"

    Private Sub Tela_Dev_Cheques_Cancelou() Handles _Tela_Dev_Cheques.Cancelou
        ' Cancelling clears the devolution controller's fields. Confirming hands over to the
        ' base's Confirmou_Devolucao.
        Controlador_Devolucao.Limpar_Campos()
    End Sub

    Private Sub Tela_Dev_Cheques_Confirmou() Handles _Tela_Dev_Cheques.Confirmou
        Confirmou_Devolucao()
    End Sub

    Public Overrides Sub Clicou_Menu_Configurar()
        ' The configuration menu needs the DEVOLUCAO_CHEQUES flag. Search configuration uses the
        ' separate DEVOLUCAO_CHEQUES_BUSCA flag further down.
        If Classe_Permissoes_Telas_Configuracao.DEVOLUCAO_CHEQUES = False Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para abrir a tela de configurações.",
                     , , , , Tamanhos_Dialogo_Modal.Medio, , MenuItem_Opcoes)
            Exit Sub
        Else
            ' The sub-screen edits the same Configuracoes_Manutencao object that the action later
            ' reads the default debit account from. The opening is logged before the screen is
            ' shown.
            Dim _SubTela_Config As New UC_Financeiro_Configuracao_Devolucao_Cheques(Controlador_Dados.Configuracoes_Manutencao)
            Log.Escrever(Modulo.Financeiro, Telas.Devolucao_de_Cheque, Acao_BASICO.Abriu_Menu_Configuracao)
            Modulo_Animacoes.Exibir_Tela(_SubTela_Config, Tela_Raiz, Tela_Em_Si)

        End If

    End Sub

    Protected Overrides Sub Configurar_Filtro(ByVal Filtro_Busca As AccountsSearchScreen)

        Filtro_Busca.Mostra_Tipos_Conta = False
        Filtro_Busca.Mostra_Ler_Cheques_Rodape = True
        Filtro_Busca.Permite_Forma_Grupo_Cartoes = False
        Filtro_Busca.Permite_Forma_Grupo_Parcelamentos = False
        Filtro_Busca.Exibir_Situacoes = False
        ' With the situations hidden, the search takes the cheques this screen returns: the deposited ones.
        Filtro_Busca.Controlador.Pesquisa_Filtro.Situacao_Depositado = True

        ' In ACP mode, branch and bank become required, and the bank filter is forced on with its
        ' checkbox locked.
        If Ambiente.Sistema.Instancia.Versao_ACP_Rodando = Ambiente.Versao_Shop.Sim Then
            Filtro_Busca.Filial_Busca.Requerido = True

            Filtro_Busca.Check_Banco.IsEnabled = False
            Filtro_Busca.Banco_Busca.Requerido = True
            Filtro_Busca.Controlador.Pesquisa_Filtro.Controlador_Financeiro_Contas_Filtros_Configuracoes.Sempre_Mostrar = True
            Filtro_Busca.Controlador.Pesquisa_Filtro.Check_Banco = True
        End If


    End Sub

    Public Overrides Sub Clicou_Executar_Acao()

        ' Any selected item whose Situacao differs from the Depositada code stops the action. An
        ' empty selection passes this check.
        If Controlador.Lista_Selecionados.Where(Function(F) F.Situacao <> Ler_Codigo(Enumerador.Financeiro.Situacao_Conta.Depositada)).Any Then
            Dim Dialogo As New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", "Você deve escolher apenas cheques depositados.")
            Exit Sub
        End If

        Controlador_Devolucao.Tipo_Acao = Enumerador.Financeiro.Tipos_De_Conta_Grupo.Cheque_Proprio

        Dim Erro As String
        Erro = Controlador_Devolucao.Verifica_Consolidado(Controlador.Lista_Selecionados)

        ' Verifica_Consolidado returns an empty string when the selection may go on. Any other
        ' text is shown to the user and ends the action.
        If Erro <> "" Then
            Dim Dialogo As New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", Erro)
            Exit Sub
        End If


        ' The base must run first. The pre-fill below needs _Tela_Dev_Cheques, and when that is
        ' still Nothing after the base call, nothing more happens.
        MyBase.Clicou_Executar_Acao()
        If _Tela_Dev_Cheques Is Nothing Then Exit Sub

        Dim _CAIXA_PADRAO As New Classe_Funcionarios_Caixas_Padrao

        ' A default register for the current user and branch takes priority, and its field stays
        ' editable only if that record allows changes. Otherwise the session's current register is
        ' used, but only when its Ordem is non-zero.
        If _CAIXA_PADRAO.Acha1(Ambiente.Usuario_Atual.Instancia.Ordem, Ambiente.Filial_Atual.Instancia.Ordem) Then
            Controlador_Dados.Detalhe_Caixa.Valor_Salvar = _CAIXA_PADRAO.Linha.Ordem_Caixa
            _Tela_Dev_Cheques.Caixa_Busca.IsEnabled = _CAIXA_PADRAO.Linha.Permite_Alterar
        ElseIf Ambiente.Caixa_Atual.Ordem <> 0 Then
            ' Searches are disabled only while the saved value, name and code are written, then
            ' enabled again.
            Controlador_Dados.Detalhe_Caixa.Desabilita_Buscas = True
            Controlador_Dados.Detalhe_Caixa.Valor_Salvar = Ambiente.Caixa_Atual.Ordem
            Controlador_Dados.Detalhe_Caixa.Valor_Detalhe = Ambiente.Caixa_Atual.Nome
            Controlador_Dados.Detalhe_Caixa.Valor_Chave = CInt(Ambiente.Caixa_Atual.Codigo)
            Controlador_Dados.Detalhe_Caixa.Desabilita_Buscas = False
        End If

        Controlador_Devolucao.Detalhe_Plano_Contas3.Valor_Salvar = Controlador_Dados.Configuracoes_Manutencao.ORDEM_PLANO_CONTAS3_PADRAO_DEBITO

        Dim Lista_Ordem_Bancos As IEnumerable(Of Integer) = Nothing
        ' Selected cheques on accounts 4, 4 and 4 give one distinct value, so account 4 is
        ' preselected. Accounts 4 and 7 give two values, so the field is left untouched.
        Lista_Ordem_Bancos = Controlador.Lista_Selecionados.Select(Function(F) F.Ordem_Conta_Bancaria).Distinct


        If Lista_Ordem_Bancos.Count = 1 Then
            Controlador_Devolucao.Detalhe_Conta_Bancaria.Valor_Salvar = Lista_Ordem_Bancos.FirstOrDefault
        End If

        _Tela_Dev_Cheques.Exibir_Contas_Bancarias = True

        _Tela_Dev_Cheques.Titulo_Tela = "Devolução de Cheques - Informações"

    End Sub

#End Region

#Region "Botão Ajuda"

    Dim _helpPopup As Ajuda_Devolucao_Cheque

    Private Sub B_Ajuda_Clicou() Handles B_Ajuda.MouseDown
        ' A new popup is created only when none exists or the last one is closed, so clicking
        ' again while it is open does nothing.
        If _helpPopup Is Nothing OrElse _helpPopup.Situacao = JaltaRioPopup_Situacao.Fechado Then

            _helpPopup = New Ajuda_Devolucao_Cheque
            _helpPopup.Mostrar(Me, B_Ajuda)
        End If

    End Sub

#End Region

#Region "DataGrid"

    Private Sub DataGrid_Botao_Clicou(sender As Object, e As Botao_Clicado_EventArgs)

    End Sub

    Private Sub DataGrid_Ordenou(ByVal sender As Object, ByVal e As Alterou_OrdenacaoEventArgs) Handles DataGrid_Lista_Filtrada.Alterou_Ordenacao, DataGrid_Minha_Lista.Alterou_Ordenacao
        ' Only template columns are affected. Sorting by Codigo_Banco selects the code-then-name
        ' template and sorting by Nome_Banco selects the name-then-code one, while any other sort
        ' keeps the current template.
        If TypeOf e.Coluna Is JaltaRioDataGridColuna_Template Then
            Dim _Coluna = CType(e.Coluna, JaltaRioDataGridColuna_Template)
            Select Case e.SortMemberPath
                Case "Codigo_Banco"
                    _Coluna.CellTemplate = FindResource("Template_Banco_Codigo_Nome")
                Case "Nome_Banco"
                    _Coluna.CellTemplate = FindResource("Template_Banco_Nome_Codigo")
            End Select
        End If


    End Sub

#End Region


#Region "Override Telas"

    Public Overrides ReadOnly Property Pode_Acessar_Tela_Configuracao_Busca As Boolean
        Get
            Return Classe_Permissoes_Telas_Configuracao.DEVOLUCAO_CHEQUES_BUSCA
        End Get
    End Property

#End Region

End Class
