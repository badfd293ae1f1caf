' Code-behind for the panel where a client is chosen and financial entries are listed during bank
' account identification. It reaches its host screen through the lazily found Tela_Pai and uses it
' for the search screen's placement, focus targets and controller. Clicking the client field's
' magnifier builds a client search screen. When that search ends, the chosen client is written
' into the host controller's Detalhe_Cli_For. Clicking a grid row's button opens a linked detail
' screen chosen by the row's origin code. Sorting the grid swaps a template column's cell
' template, and a help popup opens from a button.
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Ambiente
Imports JaltaRioControls
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives

Public Class UC_Conta_Bancaria_Identificacao_Identificar_v2

    ''' <summary>
    ''' Because this field is WithEvents, each new search screen assigned to it takes over the
    ''' Terminou_Pesquisa subscription, and the previous instance stops raising into this control.
    ''' </summary>
    Dim WithEvents _Pesquisa_Fornecedor_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)

    Private _Tela_Pai As BankAccountIdentificationScreen
    ''' <summary>
    ''' Walks up the visual tree to the nearest BankAccountIdentificationScreen and caches it. If
    ''' the control is not yet in the tree, the result is Nothing, and since only a non-Nothing
    ''' value stops the search, the lookup runs again on the next call.
    ''' </summary>
    Public ReadOnly Property Tela_Pai As BankAccountIdentificationScreen
        Get
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of BankAccountIdentificationScreen)(Me, Nothing)
            End If
            Return _Tela_Pai
        End Get
    End Property

#Region " Ajudas "
    Private Popup_Ajuda_Valor_Falta_Sobra As Ajuda_Valor_Falta_Sobra
    Private Sub B_Ajuda_Valor_Falta_Sobra_MouseUp(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Valor_Falta_Sobra.MouseUp

        ' A new popup is created only when none exists or the last one has become invisible, so
        ' repeated clicks while it shows do not stack popups.
        If Popup_Ajuda_Valor_Falta_Sobra Is Nothing OrElse Popup_Ajuda_Valor_Falta_Sobra.Situacao = JaltaRioPopup_Situacao.Invisivel Then

            Popup_Ajuda_Valor_Falta_Sobra = New Ajuda_Valor_Falta_Sobra
            Popup_Ajuda_Valor_Falta_Sobra.Mostrar(Me, B_Ajuda_Valor_Falta_Sobra, Nothing)

        End If

    End Sub
#End Region

#Region " Colunas do Grid "
    ''' <summary>
    ''' On a sort change, only template columns are touched. Sorting by "Codigo_Cliente" gives the
    ''' code-highlight template, and any other member path, such as "Nome", gives the name-highlight
    ''' template.
    ''' </summary>
    Private Sub DataGrid_Lancamentos_Alterou_Ordenacao(coluna As Object, e As Alterou_OrdenacaoEventArgs) Handles DataGrid_Contas.Alterou_Ordenacao

        If TypeOf e.Coluna Is JaltaRioDataGridColuna_Template Then

            Dim CT As JaltaRioDataGridColuna_Template = DirectCast(e.Coluna, JaltaRioDataGridColuna_Template)

            If e.SortMemberPath = "Codigo_Cliente" Then

                CT.CellTemplate = Me.FindResource("Template_Cliente_Destaque_Codigo")

            Else

                CT.CellTemplate = Me.FindResource("Template_Cliente_Destaque_Nome")

            End If

        End If

    End Sub
#End Region

#Region " Mudanca de Cliente "
    Private Sub Cliente_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Cliente.Clicou_Lupa

        ' Passing False opens a client search instead of a supplier search. B_Gravar takes focus
        ' after a selection, and the Cliente field takes it back after a cancel.
        Prepara_Fornecedor_Cliente(Tela_Pai.B_Gravar, Cliente.Text, Cliente, (False))

    End Sub

    ''' <summary>
    ''' Each call builds a fresh search screen. With Fornecedor False, the title becomes "Clientes -
    ''' Busca", the filter asks for clients only, and "Nome" is passed as the field to search by.
    ''' </summary>
    Private Sub Prepara_Fornecedor_Cliente(Retorno_Foco As Control, Texto_Inicial As String, Retorno_foco_cancelamento As Control, Optional Fornecedor As Boolean = True)

        _Pesquisa_Fornecedor_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)(Iif(Fornecedor, "Fornecedores", "Clientes") & " - Busca", New String() {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, "Estilo_Expander_Busca_Financeiro", "Estilo_Borda_Externa_Financeiro", "Nome", New CustomerSupplierSearchFilterView, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, S9_Ambiente.Ambiente.Versao_Shop.Padrao, New Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)

        ' The lambda reads the field, not a captured instance, so it always sets Pesquisar_Fotos
        ' on whatever search screen the field currently holds.
        AddHandler _Pesquisa_Fornecedor_Cliente.Alterou_Template, Sub() _Pesquisa_Fornecedor_Cliente.Controlador.Pesquisar_Fotos = True

        ' Photo search starts enabled only when the initial layout is "Busca_Completa_CliFor", the
        ' layout that appears third in the list passed above.
        _Pesquisa_Fornecedor_Cliente.Controlador.Pesquisar_Fotos = _Pesquisa_Fornecedor_Cliente.Layout_Inicial = "Busca_Completa_CliFor"

        With _Pesquisa_Fornecedor_Cliente.Controlador.Controlador_Filtro

            ' The filter is cleared first so that no earlier type flags survive. Exactly one of
            ' the client or supplier flags is then set, and Ativo limits results to active
            ' records.
            .Limpar_Propriedades()
            .Tipo_Cliente = (Not Fornecedor)
            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = Fornecedor
            .Tipo_Funcionario = False
            .Ativo = (True)

        End With

        ' The search screen is kept at least as large as this panel's current rendered size, which
        ' is zero if the panel has not been laid out yet.
        _Pesquisa_Fornecedor_Cliente.MinHeight = Me.ActualHeight
        _Pesquisa_Fornecedor_Cliente.MinWidth = Me.ActualWidth

        ' Tela_Raiz and Tela_Em_Si of the host screen give the search screen its placement, and
        ' the Thickness sets a margin of 30 horizontally and 25 vertically.
        _Pesquisa_Fornecedor_Cliente.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Retorno_Foco, Texto_Inicial, New Thickness(30, 25, 30, 25), Retorno_foco_cancelamento, (False), Tela_Pai.Botoes_Controle_Tela.Mostrar_Chanfro, (True), (True), (True))

    End Sub

    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Fornecedor_Cliente.Terminou_Pesquisa

        ' A cancelled search leaves the current client detail unchanged.
        If Cancelado Then Exit Sub

        ' Desabilita_Buscas stays True while the three values below are assigned, and is set back
        ' to False once all three are in place.
        Tela_Pai.Controlador.Detalhe_Cli_For.Desabilita_Buscas = True

        ' The selection is cast to Cli_For; Codigo becomes the key, Ordem the stored value and
        ' Nome the displayed text. A selection that is not a Cli_For throws here.
        Tela_Pai.Controlador.Detalhe_Cli_For.Valor_Chave = DirectCast(Entidade_Selecionada, Cli_For).Codigo
        Tela_Pai.Controlador.Detalhe_Cli_For.Valor_Salvar = DirectCast(Entidade_Selecionada, Cli_For).Ordem
        Tela_Pai.Controlador.Detalhe_Cli_For.Valor_Detalhe = DirectCast(Entidade_Selecionada, Cli_For).Nome

        Tela_Pai.Controlador.Detalhe_Cli_For.Desabilita_Buscas = False

    End Sub
#End Region

#Region " Selecao do Linha do Grid "
    ''' <summary>
    ''' Opens a detail screen for the clicked row, chosen by the row's Tela_Origem code and given
    ''' the row's Ordem. A code that matches no Case opens nothing.
    ''' </summary>
    Private Sub JaltaRioDataGridColuna_Botao_Botao_Clicado(sender As Object, e As Botao_Clicado_EventArgs)

        Dim Referencia_Financeiro As IFinanceiro_Contas = DirectCast(e.Item, IFinanceiro_Contas)

        Select Case Referencia_Financeiro.Tela_Origem

            ' Each Case value is the code that Ler_Codigo reads from an enum member, and it is
            ' compared with the row's stored origin code.
            Case JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.Financeiro_Contas)

                Dim TELA_FINANCEIRO_CONTAS As New Tela_Link_Financeiro_Contas(Referencia_Financeiro.Ordem, True, False, False, False)
                Modulo_Animacoes.Exibir_Tela(TELA_FINANCEIRO_CONTAS, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

            ' Payable and receivable entries open the same screen type, with the same arguments,
            ' as Financeiro_Contas entries.
            Case JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.Conta_a_Pagar), JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.Conta_a_Receber)

                Dim TELA_CONTA As New Tela_Link_Financeiro_Contas(Referencia_Financeiro.Ordem, True, False, False, False)
                Modulo_Animacoes.Exibir_Tela(TELA_CONTA, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

            Case JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.Caixa)

                Dim TELA_CAIXA As New Tela_Link_Caixa(Referencia_Financeiro.Ordem, True)
                Modulo_Animacoes.Exibir_Tela(TELA_CAIXA, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

            Case JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.Pedidos)

                Dim TELA_MOVIMENTO As New Tela_Link_Movimento(Referencia_Financeiro.Ordem, True, True)
                ' Me.Resources reads only this control's own dictionary, unlike FindResource, so
                ' these style keys must be defined on this control itself.
                TELA_MOVIMENTO.Borda_Externa.Style = Me.Resources("Estilo_Borda_Externa_Financeiro")
                TELA_MOVIMENTO.Faixa_Separa_Cabecalho.Style = Me.Resources("Estilo_Faixa_Separa_Cabecalho_Escritorio")
                TELA_MOVIMENTO.B_Nome_Cliente.Style = Me.Resources("B_Link")
                TELA_MOVIMENTO.B_Nome_Filial.Style = Me.Resources("B_Link")
                TELA_MOVIMENTO.B_Nome_Vendedor_1.Style = Me.Resources("B_Link")
                TELA_MOVIMENTO.B_Nome_Vendedor_2.Style = Me.Resources("B_Link")
                TELA_MOVIMENTO.B_Nome_Comissionado.Style = Me.Resources("B_Link")

                Modulo_Animacoes.Exibir_Tela(TELA_MOVIMENTO, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

            Case JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.Recebimento_Cartao), JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.Adiantamento_Cliente)

                Dim TELA_ADIANTAMENTO As New Tela_Link_Credito_Cliente(Referencia_Financeiro.Ordem, True, True)
                Modulo_Animacoes.Exibir_Tela(TELA_ADIANTAMENTO, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

            Case JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.Vale_Funcionarios)

                Dim TELA_VALE_FUNCIONARIO As New Tela_Link_Vale_Funcionarios(Referencia_Financeiro.Ordem, True)
                Modulo_Animacoes.Exibir_Tela(TELA_VALE_FUNCIONARIO, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

            Case JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.Conta_Caderno)

                Dim TELA_CONTA_CADERNO As New Tela_Link_Conta_Caderno(Referencia_Financeiro.Ordem, True)
                Modulo_Animacoes.Exibir_Tela(TELA_CONTA_CADERNO, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

        End Select

    End Sub
#End Region

End Class
