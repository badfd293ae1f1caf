' Code-behind for the money tab of the cash-movement screen. It opens lookup searches that write
' into detail objects held by the parent screen's controller
' (Tela_Pai.Controlador.Controlador_Aba_Dinheiro), adds and removes account entries in the grid,
' and reverts the action combo when the user lacks permission. The fields below hold a snapshot of
' the "pinned" entry values. B_Lancar_Click depends on the order Guarda_Dados_Pinados, then
' Adiciona_Lista_Contas_Grid, then Retorna_Dados_Pinados, so pinned supplier, plan 3, cost centre
' and competence values are written back after each launch. Client and supplier searches share one
' Tela_Busca_Simples field, and its result always goes to Detalhe_Cli_For.
#Region " Imports "

Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes
Imports S9_Funcoes
Imports JaltaRioControls
Imports S9_Utilitarios_Dados

#End Region

Partial Public Class UC_Caixa_Movimento_Dinheiro_v2

    Inherits UserControl

#Region " Atributos "

    ''' <summary>
    ''' Snapshot of the supplier detail, taken from Valor_Salvar, Valor_Chave and Valor_Detalhe. It
    ''' is filled only while Label_Fornecedor is pinned and read back only under that same check.
    ''' </summary>
    Private _Ordem_Fornecedor_Pinado As Integer
    Private _Codigo_Fornecedor_Pinado As Integer
    Private _Nome_Fornecedor_Pinado As String

    ''' <summary>
    ''' Snapshot of the level-3 chart-of-accounts detail, following the same save/key/description
    ''' pattern as the supplier fields.
    ''' </summary>
    Private _Ordem_Plano3_Pinado As Integer
    Private _Codigo_Plano3_Pinado As Integer
    Private _Nome_Plano3_Pinado As String

    ''' <summary>
    ''' Snapshot of the cost-centre detail, following the same save/key/description pattern.
    ''' </summary>
    Private _Ordem_Centro_Custo_Pinado As Integer
    Private _Codigo_Centro_Custo_Pinado As Integer
    Private _Nome_Centro_Custo_Pinado As String

    ''' <summary>
    ''' Nullable so that an empty competence date is restored as empty rather than as a default
    ''' date.
    ''' </summary>
    Private _Data_Competencia_Pinado As Date?

#End Region

#Region " Propriedades "

    ''' <summary>
    ''' Finds the enclosing Tela_Caixa_Movimento_v2 in the visual tree and caches it in a Static
    ''' local, which VB keeps per instance. While the lookup returns Nothing (for example before the
    ''' control is placed in the tree), it is retried on each read. Once found, it is never looked
    ''' up again, even if the control later moves.
    ''' </summary>
    Public ReadOnly Property Tela_Pai As Tela_Caixa_Movimento_v2
        Get
            Static Tela As Tela_Caixa_Movimento_v2 = Nothing

            If Tela Is Nothing Then Tela = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Caixa_Movimento_v2)(Me, Nothing)

            Return Tela
        End Get
    End Property

#End Region

#Region " Declaração de Eventos "

    Private WithEvents _Pesquisa_Fornecedor_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)

#End Region

#Region " Métodos "

#Region " Pinados "

    ''' <summary>
    ''' Copies the current detail values into the snapshot fields, but only for groups whose label
    ''' is pinned. Fields for unpinned groups keep whatever they held before and are ignored by
    ''' Retorna_Dados_Pinados, which tests the same flags.
    ''' </summary>
    Private Sub Guarda_Dados_Pinados()
        If Label_Fornecedor.Pinado Then
            _Ordem_Fornecedor_Pinado = Tela_Pai.Controlador.Controlador_Aba_Dinheiro.Controlador_Financeiro_Conta.Detalhe_Cli_For.Valor_Salvar
            _Codigo_Fornecedor_Pinado = Tela_Pai.Controlador.Controlador_Aba_Dinheiro.Controlador_Financeiro_Conta.Detalhe_Cli_For.Valor_Chave
            _Nome_Fornecedor_Pinado = Tela_Pai.Controlador.Controlador_Aba_Dinheiro.Controlador_Financeiro_Conta.Detalhe_Cli_For.Valor_Detalhe
        End If

        If Label_Plano3.Pinado Then
            _Ordem_Plano3_Pinado = Tela_Pai.Controlador.Controlador_Aba_Dinheiro.Controlador_Financeiro_Conta.Detalhe_Plano_Contas3.Valor_Salvar
            _Codigo_Plano3_Pinado = Tela_Pai.Controlador.Controlador_Aba_Dinheiro.Controlador_Financeiro_Conta.Detalhe_Plano_Contas3.Valor_Chave
            _Nome_Plano3_Pinado = Tela_Pai.Controlador.Controlador_Aba_Dinheiro.Controlador_Financeiro_Conta.Detalhe_Plano_Contas3.Valor_Detalhe
        End If

        If Label_Centro_Custo.Pinado Then
            _Ordem_Centro_Custo_Pinado = Tela_Pai.Controlador.Controlador_Aba_Dinheiro.Controlador_Financeiro_Conta.Detalhe_Centro_De_Custo.Valor_Salvar
            _Codigo_Centro_Custo_Pinado = Tela_Pai.Controlador.Controlador_Aba_Dinheiro.Controlador_Financeiro_Conta.Detalhe_Centro_De_Custo.Valor_Chave
            _Nome_Centro_Custo_Pinado = Tela_Pai.Controlador.Controlador_Aba_Dinheiro.Controlador_Financeiro_Conta.Detalhe_Centro_De_Custo.Valor_Detalhe
        End If

        If Label_Competencia.Pinado Then
            _Data_Competencia_Pinado = Competencia_Lancamento.Data_Selecionada
        End If
    End Sub

    ''' <summary>
    ''' Writes the snapshot back into the controller's details, so pinned values survive
    ''' Adiciona_Lista_Contas_Grid whatever state that call leaves them in. Each group sets
    ''' Desabilita_Buscas to True before the three assignments and back to False after, the same
    ''' bracket used in _Pesquisa_Fornecedor_Terminou_Pesquisa.
    ''' </summary>
    Private Sub Retorna_Dados_Pinados()
        If Label_Fornecedor.Pinado Then
            Tela_Pai.Controlador.Controlador_Aba_Dinheiro.Controlador_Financeiro_Conta.Detalhe_Cli_For.Desabilita_Buscas = True
            Tela_Pai.Controlador.Controlador_Aba_Dinheiro.Controlador_Financeiro_Conta.Detalhe_Cli_For.Valor_Salvar = _Ordem_Fornecedor_Pinado
            Tela_Pai.Controlador.Controlador_Aba_Dinheiro.Controlador_Financeiro_Conta.Detalhe_Cli_For.Valor_Chave = _Codigo_Fornecedor_Pinado
            Tela_Pai.Controlador.Controlador_Aba_Dinheiro.Controlador_Financeiro_Conta.Detalhe_Cli_For.Valor_Detalhe = _Nome_Fornecedor_Pinado
            Tela_Pai.Controlador.Controlador_Aba_Dinheiro.Controlador_Financeiro_Conta.Detalhe_Cli_For.Desabilita_Buscas = False
        End If

        If Label_Plano3.Pinado Then
            Tela_Pai.Controlador.Controlador_Aba_Dinheiro.Controlador_Financeiro_Conta.Detalhe_Plano_Contas3.Desabilita_Buscas = True
            Tela_Pai.Controlador.Controlador_Aba_Dinheiro.Controlador_Financeiro_Conta.Detalhe_Plano_Contas3.Valor_Salvar = _Ordem_Plano3_Pinado
            Tela_Pai.Controlador.Controlador_Aba_Dinheiro.Controlador_Financeiro_Conta.Detalhe_Plano_Contas3.Valor_Chave = _Codigo_Plano3_Pinado
            Tela_Pai.Controlador.Controlador_Aba_Dinheiro.Controlador_Financeiro_Conta.Detalhe_Plano_Contas3.Valor_Detalhe = _Nome_Plano3_Pinado
            Tela_Pai.Controlador.Controlador_Aba_Dinheiro.Controlador_Financeiro_Conta.Detalhe_Plano_Contas3.Desabilita_Buscas = False
        End If

        If Label_Centro_Custo.Pinado Then
            Tela_Pai.Controlador.Controlador_Aba_Dinheiro.Controlador_Financeiro_Conta.Detalhe_Centro_De_Custo.Desabilita_Buscas = True
            Tela_Pai.Controlador.Controlador_Aba_Dinheiro.Controlador_Financeiro_Conta.Detalhe_Centro_De_Custo.Valor_Salvar = _Ordem_Centro_Custo_Pinado
            Tela_Pai.Controlador.Controlador_Aba_Dinheiro.Controlador_Financeiro_Conta.Detalhe_Centro_De_Custo.Valor_Chave = _Codigo_Centro_Custo_Pinado
            Tela_Pai.Controlador.Controlador_Aba_Dinheiro.Controlador_Financeiro_Conta.Detalhe_Centro_De_Custo.Valor_Detalhe = _Nome_Centro_Custo_Pinado
            Tela_Pai.Controlador.Controlador_Aba_Dinheiro.Controlador_Financeiro_Conta.Detalhe_Centro_De_Custo.Desabilita_Buscas = False
        End If

        ' Competence is restored directly on the date control, not through a controller detail.
        If Label_Competencia.Pinado Then
            Competencia_Lancamento.Data_Selecionada = _Data_Competencia_Pinado
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Opens the withdrawal-options help popup. The Static reference keeps the last popup per
    ''' instance, so clicking again while it is open does nothing, and a fresh popup is created only
    ''' after the previous one is closed.
    ''' </summary>
    Private Sub B_Ajuda_Opcoes_Retirada_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Opcoes_Retirada.MouseUp

#Region " Variáveis Locais "

        Static Tela As Ajuda_Opcoes_Retirada

#End Region

        If Tela Is Nothing OrElse Tela.Situacao = JaltaRioPopup_Situacao.Fechado Then
            Tela = New Ajuda_Opcoes_Retirada
            Tela.Mostrar(Me, B_Ajuda_Opcoes_Retirada, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Branch lookup. The current Filial text seeds the search. Every lookup below uses this same
    ''' long argument layout and changes only the title, the neighbouring controls, the initial text
    ''' and an optional filter.
    ''' </summary>
    Private Sub Filial_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Filial.Clicou_Lupa
        Tela_Pai.Controlador.Controlador_Aba_Dinheiro.Detalhe_Filial.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Filiais - Busca", Caixa, Nothing, Filial.Text, Nothing, Nothing, Nothing, "", {"Nome", "Código"}, Nothing, New Thickness(200, 70, 200, 70), Filial, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Caixa_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Caixa.Clicou_Lupa
        ' A cash box can only be searched once a branch is chosen: a Valor_Salvar of Nothing or 0
        ' counts as empty. OrElse stops Nothing from reaching the numeric comparison. On failure
        ' the error is set on Filial, a dialog is shown, and the search does not open.
        If Tela_Pai.Controlador.Controlador_Aba_Dinheiro.Detalhe_Filial.Valor_Salvar Is Nothing OrElse Tela_Pai.Controlador.Controlador_Aba_Dinheiro.Detalhe_Filial.Valor_Salvar = 0 Then
            Filial.Mensagem_Erro = "O campo 'Filial' deve ser preenchido."
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", Filial.Mensagem_Erro, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Dialogo_Pequeno, Nothing, Filial, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        Tela_Pai.Controlador.Controlador_Aba_Dinheiro.Detalhe_Caixa.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Caixas - Busca", Descricao_Transf_Caixa, Nothing, Caixa.Text, Nothing, Nothing, Nothing, "", {"Nome", "Código"}, Nothing, New Thickness(200, 70, 200, 70), Caixa, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Plano_Contas3_Cliente_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Plano_Contas3_Cliente.Clicou_Lupa
        ' Client side of plan 3: the filter keeps only accounts whose Rec_Desp is "R". The
        ' supplier and launch lookups below use "D" instead.
        Tela_Pai.Controlador.Controlador_Aba_Dinheiro.Controlador_Financeiro_Conta.Detalhe_Plano_Contas3.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Planos de Contas Nível 3 - Busca", Descricao_Plano_Contas3_Cliente, Nothing, Plano_Contas3_Cliente.Text, Function(A) A.Rec_Desp = "R", Nothing, Nothing, "", {"Nome", "Código"}, Nothing, New Thickness(200, 70, 200, 70), Plano_Contas3_Cliente, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Conta_Bancaria_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Conta_Bancaria.Clicou_Lupa
        Tela_Pai.Controlador.Controlador_Aba_Dinheiro.Controlador_Lancamento_Bancario.Detalhe_Conta.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Contas Bancárias - Busca", Descricao_Conta_Bancaria, Nothing, Conta_Bancaria.Text, Nothing, Nothing, Nothing, "", {"Nome", "Código"}, Nothing, New Thickness(200, 70, 200, 70), Conta_Bancaria, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Plano_Contas3_Fornecedor_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Plano_Contas3_Fornecedor.Clicou_Lupa
        Tela_Pai.Controlador.Controlador_Aba_Dinheiro.Controlador_Financeiro_Conta.Detalhe_Plano_Contas3.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Planos de Contas Nível 3 - Busca", Descricao_Plano_Contas3_Fornecedor, Nothing, Plano_Contas3_Fornecedor.Text, Function(A) A.Rec_Desp = "D", Nothing, Nothing, "", {"Nome", "Código"}, Nothing, New Thickness(200, 70, 200, 70), Plano_Contas3_Fornecedor, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Plano_Contas3_Lancamento_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Plano_Contas3_Lancamento.Clicou_Lupa
        Tela_Pai.Controlador.Controlador_Aba_Dinheiro.Controlador_Financeiro_Conta.Detalhe_Plano_Contas3.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Planos de Contas Nível 3 - Busca", Descricao_Plano_Contas3_Lancamento, Nothing, Plano_Contas3_Lancamento.Text, Function(A) A.Rec_Desp = "D", Nothing, Nothing, "", {"Nome", "Código"}, Nothing, New Thickness(200, 70, 200, 70), Plano_Contas3_Lancamento, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, Nothing, 0, True, True, True, "")
    End Sub

    ''' <summary>
    ''' Cliente is the only caller that passes False, which switches Prepara_Fornecedor_Cliente to
    ''' client mode. Fornecedor and Fornecedor_Lancamento rely on the default True.
    ''' </summary>
    Private Sub Cliente_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Cliente.Clicou_Lupa
        Prepara_Fornecedor_Cliente(Plano_Contas3_Cliente, Cliente.Text, Cliente, False)
    End Sub

    Private Sub Fornecedor_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Fornecedor.Clicou_Lupa
        Prepara_Fornecedor_Cliente(Plano_Contas3_Fornecedor, Fornecedor.Text, Fornecedor)
    End Sub

    Private Sub Fornecedor_Lancamento_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Fornecedor_Lancamento.Clicou_Lupa
        Prepara_Fornecedor_Cliente(Plano_Contas3_Lancamento, Fornecedor_Lancamento.Text, Fornecedor_Lancamento)
    End Sub

    ''' <summary>
    ''' Builds a new client/supplier search on every call and stores it in the WithEvents field, so
    ''' the Handles clause on _Pesquisa_Fornecedor_Terminou_Pesquisa follows the latest instance.
    ''' The title becomes "Fornecedores - Busca" or "Clientes - Busca" depending on Fornecedor.
    ''' Retorno_Foco and Retorno_Foco_Cancelamento are handed on to Abrir_Selecao.
    ''' </summary>
    Private Sub Prepara_Fornecedor_Cliente(Retorno_Foco As Control, Texto_Inicial As String, Retorno_Foco_Cancelamento As Control, Optional Fornecedor As Boolean = True)

#Region " Códigos "

#Region " Variáveis Locais "

        Dim Busca_Cli_For As New Classe_Cli_For(False, True, "Movimentação do Caixa")

#End Region

#Region " Layout "

        _Pesquisa_Fornecedor_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)(IIf(Fornecedor, "Fornecedores", "Clientes") & " - Busca", {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, "Estilo_Expander_Busca_Financeiro", "Estilo_Borda_Externa_Financeiro", "Nome", New CustomerSupplierSearchFilterView, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Shop_9, Busca_Cli_For, Nothing, Nothing, "", Nothing)
        ' Photo search is turned on whenever the template changes, whichever template is picked.
        ' Initially it is on only when the starting layout is "Busca_Completa_CliFor".
        AddHandler _Pesquisa_Fornecedor_Cliente.Alterou_Template, Sub() _Pesquisa_Fornecedor_Cliente.Controlador.Pesquisar_Fotos = True
        _Pesquisa_Fornecedor_Cliente.Controlador.Pesquisar_Fotos = _Pesquisa_Fornecedor_Cliente.Layout_Inicial = "Busca_Completa_CliFor"

        ' The filter is set up only while its Configurado flag is False, and the flag is set right
        ' after. A filter that is already configured keeps its existing settings, so Tipo_Cliente
        ' and Tipo_Fornecedor are not re-derived from the current Fornecedor argument in that
        ' case.
        If Not _Pesquisa_Fornecedor_Cliente.Controlador.Controlador_Filtro.Configurado Then
            With _Pesquisa_Fornecedor_Cliente.Controlador.Controlador_Filtro
                .Limpar_Propriedades()
                .Tipo_Cliente = Not Fornecedor
                .Tipo_Comissionado = False
                .Tipo_Outros = False
                .Tipo_Revendedor = False
                .Tipo_Fornecedor = Fornecedor
                .Tipo_Funcionario = False
                .Ativo = True
                ' Three records per page, with matching anywhere in the name rather than only at
                ' its start.
                .Registros_Pagina = 3
                .Buscar_Apenas_Pelo_Inicio = False

                ' Tipo_Filtro takes the code of Somente_Clientes whenever Oticas_Telbelor_S is
                ' False, in both client and supplier mode.
                If Not Ambiente.Clientes.Oticas_Telbelor_S Then .Tipo_Filtro = CStr(Ex_Enumeradores.Ler_Codigo(Cli_For_Tipo_Filtro.Somente_Clientes))
            End With

            _Pesquisa_Fornecedor_Cliente.Controlador.Controlador_Filtro.Configurado = True
        End If

        ' The search screen's minimum size is this tab's rendered size, so it never opens smaller
        ' than the tab.
        _Pesquisa_Fornecedor_Cliente.MinHeight = ActualHeight
        _Pesquisa_Fornecedor_Cliente.MinWidth = ActualWidth

        _Pesquisa_Fornecedor_Cliente.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Retorno_Foco, Texto_Inicial, New Thickness(30, 25, 30, 25), Retorno_Foco_Cancelamento, False, Tela_Pai.Botoes_Controle_Tela.Mostrar_Chanfro, True, True, True)

#End Region

#End Region

    End Sub

    ''' <summary>
    ''' Receives the chosen client or supplier. Cancelling leaves the detail untouched. The entity
    ''' is cast to Cli_For to read Codigo, Ordem and Nome, which map to Valor_Chave, Valor_Salvar
    ''' and Valor_Detalhe, the same mapping the pinned snapshot uses. All three lookups that use
    ''' this search land in Detalhe_Cli_For.
    ''' </summary>
    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Fornecedor_Cliente.Terminou_Pesquisa
        If Cancelado Then Exit Sub

        Tela_Pai.Controlador.Controlador_Aba_Dinheiro.Controlador_Financeiro_Conta.Detalhe_Cli_For.Desabilita_Buscas = True

        Tela_Pai.Controlador.Controlador_Aba_Dinheiro.Controlador_Financeiro_Conta.Detalhe_Cli_For.Valor_Chave = CType(Entidade_Selecionada, Cli_For).Codigo
        Tela_Pai.Controlador.Controlador_Aba_Dinheiro.Controlador_Financeiro_Conta.Detalhe_Cli_For.Valor_Salvar = CType(Entidade_Selecionada, Cli_For).Ordem
        Tela_Pai.Controlador.Controlador_Aba_Dinheiro.Controlador_Financeiro_Conta.Detalhe_Cli_For.Valor_Detalhe = CType(Entidade_Selecionada, Cli_For).Nome

        Tela_Pai.Controlador.Controlador_Aba_Dinheiro.Controlador_Financeiro_Conta.Detalhe_Cli_For.Desabilita_Buscas = False


    End Sub

    ''' <summary>
    ''' Adds the entry being typed to the grid. On success it moves focus to the first unpinned
    ''' field: the supplier if that is unpinned, otherwise plan 3, or the description when both are
    ''' pinned. Exit Sub then skips the error dialog at the end.
    ''' </summary>
    Private Sub B_Lancar_Click(sender As Object, e As RoutedEventArgs) Handles B_Lancar.Click

#Region " Variáveis Locais "

        Dim Controle_Foco As Control = B_Lancar
        Dim Descricao_Erro As String = ""

#End Region

        Try
            Aviso_Lancar.Mensagem_Atencao = ""
            Aviso_Lancar.Mensagem_Erro = ""

            ' The snapshot must be taken before the grid call and restored after it. If the grid
            ' call throws, Retorna_Dados_Pinados is skipped and the pinned values are not written
            ' back.
            Guarda_Dados_Pinados()

            Tela_Pai.Controlador.Controlador_Aba_Dinheiro.Adiciona_Lista_Contas_Grid()

            Retorna_Dados_Pinados()

            'Limpar
            Funcoes.Limpa_Mensagens_Erro(Me)

            If Label_Fornecedor.Pinado = False Then
                Fornecedor_Lancamento.Focus()
            ElseIf Label_Plano3.Pinado = False Then
                Plano_Contas3_Lancamento.Focus()
            Else
                Descricao_Plano_Contas3_Lancamento.Focus()
            End If

            Exit Sub

        Catch ex As Validacao.Campo_Obrigatorio_Branco
            Select Case ex.Nome_Campo
                Case "Cliente", "Fornecedor"
                    Controle_Foco = Fornecedor_Lancamento
                    Fornecedor_Lancamento.Mensagem_Erro = ex.Message
                Case "Plano 3"
                    Controle_Foco = Plano_Contas3_Lancamento
                    Plano_Contas3_Lancamento.Mensagem_Erro = ex.Message
                Case "Descrição"
                    Controle_Foco = Descricao_Plano_Contas3_Lancamento
                    Descricao_Plano_Contas3_Lancamento.Mensagem_Erro = ex.Message
                Case "Valor"
                    Controle_Foco = Valor_Conta_Lancamento_Aba_Dinheiro
                    Valor_Conta_Lancamento_Aba_Dinheiro.Mensagem_Erro = ex.Message
            End Select
            Descricao_Erro = ex.Message
        Catch ex As Exception
            Descricao_Erro = ex.Message
        End Try

        ' Reached only from the Catch blocks. The dialog's close callback moves focus to the
        ' control chosen above.
        Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Em_Si, "Atenção", Descricao_Erro, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Dialogo_Pequeno, Nothing, Nothing, Sub() Controle_Foco.Focus(), "", TextAlignment.Center, False, True, False)

    End Sub

    ''' <summary>
    ''' Removes the selected accounts after confirmation. The selection is copied into a new
    ''' collection before the dialog opens, so the removal acts on what was selected at click time
    ''' even if the grid selection changes meanwhile. "Não" is the default button and cancels.
    ''' </summary>
    Private Sub PART_Remover_Click(sender As Object, e As RoutedEventArgs) Handles PART_Remover.Click

#Region " Variáveis Locais "

        Dim Contas As ObservableCollection(Of Financeiro_Contas)
        Dim Dialogo_Remover As Dialogo

#End Region

        If DataGrid_Contas_Pagas.SelectedItems.Count = 0 Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Remover", "Selecione ao menos uma conta para remover.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Dialogo_Pequeno, Nothing, PART_Remover, Nothing, "", TextAlignment.Center, False, True, False)
        Else
            Contas = New ObservableCollection(Of Financeiro_Contas)(DataGrid_Contas_Pagas.SelectedItems.Cast(Of Financeiro_Contas))

            Dialogo_Remover = New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Remover", "Deseja realmente remover a(s) conta(s) selecionada(s)?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Dialogo_Pequeno, Nothing, PART_Remover, False, "", True, False)
            AddHandler Dialogo_Remover.Dialogo_Concluido, Sub(d As Dialogo, args As Dialogo_Concluido_EventArgs)
                                                              If d.Botao_Selecionado = "Não" Then Exit Sub


                                                              Tela_Pai.Controlador.Controlador_Aba_Dinheiro.Excluir_Conta_Paga(Contas)

                                                              ' When the list is empty after removal, focus goes
                                                              ' to Fornecedor_Lancamento instead of back to the
                                                              ' now-empty grid's remove button.
                                                              If Tela_Pai.Controlador.Controlador_Aba_Dinheiro.Controlador_Financeiro_Conta.Lista.Count = 0 Then d.Retorno_Foco = Fornecedor_Lancamento
                                                          End Sub
        End If
    End Sub

    ''' <summary>
    ''' Cost-centre lookup for the supplier section, with Competencia_Fornecedor as the neighbouring
    ''' control. The launch section below does the same with Competencia_Lancamento.
    ''' </summary>
    Private Sub Centro_Custo_Fornecedor_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Centro_Custo_Fornecedor.Clicou_Lupa
        Tela_Pai.Controlador.Controlador_Aba_Dinheiro.Controlador_Financeiro_Conta.Detalhe_Centro_De_Custo.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Centros de Custos - Busca", Competencia_Fornecedor, Nothing, Centro_Custo_Fornecedor.Text, Nothing, Nothing, Nothing, "", {"Nome", "Código"}, Nothing, New Thickness(200, 70, 200, 70), Competencia_Fornecedor, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Centro_Custo_Lancamento_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Centro_Custo_Lancamento.Clicou_Lupa
        Tela_Pai.Controlador.Controlador_Aba_Dinheiro.Controlador_Financeiro_Conta.Detalhe_Centro_De_Custo.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Centros de Custos - Busca", Competencia_Lancamento, Nothing, Centro_Custo_Lancamento.Text, Nothing, Nothing, Nothing, "", {"Nome", "Código"}, Nothing, New Thickness(200, 70, 200, 70), Competencia_Lancamento, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, Nothing, 0, True, True, True, "")
    End Sub

    ''' <summary>
    ''' Before reading Opcao_Retirada, UpdateSource pushes the combo's value into the bound source.
    ''' Without it the check below could see the previous option. A new account line is started only
    ''' for Intercambia_Vale or Repasse_Debito.
    ''' </summary>
    Private Sub Combo_Opcao_Retirada_Aba_Dinheiro_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Combo_Opcao_Retirada_Aba_Dinheiro.SelectionChanged

        Combo_Opcao_Retirada_Aba_Dinheiro.GetBindingExpression(System.Windows.Controls.Primitives.Selector.SelectedValueProperty).UpdateSource()
        Funcoes.Limpa_Mensagens_Erro(Me)

        If {Opcoes_Informacoes_Dinheiro_Vale_Debito.Intercambia_Vale, Opcoes_Informacoes_Dinheiro_Vale_Debito.Repasse_Debito}.Contains(Tela_Pai.Controlador.Controlador_Aba_Dinheiro.Opcao_Retirada) Then Tela_Pai.Controlador.Controlador_Aba_Dinheiro.Controlador_Financeiro_Conta.Nova_Linha()

    End Sub

    ''' <summary>
    ''' Handler for the grid's button column. e.Item is taken as a Financeiro_Contas, and the
    ''' information screen opens for that row's Ordem_Cli_For, anchored to the clicked button.
    ''' </summary>
    Private Sub JaltaRioDataGridColuna_Botao_Botao_Clicado(Sender As Object, e As Botao_Clicado_EventArgs)

#Region " Variáveis Locais "

        Dim Conta As Financeiro_Contas
        Dim Tela As Tela_Informacoes

#End Region

        Conta = e.Item

        Tela = New Tela_Informacoes(Conta.Ordem_Cli_For, Sender, Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro)
        Modulo_Animacoes.Exibir_Tela(Tela, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 200, 0, True, Nothing, Nothing, True, Nothing)

    End Sub

    ''' <summary>
    ''' Enforces the add and remove permissions. Choosing Entrar_Caixa without
    ''' FIN_MOVIMENTO_CAIXA_DINHEIRO_AD, or Sair_Caixa without FIN_MOVIMENTO_CAIXA_DINHEIRO_RM, sets
    ''' Acao back to Caixa_Sem_Movimento and names the current user's nickname in the message. Other
    ''' actions pass unchanged.
    ''' </summary>
    Private Sub Combo_Acao_Aba_Dinheiro_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Combo_Acao_Aba_Dinheiro.SelectionChanged

        Funcoes.Limpa_Mensagens_Erro(Me)

        ' UpdateTarget re-reads the controller's value into the combo before Acao is tested.
        Combo_Acao_Aba_Dinheiro.GetBindingExpression(System.Windows.Controls.Primitives.Selector.SelectedValueProperty).UpdateTarget()

        If Tela_Pai.Controlador.Controlador_Aba_Dinheiro.Acao = Credito_Debito.Entrar_Caixa AndAlso Not Tela_Pai.Controlador.Permissoes.FIN_MOVIMENTO_CAIXA_DINHEIRO_AD Then
            Tela_Pai.Controlador.Controlador_Aba_Dinheiro.Acao = Credito_Debito.Caixa_Sem_Movimento
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para adicionar dinheiro.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Dialogo_Pequeno, Nothing, Combo_Acao_Aba_Dinheiro, Nothing, "", TextAlignment.Center, False, True, False)
        ElseIf Tela_Pai.Controlador.Controlador_Aba_Dinheiro.Acao = Credito_Debito.Sair_Caixa AndAlso Not Tela_Pai.Controlador.Permissoes.FIN_MOVIMENTO_CAIXA_DINHEIRO_RM Then
            Tela_Pai.Controlador.Controlador_Aba_Dinheiro.Acao = Credito_Debito.Caixa_Sem_Movimento
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para retirar dinheiro.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Dialogo_Pequeno, Nothing, Combo_Acao_Aba_Dinheiro, Nothing, "", TextAlignment.Center, False, True, False)
        End If
    End Sub

    ''' <summary>
    ''' Keeps the highlighted part of a composite cell in step with the sort key. For example,
    ''' sorting "Plano 3" by Codigo_Plano_Contas3 selects the code-highlight template, while any
    ''' other sort path on that column selects the name-highlight template. "C. Custo" works the
    ''' same way with Codigo_Centro_Custo. Other columns and non-template columns are left as they
    ''' are. FindResource throws if a key is missing.
    ''' </summary>
    Private Sub DataGrid_Contas_Pagas_Alterou_Ordenacao(coluna As Object, e As Alterou_OrdenacaoEventArgs) Handles DataGrid_Contas_Pagas.Alterou_Ordenacao

        If TypeOf e.Coluna Is JaltaRioDataGridColuna_Template Then
            With CType(e.Coluna, JaltaRioDataGridColuna_Template)

                If e.Coluna.Header = "Plano 3" Then
                    If e.SortMemberPath = "Codigo_Plano_Contas3" Then .CellTemplate = Me.FindResource("Template_Plano_Contas3_Destaque_Codigo") Else .CellTemplate = Me.FindResource("Template_Plano_Contas3_Destaque_Nome")
                ElseIf e.Coluna.Header = "C. Custo" Then
                    If e.SortMemberPath = "Codigo_Centro_Custo" Then .CellTemplate = Me.FindResource("Template_Centro_Custo_Destaque_Codigo") Else .CellTemplate = Me.FindResource("Template_Centro_Custo_Destaque_Nome")
                End If
            End With
        End If

    End Sub

    ''' <summary>
    ''' Editing any of the six launch fields clears the warning and error shown by Aviso_Lancar. The
    ''' Nothing check covers TextChanged events that can fire while the control is still being
    ''' built, before Aviso_Lancar exists.
    ''' </summary>
    Private Sub Campos_Editaveis_TextChanged() Handles Fornecedor_Lancamento.TextChanged, Plano_Contas3_Lancamento.TextChanged, Descricao_Plano_Contas3_Lancamento.TextChanged, Centro_Custo_Lancamento.TextChanged, Competencia_Lancamento.TextChanged, Valor_Conta_Lancamento_Aba_Dinheiro.TextChanged
        If Aviso_Lancar Is Nothing Then Exit Sub
        Aviso_Lancar.Mensagem_Erro = ""
        Aviso_Lancar.Mensagem_Atencao = ""
    End Sub

#End Region

End Class
