' Handles the keyboard shortcuts, button clicks and controller events of the outgoing-movement
' screen, mostly by checking state and permissions before opening a sub-screen through
' Exibir_Tela. Each sub-screen reports back through an event (Fechou_Altera_Preco or
' Concluiu_Troca), and the handler attached here then changes Controlador_Movimento. Copying a
' movement, turning a quote into a sale and keeping a quote while creating a sale all end in
' Copia_Saida, which delegates to Efetua_Copia_Saida and writes a log. The same password-on-clear
' rule decides whether the screen may close and whether a new movement may start. Controller
' events fill in delivery data after a client is found.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports S9_Ambiente
Imports S9_Funcoes.Modulo_Donwload
Imports S9_Funcoes.Modulo_Impressora
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes


Partial Public Class Tela_Movimento_Saida
    Inherits MovementScreenBase


#Region " Eventos"

    Private Sub Tela_Saidas_V2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' The key is marked handled up front, and each branch that does not act sets it back to
        ' False so the key reaches the focused control. Branches that leave it True (F6 without
        ' Alt, F10 when disabled, End) swallow the key.
        e.Handled = True
        ' While Alt is held, WPF reports Key.System and puts the real key in SystemKey, so
        ' Key_Atual reads SystemKey in that case; Alt+P therefore arrives as P here.
        Dim Alt_Pressionado = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Alt) = ModifierKeys.Alt, Ctrl_Pressionado = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control, Shift_Pressionado = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Shift) = ModifierKeys.Shift, Key_Usadas_Controle = e.Key = Key.System, Key_Atual = If(Key_Usadas_Controle, e.SystemKey, e.Key)

        ' While the screen is disabled (a sub-screen is open over it), every key passes through
        ' untouched.
        If Not Tela_Em_Si.IsEnabled Then
            e.Handled = False
            Exit Sub
        End If

        Select Case Key_Atual
            Case Key.P
                If Alt_Pressionado Then
                    Ver_Preco_Em_Outra_Tabela()
                Else
                    e.Handled = False
                End If
            Case Key.I
                ' Importing items is not offered while a fiscal operation is running.
                If Alt_Pressionado And Not Ambiente.Fiscal.Geral.Executando_Fiscal Then
                    B_Importar_Itens_Click()
                Else
                    e.Handled = False
                End If
            Case Key.F7
                If Shift_Pressionado Then
                    ' The MouseUp handlers are reused, with the key event passed as sender and
                    ' Nothing as the event args.
                    B_Abrir_Reserva_MouseUp(e, Nothing)
                ElseIf Ctrl_Pressionado Then
                    B_Transforma_Orcamento_Saida_MouseUp(e, Nothing)
                Else
                    e.Handled = False
                End If
            Case Key.F6
                If Alt_Pressionado Then
                    Importar_Ordem_Servico_MouseUp(e, Nothing)
                End If
            Case Key.F10
                If Sangria.IsEnabled And Not Ambiente.Fiscal.Geral.Executando_Fiscal Then
                    B_Sangria_MouseUp()
                End If
            Case Key.R
                If Alt_Pressionado Then
                    ' Expands the section only when it is collapsed, so the field being focused is
                    ' visible.
                    If Not Expander_Saida.IsExpanded Then Expander_Saida.IsExpanded = Not Expander_Saida.IsExpanded
                    Referencia_Interna.Focus()
                Else
                    e.Handled = False
                End If
            ' End gets no action but stays handled, so it is consumed.
            Case Key.End
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub B_Total_Outras_Tabelas_MouseUp() Handles B_Total_Outras_Tabelas.MouseUp
        Ver_Preco_Em_Outra_Tabela()
    End Sub

    Private Sub B_Alterar_Preco_Unitario_MouseUp() Handles B_Alterar_Preco_Unitario.MouseUp
        ' A price can only be changed on a movement that has already been saved.
        If Controlador_Movimento.Linha_Nova Then
            Exibir_Dialogo("Atenção", "Esta saída ainda não foi gravada.", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
            Exit Sub
        End If

        If Not Controlador_Movimento.Permissoes_Movimento.VENDAS_PODE_LIBERAR_ALTERAR_PRECO_UNIT Then Exit Sub


        Dim tela_altera_preco As New ProductServicePriceIncreaseScreen

        tela_altera_preco.Objeto_Foco = _UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Qtde
        ' This note model always uses 2 decimal places; any other model uses the fractional price
        ' decimals of the current item's product.
        If Controlador_Movimento.Linha.Modelo_Nota = Ex_Enumeradores.Ler_Codigo(Enumerador.Movimento.Tipo_Modelo_Nota.Nota_Assuc_Futebol) Then
            tela_altera_preco.Casas_Decimais = 2
        Else
            tela_altera_preco.Casas_Decimais = Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Preco_Fracionado_Casas_Decimais
        End If

        ' The sub-screen raises Fechou_Altera_Preco with the typed price, which
        ' Tela_Altera_Preco_Unitario_Fechou applies to the current item.
        AddHandler tela_altera_preco.Fechou_Altera_Preco, AddressOf Tela_Altera_Preco_Unitario_Fechou


        Exibir_Tela(tela_altera_preco, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

    End Sub

    ''' <summary>
    ''' The price typed becomes the unit price of the current item (changed by hand), and the sale is
    ''' totalled again.
    ''' </summary>
    Private Sub Tela_Altera_Preco_Unitario_Fechou(Valor As Decimal)
        Dim Item = Controlador_Movimento.Controlador_Itens.Linha
        ' No current item means the value is dropped.
        If Item Is Nothing Then Exit Sub
        Item.Preco_Unitario = Valor
        Item.Alterou_Preco = True
        ' Totals are recalculated after the price changes, and the movement is marked altered so
        ' it has to be saved again.
        Controlador_Movimento.Calcula_Campos_Totalizadores(Nothing)
        Controlador_Movimento.Movimento_Alterado = True
    End Sub

    Private Sub Ver_Preco_Em_Outra_Tabela()
        If Not Tela_Em_Si.IsEnabled Then Exit Sub
        ' The configuration switch that forbids changing tables with items launched also blocks
        ' merely viewing prices in another table.
        If Not Controlador_Movimento.Configuracoes_Movimento.ALTERA_TABELA_COM_PRODUTO Then
            Exibir_Dialogo("Atenção", "Essa tela está configurada para não permitir troca de tabela com itens já lançados.", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
            Exit Sub
        End If
        ' Goes on only when the line state is Editando or Excluindo; any other state counts as
        ' nothing launched.
        If Not Controlador_Movimento.Situacao_Linha = Situacao_Linha.Editando And Not Controlador_Movimento.Situacao_Linha = Situacao_Linha.Excluindo Then
            Exibir_Dialogo("Atenção", "Nenhum produto ou serviço foi lançado ainda.", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
            Exit Sub
        End If
        ' Lista includes items marked as deleted, so a movement whose only items are deleted still
        ' passes this check.
        If Controlador_Movimento.Controlador_Itens.Lista.Count <= 0 Then
            Exibir_Dialogo("Atenção", "Nenhum produto ou serviço foi lançado ainda.", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
            Exit Sub
        End If
        Dim tela_ver_preco As New UC_Movimento_Ver_Preco_Outra_Tabela(Me)
        Exibir_Tela(tela_ver_preco, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

        Grava_Log_V2(Util.Log.Enum.Acao_INTERMEDIARIO.Edicao_NaoEncontrado, "Abriu a tela de Ver Preço em Outras Tabelas", True, True)
    End Sub

    Public Sub B_Total_Outras_Moedas_MouseUp() Handles B_Total_Outras_Moedas.MouseUp
        ' The currency view is available only when the corporate feature is enabled.
        If Ambiente.Seguranca.Habilita_Corporate Then
            Ver_Preco_Em_Outra_Moedas()
        Else
            Exibir_Dialogo("Atenção", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate, Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
        End If
    End Sub

    Private Sub Ver_Preco_Em_Outra_Moedas()
        If Not Tela_Em_Si.IsEnabled Then Exit Sub
        If Not Controlador_Movimento.Situacao_Linha = Situacao_Linha.Editando And Not Controlador_Movimento.Situacao_Linha = Situacao_Linha.Excluindo Then
            Exibir_Dialogo("Atenção", "Nenhum produto ou serviço foi lançado ainda.", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
            Exit Sub
        End If
        If Controlador_Movimento.Controlador_Itens.Lista.Count <= 0 Then
            Exibir_Dialogo("Atenção", "Nenhum produto ou serviço foi lançado ainda.", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
            Exit Sub
        End If
        ' Joins the non-deleted items with their products by Ordem_Prod_Serv and takes each
        ' product's currency. Items whose product is not in Contexto_Lista drop out of the join.
        Dim Itens_Outras_Moedas = From it As Movimento_Item_Saida In Controlador_Movimento.Controlador_Itens.Lista_Sem_Excluidos
                                  Join ps In Controlador_Movimento.Contexto_Lista.Set(Of Prod_Serv)() On it.Ordem_Prod_Serv Equals ps.Ordem
                                  Select ps.Ordem_Moeda

        ' Example: items priced in currencies 1, 1 and 2 give the distinct set {1, 2}, a count of
        ' 2, so the view is refused. Items all in currency 1 give a count of 1 and go on.
        If Itens_Outras_Moedas.Distinct.Count > 1 Then
            Exibir_Dialogo("Atenção", "Esta venda possui itens com moedas diferentes. Será possível visualizar o total em outras moedas somente em vendas que possuem itens com a mesma moeda.", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
            Exit Sub
        End If

        Dim tela_ver_preco As New UC_Movimento_Ver_Preco_Outra_Moeda(Me)
        Exibir_Tela(tela_ver_preco, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

        Grava_Log_V2(Util.Log.Enum.Acao_INTERMEDIARIO.Edicao_NaoEncontrado, "Abriu a tela de Ver Preço em Outras Moedas", True, True)
    End Sub

    Protected Overrides Function Permite_Fechar_Tela() As Boolean
        ' Closing is allowed when the item list is empty, when the user is a superuser, or when
        ' Validar_Exige_Senha_Ao_Limpar returns True. Only a non-empty list, a normal user and a
        ' failed check all together block it.
        If Not Controlador_Movimento.Controlador_Itens.Lista.Count = 0 AndAlso Not Ambiente.Usuario_Atual.Instancia.Superusuario AndAlso Not Validar_Exige_Senha_Ao_Limpar() Then
            Return False
        End If

        Return True

    End Function

    Private Function Validar_Exige_Senha_Ao_Limpar() As Boolean
        ' A movement already posted to finance or stock never needs the clear-screen password.
        If Controlador_Movimento.Linha.Efetivado_Financeiro OrElse Controlador_Movimento.Linha.Efetivado_Estoque Then Return True
        ' Returns False only when the configuration requires a password to clear and the
        ' permission check, called with that configuration value, does not release it. Otherwise
        ' it returns True.
        Return Not (Controlador_Movimento.Configuracoes_Movimento.EXIGE_SENHA_PARA_LIMPAR_TELA AndAlso Not Controlador_Movimento.Permissoes_Movimento.VENDAS_PODE_LIBERAR_LIMPAR_TELA(Controlador_Movimento.Configuracoes_Movimento.EXIGE_SENHA_PARA_LIMPAR_TELA))
    End Function

    Public Overrides Function Permitir_Novo() As Boolean
        ' The base class decides first. The password-on-clear rule applies only when the base
        ' class refuses.
        Dim Permitir = MyBase.Permitir_Novo()

        If Permitir Then
            Return True
        End If

        Return Validar_Exige_Senha_Ao_Limpar()
    End Function

    Private Sub TextBlockExibicao_Sequencia_Antes_Habilitar_Edicao(ByVal sender As Object, ByVal e As JaltaRioControls.JaltaRioTextBlockExibicao_Antes_Habilitar_Edicao) Handles TextBlockExibicao_Sequencia.Antes_Habilitar_Edicao
        ' Without the F11 search permission, editing the sequence field is cancelled, so no other
        ' movement can be loaded through it.
        If Not Controlador_Movimento.Permissoes_Movimento.VENDAS_PODE_ENCONTRAR_F11 Then
            e.Cancelar = True
            Exibir_Dialogo("Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para buscar saídas.", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
        End If
    End Sub

    Private Sub B_Copia_Saida_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Copia_Saida.MouseUp
        If Not Ambiente.Seguranca.Habilita_Corporate Then
            Exibir_Dialogo("Atenção", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate, Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
            Exit Sub
        End If
        ' Only orders, tabs, SAT notes, the Assuc Futebol note model and quotes can be copied; any
        ' other operation type stops here.
        If Controlador_Movimento.Linha.Tipo_Operacao <> Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.Pedido) _
        AndAlso Controlador_Movimento.Linha.Tipo_Operacao <> Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.Comanda) _
        AndAlso Controlador_Movimento.Linha.Tipo_Operacao <> Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.Nota_SAT) _
        AndAlso Controlador_Movimento.Linha.Tipo_Operacao <> Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.Notinha_Modelo_Assuc_Futebol) _
        AndAlso Controlador_Movimento.Linha.Tipo_Operacao <> Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.Orcamento) Then
            Exibir_Dialogo("Atenção", "Este movimento não pode ser copiado.", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
            Exit Sub
        End If
        ' The copy is taken from the saved record, so an unsaved movement is refused.
        If Controlador_Movimento.Linha_Nova Then
            Exibir_Dialogo("Atenção", "Esta saída ainda não foi gravada.", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
            Exit Sub
        End If
        ' The True argument is passed through to the operation chooser's constructor; the
        ' quote-keeping flow below passes False.
        Dim tela_operacao As New UC_Movimento_Troca_Operacao_Saida(Me, True)

        tela_operacao.Validar_Mesma_Operacao = False
        Visibilidade.SetVisibilidade_Atual(tela_operacao.B_Voltar, Visibility.Visible)

        ' The chooser returns the selected operation. Nothing means no operation was picked and
        ' nothing is copied.
        AddHandler tela_operacao.Concluiu_Troca, Sub(Operacao) If Operacao IsNot Nothing Then Copia_Saida(Operacao.Ordem)


        Exibir_Tela(tela_operacao, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Sub

    Private Sub B_Transforma_Orcamento_Saida_MouseUp(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Transforma_Orcamento_Saida.MouseUp
        If Controlador_Movimento.Linha.Tipo_Operacao <> Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.Orcamento) Then
            Exibir_Dialogo("Atenção", "Este movimento não é um orçamento.", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
            Exit Sub
        End If
        If Controlador_Movimento.Linha_Nova Then
            Exibir_Dialogo("Atenção", "Este orçamento ainda não foi gravado.", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
            Exit Sub
        End If
        ' The permission check receives the denial message as an argument, and the same message is
        ' also shown here when it fails.
        If Not Controlador_Movimento.Permissoes_Movimento.VENDAS_PODE_TRANSFORMAR_ORCAMENTO_VENDA("O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para transformar orçamento em venda.") Then
            Exibir_Dialogo("Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para transformar orçamento em venda.", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
            Exit Sub
        End If
        Dim tela_operacao As New UC_Movimento_Troca_Operacao_Saida_Transforma_Orcamento(Me)
        ' The chosen operation goes to Executa_Transforma_Orcamento_Saida, which copies the quote
        ' into that operation and deletes the quote.
        AddHandler tela_operacao.Concluiu_Troca, Sub(Operacao) Executa_Transforma_Orcamento_Saida(Operacao)
        Exibir_Tela(tela_operacao, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Sub

    Private Async Sub Executa_Transforma_Orcamento_Saida(ByVal Operacao As Operacoes)
        ' "Voltar" (no operation) goes back with nothing transformed.
        If Operacao Is Nothing Then Exit Sub
        ' Both flags are set, so the controller builds the sale from the quote and then removes
        ' the quote.
        Await Copia_Saida(Operacao.Ordem, Orcamento:=True, Apagar_Orcamento:=True)
    End Sub

    ''' <summary>
    ''' Runs the same quote and saved-record checks as the transform flow but skips its permission
    ''' check, since the quote is kept.
    ''' </summary>
    Private Sub Mantem_Orcamento_Cria_Venda_MouseUp(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Mantem_Orcamento_Cria_Venda.MouseUp
        If Controlador_Movimento.Linha.Tipo_Operacao <> Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.Orcamento) Then
            Exibir_Dialogo("Atenção", "Este movimento não é um orçamento.", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
            Exit Sub
        End If
        If Controlador_Movimento.Linha_Nova Then
            Exibir_Dialogo("Atenção", "Este orçamento ainda não foi gravado.", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
            Exit Sub
        End If
        Dim tela_operacao As New UC_Movimento_Troca_Operacao_Saida(Me, False)

        ' The chooser's header is renamed to fit choosing the operation of the new sale.
        tela_operacao.Cab_Nome.Text = "Nova Operação"
        Visibilidade.SetVisibilidade_Atual(tela_operacao.B_Voltar, Visibility.Visible)

        AddHandler tela_operacao.Concluiu_Troca, Sub(Operacao) Executa_Mantem_Orcamento_Cria_Venda(Operacao)
        Exibir_Tela(tela_operacao, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Sub

    Private Async Sub Executa_Mantem_Orcamento_Cria_Venda(ByVal Operacao As Operacoes)
        ' Orcamento:=True keeps the quote and creates the sale from it. The quote-to-sale flow
        ' above also deletes the quote. "Voltar" (no operation) goes back with nothing created.
        If Operacao Is Nothing Then Exit Sub
        Await Copia_Saida(Operacao.Ordem, Orcamento:=True)
    End Sub

    Private Sub _Controlador_Movimento_Gravacao_Concluida(ByVal Erro As System.Exception) Handles _Controlador_Movimento.Gravacao_Concluida

        ' A failed save (Erro set) ends the handler without further action.
        If Erro IsNot Nothing Then Exit Sub

        ' The automatic-ticket setting is read after each successful save, but its branch does
        ' nothing.
        If Controlador_Movimento.Configuracoes_Movimento.IMPRIME_TICKET_AUTOMATICO_GRAVAR Then
        End If


    End Sub

    Private Sub _Controlador_Movimento_Concluiu_Acha1_Cli_For() Handles _Controlador_Movimento.Concluiu_Acha1_Cli_For
        ' Delivery data is filled from the client only when the configuration says the client pays
        ' the freight.
        If Controlador_Movimento.Configuracoes_Movimento.FRETE_PAGO_POR = Ex_Enumeradores.Ler_Codigo(Enumerador.Movimento.Configuracao.Saida.Opcoes_Frete_Pago_Por.Cliente) Then
            If String.IsNullOrWhiteSpace(Controlador_Movimento.Controlador_Cli_For.Linha.Frete) Then
                ' A blank freight field on the client defaults to "N".
                Controlador_Movimento.Controlador_Cli_For.Linha.Frete = "N"
            End If
            Controlador_Movimento.Controlador_Movimento_Entrega.Linha.Ordem_Frete = Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Transportadora
            Controlador_Movimento.Controlador_Movimento_Entrega.Detalhe_Transportadora.Valor_Salvar = Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Transportadora
            ' Freight "N" leaves Pago_Por empty; any other value is copied as is. Example: Frete
            ' "N" gives "", Frete "C" gives "C".
            Controlador_Movimento.Controlador_Movimento_Entrega.Linha.Pago_Por = If(Controlador_Movimento.Controlador_Cli_For.Linha.Frete = "N", "", Controlador_Movimento.Controlador_Cli_For.Linha.Frete)
            If String.IsNullOrWhiteSpace(Controlador_Movimento.Controlador_Movimento_Entrega.Linha.Tipo_Endereco) Then
                ' The address type is set only when blank, so one already chosen is kept; the
                ' Entrega code is stored as a string.
                Controlador_Movimento.Controlador_Movimento_Entrega.Linha.Tipo_Endereco = CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Endereco_Entrega.Entrega))
            End If
            ' Refreshes the delivery address after the transport and address type have been set.
            Controlador_Movimento.Controlador_Movimento_Entrega.Atualiza_Endereco()
        End If
        ' Notified on every client lookup, whatever the freight setting, so the paid-by combo
        ' re-evaluates whether it is enabled.
        Controlador_Movimento.Controlador_Movimento_Entrega.Envia_Propriedade_Alterada("Habilita_Combo_Pago_Por")
    End Sub


#End Region

#Region " Copia Movimento"

    ''' <summary>
    ''' Orcamento marks the source as a quote, and Apagar_Orcamento also removes that quote after
    ''' the copy.
    ''' </summary>
    Private Async Function Copia_Saida(Ordem_Nova_Operacao As Integer, Optional Orcamento As Boolean = False, Optional Apagar_Orcamento As Boolean = False) As Task

        Dim Operacao As Operacoes
        ' The operation is read through its own context, which is disposed right after the lookup.
        Using DB = S9DbContext.Conectar_S9_Real()
            Operacao = DB.Set(Of Operacoes)().FirstOrDefault(Function(O) O.Ordem = Ordem_Nova_Operacao)
        End Using
        ' Captured before the copy runs, so the log flag reflects the financial posting of the
        ' source movement as it was then.
        Dim Gera_Log = Controlador_Movimento.Linha.Efetivado_Financeiro

        Dim Status As JaltaRio_Funcoes.JaltaRioStatus = Await Controlador_Movimento.Efetua_Copia_Saida(Operacao, Orcamento, Apagar_Orcamento)

        ' A non-Nothing status means the copy failed; its message is shown and no log is written.
        If Status IsNot Nothing Then
            Exibir_Dialogo("Atenção", Status.Mensagem, Retorna_Objeto_Foco_Aba_Atual())
            Exit Function
        End If

        ' Quote flows log the creation of a new record, naming the chosen operation. A plain copy
        ' logs an action on the existing record.
        If Orcamento Then

            Dim Operacao_Nova = Operacao

            Grava_Log_V2(Util.Log.Enum.Acao_GRAVACAO_DESTINO.Criar_Novo_Registro, "Clicou em " & Operacao_Nova.Descricao, Gera_Log)

        Else

            Grava_Log_V2(Util.Log.Enum.Acao_INTERMEDIARIO.Operacao_Acontece_No_Registro_Que_Ja_Existe, "Clicou em copiar movimento.", Gera_Log)

        End If


    End Function

#End Region

End Class
