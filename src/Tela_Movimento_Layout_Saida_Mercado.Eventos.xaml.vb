' Event handlers for the sale-exit movement screen. They react to the screen's buttons, list and
' text box, and to its child panels (the seller picker, the start panel and the receipt panel).
' Each handler passes the user's choice to Controlador_Movimento and then copies the result back
' into the edited item line or the delivery data. Side panels open with Exibir_Tela and close with
' Ocultar_Tela, which takes the next step as a callback, so saving and the client lookup start
' only after a panel is hidden. _Iniciado_Receber ties a started receipt to its cancel handler,
' and closing the screen must pass the permission check and the confirmation before the checkout
' is told.
Option Strict Off
Imports System.ComponentModel
Imports System.Data.Entity
Imports System.Data.SqlClient
Imports System.Linq
Imports System.Windows
Imports System.Windows.Input

Imports JaltaRio_Funcoes
Imports JaltaRioControls

Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

Partial Public Class Tela_Movimento_Layout_Saida_Mercado
    Inherits JaltaRioTela_Acoplavel
    Implements INotifyPropertyChanged, ITela_Edicao_Local, ITela_Movimento, ITela_Pai_Menu_Fiscal, S9_Classes.ITEF_Envio_Nota

#Region "Atributos e Propriedades"

#End Region

#Region "Controlador do Módulo Troca_Vendedor"

    ''' <summary>
    ''' Trata o evento de troca do Vendedor
    ''' </summary>
    Private Sub _UC_Troca_Vendedor_Concluiu_Troca1(Vendedor As Funcionarios, Tipo As UC_Movimento_Troca_Vendedor.Tipo_Vendedor) Handles _UC_Troca_Vendedor.Concluiu_Troca
        ' A null seller means the picker closed without a choice, so nothing changes and no
        ' warning is shown.
        If (Vendedor Is Nothing) Then
            Return
        End If

        Dim msg As String = ""

        Select Case Tipo
            Case UC_Movimento_Troca_Vendedor.Tipo_Vendedor.Vendedor1

                ' Takes the stored seller-1 order of every non-deleted item and groups equal
                ' values. More than one group means the items have different sellers: orders
                ' {5,5,7} give 2 groups, so the user is warned that saving will overwrite them
                ' all. With zero or one distinct value msg stays empty.
                If (From it As Movimento_Item In Controlador_Movimento.Controlador_Itens.Lista_Sem_Excluidos Select it.Linha_Banco_Dados.Ordem_Detalhe_Vendedor1).GroupBy(Function(a) a).Count > 1 Then
                    msg = String.Format("Ao gravar esta {0} todos os produtos e serviçõs terão o Vendedor 1 trocado para {1} - {2}.",
                                        Controlador_Movimento.Entrada_Saida_Minusculo,
                                        Vendedor.Codigo,
                                        Vendedor.Apelido)
                End If

                ' The change goes through the controller first, because the detail fields below
                ' are filled from Controlador_Vendedor_1.Linha after Troca_Vendedor1 has run.
                Controlador_Movimento.Troca_Vendedor1(Vendedor.Ordem)
                ' The current item line's seller-1 detail is refreshed only when that line holds a
                ' code. Desabilita_Buscas is set before the key, description and save value are
                ' written.
                If Not Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Codigo = "" Then
                    Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor1.Desabilita_Buscas = True
                    Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor1.Valor_Chave = Controlador_Movimento.Controlador_Vendedor_1.Linha.Codigo
                    Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor1.Valor_Detalhe = Controlador_Movimento.Controlador_Vendedor_1.Linha.Nome
                    Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor1.Valor_Salvar = Controlador_Movimento.Controlador_Vendedor_1.Linha.Ordem
                End If
            ' Same steps as seller 1, using the seller-2 fields and Controlador_Vendedor_2.
            Case UC_Movimento_Troca_Vendedor.Tipo_Vendedor.Vendedor2

                If (From it As Movimento_Item In Controlador_Movimento.Controlador_Itens.Lista_Sem_Excluidos Select it.Linha_Banco_Dados.Ordem_Detalhe_Vendedor2).GroupBy(Function(a) a).Count > 1 Then
                    msg = String.Format("Ao gravar esta {0} todos os produtos e serviçõs terão o Vendedor 2 trocado para {1} - {2}.",
                                        Controlador_Movimento.Entrada_Saida_Minusculo,
                                        Vendedor.Codigo,
                                        Vendedor.Apelido)
                End If

                Controlador_Movimento.Troca_Vendedor2(Vendedor.Ordem)

                If Not Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Codigo = "" Then
                    Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor2.Desabilita_Buscas = True
                    Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor2.Valor_Chave = Vendedor.Ordem
                    Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor2.Valor_Chave = Controlador_Movimento.Controlador_Vendedor_2.Linha.Codigo
                    Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor2.Valor_Detalhe = Controlador_Movimento.Controlador_Vendedor_2.Linha.Nome
                    Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor2.Valor_Salvar = Controlador_Movimento.Controlador_Vendedor_2.Linha.Ordem
                End If
            ' Any other type, including the Operador request from B_Trocar_Operador, changes the
            ' operator only: no item fields are touched and no warning is built.
            Case Else

                Controlador_Movimento.Troca_Operador(Vendedor.Ordem)

        End Select

        ' The warning appears after the change has already been applied, so it informs and does
        ' not ask. Busca_ProdServ is passed as the control to focus afterwards.
        If Not String.IsNullOrEmpty(msg) Then

            Dialogo.Exibir(Tela_Raiz,
                           Tela_Em_Si,
                           "Atenção",
                           msg,
                           Nothing,
                           Nothing,
                           False,
                           "",
                           Tamanhos_Dialogo_Modal.Medio,
                           Nothing,
                           _UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ,
                           Nothing,
                           "",
                           TextAlignment.Center,
                           False,
                           True,
                           False)

        End If

    End Sub

    ''' <summary>
    ''' Alterar Operador Click
    ''' </summary>
    Private Sub B_Trocar_Operador_Click(sender As Object, e As RoutedEventArgs) Handles B_Trocar_Operador.Click
        ' The operator can be changed only when Habilita_Corporate is on; otherwise the standard
        ' corporate message is shown and no picker opens.
        If Ambiente.Seguranca.Habilita_Corporate Then

            ' The database connection is checked before the picker is opened.
            Verifica_Conexao_Base_Dados()

            Chamar_Troca_Vendedor(UC_Movimento_Troca_Vendedor.Tipo_Vendedor.Operador)

        Else

            Exibir_Dialogo("Atenção",
                           Ambiente.Sistema.Mensagem_Padrao_Para_Corporate,
                           Retorna_Objeto_Foco_Aba_Atual,
                           False,
                           Nothing)

        End If
    End Sub

#End Region

#Region "Controlador do Módulo Alterar Preço Unitário"

    Private Sub B_Alterar_Preco_Unitario_MouseUp() Handles B_Alterar_Preco_Unitario.MouseUp
        ' A movement that was never saved (Linha_Nova) cannot have its unit price changed. For
        ' saved ones the permission is checked, and without it the click does nothing.
        If Me.Controlador_Movimento.Linha_Nova Then
            Exibir_Dialogo("Atenção", "Esta saída ainda não foi gravada.", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
        ElseIf Controlador_Movimento_Tela_Saida.Permissoes_Movimento.VENDAS_PODE_LIBERAR_ALTERAR_PRECO_UNIT() Then
            ' The price screen returns focus to the quantity field and uses the current item's
            ' fractional-price decimal places.
            Dim Tela_Altera_Preco As New ProductServicePriceIncreaseScreen With {
                .Objeto_Foco = _UC_Movimento_Prod_Serv_Cabecalho.Qtde,
                .Casas_Decimais = Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Preco_Fracionado_Casas_Decimais
                }

            ' The new price comes back through the Fechou_Altera_Preco event, handled by
            ' SetUnitPrice.
            AddHandler Tela_Altera_Preco.Fechou_Altera_Preco, AddressOf SetUnitPrice

            Exibir_Tela(Tela_Altera_Preco, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

        End If
    End Sub

#End Region

#Region "ListBox_Produtos_Comprados"

    Private Sub ListBox_Produtos_Comprados_MouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles ListBox_Produtos_Comprados.MouseDoubleClick
        ' Double-clicks that do not land on a list item are ignored.
        If Not Funcoes.Verifica_Se_Clicou_ListBoxItem(e) Then
            Exit Sub
        End If

        Dim mov_itemsaida = DirectCast(Me.ListBox_Produtos_Comprados.SelectedItem, Movimento_Item_Saida)

        If (mov_itemsaida IsNot Nothing) Then
            ' Only products with serials or with lots open a detail panel. The stored Tipo is
            ' compared with the code read from each enumerator, and other types do nothing.
            Select Case mov_itemsaida.Linha_Banco_Dados.Tipo
                Case JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Produto_Com_Serie)
                    _UC_Movimento_Prod_Serv_Cabecalho.Mostrar_Series(mov_itemsaida, True, _UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ)
                Case JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Produto_Com_Lote)
                    _UC_Movimento_Prod_Serv_Cabecalho.Mostrar_Lotes(mov_itemsaida, True, _UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ)
            End Select
        End If
    End Sub

#End Region

#Region "_Controlador_Movimento"

    ''' <summary>
    ''' Runs after a customer or supplier is found. Freight defaults are copied only when
    ''' FRETE_PAGO_POR is configured as Sem_Opcao.
    ''' </summary>
    Private Sub _Controlador_Movimento_Concluiu_Acha1_Cli_For() Handles _Controlador_Movimento.Concluiu_Acha1_Cli_For

        If Me.Controlador_Movimento.Configuracoes_Movimento.FRETE_PAGO_POR = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Movimento.Configuracao.Saida.Opcoes_Frete_Pago_Por.Sem_Opcao) Then

            ' A blank freight setting on the customer is stored as "N".
            If String.IsNullOrWhiteSpace(Me.Controlador_Movimento.Controlador_Cli_For.Linha.Frete) Then
                Me.Controlador_Movimento.Controlador_Cli_For.Linha.Frete = "N"
            End If

            ' The customer's carrier goes to both the delivery line and the carrier detail's save
            ' value, so the two stay in step.
            Me.Controlador_Movimento.Controlador_Movimento_Entrega.Linha.Ordem_Frete = Me.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Transportadora

            Me.Controlador_Movimento.Controlador_Movimento_Entrega.Detalhe_Transportadora.Valor_Salvar = Me.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Transportadora

            ' "N" becomes an empty Pago_Por and any other code is copied as is. A blank Frete
            ' therefore ends up as "N" on the customer and "" on the delivery.
            Me.Controlador_Movimento.Controlador_Movimento_Entrega.Linha.Pago_Por = If(Me.Controlador_Movimento.Controlador_Cli_For.Linha.Frete = "N", "", Me.Controlador_Movimento.Controlador_Cli_For.Linha.Frete)

            ' A blank address type defaults to Principal before Atualiza_Endereco, so the address
            ' refresh always has a type to work with.
            If String.IsNullOrWhiteSpace(Me.Controlador_Movimento.Controlador_Movimento_Entrega.Linha.Tipo_Endereco) Then
                Me.Controlador_Movimento.Controlador_Movimento_Entrega.Linha.Tipo_Endereco = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Endereco_Entrega.Principal)
            End If

            Me.Controlador_Movimento.Controlador_Movimento_Entrega.Atualiza_Endereco()

        End If

        ' Sent whether or not the defaults were applied, so the paid-by combo re-reads its enabled
        ' state after every customer load.
        Me.Controlador_Movimento.Controlador_Movimento_Entrega.Envia_Propriedade_Alterada("Habilita_Combo_Pago_Por")

    End Sub

#End Region

#Region "_UC_Recebimento_Pagamento.Cancelou"

    Private Sub _UC_Recebimento_Pagamento_Cancelou() Handles _UC_Recebimento_Pagamento.Cancelou

        ' The failure balloon shows only when a receipt was actually started. Clearing the flag
        ' afterwards means a later cancel without a new start shows nothing.
        If _Iniciado_Receber Then
            Retornar_Balao_Recebimento_Conforme_Situacao().Exibir_Falha()
        End If

        _Iniciado_Receber = False

        ' Focus goes back to the Receber button when it is enabled and visible; otherwise it moves
        ' to the element after the product header.
        If Me.B_Receber.IsEnabled AndAlso
           Me.B_Receber.IsVisible Then

            Me.B_Receber.Focus()

        Else
            _UC_Movimento_Prod_Serv_Cabecalho.MoveFocus(New TraversalRequest(FocusNavigationDirection.[Next]))
        End If

    End Sub

#End Region

#Region "_UC_Recebimento_Pagamento_Confirmou"

    Private Sub _UC_Recebimento_Pagamento_Confirmou() Handles _UC_Recebimento_Pagamento.Confirmou
        ' The overridable hook runs first. Saving happens in ShowSavingAndSave, which Ocultar_Tela
        ' calls once the receipt panel has been hidden.
        Confirmou_Recebimento_Pagamento()
        Ocultar_Tela(_UC_Recebimento_Pagamento, 300, 0, True, AddressOf ShowSavingAndSave, False, Nothing)
    End Sub

    ''' <summary>The receipt was confirmed, before the sale is saved; the base screen does nothing more.</summary>
    Protected Overridable Sub Confirmou_Recebimento_Pagamento()
    End Sub

#End Region

#Region "Grid_Conteudo_Contas_Atrasadas"

    Private Sub Grid_Conteudo_Contas_Atrasadas_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles Grid_Conteudo_Contas_Atrasadas.MouseUp
        ' The overdue-accounts panel opens only when the configuration allows it; otherwise the
        ' click is ignored.
        If Not Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.PERMITIR_VER_CONTAS_EM_ATRASO Then
            Exit Sub
        End If

        Dim Tela As New DebitWarningPanel(Controlador_Movimento, Retorna_Objeto_Foco_Aba_Atual)
        Exibir_Tela(Tela, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

    End Sub

#End Region

#Region "Grid_Conteudo_Reservas"

    Private Sub Grid_Conteudo_Reservas_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles Grid_Conteudo_Reservas.MouseUp
        ' The reservations panel opens on any click, with no configuration or permission check.
        Dim Tela As New ScreenControl(Controlador_Movimento, Retorna_Objeto_Foco_Aba_Atual)
        Exibir_Tela(Tela, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Sub

#End Region

#Region "TextBox_Sequencia"

    Private Sub TextBox_Sequencia_LostFocus(sender As Object, e As RoutedEventArgs) Handles TextBox_Sequencia.LostFocus

        ' An emptied box is refilled with the current movement's sequence, so leaving it blank
        ' keeps the loaded movement.
        If String.IsNullOrEmpty(TextBox_Sequencia.Text) Then
            TextBox_Sequencia.Text = Controlador_Movimento.Linha.Sequencia
        End If

        ' An unchanged number does nothing, and any other number loads that sequence through
        ' Editar. With current sequence 15, typing 15 exits here, while typing 16 calls
        ' Editar("16", True, "16", False).
        If Not String.IsNullOrEmpty(TextBox_Sequencia.Text) AndAlso
           CInt(TextBox_Sequencia.Text) = Controlador_Movimento.Linha.Sequencia Then
            Exit Sub
        End If

        Editar(TextBox_Sequencia.Text, True, TextBox_Sequencia.Text, False)

    End Sub

    Private Sub TextBox_Sequencia_KeyDown(sender As Object, e As KeyEventArgs) Handles TextBox_Sequencia.KeyDown
        ' Enter moves focus onward, which raises LostFocus and so loads the typed sequence. Escape
        ' undoes the typing.
        If e.Key = System.Windows.Input.Key.Enter Then
            e.Handled = True

            TextBox_Sequencia.MoveFocus(New TraversalRequest(FocusNavigationDirection.[Next]))

        ElseIf (e.Key = Input.Key.Escape) Then
            e.Handled = True

            TextBox_Sequencia.Undo()

        End If
    End Sub

    Private Sub TextBox_Sequencia_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles TextBox_Sequencia.PreviewKeyDown
        ' Space is swallowed in the preview stage, so it never reaches the box.
        If e.Key = Key.Space Then
            e.Handled = True
        End If
    End Sub

    Private Sub TextBox_Sequencia_Preview_MouseDown(sender As Object, e As RoutedEventArgs) Handles TextBox_Sequencia.PreviewMouseDown
        ' Mouse presses are marked handled before the text box processes them.
        e.Handled = True
    End Sub

#End Region

#Region "Sair"

    ''' <summary>
    ''' An empty item list always allows closing. With items, a superuser skips the check, and
    ''' anyone else must pass Validar_Exige_Senha_Ao_Limpar.
    ''' </summary>
    Protected Function Permite_Fechar_Tela() As Boolean

        'Se tiver alguma coisa na aba de Itens conferimos se a tela pode ser fechada
        If Me.Controlador_Movimento.Controlador_Itens.Lista.Count <> 0 Then

            If Not Ambiente.Usuario_Atual.Instancia.Superusuario Then

                'VALIDA se exige senha ao limpar moviment
                If Not Validar_Exige_Senha_Ao_Limpar() Then
                    Return False
                End If
            End If
        End If

        Return True

    End Function

    Private Sub Cabecalho_Antes_Fechar(sender As Object, e As ControleTelaEventArgs) Handles Cabecalho.Antes_Fechar

        ' Because of AndAlso, the confirmation is asked only after the permission check passes;
        ' closing is cancelled if either one fails.
        e.Cancelar = Not (Permite_Fechar_Tela() AndAlso Confirma_Fechar_Tela())

        If Not e.Cancelar Then

            ' The checkout controller is told which movement order closed, but only when closing
            ' goes ahead and a checkout controller exists.
            If Me.Controlador_Movimento.Controlador_Checkout IsNot Nothing Then

                Me.Controlador_Movimento.Controlador_Checkout.Fechou_Movimento(Me.Controlador_Movimento.Linha.Ordem)

            End If

        End If

    End Sub

#End Region

#Region "Buscar"

    Private Sub B_Buscar_MouseUp()
        ' Focus moves to the button first; then permission and confirmation must both pass before
        ' the search dialog opens.
        B_Buscar.Focus()

        If Not Permite_Busca() Then

            Dialogo.Exibir(Tela_Raiz,
                           Tela_Em_Si,
                           "Atenção",
                           "Seu usuário não tem acesso a essa função.",
                           Nothing,
                           Nothing,
                           False,
                           "",
                           Tamanhos_Dialogo_Modal.Medio,
                           Nothing,
                           Nothing,
                           Nothing,
                           "",
                           TextAlignment.Center,
                           False,
                           True,
                           False)

            Exit Sub
        End If

        If Not Confirma_Fechar_Tela() Then
            Return
        End If

        'Mostra dialogo de busca
        Buscar_Movimento(Tela_Raiz, Tela_Em_Si, Retorna_Objeto_Foco_Aba_Atual, Me.Controlador_Movimento, False, True)

    End Sub

#End Region

#Region "_UC_Movimento_Inicio.Novo_Movimento"

    Private Sub Nova_Movimentacao(Ordem_Operacao As Integer, Ordem_Cli_For As Long,
                                  Ordem_Vendedor_1 As Integer, Codigo_Vendedor_1 As Integer, Nome_Vendedor_1 As String,
                                  Ordem_Tabela_Preco As Integer, Nome_Tabela_Preco As String,
                                  Ordem_Vendedor_2 As Integer, Codigo_Vendedor_2 As Integer, Nome_Vendedor_2 As String,
                                  Ordem_Comissionado As Integer, Codigo_Comissionado As Integer, Nome_Comissionado As String,
                                  Ordem_Caixa As Integer) Handles _UC_Movimento_Inicio.Novo_Movimento

        ' The price table and the initial seller are stored before the operation and customer are
        ' loaded.
        Me.Controlador_Movimento.Linha.Ordem_Tabela_Preco = Ordem_Tabela_Preco
        _Ordem_Vendedor_Inicial = Ordem_Vendedor_1

        ' The operation is reloaded only when it differs from the current one.
        If Me.Controlador_Movimento.Controlador_Operacoes.Linha.Ordem <> Ordem_Operacao Then
            Me.Controlador_Movimento.Controlador_Operacoes.Acha1(Function(O) O.Ordem = Ordem_Operacao)
        End If

        'Se o Layout estiver habilitado para Manual Fiscal, carrega a NF Manual Fiscal
        If Me.Controlador_Movimento.Controlador_Operacoes.Linha.NF_Manual_Fiscal Then
            Me.Controlador_Movimento.Linha.NF_Manual_Fiscal = Me.Controlador_Movimento.Controlador_Operacoes.Linha.NF_Manual_Fiscal

            'Se configuração diz para mostrar junto com o Cupom, carrega...
            If Me.Controlador_Movimento.Controlador_Operacoes.Linha.NF_Manual_Fiscal And Ambiente.Fiscal.Geral.Instancia.Mostra_NF_Manual_Junto_Cupom Then
                Me.Controlador_Movimento.Controlador_Documentos_Fiscais.Inicializa_Nota_Consumidor()
            End If

        End If

        ' The customer or supplier is started only when it differs from the one already on the
        ' movement.
        If Me.Controlador_Movimento.Linha.Ordem_Cli_For <> Ordem_Cli_For Then
            Me.Controlador_Movimento.Inicia_Cli_For(Ordem_Cli_For)
        End If

        Prepara_Tela(Ordem_Vendedor_1, Codigo_Vendedor_1, Nome_Vendedor_1,
                     Ordem_Tabela_Preco,
                     Ordem_Vendedor_2, Codigo_Vendedor_2, Nome_Vendedor_2,
                     Ordem_Comissionado, Codigo_Comissionado, Nome_Comissionado,
                     Ordem_Caixa)

        ' The receipt panel is created only once, using the cash register order from the first new
        ' movement.
        If _UC_Recebimento_Pagamento Is Nothing Then
            Instanciar_Tela_Recebimento(Ordem_Caixa)
        End If

        Prepara_Aba_Financeiro()

        ' The start panel is hidden with RequestClientDataThenFocusSearch as its callback. The
        ' city/state message check is called as soon as Ocultar_Tela returns.
        Ocultar_Tela(_UC_Movimento_Inicio, 300, 0, True, AddressOf RequestClientDataThenFocusSearch, False, Nothing)

        Verificar_Mensagem_Cidade_Estado_Cli_For()
    End Sub

#End Region

#Region "_UC_Movimento_Inicio.Pressionou_Sair"

    Private Sub _UC_Tela_Inicio_Pressionou_Sair() Handles _UC_Movimento_Inicio.Sair
        ' The start panel's exit closes the whole screen by calling Fechar(False).
        Fechar(False)
    End Sub

#End Region

End Class
