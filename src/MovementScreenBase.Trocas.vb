' Implements the swap actions of a movement screen: customer/supplier, commission agent, price
' table, invoice model, presence indicator, observations, export details and customer editing or
' creation. Most swaps follow the same steps: refuse when the movement is already effective in
' stock or finance, check a Configuracoes_Movimento permission flag, create the sub-control, and
' re-host it on the shortcut screen's grids when that screen is open. Each then shows the control
' with Exibir_Tela and logs the action. Completion events arrive through Handles clauses on the
' swap-control fields, update Controlador_Movimento, and usually move focus onward.
Imports S9_Classes.Negocios.Util.Boletos
Imports System.Drawing.Printing
Imports System.Printing
Imports System.ComponentModel
Imports JaltaRio_Funcoes
Imports S9_Funcoes.Modulo_Animacoes
Imports JaltaRio_Classe_Dados
Imports JaltaRioControls
Imports S9_Funcoes.Animacoes
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports System.Windows.Input
Imports S9_Classes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Recursos.Imagens
Imports S9_Excecao
Imports Acao_Log = S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO

Partial Public MustInherit Class MovementScreenBase
    Inherits JaltaRioTela_Acoplavel
    Implements INotifyPropertyChanged
    Implements ITela_Pai_Menu_Fiscal
    Implements ITela_Edicao_Local
    Implements ITela_Movimento

#Region "Voids"


#Region "Função Cliente/Fornecedor"

    ''' <summary>
    ''' Troca Cli_For
    ''' </summary>

    Private Sub UC_Troca_Cliente_Concluido(Cli_For As View_Cli_For_Movimento, Referente_Comissionado As Boolean) Handles _UC_Troca_Cli_For.Concluiu_Troca
        ' Focus is moved before the Nothing check, so it leaves the swap control even when the
        ' swap was cancelled and the handler exits at once.
        Me.MoveFocus(New Input.TraversalRequest(FocusNavigationDirection.Next))
        If Cli_For Is Nothing Then Exit Sub

        ' One event serves two swaps: with Referente_Comissionado only the commission agent's
        ' order is changed, otherwise the full customer/supplier swap runs with the customer's
        ' default exit and entry operations.
        If Referente_Comissionado Then
            Controlador_Movimento.Troca_Comissionado(Cli_For.Ordem)
        Else
            Troca_Cli_For(Cli_For, Cli_For.Ordem_Operacao_Padrao_Saida, Cli_For.Ordem_Operacao_Padrao_Entrada)
        End If


        ' Trocou_Cliente runs for both kinds of swap, before the price table and seller fields are
        ' synced below.
        Trocou_Cliente()

        If Referente_Comissionado = False Then
            ' Ordem_Tabelas_Preco is tested as a Boolean, so this block runs only when the new
            ' customer has a nonzero price table order.
            If Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Tabelas_Preco Then
                ' The header's price-table enable flag is recomputed only for entry movements;
                ' exits keep their current setting.
                If Controlador_Movimento.Entrada_Saida_Enum = Enumerador.Movimento.Tipo_Movimento.Entrada Then
                    _UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Controlador_Configuracoes_Prod_Serv_Cabecalho.HABILITA_TABELA_PRECO = Controlador_Movimento.Configuracoes_Movimento.ALTERAR_TABELA_PADRAO AndAlso Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Tabelas_Preco = 0
                End If

Alterar_Tabela_Preco:
                Try
                    ' The table changes only when it differs. Example: movement table 1, customer
                    ' table 3, so the order becomes 3; with both at 3 nothing is written.
                    If Controlador_Movimento.Linha.Ordem_Tabela_Preco <> Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Tabelas_Preco Then
                        ' The order is written while Atualizar_Precos holds
                        ' ALTERA_TABELA_COM_PRODUTO, and the flag is set back to True once the
                        ' write is done.
                        Controlador_Movimento.Atualizar_Precos = Controlador_Movimento.Configuracoes_Movimento.ALTERA_TABELA_COM_PRODUTO
                        Controlador_Movimento.Linha.Ordem_Tabela_Preco = Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Tabelas_Preco
                        Controlador_Movimento.Atualizar_Precos = True
                    End If
                    ' Separately from the comparison above, when the price table is shown on the
                    ' item line, the current item row takes the customer's table too, using the
                    ' same Atualizar_Precos wrapping.
                    If Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_TABELA_PRECO Then
                        Controlador_Movimento.Atualizar_Precos = Controlador_Movimento.Configuracoes_Movimento.ALTERA_TABELA_COM_PRODUTO
                        Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Tabela_Preco = Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Tabelas_Preco
                        Controlador_Movimento.Atualizar_Precos = True
                    End If
                Catch ex As Exception
                    ' A failure here shows a dialog that returns focus to the product search
                    ' field, and the seller steps below still run.
                    Exibir_Dialogo("Atenção", ex.Message, _UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ)
                End Try
            End If

Alterar_Vendedor_1:
            If _UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Controlador_Configuracoes_Prod_Serv_Cabecalho.VISUALIZAR_PROD_SERV_VENDEDOR1 Then
                ' Runs only when the customer has a nonzero seller order. The three values are
                ' written between Desabilita_Buscas True and False, so the item's seller detail is
                ' filled directly from Controlador_Vendedor_1.
                If Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Vendedor Then
                    Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor1.Desabilita_Buscas = True
                    Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor1.Valor_Salvar = Controlador_Movimento.Controlador_Vendedor_1.Linha.Ordem
                    Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor1.Valor_Chave = Controlador_Movimento.Controlador_Vendedor_1.Linha.Codigo
                    Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor1.Valor_Detalhe = Controlador_Movimento.Controlador_Vendedor_1.Linha.Apelido
                    Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor1.Desabilita_Buscas = False
                    ' When the customer has an exclusive seller, the header seller field is
                    ' disabled so the seller just filled in cannot be changed.
                    _UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Vendedor.IsEnabled = Not Controlador_Movimento.Controlador_Cli_For.Linha.Vendedor_Exclusivo
                End If
            End If

Alterar_Vendedor_2:
            ' Same filling as seller 1 but for seller 2, with no exclusive-seller lock on the
            ' header field.
            If _UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Controlador_Configuracoes_Prod_Serv_Cabecalho.VISUALIZAR_PROD_SERV_VENDEDOR2 Then
                If Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Vendedor2 Then
                    Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor2.Desabilita_Buscas = True
                    Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor2.Valor_Salvar = Controlador_Movimento.Controlador_Vendedor_2.Linha.Ordem
                    Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor2.Valor_Chave = Controlador_Movimento.Controlador_Vendedor_2.Linha.Codigo
                    Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor2.Valor_Detalhe = Controlador_Movimento.Controlador_Vendedor_2.Linha.Apelido
                    Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor2.Desabilita_Buscas = False
                End If
            End If
        Else
            'Alterando os dados de Referente Comissionado
            Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Comissionado.Desabilita_Buscas = True
            ' Unlike the sellers, the commission agent detail shows Nome rather than Apelido, and
            ' it is filled with no configuration check.
            Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Comissionado.Valor_Salvar = Controlador_Movimento.Controlador_Comissionado.Linha.Ordem
            Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Comissionado.Valor_Chave = Controlador_Movimento.Controlador_Comissionado.Linha.Codigo
            Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Comissionado.Valor_Detalhe = Controlador_Movimento.Controlador_Comissionado.Linha.Nome
            Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Comissionado.Desabilita_Buscas = False
        End If

        Dim Lista_Chamadas As New Lista_Chamadas_Assincronas


        ' The queued refreshes (photo, financial tab, deferred focus on the product header) run
        ' only when the movement ended up with a customer order.
        If Controlador_Movimento.Linha.Ordem_Cli_For <> Nothing Then
            Lista_Chamadas.Adicionar(AddressOf Mostra_Foto_Cliente)
            Lista_Chamadas.Adicionar(AddressOf Prepara_Aba_Financeiro)
            Lista_Chamadas.Adicionar(AddressOf RunFocusProductHeaderDeferred)
            Lista_Chamadas.Executar()
        End If

    End Sub

    Private Sub Troca_Cli_For(Cli_For As View_Cli_For_Movimento, Ordem_Operacao_Padrao_Saida As Integer, Ordem_Operacao_Padrao_Entrada As Integer)
        ' The log entry is written before the swap is attempted, so it is recorded even if the
        ' swap fails. The previous name is read while Linha still holds the old customer.
        Grava_Log_V2(Acao_Log.Movimento, "Usada rotina Troca Cliente/Fornecedor.  Cliente/Fornecedor trocado para: " & Cli_For.Nome & " Operação anterior: " & Controlador_Movimento.Controlador_Cli_For.Linha.Nome)

        Try
            ' The configuration flags tell the controller whether the customer must have a default
            ' operation and whether the current operation may be replaced by it.
            Controlador_Movimento.Troca_Cli_For(Cli_For, Ordem_Operacao_Padrao_Saida, Ordem_Operacao_Padrao_Entrada, Controlador_Movimento.Configuracoes_Movimento.EXIGE_OPERACAO_PADRAO_CLIENTE, Controlador_Movimento.Configuracoes_Movimento.ALTERAR_OPERACAO_PADRAO)

Atualiza_Informacoes_Cliente:
            'mostra foto do cliente
            Mostra_Foto_Cliente(_Detalhe_Cliente.Foto_Cabecalho, _Detalhe_Cliente.Grid_Foto_Cabecalho)

Atualiza_Financeiro:
            'Atualiza o financeiro e monta as parcelas
            Prepara_Aba_Financeiro()
            ' When customer details are enabled, the attention icon blinks to draw the eye to the
            ' new customer's information.
            If Exibir_Detalhes_Cli_For Then
                Icone_Atencao_Cli_For_Saidas.Piscar()
            End If

        Catch ex As Excecoes.Movimento.Troca_Operacao_Falhou
            ' Operation failures are caught first so their error list is shown. Focus returns to
            ' the shortcut screen's back button when that screen is open, otherwise to the swap
            ' button.
            Me.Exibir_Dialogo_Operacao(If(Tela_Atalho_Troca_Aberta, _Tela_Atalhos_Troca.B_Voltar, Button_Troca_Cli_For), ex.Lista_Erros)
        Catch ex As Exception
            ' Other exceptions show only their message; the focus target is picked by the same
            ' open-shortcut test, with the branches written the other way round.
            Exibir_Dialogo("Atenção", ex.Message, If(Not Tela_Atalho_Troca_Aberta, _UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ, _Tela_Atalhos_Troca.B_Voltar))
        End Try
    End Sub

#End Region


    Private Sub Button_Informacoes_Cli_For_Click()
        Abrir_Informacoes_Cli_for()
    End Sub

    Private Sub Button_Editar_Detalhe_Cli_For_Click()
        Edita_Cli_For()
    End Sub

    Protected Overridable Sub Edita_Cli_For()
        ' Without an explicit callback, closing the editor sends focus to the product/service
        ' entry.
        Edita_Cli_For(AddressOf SetProductServiceFocus)
    End Sub

    ''' <summary>
    ''' The base returns False, so the editor opens editable unless a derived screen overrides this.
    ''' </summary>
    Protected Overridable Function Verifica_Somente_Leitura() As Boolean
        Return False
    End Function

    Protected Overridable Sub Edita_Cli_For(Callback As Action)
        ' The editor is refused while the database is offline, before any screen state is touched.
        If Ambiente.Banco_Dados.Base_OffLine Then
            Exibir_Dialogo("Atenção", "Não será possível alterar o cadastro do cliente quando estiver em modo offline.", Retorna_Objeto_Foco_Aba_Atual)
            Exit Sub
        End If

        Dim Entrada_Saida As Enumerador.Operacao_Saida
        Dim Somente_Leitura As Boolean = Verifica_Somente_Leitura()

        Trocar_Coringa(Of UC_Movimento_Detalhes_Resumo)(Nothing, Nothing)
        ' The customer row is reloaded, and its sub-tables are located only when the reload
        ' reports success.
        If Controlador_Movimento.Controlador_Cli_For.Acha1_Recarregar() Then Controlador_Movimento.Controlador_Cli_For.Localiza_Sub_Tabelas()
        _UC_Edita_Cli_For = New UC_Edita_Cli_For_Movimento(Tela_Raiz, Tela_Em_Si, Controlador_Movimento.Controlador_Cli_For.Linha.Ordem, Controlador_Movimento.Controlador_Cli_For, Ambiente.Estilo_Borda_Fundo_Modulos.Cadastros, Somente_Leitura)
        ' Closing the editor invokes the caller's callback, so each caller decides where focus
        ' goes afterwards.
        AddHandler _UC_Edita_Cli_For.Fechou_Tela,
            Sub()
                Callback()
            End Sub

        ' The movement's Tipo_Operacao string is parsed into Operacao_Saida to decide which fields
        ' are required. Consignment and supplier invoices require name, CPF and CNPJ.
        Entrada_Saida = Ex_Enumeradores.Ler_Item(Of Enumerador.Operacao_Saida, String)(Controlador_Movimento.Linha.Tipo_Operacao)
        Select Case Entrada_Saida
            Case Enumerador.Operacao_Saida.Nota_Consignado,
                 Enumerador.Operacao_Saida.Nota_Fornecedor
                _UC_Edita_Cli_For.Nome.Requerido = True
                _UC_Edita_Cli_For.CPF.Requerido = True
                _UC_Edita_Cli_For.CNPJ.Requerido = True
            Case Enumerador.Operacao_Saida.Pedido_Venda
                ' A sales order requires CPF and CNPJ only when the branch flag is set and the
                ' summed final price exceeds the branch limit. Example: limit 1000 and total 1500
                ' makes them required; a total of 800 does not.
                If Ambiente.Filial_Atual.Instancia.Nao_Importar_PV_Valor_Maior AndAlso Controlador_Movimento.Linha.Preco_Final_Somado > Ambiente.Filial_Atual.Instancia.Nao_Importar_PV_Valor Then
                    _UC_Edita_Cli_For.CPF.Requerido = True
                    _UC_Edita_Cli_For.CNPJ.Requerido = True
                End If
        End Select

        Exibir_Tela(_UC_Edita_Cli_For, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, AddressOf FocusCustomerEditorNext, Nothing, True, Nothing)
        Grava_Log_V2(Acao_Log.Movimento, "Abriu Editar Cadastro de Clientes")
    End Sub

    Private Sub Button_Adicionar_Cli_For_Click()
        Adicionar_Cli_For(Tela_Raiz, Tela_Em_Si)
    End Sub

    Public Overridable Sub Adicionar_Cli_For(Container_Raiz As Grid, Container_Desabilitar As Grid)

        Dim Tela_Cli_For_Novo As New Tela_Cli_For()
        Dim Tipo_Operacao As String

        AddHandler Tela_Cli_For_Novo.Gravou_Cli_For, AddressOf Adicionar_Cli_For

        AddHandler Tela_Cli_For_Novo.Fechou_Tela,
            Sub()

            End Sub

        ' "C" is the default for every operation that is not an entry. Entries use "F"; before an operation is chosen, the movement's own direction.
        Tipo_Operacao = "C"
        ' Example: with no operation chosen (Ordem 0) on an entry movement the type becomes "F";
        ' with a chosen operation whose direction parses as an exit it stays "C".
        If If(Controlador_Movimento.Controlador_Operacoes.Linha.Ordem = 0, Controlador_Movimento.Entrada_Saida_Enum, Ex_Enumeradores.Ler_Item(Of Enumerador.Tipos_Operacao, String)(Controlador_Movimento.Controlador_Operacoes.Linha.Entrada_Saida)) = Enumerador.Tipos_Operacao.Entrada Then
            Tipo_Operacao = "F"
        End If

        Tela_Cli_For_Novo.Exibir_Sem_Tela_Busca(Container_Raiz, Container_Desabilitar, Visibility.Visible, Tipo_Operacao, False, Ambiente.Estilo_Borda_Fundo_Modulos.Impostos, New Thickness(46, 99, 46, 99), Me.Menu_Pai)
        Grava_Log_V2(Acao_Log.Movimento, "Abriu Adicionar Cadastro de Clientes ")

    End Sub

#End Region

#Region "Função Tabela de Preco"

    ''' <summary>
    ''' The interface entry goes through the button handler so the database connection is checked
    ''' before the swap starts.
    ''' </summary>
    Public Sub Trocar_Tabela() Implements ITela_Movimento.Trocar_Tabela
        Button_Troca_Tabela_Click()
    End Sub

    Public Sub Button_Troca_Tabela_Click()
        Verifica_Conexao_Base_Dados()
        Troca_Tabela()
    End Sub

    Public Sub Troca_Tabela()

        Dim Tela_Raiz As Grid
        Dim Tela_Em_Si As Grid

        ' Or evaluates both flags; being effective in either stock or finance blocks the swap.
        If Controlador_Movimento.Linha.Efetivado_Estoque Or Controlador_Movimento.Linha.Efetivado_Financeiro Then
            Exibir_Dialogo("Atenção", "Esta " & Controlador_Movimento.Entrada_Saida_Minusculo & " já foi efetivada e não pode ser alterada.")
        Else

            If Controlador_Movimento.Configuracoes_Movimento.ALTERAR_TABELA_PADRAO Then
                ' Validar_Momento_Troca can veto the swap at this point, and it receives the
                ' control that should get focus back.
                If Validar_Momento_Troca(Tipo_Troca.Tabela, If(Tela_Atalho_Troca_Aberta, _Tela_Atalhos_Troca.B_Voltar, Button_Troca_Tabela)) AndAlso True Then
                    _UC_Troca_Tabela_Preco = Instancia_Troca_Tabela()

                    Tela_Raiz = Me.Tela_Raiz
                    Tela_Em_Si = Me.Tela_Em_Si
                    ' When the shortcut screen is open, the control is shown over that screen's
                    ' grids instead of the main screen's, and its containers are redirected to
                    ' match.
                    If Tela_Atalho_Troca_Aberta Then
                        Tela_Raiz = _Tela_Atalhos_Troca.Tela_Raiz
                        Tela_Em_Si = _Tela_Atalhos_Troca.Tela_Em_Si
                        _UC_Troca_Tabela_Preco.Container = Tela_Raiz
                        _UC_Troca_Tabela_Preco.Container_Desabilitar = Tela_Em_Si
                    End If
                    Exibir_Tela(_UC_Troca_Tabela_Preco, Tela_Raiz, Tela_Em_Si, True)
                    Grava_Log_V2(Acao_Log.Movimento, "Abriu Tela Trocar Tabela de Preços")
                End If
            Else
                Exibir_Dialogo("Atenção", "Essa tela está configurada para não permitir alteração da tabela de preços.")
            End If
        End If
    End Sub

    Private Sub UC_Troca_Tabela_Preco_Concluido(Ordem_Tabela As Integer) Handles _UC_Troca_Tabela_Preco.Concluiu_Troca
        ' A nonzero table order confirms the swap; zero only sets Atualizar_Precos back to True,
        ' so nothing else changes.
        If Ordem_Tabela Then
            Confirmar_Troca_Tabela_Preco(Ordem_Tabela)
        Else
            Controlador_Movimento.Atualizar_Precos = True
        End If
    End Sub

    ''' <summary>
    ''' Async Sub, so callers do not wait for the price update. The previous table is kept so that a
    ''' failed update (False from the S9Pay-checked refresh) restores it. Example: previous 2,
    ''' chosen 5, update fails, so the order returns to 2 and the text box shows Tabela_Busca1's
    ''' detail again.
    ''' </summary>
    Private Async Sub Confirmar_Troca_Tabela_Preco(Ordem_Tabela As Integer)

        Dim Tabela_Anterior As Integer

        Validar_Configuracoes_Financeiro_Tabela_Preco()

        Tabela_Anterior = Controlador_Movimento.Linha.Ordem_Tabela_Preco
        Controlador_Movimento.Atualizar_Precos = Controlador_Movimento.Configuracoes_Movimento.ALTERA_TABELA_COM_PRODUTO
        Controlador_Movimento.Linha.Ordem_Tabela_Preco = Ordem_Tabela
        If Not Await Controlador_Movimento.Atualizar_Precos_Verificando_S9Pay(Controlador_Movimento.Configuracoes_Movimento.PUXA_PRECO_TABELA) Then
            Controlador_Movimento.Linha.Ordem_Tabela_Preco = Tabela_Anterior
            Text_Tabela_Preco.Text = Controlador_Movimento.Controlador_Itens.Tabela_Busca1.Valor_Detalhe
        Else
            Grava_Log_V2(Acao_Log.Movimento, "Fez a troca Tabela de Precos pela tela de Troca Tabela de Precos")
        End If
    End Sub

    ''' <summary>
    ''' Empty hook called before the table changes, for derived screens to validate their financial
    ''' settings.
    ''' </summary>
    Protected Overridable Sub Validar_Configuracoes_Financeiro_Tabela_Preco()
    End Sub
#End Region

#Region "Modelo de Nota"


    Public Sub Trocar_Modelo_Nota() Implements ITela_Movimento.Trocar_Modelo_Nota
        Button_Troca_Modelo_Nota_Entrada_Click()
    End Sub

    Public Sub Button_Troca_Modelo_Nota_Entrada_Click()
        Verifica_Conexao_Base_Dados()
        Troca_Modelo_Nota()
    End Sub

    ''' <summary>
    ''' Same effectivation and permission checks as the table swap, but with no
    ''' Validar_Momento_Troca step and no log when the screen opens.
    ''' </summary>
    Public Sub Troca_Modelo_Nota()
        Dim Tela_Raiz As Grid
        Dim Tela_Em_Si As Grid

        If Controlador_Movimento.Linha.Efetivado_Estoque Or Controlador_Movimento.Linha.Efetivado_Financeiro Then
            Exibir_Dialogo("Atenção", "Esta " & Controlador_Movimento.Entrada_Saida_Minusculo & " já foi efetivada e não pode ser alterada.")
        Else
            If Controlador_Movimento.Configuracoes_Movimento.ALTERAR_MODELO_NOTA_PADRAO Then
                _UC_Troca_Modelo_Nota = Instancia_Troca_Modelo_Nota()

                Tela_Raiz = Me.Tela_Raiz
                Tela_Em_Si = Me.Tela_Em_Si
                If Tela_Atalho_Troca_Aberta Then
                    Tela_Raiz = _Tela_Atalhos_Troca.Tela_Raiz
                    Tela_Em_Si = _Tela_Atalhos_Troca.Tela_Em_Si
                    _UC_Troca_Modelo_Nota.Container = Tela_Raiz
                    _UC_Troca_Modelo_Nota.Container_Desabilitar = Tela_Em_Si
                End If

                Exibir_Tela(_UC_Troca_Modelo_Nota, Tela_Raiz, Tela_Em_Si, True)
            Else
                Exibir_Dialogo("Atenção", "Essa tela está configurada para não permitir alteração do modelo da nota.")
            End If

        End If

    End Sub

    Public Sub _UC_Troca_Modelo_Nota_Concluiu_Troca() Handles _UC_Troca_Modelo_Nota.Concluiu_Troca
        ' The model is updated before logging, so Nome_Modelo_Nota in the log is the new model's
        ' name.
        Controlador_Movimento.Atualiza_Modelo_Nota()
        Grava_Log_V2(Acao_Log.Movimento, "Trocou Modelo na Nota na " & Controlador_Movimento.Entrada_Saida & ". Novo: " & Controlador_Movimento.Nome_Modelo_Nota)

        ' The Modelo_Nota string is parsed into Tipo_Modelo_Nota. AndAlso means the items are
        ' scanned for extra decimals only when the model is Modelo_4.
        If Ex_Enumeradores.Ler_Item(Of Enumerador.Movimento.Tipo_Modelo_Nota, String)(Controlador_Movimento.Linha.Modelo_Nota) = Enumerador.Movimento.Tipo_Modelo_Nota.Modelo_4 AndAlso
            Controlador_Movimento.Verifica_Se_Existem_Itens_Mais_2Decimais Then

            Grava_Log_V2(Acao_Log.Movimento, "Irá recalcular o valor unitário, pois existe item com mais de 2 casas decimais.")

            Dialogo_Modal.Mostrar("Atenção", "Foram lançados produtos ou serviços " &
                                                "com mais de duas casas decimais no preço unitário, o que não é aceito " &
                                                "pelo S@T. O sistema arredondará os valores e recalculará a saída.",
                                  _UC_Troca_Modelo_Nota)

            ' Unit prices are rounded to two decimals after the warning, and the movement is
            ' recalculated from them.
            Controlador_Movimento.Alterar_Preco_Unitario_Para_Duas_Decimais()
        End If

        Me.MoveFocus(New Input.TraversalRequest(FocusNavigationDirection.Next))
    End Sub

#End Region

#Region "Modelo Indicador de presença"

    Public Sub Button_Troca_Indicador_Presencial_Click()
        Verifica_Conexao_Base_Dados()
        Troca_Modelo_Indicador_Presencial()
    End Sub

    Public Sub Trocar_Presencial() Implements ITela_Movimento.Trocar_Presencial
        Button_Troca_Indicador_Presencial_Click()
    End Sub

    ''' <summary>
    ''' Unlike the table and model swaps, Retorno_Foco is always set here. It points to the current
    ''' tab's focus object, or to the shortcut screen's Trocar_Presencial button when that screen is
    ''' open.
    ''' </summary>
    Public Sub Troca_Modelo_Indicador_Presencial()
        Dim Tela_Raiz As Grid
        Dim Tela_Em_Si As Grid
        Dim Container As Control

        If Controlador_Movimento.Linha.Efetivado_Estoque Or Controlador_Movimento.Linha.Efetivado_Financeiro Then
            Exibir_Dialogo("Atenção", "Esta " & Controlador_Movimento.Entrada_Saida_Minusculo & " já foi efetivada e não pode ser alterada.")
        Else
            If Controlador_Movimento.Configuracoes_Movimento.ALTERAR_INDICADOR_PRESENCIAL_PADRAO Then
                _UC_Troca_Indicador_Presencial = Instancia_Troca_Indicador_Presencial()

                Tela_Raiz = Me.Tela_Raiz
                Tela_Em_Si = Me.Tela_Em_Si
                Container = Retorna_Objeto_Foco_Aba_Atual()

                If Tela_Atalho_Troca_Aberta Then
                    Tela_Raiz = _Tela_Atalhos_Troca.Tela_Raiz
                    Tela_Em_Si = _Tela_Atalhos_Troca.Tela_Em_Si
                    Container = _Tela_Atalhos_Troca.Trocar_Presencial
                End If

                _UC_Troca_Indicador_Presencial.Container = Tela_Raiz
                _UC_Troca_Indicador_Presencial.Container_Desabilitar = Tela_Em_Si
                _UC_Troca_Indicador_Presencial.Retorno_Foco = Container
                Exibir_Tela(_UC_Troca_Indicador_Presencial, Tela_Raiz, Tela_Em_Si, True)

            Else
                Exibir_Dialogo("Atenção", "Essa tela está configurada para não permitir alteração do indicador presencial.")
            End If
        End If

    End Sub


    Public Sub _UC_Troca_Indicador_Presencial_Concluiu_Troca() Handles _UC_Troca_Indicador_Presencial.Concluiu_Troca
        Controlador_Movimento.Atualiza_Indicador_Presencial()

        ' Logged after Atualiza_Indicador_Presencial, so the name recorded is the new indicator.
        Grava_Log_V2(Acao_Log.Movimento, "Trocou Indicador Presencial na " & Controlador_Movimento.Entrada_Saida & ". Novo: " & Controlador_Movimento.Nome_Indicador_Presencial)
        Me.MoveFocus(New Input.TraversalRequest(FocusNavigationDirection.Next))
    End Sub

#End Region

#Region "Observacões"
    Public Sub Trocar_Observacoes() Implements ITela_Movimento.Trocar_Observacoes
        B_Observacao_Adicional_Click()
    End Sub

    ''' <summary>
    ''' Observations open with no effectivation or permission check, and a new control is created on
    ''' each call.
    ''' </summary>
    Public Sub B_Observacao_Adicional_Click()
        Dim Tela_Raiz As Grid
        Dim Tela_Em_Si As Grid
        Dim Tela_Container As Control

        _Tela_Observacao = New UC_Movimento_Obs(Me)

        Tela_Em_Si = Me.Tela_Em_Si
        Tela_Raiz = Me.Tela_Raiz
        ' Focus returns to the observations text, or to the shortcut screen's observations button
        ' when that screen is open.
        Tela_Container = Texto_Observacoes
        If Tela_Atalho_Troca_Aberta Then
            Tela_Em_Si = _Tela_Atalhos_Troca.Tela_Em_Si
            Tela_Raiz = _Tela_Atalhos_Troca.Tela_Raiz
            Tela_Container = _Tela_Atalhos_Troca.Trocar_Observacoes
        End If
        _Tela_Observacao.Container = Tela_Raiz
        _Tela_Observacao.Container_Desabilitar = Tela_Em_Si
        _Tela_Observacao.Retorno_Foco = Tela_Container
        Exibir_Tela(_Tela_Observacao, Tela_Raiz, Tela_Em_Si, True)
        Grava_Log_V2(Acao_Log.Movimento, "Abriu Observações")
    End Sub

    Private Sub Obs_Ficais_MouseUp()
        ' Fiscal observations always open on the main screen grids and return focus to the
        ' product/service entry when closed.
        Dim UC_Observacao As New UC_Movimento_Obs_Fiscais(Controlador_Movimento)

        AddHandler UC_Observacao.Fechou_Tela, AddressOf SetProductServiceFocusAgain

        Exibir_Tela(UC_Observacao, Tela_Raiz, Tela_Em_Si, True)
        Grava_Log_V2(Acao_Log.Movimento, "Abriu Observações Fiscais")
    End Sub
#End Region

#Region "Informacões da Exportacao"
    Private Sub B_Informacoes_Exportacao_MouseUp()
        Dim Tela As Tela_Informacoes_Exportacao

        ' Export details need a movement that has been found or saved, so a new, unsaved row is
        ' refused with a dialog.
        If Controlador_Movimento.Linha_Nova Then
            Exibir_Dialogo("Atenção", "Encontre ou grave uma " & Controlador_Movimento.Entrada_Saida_Minusculo & ".", Retorna_Objeto_Foco_Aba_Atual)
            Exit Sub
        End If

        Tela = New Tela_Informacoes_Exportacao(Controlador_Movimento)
        Exibir_Tela(Tela, Tela_Raiz, Tela_Em_Si, True)
        Grava_Log_V2(Acao_Log.Movimento, "Abriu Informações de Importação")
    End Sub
#End Region


#Region "Boleto"

    ''' <summary>
    ''' In the base class this interface member does nothing; derived screens supply the behaviour
    ''' by overriding it.
    ''' </summary>
    Public Overridable Sub Boleto_Laser() Implements ITela_Movimento.Boleto_Laser

    End Sub

#End Region

#Region "Despacho"

    Public Sub Folha_Despacho() Implements ITela_Movimento.Folha_Despacho
        B_Folha_Despacho_MouseUP()
    End Sub


    ''' <summary>
    ''' Empty hook that receives the dispatch sheet screen, so derived screens can configure it.
    ''' </summary>
    Public Overridable Sub Configurar_Tela_Despacho(Tela As Tela_Folha_Despacho)

    End Sub

#End Region

End Class
