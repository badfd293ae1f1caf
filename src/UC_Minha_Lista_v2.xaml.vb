' Lets the user search card accounts, gather them in a list and join them into a lot in one step.
' The constructor sets up the base list screen, hides its list area in favour of a
' MinhaListaV2View, hooks the grid's link buttons and opens the search filter straight away. A
' single search screen is built once and reused, with its values reset on each later search.
' Running the action awaits the data controller with the selected accounts and, on success, takes
' them out of both lists. Grid link clicks open a detail screen chosen by column and origin, and
' sorting swaps the sorted column's cell template for a highlighted one.
Imports System.Windows
Imports System.Windows.Controls
Imports JaltaRio_Classe_Dados.Classes
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes

Partial Public Class Tela_Financeiro_Minha_Lista_Junta_Lote
#Region "Controles"
    Inherits Tela_Minha_Lista(Of Financeiro_Contas, IFinanceiro_Contas, Classe_Financeiro_Contas_Manutencao_Cartao_Lote_v2)

    ''' <summary>
    ''' Search screen kept across searches; it is created on the first call to Exibir_Filtro_Busca
    ''' and only reset after that.
    ''' </summary>
    Dim _Filtro_Busca As AccountsSearchScreen
#End Region

#Region "New"
    ''' <summary>
    ''' The amount summed per account is Valor_Total. The gross sum adds Valor_Taxa, so an
    ''' account of 100.00 with a 3.50 fee counts 103.50 in the gross total.
    ''' </summary>
    Sub New(Controlador_Externo As Classe_Financeiro_Contas_Manutencao_Cartao_Lote_v2)
        ' Simplesmente puxa a tela.
        MyBase.New(
            Enumerador.Tela_Origem_Logs.Financeiro_Cartoes_Junta_Lote,
            Controlador_Externo,
            "Cartões - Junta em Lote",
            "Aplicar lote",
            "Minha_Lista_Junta_Lote_Grid",
            Function(F) F.Valor_Total,
            UserControl_Pequeno_Sobre_Botoes:=New UC_Pequeno_Juta_Lote,
            Titulo_Cancelar:="Cancelar",
            Funcao_Valor_Bruto_Somatoria:=Function(F) F.Valor_Total + F.Valor_Taxa)

        Mostrar_Minha_Lista = True
        ' Turns on the gross value, so the Funcao_Valor_Bruto_Somatoria passed above is actually
        ' shown.
        _Controlador.Mostrar_Valor_Bruto = True

        Disponibilidade_Help_Tela = True
        Disponibilidade_Menu_Opcoes = False
        Disponibilidade_Botao_Buscar = True
        ' Cancel is unavailable, which is why Clicou_Cancelar does nothing.
        Disponibilidade_Botao_Cancelar = False

        Titulo_Grid.Text = "Cartões Encontrados"

        ' The list of the batch is its own view (MinhaListaV2View), in the place of the base list.
        For Each Elemento As UIElement In Grid_Minha_Lista.Children
            ' The base children are collapsed rather than removed, so the base screen's named
            ' controls still exist while out of sight.
            Elemento.Visibility = Visibility.Collapsed
        Next
        ' MinhaListaV2View finds this screen by walking up the visual tree (Tela_Pai), so it only
        ' works once it is placed inside this grid.
        Grid_Minha_Lista.Children.Add(New MinhaListaV2View)

        ' Click dos links.
        Me.AddHandler(JaltaRioControls.JaltaRioDataGridCell.Coluna_Botao_ClickEvent, New JaltaRioControls.JaltaRioDataGridCell.Coluna_Botao_ClickEventHandler(AddressOf DataGrid_Botao_Clicou))

        ' The screen opens on the search filter, because there is nothing in the lists before a
        ' search.
        Exibir_Filtro_Busca()
    End Sub
#End Region

#Region "Buscar"
    Private Sub Exibir_Filtro_Busca()
        ' Building the screen needs Controlador_Dados, so the data controller must be ready before
        ' the first search.
        If _Filtro_Busca Is Nothing Then
            ' Cria a pesquisa.
            _Filtro_Busca = New AccountsSearchScreen(Controlador.Controlador_Dados, Nothing, True, Tela_Raiz, Tela_Em_Si, 500)

        Else
            ' On reuse the filter goes back to its initial values, so a new search does not keep
            ' the previous criteria.
            _Filtro_Busca.Controlador.Pesquisa_Filtro.Limpar_Valores_E_Setar_Valores_Iniciais()
        End If

        ' Cliente off.
        _Filtro_Busca.Permite_Forma_Grupo_Cheques = False
        ' These flags are applied on every call, whether the filter is new or reused, so the
        ' excluded groups and states stay off after each reset.
        _Filtro_Busca.Permite_Forma_Grupo_Parcelamentos = False
        _Filtro_Busca.Permite_Cancelado = False
        _Filtro_Busca.Permite_Custodiado = False
        _Filtro_Busca.Permite_Depositado = False
        _Filtro_Busca.Permite_Descontado = False
        _Filtro_Busca.Permite_Descontado_Baixado = False
        _Filtro_Busca.Permite_Devolvido = False
        _Filtro_Busca.Permite_Repassado = False
        _Filtro_Busca.Permite_Somente_Renegociados = False

        ' Exibe tela de busca.
        Modulo_Animacoes.Exibir_Tela(_Filtro_Busca, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Sub
#End Region

#Region "Action"
#Region "Executar ação"
    ''' <summary>
    ''' Async Sub, so callers such as MinhaListaV2View's button cannot await it and any later
    ''' failure shows only through the dialogs below.
    ''' </summary>
    Public Overrides Async Sub Clicou_Executar_Acao()
        ' Se tiver erro, o usuario pode corrigir ao passar o mouse em cima das celulas do grid.
        ' A unica exceção é o ao mudar a subconta. Neste caso as contas não entram na lista.
        ' Para contornar o problema, podemos juntar na baixa, pois ao alterar a subconta o user pode querer mudar 
        ' também o novo nome do caixa e depois voltar para algum caixa antigo da lista.
        ' The slips chosen (the user's list, or the found ones selected) join the lot named in Lote_Novo_Nome.
        Dim Cartoes = Controlador.Lista_Selecionados
        ' The wait spinner is shown before the await and is hidden on both the error path and the
        ' normal path.
        Dim Espera As New Espera_Circular
        Modulo_Animacoes.Exibir_Tela(Espera, Tela_Raiz, Tela_Em_Si, True, 50)
        Dim Juntou As Boolean
        Try
            ' Cartoes is captured before the await, so the accounts removed afterwards are exactly
            ' the ones sent, even if the selection changes meanwhile.
            Juntou = Await Controlador.Controlador_Dados.Executar_Acao(Cartoes)
        Catch ex As Exception
            ' On failure the message is shown from Ocultar_Tela's callback, and the lists are left
            ' untouched because the sub exits before clearing them.
            Modulo_Animacoes.Ocultar_Tela(Espera, 50, 0, True, Sub() Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message))
            Exit Sub
        End Try
        Modulo_Animacoes.Ocultar_Tela(Espera, 50)
        ' False means no open card was joined; the lists stay as they were so the user can adjust
        ' and retry.
        If Not Juntou Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Nenhum cartão em aberto foi juntado no lote.")
            Exit Sub
        End If
        ' The whole list is emptied, not just the sent accounts.
        Controlador.Minha_Lista.Clear()
        ' The processed accounts leave the found list too, so they cannot be picked again for
        ' another lot.
        Observable.RemoveRange(Controlador.Lista_Filtrada, Cartoes)
        Controlador.Lista_Filtrada_Selecionados.Clear()
        Mostra_Esconde_Minha_Lista(True)
        ' Titulo_Acao is re-announced so its bindings re-read it now that the lists have changed.
        Envia_Propriedade_Alterada("Titulo_Acao")
    End Sub
#End Region

#Region "Buscar"
    ''' <summary>
    ''' Reuses the same filter screen, reset to its initial values.
    ''' </summary>
    Public Overrides Sub Clicou_Buscar()
        Exibir_Filtro_Busca()
    End Sub
#End Region

#Region "Ajuda"
    Dim _ajudaJuntaLote As Ajuda_Cartoes_Junta_Lote
    Public Overrides Sub Clicou_Help_Tela()
        ' A new help popup is made only when none exists or the last one is Inativo, so clicking
        ' while it is open does nothing.
        If _ajudaJuntaLote Is Nothing OrElse _ajudaJuntaLote.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Inativo Then
            _ajudaJuntaLote = New Ajuda_Cartoes_Junta_Lote

            Dim Tela As UserControl = Me
            _ajudaJuntaLote.Mostrar(Tela, B_Ajuda, Nothing)
        End If
    End Sub
#End Region

#Region "Config"
    ''' <summary>
    ''' Left empty; the options menu is turned off in the constructor.
    ''' </summary>
    Public Overrides Sub Clicou_Menu_Configurar()
    End Sub
#End Region


#Region "Cancelar"
    ''' <summary>
    ''' Clicou no botão de cancelar.
    ''' </summary>
    Public Overrides Sub Clicou_Cancelar()
    End Sub
#End Region

#End Region

#Region "Eventos de grid"
#Region "Click na coluna númerica"
    Private Sub DataGrid_Botao_Clicou(sender As Object, e As JaltaRioControls.Botao_Clicado_EventArgs)
        ' Nem sempre o clique ocorre numa conta.
        If Not TypeOf (e.Item) Is IFinanceiro_Contas Then
            Return
        End If

        Dim Conta = CType(e.Item, IFinanceiro_Contas)

        ' The match is on the literal header text, so renaming a column header silently turns off
        ' its link.
        Select Case CType(e.Coluna, DataGridColumn).Header
            Case "Cli / For"
                ' Click no código.
                Dim Tela As New Tela_Informacoes(Conta.Ordem_Cli_For, sender, Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro_CRCP)
                ' The Cli / For link opens the details of the account's Ordem_Cli_For.
                Modulo_Animacoes.Exibir_Tela(Tela, Tela_Raiz, Tela_Em_Si, True, 200, 0, True, Nothing, Nothing, True, Nothing)

            Case "Origem"
                ' Tela_Origem is an integer turned into the origin enum; any origin not handled
                ' below opens nothing.
                Dim Origem = Ex_Enumeradores.Ler_Item(Of Enumerador.Financeiro.Tela_De_Origem, Integer)(Conta.Tela_Origem, False)

                Select Case Origem
                    ' A cheque-return lot and credit creation both open the same client credit
                    ' screen for the account.
                    Case Enumerador.Financeiro.Tela_De_Origem.Lote_de_devolução_de_cheque
                        Dim Tela As New Tela_Link_Credito_Cliente(Conta.Ordem, True, True)
                        Modulo_Animacoes.Exibir_Tela(Tela, Tela_Raiz, Tela_Em_Si, True, 200, 0, True, Nothing, Nothing, True, Nothing)

                    Case Enumerador.Financeiro.Tela_De_Origem.Criação_do_crédito
                        Dim Tela As New Tela_Link_Credito_Cliente(Conta.Ordem, True, True)
                        Modulo_Animacoes.Exibir_Tela(Tela, Tela_Raiz, Tela_Em_Si, True, 200, 0, True, Nothing, Nothing, True, Nothing)

                    Case Enumerador.Financeiro.Tela_De_Origem.Cheques_Desdobramentos
                        Dim Tela As New Tela_Link_Conta_Caderno(Conta.Ordem, True)
                        Modulo_Animacoes.Exibir_Tela(Tela, Tela_Raiz, Tela_Em_Si, True, 200, 0, True, Nothing, Nothing, True, Nothing)

                    Case Enumerador.Financeiro.Tela_De_Origem.Bancos_Transferência
                        Dim Tela_Conta As New Tela_Link_Conta_Bancaria(Conta.Ordem, True, True, False, False, False)
                        Modulo_Animacoes.Exibir_Tela(Tela_Conta, Tela_Raiz, Tela_Em_Si, True, 200, 0, True, Nothing, Nothing, True, Nothing)

                    Case Enumerador.Financeiro.Tela_De_Origem.Caixas_Transferência
                        Dim Tela_Caixa As New Tela_Link_Caixa(Conta.Ordem, False)
                        Modulo_Animacoes.Exibir_Tela(Tela_Caixa, Tela_Raiz, Tela_Em_Si, True, 200, 0, True, Nothing, Nothing, True, Nothing)

                    Case Enumerador.Financeiro.Tela_De_Origem.Contas_parceladas_em_lote
                        ' Accounts from a batch installment entry have no link screen, so only a
                        ' message is shown.
                        Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Esta conta foi originada da tela de lançamento de recebíveis.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)

                    Case Enumerador.Financeiro.Tela_De_Origem.Contas_a_Pagar_e_Receber
                        Dim Tela_Contas As New Tela_Link_Financeiro_Contas(Conta.Ordem, True, False, False, False)
                        Modulo_Animacoes.Exibir_Tela(Tela_Contas, Tela_Raiz, Tela_Em_Si, True, 200, 0, True, Nothing, Nothing, True, Nothing)

                    Case Enumerador.Financeiro.Tela_De_Origem.Movimentos
                        Dim Tela_Movimento As New Tela_Link_Movimento(Conta.Ordem, True, True)
                        Modulo_Animacoes.Exibir_Tela(Tela_Movimento, Tela_Raiz, Tela_Em_Si, True, 200, 0, True, Nothing, Nothing, True, Nothing)
                End Select
        End Select
    End Sub
#End Region

#Region "Ordenação de grid"
    ''' <summary>
    ''' Runs when the found grid's sort changes; only template columns have their cell template
    ''' swapped.
    ''' </summary>
    Private Sub DataGrid_Ordenou(sender As Object, e As JaltaRioControls.Alterou_OrdenacaoEventArgs) Handles DataGrid_Lista_Filtrada.Alterou_Ordenacao
        ' Não ordena se não for datagrid.
        If Not TypeOf e.Coluna Is JaltaRioControls.JaltaRioDataGridColuna_Template Then
            Return
        End If

        ' The template is chosen by the SortMemberPath, and any other path keeps the column's
        ' current template.
        Dim Coluna = CType(e.Coluna, JaltaRioControls.JaltaRioDataGridColuna_Template)

        ' Clicou na coluna do código.
        Select Case e.SortMemberPath
            Case "Codigo_Caixa"
                ' FindResource throws if the key is missing, so each of these keys must exist in
                ' the screen's resources.
                Coluna.CellTemplate = FindResource("Template_Caixa_Destaque_Codigo")
            Case "Codigo_Filial"
                Coluna.CellTemplate = FindResource("Template_Filial_Destaque_Codigo")
            Case "Codigo_Administradoras_Cartao"
                Coluna.CellTemplate = FindResource("Template_Administradoras_Cartao_Destaque_Codigo")
            Case "Codigo_Bandeira"
                Coluna.CellTemplate = FindResource("Template_Bandeira_Destaque_Codigo")
            Case "Nome_Caixa"
                Coluna.CellTemplate = FindResource("Template_Caixa_Destaque_Nome")
            Case "Nome_Filial"
                Coluna.CellTemplate = FindResource("Template_Filial_Destaque_Nome")
            Case "Nome_Administradoras_Cartao"
                Coluna.CellTemplate = FindResource("Template_Administradoras_Cartao_Destaque_Nome")
            Case "Nome_Bandeira"
                Coluna.CellTemplate = FindResource("Template_Bandeira_Destaque_Nome")
        End Select
    End Sub
#End Region
#End Region


End Class
