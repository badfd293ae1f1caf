Imports S9_Ambiente.Enumerador
Imports S9_Ambiente
Imports S9_Classes
Imports S9_Classe_Dados
Imports JaltaRio_Funcoes

''' <summary>
''' Routines the sale screens share although they have no common base: Tela_Movimento_Saida (a
''' MovementScreenBase) and Tela_Movimento_Layout_Saida_Mercado. Each takes the screen's parts it needs.
''' </summary>
Public Module Modulo_Movimento_Saida

    ''' <summary>
    ''' Builds the discount panel with separate product and service caps, each starting at 100 and
    ''' only ever lowered. A strict "&lt;" keeps the earlier source as the reported origin on ties.
    ''' </summary>
    Public Function Instanciar_Tela_Descontos(Tela_Pai As ITela_Movimento, Controlador_Movimento As Classe_Movimento) As UC_Movimento_Descontos_Acrescimos
        Dim _Usuario_Bloqueio_Desconto_Produto As String = ""
        Dim _Usuario_Bloqueio_Desconto_Servico As String = ""
        Dim _Usuario_Bloqueio_Desconto As String = ""

        Dim _Limite_Desconto As Decimal = 100
        Dim _Limite_Desconto_Serv As Decimal = 100
        Dim _Limite_Desconto_Final As Decimal = 100

        Dim _Limite_Desconto_Prod As Decimal = 100
        Dim _Limite_Desconto_Serv_2 As Decimal = 100

        Dim _Origem_Bloqueio = ""
        Dim _Origem_Bloqueio_Serv = ""

        ' Only items flagged Limita_Desconto take part. Service items lower the service cap and
        ' every other type lowers the product cap. The name of the item with the lowest maximum
        ' becomes the origin text.
        For Each _Item As Movimento_Item_Saida In Controlador_Movimento.Controlador_Itens.Lista_Sem_Excluidos

            If _Item.Linha_Banco_Dados.Limita_Desconto Then
                If _Item.Linha_Banco_Dados.Tipo = Ler_Codigo(Tipos_Prod_Serv.Servico) Then
                    If _Item.Linha_Banco_Dados.Desconto_Maximo < _Limite_Desconto_Serv_2 Then
                        _Limite_Desconto_Serv_2 = _Item.Linha_Banco_Dados.Desconto_Maximo
                        _Origem_Bloqueio_Serv = "Serviço '" & _Item.Linha_Banco_Dados.Nome & "'"
                    End If
                Else
                    If _Item.Linha_Banco_Dados.Desconto_Maximo < _Limite_Desconto_Prod Then
                        _Limite_Desconto_Prod = _Item.Linha_Banco_Dados.Desconto_Maximo
                        _Origem_Bloqueio = "Produto '" & _Item.Linha_Banco_Dados.Nome & "'"
                    End If
                End If
            End If

        Next

        If _Limite_Desconto_Prod < _Limite_Desconto Then
            _Limite_Desconto = _Limite_Desconto_Prod
            _Usuario_Bloqueio_Desconto_Produto = _Origem_Bloqueio
        End If

        If _Limite_Desconto_Serv_2 < _Limite_Desconto_Serv Then
            _Limite_Desconto_Serv = _Limite_Desconto_Serv_2
            _Usuario_Bloqueio_Desconto_Servico = _Origem_Bloqueio_Serv
        End If

        ' "O" applies the screen operator's limits and "V" the first seller's. Any other value
        ' skips both.
        If Controlador_Movimento.Configuracoes_Movimento.CONSIDERAR_LIMITE_DESCONTO = "O" Then
            If Usuario_Atual.Instancia.Desconto_Maximo < _Limite_Desconto Then
                _Limite_Desconto = Usuario_Atual.Instancia.Desconto_Maximo
                _Usuario_Bloqueio_Desconto_Produto = "Cadastro de Funcionários (Operador da Tela)"
            End If

            If Usuario_Atual.Instancia.Desconto_Maximo_Serv < _Limite_Desconto_Serv Then
                _Limite_Desconto_Serv = Usuario_Atual.Instancia.Desconto_Maximo_Serv
                _Usuario_Bloqueio_Desconto_Servico = "Cadastro de Funcionários (Operador da Tela)"
            End If
        ElseIf Controlador_Movimento.Configuracoes_Movimento.CONSIDERAR_LIMITE_DESCONTO = "V" Then
            If Controlador_Movimento.Controlador_Vendedor_1.Linha.Desconto_Maximo < _Limite_Desconto Then
                _Limite_Desconto = Controlador_Movimento.Controlador_Vendedor_1.Linha.Desconto_Maximo
                _Usuario_Bloqueio_Desconto_Produto = "Cadastro de Funcionários (Vendedor)"
            End If

            If Controlador_Movimento.Controlador_Vendedor_1.Linha.Desconto_Maximo_Serv < _Limite_Desconto_Serv Then
                _Limite_Desconto_Serv = Controlador_Movimento.Controlador_Vendedor_1.Linha.Desconto_Maximo_Serv
                _Usuario_Bloqueio_Desconto_Servico = "Cadastro de Funcionários (Vendedor)"
            End If
        End If

        ' The price table is consulted only when the sale has one (order not 0) and Acha1 finds
        ' it.
        If Controlador_Movimento.Linha.Ordem_Tabela_Preco <> 0 Then
            Dim _Classe_Tabela_Preco As New S9_Classes.Classe_Tabelas_Preco
            If _Classe_Tabela_Preco.Acha1(Controlador_Movimento.Linha.Ordem_Tabela_Preco) Then
                If _Classe_Tabela_Preco.Linha.Desconto_Maximo < _Limite_Desconto Then
                    _Limite_Desconto = _Classe_Tabela_Preco.Linha.Desconto_Maximo
                    _Usuario_Bloqueio_Desconto_Produto = "Configuração da Tabela de Preços"
                End If

                If _Classe_Tabela_Preco.Linha.Desconto_Maximo_Serv < _Limite_Desconto_Serv Then
                    _Limite_Desconto_Serv = _Classe_Tabela_Preco.Linha.Desconto_Maximo_Serv
                    _Usuario_Bloqueio_Desconto_Servico = "Configuração da Tabela de Preços"
                End If
            End If
        End If

        ' The overall cap is the smaller of the two, and on a tie the service origin is reported.
        ' Example: a product item allows 20, the operator 15, the table 10, and services keep 100.
        ' The product cap becomes 10 with the table as origin, and the final cap is also 10.
        If _Limite_Desconto < _Limite_Desconto_Serv Then
            _Limite_Desconto_Final = _Limite_Desconto
            _Usuario_Bloqueio_Desconto = _Usuario_Bloqueio_Desconto_Produto
        Else
            _Limite_Desconto_Final = _Limite_Desconto_Serv
            _Usuario_Bloqueio_Desconto = _Usuario_Bloqueio_Desconto_Servico
        End If

        Return New UC_Movimento_Descontos_Acrescimos(Tela_Pai,
                                                     UC_Movimento_Descontos_Acrescimos.Tipo_Tela.Desconto,
                                                     Controlador_Movimento.Linha,
                                                     _Limite_Desconto,
                                                     _Limite_Desconto_Serv,
                                                     _Limite_Desconto_Final,
                                                     _Usuario_Bloqueio_Desconto_Produto,
                                                     _Usuario_Bloqueio_Desconto_Servico,
                                                     _Usuario_Bloqueio_Desconto)
    End Function

    ''' <summary>
    ''' Shows the fiscal observations of the movement in a borderless modal window over the screen,
    ''' which is the panel's data context; closing the panel closes the window.
    ''' </summary>
    Public Sub Exibir_Tela_Observacoes(Tela As Object, Controlador_Movimento As Classe_Movimento)
        Dim _Window As Window
        Dim _Tela As New UC_Movimento_Obs_Fiscais(Controlador_Movimento)

        _Tela.DataContext = Tela
        _Window = New Window With {
            .Content = _Tela,
            .AllowsTransparency = True,
            .WindowStyle = WindowStyle.None,
            .Background = Brushes.Transparent,
            .WindowStartupLocation = WindowStartupLocation.CenterScreen}

        AddHandler _Tela.Fechou_Tela, Sub()
                                          _Window.Close()
                                      End Sub

        _Window.ShowDialog()
    End Sub

    ''' <summary>
    ''' Exits without touching the permissions when the control does not exist yet or no customer is
    ''' chosen (Ordem 0), so earlier values stay in place.
    ''' </summary>
    Public Sub Validar_Configuracoes_Financeiro_Cli_For(Tela_Recebimento As ReceiptPaymentScreen, Controlador_Movimento As Classe_Movimento)
        If Tela_Recebimento Is Nothing Then Exit Sub
        If Controlador_Movimento.Controlador_Cli_For.Linha.Ordem = 0 Then Exit Sub

        Tela_Recebimento.Controlador.Controlador_Cartoes.Permissoes_Cli_For.Compra_Cartao_Convenio = Controlador_Movimento.Controlador_Cli_For.Linha.Compra_Cartao_Convenio
        Tela_Recebimento.Controlador.Controlador_Cartoes.Permissoes_Cli_For.Compra_Cartao_Credito = Controlador_Movimento.Controlador_Cli_For.Linha.Compra_Cartao_Credito
        Tela_Recebimento.Controlador.Controlador_Cartoes.Permissoes_Cli_For.Compra_Cartao_Debito = Controlador_Movimento.Controlador_Cli_For.Linha.Compra_Cartao_Debito
        Tela_Recebimento.Controlador.Controlador_Cheques.Permissoes_Cli_For.Compra_Cheque = Controlador_Movimento.Controlador_Cli_For.Linha.Compra_Cheque
        Tela_Recebimento.Controlador.Controlador_Cheques.Permissoes_Cli_For.Compra_Cheque_Pre = Controlador_Movimento.Controlador_Cli_For.Linha.Compra_Cheque_Pre
        Tela_Recebimento.Controlador.Controlador_Parcelamento.Permissoes_Cli_For.Compra_Parcelado_Boleto = Controlador_Movimento.Controlador_Cli_For.Linha.Compra_Parcelado_Boleto
        Tela_Recebimento.Controlador.Controlador_Parcelamento.Permissoes_Cli_For.Compra_Parcelado_Carne = Controlador_Movimento.Controlador_Cli_For.Linha.Compra_Parcelado_Carne
        Tela_Recebimento.Controlador.Controlador_Parcelamento.Permissoes_Cli_For.Compra_Parcelado_Carteira = Controlador_Movimento.Controlador_Cli_For.Linha.Compra_Parcelado_Carteira
        ' The overdue account flag is always cleared here, whatever the customer's payment
        ' permissions.
        Tela_Recebimento.Controlador.Cliente_Com_Conta_Em_Atraso = False
    End Sub

    ''' <summary>
    ''' Price table validation is switched off first, so it stays off when there are no items or no
    ''' matching tables.
    ''' </summary>
    Public Sub Validar_Configuracoes_Financeiro_Tabela_Preco(Tela_Recebimento As ReceiptPaymentScreen, Controlador_Movimento As Classe_Movimento)
        If Tela_Recebimento Is Nothing Then Exit Sub

        Tela_Recebimento.Controlador.Controlador_Cartoes.Permissoes_Tabela_Preco.Validar = False
        Tela_Recebimento.Controlador.Controlador_Cheques.Permissoes_Tabela_Preco.Validar = False
        Tela_Recebimento.Controlador.Controlador_Parcelamento.Permissoes_Tabela_Preco.Validar = False


        If Controlador_Movimento.Controlador_Itens.Lista_Sem_Excluidos.Count > 0 Then
            ' Each item is read as Movimento_Item_Saida; the distinct price table codes of the
            ' non-deleted items limit the query below.
            Dim Tabelas_Preco_Cli_For = (From x As Movimento_Item In Controlador_Movimento.Controlador_Itens.Lista_Sem_Excluidos
                                             Let Item As Movimento_Item_Saida = x
                                             Select Item.Ordem_Preco).Distinct

            If Tabelas_Preco_Cli_For.Any = False Then Exit Sub

            Dim Lista As Tabelas_Preco() = Nothing
            ' The tables are loaded into an array before the context is disposed, so the
            ' permission transfer below does not touch the connection.
            Using Db = S9DbContext.Conectar_S9_Real()
                Dim Consulta = From x As Tabelas_Preco In Db.[Set](Of Tabelas_Preco)()
                               Let X_Tabela = x
                               Where Tabelas_Preco_Cli_For.Contains(X_Tabela.Ordem)
                               Select X_Tabela

                Lista = Consulta.ToArray
            End Using

            If Lista.Any = False Then Exit Sub

            Tela_Recebimento.Controlador.Controlador_Cartoes.Permissoes_Tabela_Preco.Transfere_Configuracoes_Tabela_Preco(Lista)
            Tela_Recebimento.Controlador.Controlador_Cheques.Permissoes_Tabela_Preco.Transfere_Configuracoes_Tabela_Preco(Lista)
            Tela_Recebimento.Controlador.Controlador_Parcelamento.Permissoes_Tabela_Preco.Transfere_Configuracoes_Tabela_Preco(Lista)
        End If

    End Sub

    ''' <summary>
    ''' Shows the stock and financial effect tabs of the movement on the screen's panels. A screen
    ''' without the service-only panels passes none, and then shows the stock panels for services too.
    ''' </summary>
    Public Sub Mostra_Oculta_Efetivacao(Tela As FrameworkElement, Controlador_Movimento As Classe_Movimento,
                                        Conteudo_Estoque_Efetivado As FrameworkElement, Conteudo_Estoque_Nao_Efetivado As FrameworkElement, Conteudo_Estoque_Desefetivado As FrameworkElement,
                                        Conteudo_Financ_Efetivado As FrameworkElement, Conteudo_Financ_Nao_Efetivado As FrameworkElement, Conteudo_Financ_Desefetivado As FrameworkElement,
                                        Optional Conteudo_Somente_Servico_Efetivado As FrameworkElement = Nothing, Optional Conteudo_Somente_Servico_Desefetivado As FrameworkElement = Nothing)
        ' Stock panels are chosen by the first matching rule: a technical-parts operation follows
        ' its VEF status, then a defined expedition status, then a delivery-confirmed outgoing
        ' delivery with no transport order, and only otherwise the plain posted or reversed flags.
        If Controlador_Movimento.Linha.Tipo_Operacao = Ler_Codigo(Enumerador.Operacao_Saida.Peça_Técnica) Then
            Select Case Controlador_Movimento.Linha.Situacao_VEF
                Case Ler_Codigo(Enumerador.Movimento.Situacao_VEF.Aberto)
                    Animar_Aba(Tela, "Exibir_Aba_VEF_Aberto", Conteudo_Estoque_Efetivado)
                Case Ler_Codigo(Enumerador.Movimento.Situacao_VEF.Concluido)
                    Animar_Aba(Tela, "Exibir_Aba_VEF_Concluido", Conteudo_Estoque_Efetivado)
                Case Ler_Codigo(Enumerador.Movimento.Situacao_VEF.Cancelado)
                    Animar_Aba(Tela, "Exibir_Aba_VEF_Cancelado", Conteudo_Estoque_Efetivado)
            End Select
            ' A movement counts as reversed only when both the posted and the reversed stock flags
            ' are set. A reversed flag on an unposted movement is treated as not reversed.
            If Controlador_Movimento.Linha.Desefetivado_Estoque = True AndAlso
                Controlador_Movimento.Linha.Efetivado_Estoque = True Then
                Animar_Aba(Tela, "Exibir_Aba_Desefetivacao", Conteudo_Estoque_Desefetivado)
                Animar_Aba(Tela, "Ocultar_Aba_Efetivacao", Conteudo_Estoque_Nao_Efetivado)
                Animar_Aba(Tela, "Ocultar_Aba_Efetivacao", Conteudo_Estoque_Efetivado)
            End If
        ElseIf Controlador_Movimento.Linha.Situacao_Expedicao <> Ler_Codigo(Enumerador.Movimento.Situacao_Expedicao.Nao_Definido) Then


            Select Case Controlador_Movimento.Linha.Situacao_Expedicao
                'Estoque
                Case Ler_Codigo(Enumerador.Movimento.Situacao_Expedicao.ALiberar)
                    Animar_Aba(Tela, "Exibir_Aba_Expedicao_Aberto", Conteudo_Estoque_Efetivado)
                Case Ler_Codigo(Enumerador.Movimento.Situacao_Expedicao.Liberado)
                    Animar_Aba(Tela, "Exibir_Aba_Expedicao_Conferido", Conteudo_Estoque_Efetivado)
            End Select

            If Controlador_Movimento.Linha.Desefetivado_Estoque = True AndAlso
                Controlador_Movimento.Linha.Efetivado_Estoque = True Then
                Animar_Aba(Tela, "Exibir_Aba_Desefetivacao", Conteudo_Estoque_Desefetivado)
                Animar_Aba(Tela, "Ocultar_Aba_Efetivacao", Conteudo_Estoque_Nao_Efetivado)
                Animar_Aba(Tela, "Ocultar_Aba_Efetivacao", Conteudo_Estoque_Efetivado)
            End If

        ElseIf Controlador_Movimento.Entrada_Saida_Enum = Enumerador.Movimento.Tipo_Movimento.Saida AndAlso
            Controlador_Movimento.Controlador_Movimento_Entrega.Linha.Situacao <> "" AndAlso
            Controlador_Movimento.Controlador_Operacoes.Linha.Momento_Efetiva_Estoque = Ler_Codigo(Enumerador.Operacao_Momento_Efetiva_Estoque.Confirmado_Entrega) AndAlso
            Controlador_Movimento.Controlador_Movimento_Entrega.Linha.Ordem_Transporte = 0 Then

            Select Case Controlador_Movimento.Controlador_Movimento_Entrega.Linha.Situacao

                Case Ler_Codigo(Enumerador.Situacao_Entrega.Aberto)
                    Animar_Aba(Tela, "Exibir_Aba_Expedicao_Aberto", Conteudo_Estoque_Efetivado)
                ' Changed and completed deliveries both show the completed expedition panel.
                Case Ler_Codigo(Enumerador.Situacao_Entrega.Alterado), Ler_Codigo(Enumerador.Situacao_Entrega.Concluido)
                    Animar_Aba(Tela, "Exibir_Aba_Expedicao_Conferido", Conteudo_Estoque_Efetivado)
            End Select

            If Controlador_Movimento.Linha.Desefetivado_Estoque = True AndAlso
            Controlador_Movimento.Linha.Efetivado_Estoque = True Then
                Animar_Aba(Tela, "Exibir_Aba_Desefetivacao", Conteudo_Estoque_Desefetivado)
                Animar_Aba(Tela, "Ocultar_Aba_Efetivacao", Conteudo_Estoque_Nao_Efetivado)
                Animar_Aba(Tela, "Ocultar_Aba_Efetivacao", Conteudo_Estoque_Efetivado)
            End If

        Else
            If Controlador_Movimento.Linha.Efetivado_Estoque = True AndAlso
                Controlador_Movimento.Linha.Desefetivado_Estoque = False Then


                ' Services-only needs at least one service, and every non-deleted item must be a
                ' service. For example, 3 services out of 3 items gives the services panel, and 3
                ' out of 4 gives the stock panel. An empty item list always gets the stock panel.
                If Conteudo_Somente_Servico_Efetivado IsNot Nothing AndAlso Controlador_Movimento.Controlador_Itens.Lista_Servicos_Sem_Excluidos.Count > 0 AndAlso
                    Controlador_Movimento.Controlador_Itens.Lista_Servicos_Sem_Excluidos.Count = Controlador_Movimento.Controlador_Itens.Lista_Sem_Excluidos.Count Then

                    Animar_Aba(Tela, "Exibir_Aba_Efetivacao", Conteudo_Somente_Servico_Efetivado)
                    Animar_Aba(Tela, "Ocultar_Aba_Efetivacao", Conteudo_Estoque_Efetivado)
                Else

                    Animar_Aba(Tela, "Exibir_Aba_Efetivacao", Conteudo_Estoque_Efetivado)
                    Animar_Aba(Tela, "Ocultar_Aba_Efetivacao", Conteudo_Somente_Servico_Efetivado)

                End If
                Animar_Aba(Tela, "Ocultar_Aba_Efetivacao", Conteudo_Estoque_Nao_Efetivado)
                Animar_Aba(Tela, "Ocultar_Aba_Efetivacao", Conteudo_Estoque_Desefetivado)
            ElseIf (Controlador_Movimento.Linha.Desefetivado_Estoque = True AndAlso
                Controlador_Movimento.Linha.Efetivado_Estoque = True) Then


                If Conteudo_Somente_Servico_Efetivado IsNot Nothing AndAlso Controlador_Movimento.Controlador_Itens.Lista_Servicos_Sem_Excluidos.Count > 0 AndAlso
                    Controlador_Movimento.Controlador_Itens.Lista_Servicos_Sem_Excluidos.Count = Controlador_Movimento.Controlador_Itens.Lista_Sem_Excluidos.Count Then

                    Animar_Aba(Tela, "Exibir_Aba_Desefetivacao", Conteudo_Somente_Servico_Desefetivado)
                    Animar_Aba(Tela, "Ocultar_Aba_Efetivacao", Conteudo_Estoque_Desefetivado)
                Else

                    Animar_Aba(Tela, "Exibir_Aba_Desefetivacao", Conteudo_Estoque_Desefetivado)
                    Animar_Aba(Tela, "Ocultar_Aba_Efetivacao", Conteudo_Somente_Servico_Desefetivado)

                End If

                Animar_Aba(Tela, "Ocultar_Aba_Efetivacao", Conteudo_Estoque_Nao_Efetivado)
                Animar_Aba(Tela, "Ocultar_Aba_Efetivacao", Conteudo_Estoque_Efetivado)

            Else
                Animar_Aba(Tela, "Ocultar_Aba_Efetivacao", Conteudo_Estoque_Nao_Efetivado)
                Animar_Aba(Tela, "Ocultar_Aba_Efetivacao", Conteudo_Estoque_Desefetivado)
                Animar_Aba(Tela, "Ocultar_Aba_Efetivacao", Conteudo_Estoque_Efetivado)
            End If
        End If


        ' The payment panels are decided separately from the stock panels, with the same rule:
        ' reversed means both flags are set.
        If Controlador_Movimento.Linha.Efetivado_Financeiro = True AndAlso
            Controlador_Movimento.Linha.Desefetivado_Financeiro = False Then
            Animar_Aba(Tela, "Exibir_Aba_Efetivacao", Conteudo_Financ_Efetivado)
            Animar_Aba(Tela, "Ocultar_Aba_Efetivacao", Conteudo_Financ_Nao_Efetivado)
            Animar_Aba(Tela, "Ocultar_Aba_Efetivacao", Conteudo_Financ_Desefetivado)
        ElseIf Controlador_Movimento.Linha.Desefetivado_Financeiro = True AndAlso
            Controlador_Movimento.Linha.Efetivado_Financeiro = True Then
            Animar_Aba(Tela, "Exibir_Aba_Desefetivacao", Conteudo_Financ_Desefetivado)
            Animar_Aba(Tela, "Ocultar_Aba_Efetivacao", Conteudo_Financ_Nao_Efetivado)
            Animar_Aba(Tela, "Ocultar_Aba_Efetivacao", Conteudo_Financ_Efetivado)
        Else
            Animar_Aba(Tela, "Ocultar_Aba_Efetivacao", Conteudo_Financ_Nao_Efetivado)
            Animar_Aba(Tela, "Ocultar_Aba_Efetivacao", Conteudo_Financ_Desefetivado)
            Animar_Aba(Tela, "Ocultar_Aba_Efetivacao", Conteudo_Financ_Efetivado)
        End If
    End Sub

    ''' <summary>
    ''' Runs the screen's storyboard of that key on the tab; a missing tab is left alone.
    ''' </summary>
    Private Sub Animar_Aba(Tela As FrameworkElement, Chave As String, Alvo As FrameworkElement)
        If Alvo Is Nothing Then Exit Sub
        Dim storyBoard As Animation.Storyboard = Tela.FindResource(Chave)
        For Each Timeline As Animation.Timeline In storyBoard.Children
            Animation.Storyboard.SetTarget(Timeline, Alvo)
        Next
        storyBoard.Begin()
    End Sub

    ''' <summary>
    ''' Prints the invoices (duplicatas) of the sale: its receivables, made by the settlements of the
    ''' movement, one per page with the branch in the header, as the loose receipt's installments print
    ''' them (the billing address when the customer has one). Nothing to print is told.
    ''' </summary>
    Public Sub Emitir_Faturas(Tela As Object, Controlador_Movimento As Classe_Movimento)
        Dim Ordem_Movimento As Integer = Controlador_Movimento.Linha.Ordem
        Dim Receber As String = CStr(Ler_Codigo(Financeiro.Pagar_Receber.Receber))
        Dim Contas As List(Of View_Financeiro_Contas_Busca)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Ordens = (From F In Contexto.Set(Of Financeiro_Formas_Recebimento_Pagamento_v2)()
                          Join C In Contexto.Set(Of Financeiro_Contas)() On C.Ordem_Formas_Recebimento_Pagamento_Origem Equals F.Ordem
                          Where F.Ordem_Movimento = Ordem_Movimento AndAlso C.Pagar_Receber = Receber
                          Select C.Ordem).ToList()
            Contas = (From C In Contexto.Set(Of View_Financeiro_Contas_Busca)() Where Ordens.Contains(C.Ordem) Order By C.Data_Vencimento Select C).ToList()
        End Using
        If Contas.Count = 0 Then
            Tela.Exibir_Dialogo("Atenção", "Esta " & Controlador_Movimento.Entrada_Saida_Minusculo & " não tem contas a receber para emitir faturas.", Tela.Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
            Exit Sub
        End If

        Dim Filial = Ambiente.Filial_Atual.Instancia
        Dim Rel As New Relatorio_Emissao_Duplicata
        Rel.empresa.Text = Ambiente.Sistema.Nome_Empresa
        Rel.Endereco_Filial.Text = Filial.Endereco & ", " & Filial.Numero
        Rel.Cidade_Estado.Text = Filial.Cidade & "/" & Filial.UF
        Rel.Cnpj_Filial.Text = Filial.CNPJ
        Rel.Fone.Text = Filial.Telefone
        Rel.Inscricao.Text = Filial.IE
        Rel.data.Text = Date.Today
        If Not String.IsNullOrWhiteSpace(Contas(0).Cidade_Cli_For_Cob) Then
            Rel.Endereco_Cli_For.DataField = "Endereco_Cli_For_Cob"
            Rel.Municipio_Cli_For.DataField = "Cidade_Cli_For_Cob"
            Rel.UF_Cli_For.DataField = "UF_Cli_For_Cob"
            Rel.Cep_Cli_For.DataField = "Cep_Cli_For_Cob"
            Rel.Praca_Pagto.DataField = "Cidade_Cli_For_Cob"
        End If
        Relatorio.Aplica_Imagem(Rel.Imagem, Rel.Imagem.Location, Rel.Imagem.Size)
        Relatorio.Abrir(Contas, Rel, False, Nothing, Nothing, "Faturas", False)
    End Sub

    ''' <summary>
    ''' Before the receipt of a coupon sale is written, its coupon is paid and closed in the fiscal printer
    ''' (Fecha_Cupom_Fiscal, with the footer the settings give). False, with the reason shown, when the printer did not
    ''' close it: the sale is then not written.
    ''' </summary>
    Public Function Fechar_Cupom_Fiscal(Tela As Object, Controlador_Movimento As Classe_Movimento_Saida_Tela_Saida_Fiscal) As Boolean
        If Not Controlador_Movimento.Emite_Cupom_Fiscal OrElse Controlador_Movimento.Cupom_Fechado Then Return True
        Try
            If Controlador_Movimento.Fecha_Cupom_Fiscal(Controlador_Movimento.Mensagem_Cupom_Fiscal()) Then Return True
            Avisar(Tela, "A impressora fiscal não fechou o cupom. A venda não foi gravada.")
        Catch ex As Exception
            Avisar(Tela, ex.Message & vbCrLf & "A venda não foi gravada.")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Prints (Imprimir, given the printer) on the computer's default printer (Impressora_Padrao) or on the one the user
    ''' picks (a blank choice cancels quietly), in the fade-in callback of a wait indicator over the screen, where its
    ''' errors are caught: the indicator is hidden once the report opened or failed; an empty list runs Lista_Vazia,
    ''' any other error shows its message.
    ''' </summary>
    Public Sub Imprimir_Com_Espera(Tela As Object, Impressora_Padrao As String, Imprimir As Action(Of String), Lista_Vazia As Action(Of Exception))
        Dim Impressora As String = Impressora_Padrao
        If String.IsNullOrWhiteSpace(Impressora) Then
            Impressora = Relatorio.Mostrar_Tela_Selecionar_Impressora().Nome
            If String.IsNullOrWhiteSpace(Impressora) Then Exit Sub
        End If
        Dim UC_Espera As New S9_Funcoes.Espera_Circular
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(UC_Espera, Tela.Tela_Raiz, Tela.Tela_Em_Si, False, 300, 0, True,
                                                Sub()
                                                    Try
                                                        Imprimir(Impressora)
                                                        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(UC_Espera, 300, 0, True)
                                                    Catch ex As S9_Excecao.Excecoes.Validacao.Lista_Esta_Vazia
                                                        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(UC_Espera, 300, 0, True)
                                                        Lista_Vazia(ex)
                                                    Catch ex As Exception
                                                        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(UC_Espera, 300, 0, True)
                                                        Avisar(Tela, ex.Message)
                                                    End Try
                                                End Sub)
    End Sub

#Region "Fiscal documents' menu entries"

    ''' <summary>Shows the message on the screen, the focus going back to its current tab.</summary>
    Private Sub Avisar(Tela As Object, Mensagem As String, Optional Titulo As String = "Atenção")
        Tela.Exibir_Dialogo(Titulo, Mensagem, Tela.Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
    End Sub

    ''' <summary>Whether the screen's movement is written; otherwise the screen asks to find or write one.</summary>
    Private Function Movimento_Gravado(Tela As Object, Controlador_Movimento As Classe_Movimento) As Boolean
        If Controlador_Movimento.Linha.Ordem <> 0 Then Return True
        Avisar(Tela, "Encontre ou grave uma " & Controlador_Movimento.Entrada_Saida & ".")
        Return False
    End Function

    ''' <summary>
    ''' Writes the XML (Tipo) of the movement's NF-e or NFC-e (Identificacao) into the folder the user picks; the
    ''' cancellation and correction-letter ones are refused offline, and an NF-e must have been issued here.
    ''' </summary>
    Public Sub Exportar_XML_Nota(Tela As Object, Controlador_Movimento As Classe_Movimento, Identificacao As Enumerador.Movimento.Identificacao_Documento, Tipo As Enumerador.Movimento.NFe.Tipo_XML)
        Dim NFCe As Boolean = Identificacao = Enumerador.Movimento.Identificacao_Documento.NFCe
        If Not Movimento_Gravado(Tela, Controlador_Movimento) Then Exit Sub
        ' The cancellation and correction-letter exports are refused offline. The support and
        ' plain distribution exports have no such check.
        If Ambiente.Banco_Dados.Base_OffLine AndAlso Tipo = Enumerador.Movimento.NFe.Tipo_XML.XML_Distribuicao_Cancelamento Then
            Avisar(Tela, "Não será possível exportar o XML de uma " & If(NFCe, "NFC-e", "NF-e") & " cancelada quando estiver em modo offline.")
            Exit Sub
        ElseIf Ambiente.Banco_Dados.Base_OffLine AndAlso Tipo = Enumerador.Movimento.NFe.Tipo_XML.XML_Distribuicao_Carta_Correcao Then
            Avisar(Tela, "Não será possível exportar o XML da carta de correção de uma NF-e quando estiver em modo offline.")
            Exit Sub
        End If

        Try
            ' Pesquisar reloads the fiscal documents of the current sale before the check, so the
            ' check never uses a previous sale's documents.
            Controlador_Movimento.Controlador_Documentos_Fiscais.Pesquisar(Controlador_Movimento.Linha.Ordem)
            Dim Nota = Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento(Classe_Movimento_Documentos_Fiscais.Modelo_De(Identificacao))
            ' An NF-e (model 55) is exported only when the summary's Tipo_Documento is "P" (issued here).
            If Nota Is Nothing OrElse (Not NFCe AndAlso Nota.Tipo_Documento <> "P") Then
                Tela.Exibir_Dialogo("Atenção", If(NFCe, "NFCe", "NFe") & " não emitida.", Nothing, False, Nothing)
                Exit Sub
            End If
            Dim M_NFe As New Classe_Movimento_NFe(Controlador_Movimento, Identificacao)
            M_NFe.Exporta_XML(Tipo)
            Tela.Exibir_Dialogo("Atenção", "Arquivo Exportado", Nothing, False, Nothing)
        Catch ex As Exception
            Tela.Exibir_Dialogo("Atenção", ex.Message, Nothing, False, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Cancels the movement's NFC-e as the NF-e is cancelled: a written movement, online and out of offline
    ''' contingency, the screen's permission check (Verificar_Permissao, which throws to refuse), an NFC-e (model 65)
    ''' issued and authorised; then the cancellation screen on the fiscal documents' events controller.
    ''' </summary>
    Public Sub Cancelar_NFCe(Tela As Object, Controlador_Movimento As Classe_Movimento, Verificar_Permissao As Action)
        If Not Movimento_Gravado(Tela, Controlador_Movimento) Then Exit Sub
        If Ambiente.Banco_Dados.Base_OffLine Then
            Avisar(Tela, "Não será possível cancelar uma NFC-e quando estiver em modo offline.")
            Exit Sub
        End If
        If Ambiente.Filial_Atual.Instancia.NFCe_Tipo_Emissao = Enumerador.Movimento.NFe.NFe_Tipo_Emissao.Contingencia_OffLine Then
            Avisar(Tela, "Não é possível cancelar uma NFC-e em Contigência Offline.")
            Exit Sub
        End If
        Try
            Dim Documentos = Controlador_Movimento.Controlador_Documentos_Fiscais
            Documentos.Pesquisar(Controlador_Movimento.Linha.Ordem)
            Verificar_Permissao()
            If Not Documentos.Tem_Documento("65") Then
                Tela.Exibir_Dialogo("Atenção", "NFCe não emitida.", Nothing, False, Nothing)
                Exit Sub
            End If
            If String.IsNullOrEmpty(Documentos.Resumo_Documento("65").Protocolo_Autorizacao) Then
                Tela.Exibir_Dialogo("Atenção", "Não é possível cancelar uma NFCe não autorizada.", Nothing, False, Nothing)
                Exit Sub
            End If
            Documentos.Controlador_NFe_Eventos.Tipo_Evento = Enumerador.Movimento.NFe.Tipo_Evento.Cancelamento
            Documentos.Controlador_NFe_Eventos.Controlador_Movimento = Controlador_Movimento
            Dim Tela_Cancelar As New Tela_Cancelar_NFe(Controlador_Movimento, Tela.Tela_Raiz, Tela.Tela_Em_Si, Enumerador.Movimento.NFe.Tipo_Evento.Cancelamento)
            S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Tela_Cancelar, Tela.Tela_Raiz, Tela.Tela_Em_Si, True, 300, 0, True,
                                                    Sub() Documentos.Controlador_NFe_Eventos.Encontra_NFe(Enumerador.Movimento.Identificacao_Documento.NFCe), Nothing, True, Nothing)
        Catch ex As Exception
            Tela.Exibir_Dialogo("Atenção", ex.Message, Nothing, False, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' The movement's CF-e (model 59) when it was issued with an access key; otherwise the screen tells why there is
    ''' none and Nothing is returned.
    ''' </summary>
    Public Function CFe_Emitido(Tela As Object, Controlador_Movimento As Classe_Movimento) As Movimento_Documentos_Fiscais
        If Not Movimento_Gravado(Tela, Controlador_Movimento) Then Return Nothing
        Dim CFe = CFe_Com_Chave(Controlador_Movimento)
        If CFe Is Nothing Then
            Avisar(Tela, "SAT não emitido.")
            Return Nothing
        End If
        Return CFe
    End Function

    ''' <summary>Cancels the movement's CF-e in the SAT device after the user confirms; a cancelled one is refused.</summary>
    Public Sub Cancelar_SAT(Tela As Object, Controlador_Movimento As Classe_Movimento)
        If Ambiente.Banco_Dados.Base_OffLine Then
            Avisar(Tela, "Não será possível cancelar o SAT quando estiver em modo offline.")
            Exit Sub
        End If
        Try
            Dim CFe = CFe_Emitido(Tela, Controlador_Movimento)
            If CFe Is Nothing Then Exit Sub
            If CFe.Documento_Cancelado Then
                Avisar(Tela, "Este CF-e já foi cancelado.")
                Exit Sub
            End If
            If S9_Funcoes.Dialogo_Modal.Mostrar("Atenção", "Deseja cancelar o CF-e " & CFe.Numero & "?", Tela.Retorna_Objeto_Foco_Aba_Atual(),
                                                New String() {"Sim", "Não"}, New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não",
                                                S9_Funcoes.Tamanhos_Dialogo_Modal.Normal) <> "Sim" Then Exit Sub
            Controlador_Movimento.Controlador_Movimento_SAT.Cancelar()
            Tela.Grava_Log_V2(Util.Log.Enum.Acao_INTERMEDIARIO.Outras_Funcionalidades, "Cancelou o CF-e " & CFe.Numero, True, True)
            Avisar(Tela, "CF-e cancelado.")
        Catch ex As Exception
            Avisar(Tela, ex.Message)
        End Try
    End Sub

    ''' <summary>Shows the movement's CF-e: its access key, issue date, whether it was cancelled and the device's last answer.</summary>
    Public Sub Consultar_SAT(Tela As Object, Controlador_Movimento As Classe_Movimento)
        Dim CFe = CFe_Emitido(Tela, Controlador_Movimento)
        If CFe Is Nothing Then Exit Sub
        Dim Retorno = Controlador_Movimento.Controlador_Movimento_SAT.Retorno_SAT
        Avisar(Tela, "CF-e " & CFe.Numero & If(CFe.Documento_Cancelado, " (cancelado)", "") & vbCrLf &
                     "Chave: " & CFe.Chave_Acesso & vbCrLf &
                     "Emissão: " & If(CFe.Data_Emissao.HasValue, CFe.Data_Emissao.Value.ToString("dd/MM/yyyy HH:mm:ss"), "") &
                     If(Retorno.Codigo <> "", vbCrLf & "Retorno do SAT: " & Retorno.Codigo & " - " & Retorno.Mensagem, ""), "Consultar SAT")
        Tela.Grava_Log_V2(Util.Log.Enum.Acao_INTERMEDIARIO.IMPRESSAO_VISUALIZACAO, "Consultou SAT")
    End Sub

    ''' <summary>The movement's CF-e (model 59), its fiscal documents read again, when it holds an access key; else Nothing.</summary>
    Private Function CFe_Com_Chave(Controlador_Movimento As Classe_Movimento) As Movimento_Documentos_Fiscais
        Controlador_Movimento.Controlador_Documentos_Fiscais.Pesquisar(Controlador_Movimento.Linha.Ordem)
        Dim CFe = Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("59")
        Return If(CFe Is Nothing OrElse String.IsNullOrEmpty(CFe.Chave_Acesso), Nothing, CFe)
    End Function

    ''' <summary>
    ''' Whether the written movement's CF-e was authorised already (then the screen says so): the SAT sending and the
    ''' consumer's data of the CF-e (as before a sale is sent) are refused then.
    ''' </summary>
    Public Function SAT_Autorizado(Tela As Object, Controlador_Movimento As Classe_Movimento) As Boolean
        If Controlador_Movimento.Linha.Ordem = 0 OrElse CFe_Com_Chave(Controlador_Movimento) Is Nothing Then Return False
        Avisar(Tela, "SAT já foi autorizado.")
        Return True
    End Function

    ''' <summary>
    ''' Writes the CF-e kept with the movement's fiscal documents into a folder the user picks (AD, or ADC for the
    ''' cancellation, and the access key, as the SAT names them); the cancellation one only for a cancelled CF-e and,
    ''' as for the NFC-e, not offline.
    ''' </summary>
    Public Sub Exportar_XML_SAT(Tela As Object, Controlador_Movimento As Classe_Movimento, Cancelamento As Boolean)
        If Cancelamento AndAlso Controlador_Movimento.Linha.Ordem <> 0 AndAlso Ambiente.Banco_Dados.Base_OffLine Then
            Avisar(Tela, "Não será possível exportar o XML de um SAT cancelado quando estiver em modo offline.")
            Exit Sub
        End If
        Try
            Dim CFe = CFe_Emitido(Tela, Controlador_Movimento)
            If CFe Is Nothing Then Exit Sub
            If Cancelamento AndAlso Not CFe.Documento_Cancelado Then
                Avisar(Tela, "Este CF-e não foi cancelado.")
                Exit Sub
            End If
            Dim XML = If(Cancelamento, CFe.XML_Cancelamento, CFe.XML_Autorizacao)
            If String.IsNullOrEmpty(XML) Then
                Avisar(Tela, "O XML deste CF-e não foi gravado.")
                Exit Sub
            End If
            Dim Pasta = Classe_Movimento_NFe.Escolher_Pasta("Pasta onde gravar o XML")
            If Pasta = "" Then Exit Sub
            Dim Arquivo As String = IO.Path.Combine(Pasta, If(Cancelamento, "ADC", "AD") & CFe.Chave_Acesso & ".xml")
            IO.File.WriteAllText(Arquivo, XML, Text.Encoding.UTF8)
            Tela.Exibir_Dialogo("Atenção", "Arquivo Exportado", Nothing, False, Nothing)
        Catch ex As Exception
            Tela.Exibir_Dialogo("Atenção", ex.Message, Nothing, False, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the movement's SAT screen (made by Instanciar, the screen's own) over the screen, as the SAT entry does,
    ''' for its extract printing and e-mail; Nothing when the movement is not written.
    ''' </summary>
    Public Function Exibir_Tela_SAT(Tela As Object, Controlador_Movimento As Classe_Movimento, Instanciar As Func(Of Grid, Grid, Tela_Enviar_SAT)) As Tela_Enviar_SAT
        If Not Movimento_Gravado(Tela, Controlador_Movimento) Then Return Nothing
        Controlador_Movimento.Controlador_Documentos_Fiscais.Pesquisar(Controlador_Movimento.Linha.Ordem)
        Dim Movimento_SAT As Tela_Enviar_SAT = Instanciar(Tela.Tela_Raiz, Tela.Tela_Em_Si)
        Movimento_SAT.Controlador = Controlador_Movimento.Controlador_Movimento_SAT
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Movimento_SAT, Tela.Tela_Raiz, Tela.Tela_Em_Si)
        Return Movimento_SAT
    End Function

#End Region


End Module
