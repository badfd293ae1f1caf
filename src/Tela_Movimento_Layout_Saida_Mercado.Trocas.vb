' Runs the swap actions of an outgoing-movement screen: customer or supplier, commissioned agent,
' note model, observations, presence indicator, price table and sellers. Most Trocar_ methods
' first refuse when the movement is already posted to stock or finance, or when the screen
' configuration forbids the change. Each then creates a new swap control and shows it over this
' screen's grids, or over the shortcut swap screen's grids when that screen is currently a child
' of Tela_Raiz. Because the Handles clauses are bound to the _UC_ fields, each completion handler
' reacts to whichever control was last assigned there, then pushes the choice into
' Controlador_Movimento and refreshes the current item line.
Imports S9_Funcoes.Modulo_Animacoes
Imports System.Math

Imports System.ComponentModel
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Ambiente.Enumerador
Imports S9_Excecao.Excecoes

Partial Public Class Tela_Movimento_Layout_Saida_Mercado
    Inherits JaltaRioTela_Acoplavel
    Implements ITela_Edicao_Local, ITela_Movimento, ITela_Pai_Menu_Fiscal, INotifyPropertyChanged, S9_Classes.ITEF_Envio_Nota

#Region "Variáveis"

#Region "UserControls"

#End Region

#Region "Controles"


#End Region

#End Region

#Region "Eventos"

#Region "Trocar"

    ''' <summary>
    ''' Receives the result of the customer swap control. A Nothing result means nothing was chosen,
    ''' so no state changes. Referente_Comissionado selects between replacing the commissioned agent
    ''' and replacing the customer with its default outgoing and incoming operations.
    ''' </summary>
    Private Sub UC_Troca_Cliente_Concluido(Cli_For As View_Cli_For_Movimento, Referente_Comissionado As Boolean) Handles _UC_Troca_Cli_For.Concluiu_Troca

        If Cli_For Is Nothing Then Exit Sub

        If Referente_Comissionado Then
            Controlador_Movimento.Troca_Comissionado(Cli_For.Ordem)
        Else
            Troca_Cli_For(Cli_For, Cli_For.Ordem_Operacao_Padrao_Saida, Cli_For.Ordem_Operacao_Padrao_Entrada)
        End If

        ' Runs for both kinds of swap, before the price table and seller fields below are
        ' refreshed.
        Exibir_Mensagens_Cli_For()

        If Not Referente_Comissionado Then
            ' A customer table order of 0 means the customer has no price table of its own, so the
            ' movement and item tables are left untouched.
            If Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Tabelas_Preco <> 0 Then
                _UC_Movimento_Prod_Serv_Cabecalho.Controlador_Configuracoes_Prod_Serv_Cabecalho.HABILITA_TABELA_PRECO = Controlador_Movimento.Configuracoes_Movimento.ALTERAR_TABELA_PADRAO AndAlso Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Tabelas_Preco = 0

                Try
                    ' Only reassigns when the tables differ. For example, movement table 3 and
                    ' customer table 5 leads to an assignment, while 5 and 5 skips it.
                    ' Atualizar_Precos is set from ALTERA_TABELA_COM_PRODUTO only for the duration
                    ' of the assignment, then restored to True.
                    If Controlador_Movimento.Linha.Ordem_Tabela_Preco <> Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Tabelas_Preco Then
                        Controlador_Movimento.Atualizar_Precos = Controlador_Movimento.Configuracoes_Movimento.ALTERA_TABELA_COM_PRODUTO
                        Controlador_Movimento.Linha.Ordem_Tabela_Preco = Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Tabelas_Preco
                        Controlador_Movimento.Atualizar_Precos = True
                    End If

                    ' Also stamps the customer table onto the current item line's database row,
                    ' using the same temporary Atualizar_Precos pattern, when the screen shows a
                    ' per-item price table.
                    If Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_TABELA_PRECO Then
                        Controlador_Movimento.Atualizar_Precos = Controlador_Movimento.Configuracoes_Movimento.ALTERA_TABELA_COM_PRODUTO
                        Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Tabela_Preco = Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Tabelas_Preco
                        Controlador_Movimento.Atualizar_Precos = True
                    End If

                Catch ex As Exception
                    ' Any failure in either assignment is reported, with the product search
                    ' control handed to the dialog.
                    Exibir_Dialogo("Atenção", ex.Message, _UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ)
                End Try
            End If

            ' Copies seller 1 into the current item line only when the item line shows a seller
            ' and the customer has one (Ordem_Vendedor not 0). Its values are read from
            ' Controlador_Vendedor_1, not from the customer row.
            If Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_VENDEDOR1 AndAlso
                    Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Vendedor <> 0L Then

                ' Desabilita_Buscas brackets the three value assignments, so they are made with
                ' searches disabled, and is switched back off afterwards.
                Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor1.Desabilita_Buscas = True
                Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor1.Valor_Salvar = Controlador_Movimento.Controlador_Vendedor_1.Linha.Ordem
                Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor1.Valor_Chave = Controlador_Movimento.Controlador_Vendedor_1.Linha.Codigo
                Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor1.Valor_Detalhe = Controlador_Movimento.Controlador_Vendedor_1.Linha.Apelido
                Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor1.Desabilita_Buscas = False

            End If
            ' Same as the seller 1 block, driven by Ordem_Vendedor2 and filled from
            ' Controlador_Vendedor_2.
            If Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_VENDEDOR2 AndAlso
                    Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Vendedor2 <> 0L Then

                Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor2.Desabilita_Buscas = True
                Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor2.Valor_Salvar = Controlador_Movimento.Controlador_Vendedor_2.Linha.Ordem
                Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor2.Valor_Chave = Controlador_Movimento.Controlador_Vendedor_2.Linha.Codigo
                Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor2.Valor_Detalhe = Controlador_Movimento.Controlador_Vendedor_2.Linha.Apelido
                Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor2.Desabilita_Buscas = False

            End If
        Else
            ' Commissioned branch: fills the item line's commissioned detail from
            ' Controlador_Comissionado. The detail text comes from Nome, whereas the sellers use
            ' Apelido.
            Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Comissionado.Desabilita_Buscas = True
            Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Comissionado.Valor_Salvar = Controlador_Movimento.Controlador_Comissionado.Linha.Ordem
            Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Comissionado.Valor_Chave = Controlador_Movimento.Controlador_Comissionado.Linha.Codigo
            Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Comissionado.Valor_Detalhe = Controlador_Movimento.Controlador_Comissionado.Linha.Nome
            Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Comissionado.Desabilita_Buscas = False
        End If

    End Sub

    ''' <summary>
    ''' Passes both default operation orders and the two operation configuration flags to the
    ''' controller. Prepara_Aba_Financeiro runs only if the swap did not throw.
    ''' </summary>
    Private Sub Troca_Cli_For(Cli_For As View_Cli_For_Movimento, Ordem_Operacao_Padrao_Saida As Integer, Ordem_Operacao_Padrao_Entrada As Integer)
        Try
            Controlador_Movimento.Troca_Cli_For(Cli_For, Ordem_Operacao_Padrao_Saida, Ordem_Operacao_Padrao_Entrada, Controlador_Movimento.Configuracoes_Movimento.EXIGE_OPERACAO_PADRAO_CLIENTE,
                                                Controlador_Movimento.Configuracoes_Movimento.ALTERAR_OPERACAO_PADRAO)
            Prepara_Aba_Financeiro()
        Catch ex As S9_Excecao.Excecoes.Movimento.Troca_Operacao_Falhou
            Exibir_Dialogo_Operacao(B_Gravar, ex.Lista_Erros)
        Catch ex As Exception
            Exibir_Dialogo("Atenção", ex.Message, B_Gravar)
        End Try
    End Sub

    ''' <summary>
    ''' Blocked when either the stock or the financial posting flag is set. After that,
    ''' Validar_Momento_Troca decides whether a commissioned swap is allowed at this point.
    ''' </summary>
    Public Sub Trocar_Comissionado() Implements ITela_Movimento.Trocar_Comissionado
        If ((Controlador_Movimento.Linha.Efetivado_Estoque = True) Or (Controlador_Movimento.Linha.Efetivado_Financeiro = True)) Then
            Exibir_Dialogo("Atenção", "Esta " & Controlador_Movimento.Entrada_Saida_Minusculo & " já foi efetivada e não pode ser alterada.")
            Exit Sub
        End If

        If Not Validar_Momento_Troca(MovementScreenBase.Tipo_Troca.Comissionado, B_Gravar) Then Exit Sub

        ' Defaults to this screen's grids: Zen is the host and Zen2 is the area disabled while the
        ' swap control is open.
        Dim Zen As Grid = Tela_Raiz
        Dim Zen2 As Grid = Tela_Em_Si

        _UC_Troca_Cli_For = New UC_Movimento_Troca_Cliente_Saida(Me, False)


        ' When the shortcut swap screen is open inside Tela_Raiz, the control is hosted in that
        ' screen's grids instead, and its Container properties are set to match. Otherwise only
        ' Exibir_Tela receives the grids.
        If _Tela_Atalhos_Troca IsNot Nothing AndAlso Tela_Raiz.Children.Contains(_Tela_Atalhos_Troca) Then
            Zen = _Tela_Atalhos_Troca.Tela_Raiz
            Zen2 = _Tela_Atalhos_Troca.Tela_Em_Si
            _UC_Troca_Cli_For.Container = Zen
            _UC_Troca_Cli_For.Container_Desabilitar = Zen2
        End If
        Exibir_Tela(_UC_Troca_Cli_For, Zen, Zen2)


    End Sub
    ''' <summary>
    ''' Unlike the other swaps, it checks the database connection first and calls no
    ''' Validar_Momento_Troca.
    ''' </summary>
    Public Sub Trocar_Modelo_Nota() Implements ITela_Movimento.Trocar_Modelo_Nota

        Verifica_Conexao_Base_Dados()

        If ((Controlador_Movimento.Linha.Efetivado_Estoque = True) Or (Controlador_Movimento.Linha.Efetivado_Financeiro = True)) Then
            Exibir_Dialogo("Atenção", "Esta " & Controlador_Movimento.Entrada_Saida_Minusculo & " já foi efetivada e não pode ser alterada.")
            Exit Sub
        End If

        ' The note model can only be changed when ALTERAR_MODELO_NOTA_PADRAO is on.
        If Not Controlador_Movimento.Configuracoes_Movimento.ALTERAR_MODELO_NOTA_PADRAO Then
            Exibir_Dialogo("Atenção", "Essa tela está configurada para não permitir alteração do modelo da nota.")
            Exit Sub
        End If

        _UC_Troca_Modelo_Nota = New UC_Movimento_Troca_Modelo_Nota_Saida(Me)
        Dim Zen As Grid = Tela_Raiz
        Dim Zen2 As Grid = Tela_Em_Si

        If _Tela_Atalhos_Troca IsNot Nothing AndAlso Tela_Raiz.Children.Contains(_Tela_Atalhos_Troca) Then
            Zen = _Tela_Atalhos_Troca.Tela_Raiz
            Zen2 = _Tela_Atalhos_Troca.Tela_Em_Si
            _UC_Troca_Modelo_Nota.Container = Zen
            _UC_Troca_Modelo_Nota.Container_Desabilitar = Zen2
        End If
        Exibir_Tela(_UC_Troca_Modelo_Nota, Zen, Zen2)

    End Sub

    ''' <summary>
    ''' Reloads the note model from the controller, then moves keyboard focus to the next element.
    ''' </summary>
    Public Sub _UC_Troca_Modelo_Nota_Concluiu_Troca() Handles _UC_Troca_Modelo_Nota.Concluiu_Troca
        Controlador_Movimento.Atualiza_Modelo_Nota()
        MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

    ''' <summary>
    ''' Observations can be edited with no posting or configuration check. Container,
    ''' Container_Desabilitar and Retorno_Foco are always set here, not just when the shortcut
    ''' screen is open.
    ''' </summary>
    Public Sub Trocar_Observacoes() Implements ITela_Movimento.Trocar_Observacoes
        _Tela_Observacao = New UC_Movimento_Obs(Me)
        Dim Zen As Grid = Tela_Raiz
        Dim Zen2 As Grid = Tela_Em_Si
        ' Focus returns to B_Gravar, or to the shortcut screen's observations control when that
        ' screen is open.
        Dim r As Control = B_Gravar


        If _Tela_Atalhos_Troca IsNot Nothing AndAlso Tela_Raiz.Children.Contains(_Tela_Atalhos_Troca) Then
            Zen = _Tela_Atalhos_Troca.Tela_Raiz
            Zen2 = _Tela_Atalhos_Troca.Tela_Em_Si
            r = _Tela_Atalhos_Troca.Trocar_Observacoes
        End If

        _Tela_Observacao.Container = Zen
        _Tela_Observacao.Container_Desabilitar = Zen2
        _Tela_Observacao.Retorno_Foco = r
        Exibir_Tela(_Tela_Observacao, Zen, Zen2)
    End Sub

    ''' <summary>
    ''' Builds the product header settings from the movement configuration and the current
    ''' operation.
    ''' </summary>
    Protected Function Instanciar_Configuracoes_Prod_Serv_Cabecalho() As UC_Movimento_Prod_Serv_Cabecalho.Movimento_Prod_Serv_Cabecalho_Configuracoes
        Dim Cfgs As New UC_Movimento_Prod_Serv_Cabecalho.Movimento_Prod_Serv_Cabecalho_Configuracoes

        With Cfgs
            ' Result is False when the configuration flag is off. When the flag is on, the result
            ' is False only if the operation posts stock at closing and uses the expedition screen
            ' for series; otherwise it is True. For example, flag on with posting at closing and
            ' expedition series gives False, and flag on with any other posting moment gives True.
            .PRODUTO_SERIE_UM_POR_LINHA = (If(Controlador_Movimento.Configuracoes_Movimento.PRODUTO_SERIE_UM_POR_LINHA, Not (Controlador_Movimento.Controlador_Operacoes.Linha.Momento_Efetiva_Estoque = Ex_Enumeradores.Ler_Codigo(Operacao_Momento_Efetiva_Estoque.No_Fechamento) AndAlso Controlador_Movimento.Controlador_Operacoes.Linha.Series_Tela_Expedicao), False))
            ' Same rule for lots, using Lotes_Tela_Expedicao.
            .PRODUTO_LOTE_UM_POR_LINHA = (If(Controlador_Movimento.Configuracoes_Movimento.PRODUTO_LOTE_UM_POR_LINHA, Not (Controlador_Movimento.Controlador_Operacoes.Linha.Momento_Efetiva_Estoque = Ex_Enumeradores.Ler_Codigo(Operacao_Momento_Efetiva_Estoque.No_Fechamento) AndAlso Controlador_Movimento.Controlador_Operacoes.Linha.Lotes_Tela_Expedicao), False))
        End With

        Return Cfgs
    End Function

    ''' <summary>
    ''' Blocked once posted, and blocked when ALTERAR_INDICADOR_PRESENCIAL_PADRAO is off.
    ''' </summary>
    Public Sub Trocar_Presencial() Implements ITela_Movimento.Trocar_Presencial
        If ((Controlador_Movimento.Linha.Efetivado_Estoque = True) Or (Controlador_Movimento.Linha.Efetivado_Financeiro = True)) Then
            Exibir_Dialogo("Atenção", "Esta " & Controlador_Movimento.Entrada_Saida_Minusculo & " já foi efetivada e não pode ser alterada.")
            Exit Sub
        End If

        If Not Controlador_Movimento.Configuracoes_Movimento.ALTERAR_INDICADOR_PRESENCIAL_PADRAO Then
            Exibir_Dialogo("Atenção", "Essa tela está configurada para não permitir alteração do indicador presencial.")
            Exit Sub
        End If

        _UC_Troca_Indicador_Presencial = New UC_Movimento_Troca_Presencial(Me)
        ' Here Zen holds the inner grid and Zen2 the root, the reverse of the other methods.
        ' Exibir_Tela is called with (Zen2, Zen), so the root-then-inner order is the same as
        ' elsewhere.
        Dim Zen As Grid = Tela_Em_Si
        Dim Zen2 As Grid = Tela_Raiz
        ' Focus returns to the current tab's focus object, or to the shortcut screen's presence
        ' control when that screen is open.
        Dim x As Control = Retorna_Objeto_Foco_Aba_Atual()

        If _Tela_Atalhos_Troca IsNot Nothing AndAlso Tela_Raiz.Children.Contains(_Tela_Atalhos_Troca) Then

            Zen = _Tela_Atalhos_Troca.Tela_Em_Si
            Zen2 = _Tela_Atalhos_Troca.Tela_Raiz
            x = _Tela_Atalhos_Troca.Trocar_Presencial
        End If
        _UC_Troca_Indicador_Presencial.Container = Zen2
        _UC_Troca_Indicador_Presencial.Container_Desabilitar = Zen
        _UC_Troca_Indicador_Presencial.Retorno_Foco = x

        Exibir_Tela(_UC_Troca_Indicador_Presencial, Zen2, Zen)
    End Sub

    ''' <summary>
    ''' Blocked once posted or when ALTERAR_TABELA_PADRAO is off. The validation dialog's control is
    ''' the shortcut screen's B_Voltar when that screen is open, otherwise B_Gravar.
    ''' </summary>
    Public Sub Trocar_Tabela() Implements ITela_Movimento.Trocar_Tabela

        If ((Controlador_Movimento.Linha.Efetivado_Estoque = True) Or (Controlador_Movimento.Linha.Efetivado_Financeiro = True)) Then
            Exibir_Dialogo("Atenção", "Esta " & Controlador_Movimento.Entrada_Saida_Minusculo & " já foi efetivada e não pode ser alterada.")
            Exit Sub
        End If

        If Not Controlador_Movimento.Configuracoes_Movimento.ALTERAR_TABELA_PADRAO Then
            Exibir_Dialogo("Atenção", "Essa tela está configurada para não permitir alteração da tabela de preços.")
            Exit Sub
        End If

        If Not Validar_Momento_Troca(MovementScreenBase.Tipo_Troca.Tabela, If(Tela_Atalho_Troca_Aberta, _Tela_Atalhos_Troca.B_Voltar, B_Gravar)) Then Exit Sub

        _UC_Troca_Tabela_Preco = New UC_Movimento_Troca_Tabela_Saida(Me)
        Dim Zen As Grid = Tela_Raiz
        Dim Zen2 As Grid = Tela_Em_Si

        ' Uses Tela_Atalho_Troca_Aberta in place of the explicit child check made by the other
        ' swaps.
        If Tela_Atalho_Troca_Aberta Then
            Zen = _Tela_Atalhos_Troca.Tela_Raiz
            Zen2 = _Tela_Atalhos_Troca.Tela_Em_Si
            _UC_Troca_Tabela_Preco.Container = Zen
            _UC_Troca_Tabela_Preco.Container_Desabilitar = Zen2
        End If
        Exibir_Tela(_UC_Troca_Tabela_Preco, Zen, Zen2)

        ' The log entry is written after the control is shown, whether or not a table is later
        ' chosen.
        Grava_Log_V2(S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.Tela_Troca_Tabela_De_Precos, "Abriu Tela Trocar Tabela de Preços")
    End Sub

    ''' <summary>
    ''' For an Integer, comparing with Nothing is comparing with 0. A 0 result only sets
    ''' Atualizar_Precos to True, while any other table order goes through
    ''' Confirmar_Troca_Tabela_Preco.
    ''' </summary>
    Private Sub UC_Troca_Tabela_Preco_Concluido(Ordem_Tabela As Integer) Handles _UC_Troca_Tabela_Preco.Concluiu_Troca
        If Ordem_Tabela = Nothing Then
            Controlador_Movimento.Atualizar_Precos = True
        Else
            Confirmar_Troca_Tabela_Preco(Ordem_Tabela)
        End If
    End Sub

    ''' <summary>
    ''' Only seller 1 is locked by an exclusive customer seller; seller 2 has no such check.
    ''' </summary>
    Public Sub Trocar_Vendedor1() Implements ITela_Movimento.Trocar_Vendedor1
        If Controlador_Movimento.Controlador_Cli_For.Linha.Vendedor_Exclusivo Then
            Exibir_Dialogo("Atenção", "Esse cliente exige esse vendedor.", B_Trocar_Vendedor1)
            Exit Sub
        End If
        Chamar_Troca_Vendedor(UC_Movimento_Troca_Vendedor.Tipo_Vendedor.Vendedor1)

    End Sub

    Public Sub Trocar_Vendedor2() Implements ITela_Movimento.Trocar_Vendedor2
        Chamar_Troca_Vendedor(UC_Movimento_Troca_Vendedor.Tipo_Vendedor.Vendedor2)
    End Sub

    ''' <summary>
    ''' Shared path for both seller swaps. Tipo_Vendedor is mapped to the matching Tipo_Troca for
    ''' validation. Dialogs hand over B_Trocar_Vendedor1 for seller 1 and B_Gravar for seller 2.
    ''' </summary>
    Public Sub Chamar_Troca_Vendedor(Tipo As UC_Movimento_Troca_Vendedor.Tipo_Vendedor)
        If ((Controlador_Movimento.Linha.Efetivado_Estoque = True) Or (Controlador_Movimento.Linha.Efetivado_Financeiro = True)) Then
            Exibir_Dialogo("Atenção", "Esta " & Controlador_Movimento.Entrada_Saida_Minusculo & " já foi efetivada e não pode ser alterada.",
                           If(Tipo = UC_Movimento_Troca_Vendedor.Tipo_Vendedor.Vendedor1, B_Trocar_Vendedor1, B_Gravar))
            Exit Sub
        End If


        If Not Validar_Momento_Troca(If(Tipo = UC_Movimento_Troca_Vendedor.Tipo_Vendedor.Vendedor1, MovementScreenBase.Tipo_Troca.Vendedor1, MovementScreenBase.Tipo_Troca.Vendedor2),
                                     If(Tipo = UC_Movimento_Troca_Vendedor.Tipo_Vendedor.Vendedor1, B_Trocar_Vendedor1, B_Gravar)) Then
            Exit Sub
        End If

        ' A new control is created on every call, replacing the one the Concluiu_Troca-style
        ' events were bound to.
        _UC_Troca_Vendedor = New UC_Movimento_Troca_Vendedor(Me, Tipo)

        Dim Zen As Grid = Tela_Raiz
        Dim Zen2 As Grid = Tela_Em_Si

        ' Same hosting choice as the other swaps: the shortcut screen's grids when it is a child
        ' of Tela_Raiz, otherwise this screen's.
        If _Tela_Atalhos_Troca IsNot Nothing AndAlso Tela_Raiz.Children.Contains(_Tela_Atalhos_Troca) Then
            Zen = _Tela_Atalhos_Troca.Tela_Raiz
            Zen2 = _Tela_Atalhos_Troca.Tela_Em_Si
            _UC_Troca_Vendedor.Container = Zen
            _UC_Troca_Vendedor.Container_Desabilitar = Zen2
        End If
        Exibir_Tela(_UC_Troca_Vendedor, Zen, Zen2)
    End Sub


#End Region

#End Region

End Class
