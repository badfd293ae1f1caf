' Item-list editing and deletion, plus movement-level actions (sales-order delivery, opening a
' reservation, deleting or de-effectivating the movement, importing items and TEF fiscal sending),
' for the market exit screen. Each handler checks the state held by Controlador_Movimento in a
' fixed order: saved order, operation type, stock or financial effectivation, authorized model 55
' documents and permissions. On the first failed check it shows a dialog and stops, and otherwise
' it hands work to the controller or opens another control. Editing flows from
' Button_Editar_Item_Click to Editar_Prod_Serv, then through Permite_Editar_Prod_Serv for
' non-superusers, to Continua_Editar_Item. Deleting flows from Retorna_Items_Selecionado to
' Continua_Apagando_Produto. Confirmations only build the dialog here, and the outcome is handled
' by the handler attached to its completion event.
Imports JaltaRio_Classe_Dados.ClasseAuxiliar
Imports Xceed.Wpf.Toolkit
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao
Imports S9_Funcoes
Imports S9_Recursos
Imports S9_Utilitarios_Dados
Partial Public Class Tela_Movimento_Layout_Saida_Mercado
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel
    Implements System.ComponentModel.INotifyPropertyChanged
    Implements ITela_Edicao_Local
    Implements ITela_Movimento
    Implements ITela_Pai_Menu_Fiscal
    Implements ITEF_Envio_Nota

#Region " Propriedades "

#End Region

#Region " Eventos "

    ''' <summary>
    ''' The delivery screen opens only for a saved movement (Ordem not 0) whose operation type code
    ''' equals the PEDIDO_DE_VENDA code and whose stock is already effectivated; the checks run in
    ''' that order, so an unsaved movement always gets the first message.
    ''' </summary>
    Private Sub Pedido_Venda_Entrega_Click(sender As Object, e As RoutedEventArgs) Handles Pedido_Venda_Entrega.MouseUp
        If Controlador_Movimento.Linha.Ordem = 0 Then
            Me.Exibir_Dialogo("Atenção", "Encontre ou grave uma saída antes de continuar.", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
            Exit Sub
        ElseIf Controlador_Movimento.Controlador_Operacoes.Linha.Tipo <> JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.PEDIDO_DE_VENDA) Then
            Me.Exibir_Dialogo("Atenção", "A operação deve ser do tipo 'Pedido de Venda'.", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
            Exit Sub
        ElseIf Not Controlador_Movimento.Linha.Efetivado_Estoque Then
            ' Unlike the other two checks, this one passes B_Gravar instead of the current tab's
            ' object.
            Me.Exibir_Dialogo("Atenção", "Este Pedido de Venda ainda não foi confirmado.", Me.B_Gravar, False, Nothing)
            Exit Sub
        End If

        Dim UC_Movimento_Entrega As New UC_Movimento_Pedido_Venda_Entrega(Me)
        Modulo_Animacoes.Exibir_Tela(UC_Movimento_Entrega, Me.Tela_Raiz, Me.Tela_Em_Si)

        ' The handlers are attached after the control is shown, and the cancel or complete outcome
        ' reaches this screen only through these two events.
        AddHandler UC_Movimento_Entrega.Cancelou_Entrega, AddressOf ShowDeliveryCancelledMessage
        AddHandler UC_Movimento_Entrega.Concluiu_Entrega, AddressOf SelectAndLogDeliveryCompleted

    End Sub
    ''' <summary>
    ''' A reservation can be opened only when the movement is saved, its operation type code matches
    ''' RESERVA, its stock is effectivated and the current user passes
    ''' VENDAS_PODE_RESERVA_MERCADORIA; each failure shows its own message and returns.
    ''' </summary>
    Private Sub B_Abrir_Reserva_MouseUp(sender As Object, e As RoutedEventArgs) Handles Abrir_Reserva.MouseUp
        If Controlador_Movimento.Linha.Ordem = 0 Then
            Me.Exibir_Dialogo("Atenção", "Encontre ou grave uma reserva.", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
            Exit Sub
        ElseIf Controlador_Movimento.Controlador_Operacoes.Linha.Tipo <> JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.RESERVA) Then
            Me.Exibir_Dialogo("Atenção", "Esta operação não é uma reserva.", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
            Exit Sub
        ElseIf Not Controlador_Movimento.Linha.Efetivado_Estoque Then
            Me.Exibir_Dialogo("Atenção", "Esta " & Controlador_Movimento.Entrada_Saida_Minusculo & " não teve seu estoque efetivado.", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
            Exit Sub
        ElseIf Controlador_Movimento_Tela_Saida.Permissoes_Movimento.VENDAS_PODE_RESERVA_MERCADORIA("O funcionário '" + Ambiente.Usuario_Atual.Instancia.Apelido + "' não tem permissão para abrir reserva.") = False Then
            Me.Exibir_Dialogo("Atenção", "O funcionário '" + Ambiente.Usuario_Atual.Instancia.Apelido + "' não tem permissão para abrir reserva.", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
            Exit Sub
        End If

        ' ShowTrocaOperacaoScreen is handed to the dialog as a delegate, which is how the user
        ' moves on to choosing the new operation type once the message is shown.
        Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "A reserva foi aberta. Agora escolha o novo tipo de operação.", Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.MAXIMO_90, Nothing, _UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ, AddressOf ShowTrocaOperacaoScreen, "", TextAlignment.Center, False, True, False)
    End Sub


    ''' <summary>
    ''' Nothing is removed here; the dialog only offers "Sim"/"Não", and the clearing depends on
    ''' OnClearItemsDialogConcluded, attached to its completion event.
    ''' </summary>
    Private Sub B_Apagar_Todos_Item_Lista_Click()
        Dim dialogo As New S9_Funcoes.Dialogo(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "Deseja realmente remover todos os campos?",
                                              {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.MAXIMO_90, Nothing, Me.B_Apagar_Todos_Item_Lista, False, "", True, False)
        AddHandler dialogo.Dialogo_Concluido, AddressOf OnClearItemsDialogConcluded

    End Sub
    ''' <summary>
    ''' Deletion is refused, in this order, when the movement is effectivated in stock or finance,
    ''' has an authorized model 55 document, or came from a consignment settlement; only then are
    ''' validation and selection checked.
    ''' </summary>
    Private Sub B_Apagar_Item_Lista_Click()

        'Caso o operador deseje exluir um produto que esta comprado.
        If Controlador_Movimento.Linha.Efetivado_Estoque = True OrElse Controlador_Movimento.Linha.Efetivado_Financeiro = True Then
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Apagar", "Essa " + Controlador_Movimento.Entrada_Saida_Minusculo + " já foi efetivada e não é possível apagar.", Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.MAXIMO_90, Nothing, Cabecalho, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        'Tratamento para não dar erro na transmissao + Sintegra + SputIt
        If Controlador_Movimento.Controlador_Documentos_Fiscais.Tem_Documento("55") Then
            ' A non-blank authorization protocol is what marks the model 55 document as
            ' authorized; a document with a blank or whitespace-only protocol does not block
            ' deletion.
            If Not String.IsNullOrWhiteSpace(Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("55").Protocolo_Autorizacao) Then
                Me.Exibir_Dialogo("Atenção", "Esta " & Controlador_Movimento.Entrada_Saida_Minusculo & " já teve a NF-e autorizada e não é possível apagar.", Cabecalho, False, Nothing)
                Exit Sub
            End If
        End If

        If Controlador_Movimento.Operacao_Consignacao Then
            Me.Exibir_Dialogo("Atenção", "Esta " & Controlador_Movimento.Entrada_Saida_Minusculo & "  foi gerada por um acerto de consignação e não é possível apagar.", Cabecalho, False, Nothing)
            Exit Sub
        End If

        'Verifica todos os campos que não podem ficar em branco
        If Validar_Dados_Linha_Item(B_Apagar_Item_Lista) = False Then
            Exit Sub
        End If

        Dim Items_Selecionados As List(Of Movimento_Item) = _
            Retorna_Items_Selecionado()

        ' Retorna_Items_Selecionado always returns a list, so in practice the Count = 0 test
        ' catches both a hidden list box and an empty selection.
        If Items_Selecionados Is Nothing OrElse Items_Selecionados.Count = 0 Then
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Apagar", "Selecione ao menos um produto ou serviço para remover.", Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.MAXIMO_90, Nothing, Cabecalho, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        Continua_Apagando_Produto(Items_Selecionados)
    End Sub
    Protected Function Validar_Dados_Linha_Item(Retorno_Foco As Control) As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Items are only marked as excluded through the item controller, not removed here. If any item
    ''' throws, the loop stops and the error is shown, and items already marked stay marked. The log
    ''' entry is also skipped in that case. On success, one log entry is written for the whole
    ''' batch, keyed by the movement's Sequencia.
    ''' </summary>
    Protected Overridable Sub Continua_Apagando_Produto(Items_Selecionados As List(Of Movimento_Item))
        Try
            For Each Item_Movimento As Movimento_Item In Items_Selecionados
                Controlador_Movimento.Controlador_Itens.Marca_Linha_Excluida(Item_Movimento)
            Next
        Catch ex As Exception
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.MAXIMO_90, Nothing, Me.B_Apagar_Item_Lista, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End Try
        Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.SISTEMA, Tela_Enum, Funcoes_Util_Dados.Tipo_Log.ALTERACAO_REMOCAO_PRODUTOS_MOVIMENTOS, Funcoes_Util_Dados.Nivel_Log._1, "Alteração / remoção de produtos lançados", Controlador_Movimento.Linha.Sequencia, 0, "", 0, 0, False)
    End Sub

    ''' <summary>
    ''' When the product list box is not visible the result is an empty list, whatever is selected;
    ''' each selected entry is cast to Movimento_Item, so an entry of another type makes CType
    ''' throw.
    ''' </summary>
    Protected Function Retorna_Items_Selecionado() As List(Of Movimento_Item)
        Dim Campos_Selecionados As New List(Of Movimento_Item)
        If Me.ListBox_Produtos_Comprados.Visibility = Windows.Visibility.Visible Then
            For Each item_selecionado As Object In Me.ListBox_Produtos_Comprados.SelectedItems
                Campos_Selecionados.Add(CType(item_selecionado, Movimento_Item))
            Next
        End If

        Return Campos_Selecionados
    End Function
    ''' <summary>
    ''' Returns False only when TEF_Permite_Venda answers NAO_PERMITIDO. Otherwise it stores the
    ''' send result in Retorno_ConsultaNF, finishes through ConcluirEnvioNota as a market sales
    ''' order and returns True whatever that result was. The last argument tells the controller
    ''' whether the window is maximized.
    ''' </summary>
    Async Function TEF_Enviar_NFCe() As System.Threading.Tasks.Task(Of Boolean) Implements ITEF_Envio_Nota.Enviar_NFCe
        'é chamada pelo envio na tela pai
        If Controlador_Movimento.TEF_Permite_Venda() = Retorno_Permite_Venda.NAO_PERMITIDO Then Return False
        Dim Descrizione_Comprovante As Boolean = S9_Ambiente.Ambiente.Filial_Atual.Instancia.Descriza_Comprovante_Padrao
        Retorno_ConsultaNF = Await Controlador_Movimento.TEF_Enviar_NFCe(Descrizione_Comprovante,,,,, Me.WindowState = Windows.WindowState.Maximized)
        Await ConcluirEnvioNota(Enumerador.TipoDocSaida.PEDIDO_VENDA_MERCADO)

        Return True
    End Function
    ''' <summary>
    ''' Same flow as TEF_Enviar_NFCe, but the send goes through the controller's SAT method; the
    ''' result is stored in the same Retorno_ConsultaNF field.
    ''' </summary>
    Async Function TEF_Enviar_SAT() As System.Threading.Tasks.Task(Of Boolean) Implements ITEF_Envio_Nota.Enviar_SAT
        'é chamada pelo envio na tela pai
        If Controlador_Movimento.TEF_Permite_Venda() = Retorno_Permite_Venda.NAO_PERMITIDO Then Return False
        Dim Descrizione_Comprovante As Boolean = S9_Ambiente.Ambiente.Filial_Atual.Instancia.Descriza_Comprovante_Padrao
        Retorno_ConsultaNF = Await Controlador_Movimento.TEF_Enviar_SAT(Descrizione_Comprovante,,,,, Me.WindowState = Windows.WindowState.Maximized)
        Await ConcluirEnvioNota(Enumerador.TipoDocSaida.PEDIDO_VENDA_MERCADO)

        Return True
    End Function
    ''' <summary>
    ''' The receipt is printed first and the note is finished afterwards, always as a market sales
    ''' order.
    ''' </summary>
    Async Function Imprimir_Comprovante(Comprovante As String) As System.Threading.Tasks.Task Implements ITEF_Envio_Nota.Imprimir_Comprovante
        'é chamada pelo envio na tela pai
        Await Controlador_Movimento.Imprimir_Comprovante(Comprovante)
        Await ConcluirEnvioNota(Enumerador.TipoDocSaida.PEDIDO_VENDA_MERCADO)
    End Function

#End Region

    ''' <summary>
    ''' FirstOrDefault yields Nothing for an empty selection, so the first branch covers "nothing
    ''' selected"; for example, with three rows selected, Linha is the first one but the second
    ''' branch rejects the edit.
    ''' </summary>
    Private Sub Button_Editar_Item_Click(sender As Object, e As RoutedEventArgs) Handles B_Editar_Item_Lista.Click

        Dim items_selecionados As List(Of Movimento_Item) = Retorna_Items_Selecionado()
        Dim Linha As Movimento_Item = items_selecionados.FirstOrDefault

        If IsNothing(Linha) Then
            Me.Exibir_Dialogo("Atenção", "Selecione um item na lista para edição.", Me.B_Editar_Item_Lista, False, Nothing)
            Exit Sub
        ElseIf Not IsNothing(items_selecionados) AndAlso items_selecionados.Count > 1 Then
            Me.Exibir_Dialogo("Atenção", "Selecione apenas um item na lista para edição.", Me.B_Editar_Item_Lista, False, Nothing)
            Exit Sub
        End If

        Editar_Prod_Serv(Linha)

    End Sub
    ''' <summary>
    ''' Loads the item into the controller's current line, flags it as being edited and copies its
    ''' current Quantidade into Quantidade_Anterior before the user can change it, then focuses the
    ''' quantity box. On any exception the current line is reset with Nova_Linha, so the header is
    ''' not left holding a half-loaded item, and the error is shown.
    ''' </summary>
    Protected Overridable Sub Continua_Editar_Item(Item_Selecionado As Movimento_Item)
        Try
            Me.Controlador_Movimento.Controlador_Itens.Edita_Linha(Item_Selecionado)
            Me.Controlador_Movimento.Controlador_Itens.Linha.Editando = True
            'Necessario para diferenciar qual foi o ultimo valor da quantidade != da qtde do cabecalho
            'alem disso pode ser que o operador escolha editar a quantidade e cancelar com o sistema dando prejuizo.
            Me.Controlador_Movimento.Controlador_Itens.Linha.Quantidade_Anterior = Me.Controlador_Movimento.Controlador_Itens.Linha.Quantidade

            Me._UC_Movimento_Prod_Serv_Cabecalho.Qtde.Focus()
        Catch ex As Exception
            Me.Controlador_Movimento.Controlador_Itens.Nova_Linha()
            Me.Exibir_Dialogo("Atenção", ex.Message, Me.B_Editar_Item_Lista, False, Nothing)
        End Try

    End Sub
    ''' <summary>
    ''' Guards run in this order: effectivation, then an authorized model 55 document, then
    ''' validation, then a null line. Superusers go straight to Continua_Editar_Item, while everyone
    ''' else passes through Permite_Editar_Prod_Serv.
    ''' </summary>
    Sub Editar_Prod_Serv(ByVal Linha As Movimento_Item)

        If Controlador_Movimento.Linha.Efetivado_Estoque = True OrElse Controlador_Movimento.Linha.Efetivado_Financeiro = True Then
            Me.Exibir_Dialogo("Atenção", "Esta " & Controlador_Movimento.Entrada_Saida_Minusculo & " já foi efetivada e não pode ser editada.", Me.B_Editar_Item_Lista, False, Nothing)
            Exit Sub
        End If

        'Tratamento para não dar erro na transmissao + Sintegra + SputIt
        If Controlador_Movimento.Controlador_Documentos_Fiscais.Tem_Documento("55") Then
            If Not String.IsNullOrWhiteSpace(Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("55").Protocolo_Autorizacao) Then
                Me.Exibir_Dialogo("Atenção", "Esta " & Controlador_Movimento.Entrada_Saida_Minusculo & " já teve a NF-e autorizada e não pode ser editada.", Me.B_Editar_Item_Lista, False, Nothing)
                Exit Sub
            End If
        End If


        'Verifica todos os campos que não podem ficar em branco
        If Validar_Dados_Linha_Item(B_Editar_Item_Lista) = False Then
            Exit Sub
        End If

        If Linha Is Nothing Then
            Me.Exibir_Dialogo("Atenção", "Selecione um produto ou serviço para editar.", Me.B_Editar_Item_Lista, False, Nothing)
            Exit Sub
        End If

        If Not Ambiente.Usuario_Atual.Instancia.Superusuario Then
            Permite_Editar_Prod_Serv(Linha)
        Else
            Continua_Editar_Item(Linha)
        End If
    End Sub
    ''' <summary>
    ''' Because of OrElse, PODE_LIBERAR_EXCLUIR_PRODUTOS is consulted only when
    ''' EXIGE_SENHA_PARA_EDITAR_ITENS is set. When that check returns False this method does nothing
    ''' further, so no edit starts and no message is shown from here.
    ''' </summary>
    Overridable Sub Permite_Editar_Prod_Serv(Linha As Movimento_Item)

        'nova regra, se a configuracao não existir ou não exigir senha para editar itens não precisa ver se o usuario tem permissao, ele edita
        If Not Controlador_Movimento.Configuracoes_Movimento.EXIGE_SENHA_PARA_EDITAR_ITENS _
        OrElse Controlador_Movimento.Permissoes_Movimento.PODE_LIBERAR_EXCLUIR_PRODUTOS(Controlador_Movimento.Configuracoes_Movimento.EXIGE_SENHA_PARA_EDITAR_ITENS) Then

            Continua_Editar_Item(Linha)

        End If


    End Sub

#Region " Apagar Movimento "

    ''' <summary>
    ''' Deleting the whole movement requires, in order, a saved movement, the PODE_APAGAR_MOVIMENTO
    ''' permission and the PASTA_E_BOTAO_1 security check for this screen's security name. It is
    ''' also refused when the branch uses fiscal modules and a fiscal document is associated, or
    ''' when a model 55 document has a non-empty authorization protocol.
    ''' </summary>
    Private Sub B_Apagar_Movimento_MouseUp(sender As Object, e As RoutedEventArgs) Handles Apagar_Movimento.MouseUp

        If Controlador_Movimento.Linha.Ordem = 0 Then
            Me.Exibir_Dialogo("Atenção", "Encontre ou grave uma " & Controlador_Movimento.Entrada_Saida_Minusculo & ".", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)

            Exit Sub
        ElseIf Controlador_Movimento.Permissoes_Movimento.PODE_APAGAR_MOVIMENTO("O funcionário '" + Ambiente.Usuario_Atual.Instancia.Apelido + "' não tem permissão para apagar " & Controlador_Movimento.Entrada_Saida_Minusculo & ".") = False Then
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "O funcionário '" + Ambiente.Usuario_Atual.Instancia.Apelido + "' não tem permissão para apagar " & Controlador_Movimento.Entrada_Saida_Minusculo & ".", Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.MAXIMO_90, Nothing, Me.Retorna_Objeto_Foco_Aba_Atual, Nothing, "", TextAlignment.Center, False, True, False)

            Exit Sub

        ElseIf Seguranca.Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, Me.Nome_Tela_Seguranca,
                                                               Seguranca.Classe_Segurancas.Tipo_Funcao.PASTA_E_BOTAO_1,
                                                               Me.B_Gravar, "", True) = False Then
            ' Consultar_Seguranca is given B_Gravar and True, and this branch shows no dialog of
            ' its own before returning.
            Exit Sub
        ElseIf Ambiente.Filial_Atual.Instancia.Utilizo_Modulos_Fiscais AndAlso (Controlador_Movimento.Existe_Documento_Fiscal_Associado()) Then
            Me.Exibir_Dialogo("Atenção", "Por utilizar o sistema para emissão de Documentos Fiscais, esta função está desabilitada.", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
            Exit Sub
        ElseIf Controlador_Movimento.Controlador_Documentos_Fiscais.Tem_Documento("55") AndAlso Not String.IsNullOrEmpty(Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("55").Protocolo_Autorizacao) Then
            Me.Exibir_Dialogo("Atenção", "Essa " & Controlador_Movimento.Entrada_Saida_Minusculo & " teve uma NF-e emitida e autorizada. Essa nota deve ser enviada para o Sintegra / Sped Fiscal. Por esse motivo não é possível apagá-la.", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
            Exit Sub
        End If

        ' The warning says stock and financial records are not undone by deleting; the dialog only
        ' asks, and the actual deletion depends on OnDialogConcluded, attached to its completion
        ' event.
        Dim dialogo As New S9_Funcoes.Dialogo(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "Ao apagar uma " & Controlador_Movimento.Entrada_Saida_Minusculo & " seu estoque ou movimentação financeira não serão apagados. Deseja prosseguir e apagar a " & Controlador_Movimento.Entrada_Saida_Minusculo & "?",
                                              {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", S9_Funcoes.Tamanhos_Dialogo_Modal.MAXIMO_90, Nothing, Me._UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ, False, "", True, False)
        AddHandler dialogo.Dialogo_Concluido, AddressOf OnDialogConcluded

    End Sub

#End Region
    ''' <summary>
    ''' Acts only when the movement is effectivated in stock or finance. It awaits
    ''' Funcoes_Desefetivar and stops when that returns False. Otherwise it opens the first item for
    ''' editing and explains that the header cannot be edited while stock is effectivated.
    ''' </summary>
    Private Async Sub B_Desefetivar_Movimento_MouseUp(sender As Object, e As RoutedEventArgs) Handles Desefetivar_Movimento.MouseUp
        If Controlador_Movimento.Linha.Efetivado_Estoque = True OrElse Controlador_Movimento.Linha.Efetivado_Financeiro = True Then

            Dim Permitiu_Desefetivar_Estoque As Boolean = Await Funcoes_Desefetivar()

            'Se não possui opcao para baixar estoque, tambem nao poderá haver a opcao da nota
            If Permitiu_Desefetivar_Estoque = False Then
                Exit Sub
            End If


            ' With an empty item list, Linha_Item is Nothing and the handler ends without opening
            ' an editor or showing a message.
            Dim Linha_Item As Movimento_Item = Me.Controlador_Movimento.Controlador_Itens.Lista.FirstOrDefault

            If Linha_Item IsNot Nothing Then

                Editar_Prod_Serv(Linha_Item)
                Me.Exibir_Dialogo("Atenção", "Não é possível editar o cabeçalho do movimento enquanto o estoque estiver efetivado. Após a desefetivação, edite o cabeçalho do movimento.", Me.Desefetivar_Movimento)

            End If

        End If
    End Sub

    ''' <summary>
    ''' Unlike the click handlers, every refusal here is thrown as an exception, so the caller must
    ''' catch it and show the message. Importing is blocked when the movement is effectivated, when
    ''' both product and service imports are disabled (disabling only one still allows it), when the
    ''' running version is CHECK_OUT, or when the user lacks the import permission.
    ''' </summary>
    Public Sub Importar_Itens()
        If Controlador_Movimento.Linha.Efetivado_Estoque = True Or Controlador_Movimento.Linha.Efetivado_Financeiro = True Then
            Throw New InvalidOperationException("Essa " + Controlador_Movimento.Entrada_Saida_Minusculo + " já está efetivada e não é possível alterá-la.")
        End If

        If Controlador_Movimento.Configuracoes_Movimento.NAO_PERMITE_IMPORTAR_PRODUTOS AndAlso Controlador_Movimento.Configuracoes_Movimento.NAO_PERMITE_IMPORTAR_SERVICOS Then
            Throw New Exception("Esta tela está configurada para não permitr importar produtos / serviços de outras operações.")
        End If

        If Ambiente.Sistema.Instancia.Versao_ACP_Rodando = Ambiente.Versao_Shop.CHECK_OUT Then
            Throw New Exception(Ambiente.Sistema.Mensagem_Padrao_Para_Corporate)
        End If

        If Controlador_Movimento.Permissoes_Movimento.PODE_IMPORTAR_PROD_SERV_OUTRA_OPERACAO("O funcionário '" + Ambiente.Usuario_Atual.Instancia.Apelido + "' não tem permissão para importar produtos/serviços de outra operação.") = False Then
            Throw New Exception("O funcionário '" + Ambiente.Usuario_Atual.Instancia.Apelido + "' não tem permissão para importar produtos/serviços de outra operação.")
        End If

        ' A separate auxiliary controller, flagged with Busca_Importacao_Itens and with cleared
        ' filters, is handed to Buscar_Movimento, so the search runs on it rather than on this
        ' screen's own Controlador_Movimento.
        Dim Controlador_Movimento_Entrada_AUX As New Classe_Movimento_Saida_Tela_Saida_Especial
        Controlador_Movimento_Entrada_AUX.Busca_Importacao_Itens = True

        Controlador_Movimento_Entrada_AUX.Controlador_Filtros.Limpar_Propriedades()
        Buscar_Movimento(Me.Tela_Raiz, Me.Tela_Em_Si, Retorna_Objeto_Foco_Aba_Atual, Controlador_Movimento_Entrada_AUX, True, False)

    End Sub

#Region " Sobreposições para binds "


#End Region
End Class
