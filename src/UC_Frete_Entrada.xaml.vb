' A WPF control edits the freight part of an entry movement: it binds its fields to the parent
' screen's movement controller and opens the side screens for freight payment, the carrier search,
' the waybill, the delivery volumes and a description help popup. Configurar must run first,
' because every handler reads the parent screen and controller it stores. Freight payment is
' opened only after an ordered chain of checks passes, and each failed check puts an error on its
' field and shows a dialog. A value typed in the value screen is checked, written to the movement
' line as the freight total, and followed by a tax recalculation of the items and a reload of the
' screen totals.
Imports System.Windows
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

Public Class FreteEntradaControl


#Region "Variáveis Globais"
    ''' <summary>
    ''' Parent screen given to Configurar; its root and inner containers host every dialog and side
    ''' screen opened here, so it is Nothing until Configurar runs.
    ''' </summary>
    Private _Tela_Pai As MovementScreenBase
    ''' <summary>
    ''' Movement controller taken from the parent; it is the binding source and holds the line that
    ''' the freight values and checks read and write.
    ''' </summary>
    Private _Controlador_Movimento As Classe_Movimento
    ''' <summary>
    ''' Help popup kept between clicks so a new one is created only when none exists or the last one
    ''' has closed.
    ''' </summary>
    Private _ajudaDescricaoAbaEntrega As Ajuda_Descricao_Aba_Entrega
#End Region

#Region "Public"
    ''' <summary>
    ''' Must be called once before the user can click anything here, since every handler
    ''' dereferences the fields set in this method.
    ''' </summary>
    Public Sub Configurar(Tela_Pai As MovementScreenBase)

        _Tela_Pai = Tela_Pai

        ' Taken from the parent rather than passed in, so both share one controller and changes
        ' made here show on the parent screen.
        _Controlador_Movimento = _Tela_Pai.Controlador_Movimento

        ' The boxes stand for the movement's members (who pays, the freight values, the carrier, the description).
        Pago_Por.Lista = JaltaRio_Funcoes.Ex_Enumeradores.Listar(Of Enumerador.Tipo_Recebimento_Frete)(Nothing)
        ' Set after the payment-type list is filled, so bindings resolve against the controller's
        ' members from then on.
        Me.DataContext = _Controlador_Movimento

    End Sub
#End Region

#Region "Eventos"
    ''' <summary>
    ''' Checks run in a fixed order and the first failure stops the click, so the user fixes one
    ''' field at a time before the payment screen opens.
    ''' </summary>
    Private Sub B_Informar_Pagamento_Frete_Click(sender As Object, e As RoutedEventArgs) Handles B_Informar_Pagamento_Frete.Click

        ' Clears error marks left by an earlier click, so only the field that fails now shows a
        ' message.
        Funcoes.Limpa_Mensagens_Erro(Me)

        ' The parent must be a Tela_Movimento_Entrada; with any other parent type CType throws an
        ' InvalidCastException.
        Dim Tela_UC_Movimento_Entrada = CType(_Tela_Pai, Tela_Movimento_Entrada)

        ' This check applies to every payment type: a default freight account of 0 counts as not
        ' configured, and the dialog names the screen settings where it is set.
        If Tela_UC_Movimento_Entrada.Controlador_Movimento.Configuracoes_Movimento.PLANO_DE_CONTAS_FRETE_PADRAO = 0 Then

            Dialogo.Exibir(_Tela_Pai.Tela_Raiz,
                            _Tela_Pai.Tela_Em_Si,
                            "Atenção",
                            "É necessário informar o Plano de Contas 3, referente ao Pagamento de Frete, acessando as Configurações da tela, aba 'Padrões'.",
                            Nothing,
                            Nothing,
                            False,
                            "",
                            Tamanhos_Dialogo_Modal.Medio,
                            Nothing,
                            Me.B_Informar_Pagamento_Frete,
                            Nothing,
                            "",
                            TextAlignment.Center,
                            False,
                            True,
                            False)

            Exit Sub

        End If

        ' The remaining checks apply only when freight is paid together with the entry; other
        ' payment types go straight to the payment screen.
        If _Controlador_Movimento.Linha.Tipo_Recebimento_Frete_Enum = Enumerador.Tipo_Recebimento_Frete.Pago_Junto Then

            ' A summed separate freight value of 0 counts as missing, so a zero freight cannot be
            ' paid together.
            If _Controlador_Movimento.Linha.Frete_Valor_Separado_Somado = 0 Then

                Valor_Pago_Separado.Mensagem_Erro = "O campo 'Valor Frete' deve ser preenchido."

                Dialogo.Exibir(_Tela_Pai.Tela_Raiz,
                               _Tela_Pai.Tela_Em_Si,
                               "Atenção",
                               Valor_Pago_Separado.Mensagem_Erro,
                               Nothing,
                               Nothing,
                               False,
                               "",
                               Tamanhos_Dialogo_Modal.Medio,
                               Nothing,
                               Me.Valor_Pago_Separado,
                               Nothing,
                               "",
                               TextAlignment.Center,
                               False,
                               True,
                               False)

                Exit Sub

            ElseIf Tela_UC_Movimento_Entrada.Controlador_Movimento.Controlador_Movimento_Entrega.Detalhe_Transportadora.Valor_Chave Is Nothing OrElse Tela_UC_Movimento_Entrada.Controlador_Movimento.Controlador_Movimento_Entrega.Detalhe_Transportadora.Valor_Chave = 0 Then

                ' A carrier key that is Nothing or 0 means no carrier was picked; OrElse stops
                ' before the comparison when the key is Nothing.
                Busca_Transportadora.Mensagem_Erro = "O campo 'Transportadora' deve ser preenchido."

                Dialogo.Exibir(_Tela_Pai.Tela_Raiz,
                               _Tela_Pai.Tela_Em_Si,
                               "Atenção",
                               Busca_Transportadora.Mensagem_Erro,
                               Nothing,
                               Nothing,
                               False,
                               "",
                               Tamanhos_Dialogo_Modal.Medio,
                               Nothing,
                               Me.Busca_Transportadora,
                               Nothing,
                               "",
                               TextAlignment.Center,
                               False,
                               True,
                               False)

                Exit Sub

            ElseIf Tela_UC_Movimento_Entrada.Controlador_Movimento.Controlador_Movimento_Entrega.Detalhe_Transportadora.Valor_Adicional Is Nothing OrElse Tela_UC_Movimento_Entrada.Controlador_Movimento.Controlador_Movimento_Entrega.Detalhe_Transportadora.Valor_Adicional = 0 Then

                ' The carrier's extra value must also be set and non-zero, and the message ties it
                ' to a client on the carrier record, so a carrier without one is rejected here.
                Busca_Transportadora.Mensagem_Erro = "Para utilizar frete com uma transportadora, deve-se informar um cliente no cadastro de transportadoras."

                Dialogo.Exibir(_Tela_Pai.Tela_Raiz,
                               _Tela_Pai.Tela_Em_Si,
                               "Atenção",
                               Busca_Transportadora.Mensagem_Erro,
                               Nothing,
                               Nothing,
                               False,
                               "",
                               Tamanhos_Dialogo_Modal.Medio,
                               Nothing,
                               Me.Busca_Transportadora,
                               Nothing,
                               "",
                               TextAlignment.Center,
                               False,
                               True,
                               False)

                Exit Sub

            ElseIf String.IsNullOrWhiteSpace(_Controlador_Movimento.Linha.Frete_Descricao_Conta) Then

                ' Blank or whitespace-only text counts as an empty description.
                Descricao_Frete.Mensagem_Erro = "O campo 'Descrição' deve ser preenchido."

                Dialogo.Exibir(_Tela_Pai.Tela_Raiz,
                               _Tela_Pai.Tela_Em_Si,
                               "Atenção",
                               Descricao_Frete.Mensagem_Erro,
                               Nothing,
                               Nothing,
                               False,
                               "",
                               Tamanhos_Dialogo_Modal.Medio,
                               Nothing,
                               Me.Descricao_Frete,
                               Nothing,
                               "",
                               TextAlignment.Center,
                               False,
                               True,
                               False)

                Exit Sub

            End If

        End If

        ' The payment screen is built by the entry screen, which is one more reason the parent
        ' cast above is needed.
        Dim UC_Movimento_Recebimento_Pagamento_Frete As ReceiptPaymentScreen = Tela_UC_Movimento_Entrada.Instanciar_UC_Movimento_Recebimento_Pagamento_Frete()

        ' Handlers are attached before the screen is shown, so a confirm or cancel from it always
        ' reaches them.
        AddHandler UC_Movimento_Recebimento_Pagamento_Frete.Confirmou,
        Sub()

            Limpa_Mensagens_Erro(Me)

            ' A confirmed payment can change freight data, so item taxes are reconfigured before
            ' focus goes back to the button.
            _Tela_Pai.Controlador_Movimento.Controlador_Itens.Configurar_Impostos_Itens()

            B_Informar_Pagamento_Frete.Focus()

        End Sub

        ' Cancelling only restores focus; no error clearing and no recalculation take place.
        AddHandler UC_Movimento_Recebimento_Pagamento_Frete.Cancelou, Sub() B_Informar_Pagamento_Frete.Focus()

        ' The fourth argument is True here, as in every other Exibir_Tela call in this control.
        Modulo_Animacoes.Exibir_Tela(UC_Movimento_Recebimento_Pagamento_Frete, _Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

    End Sub
    Private Sub B_Conhecimento_Click() Handles B_Conhecimento.Click

        ' An Ordem of 0 means the movement has not been found or saved yet, so there is no key for
        ' the waybill screen to load.
        If _Tela_Pai.Controlador_Movimento.Linha.Ordem = 0 Then

            Dialogo.Exibir(_Tela_Pai.Tela_Raiz,
                      _Tela_Pai.Tela_Em_Si,
                      "Atenção",
                      "Encontre ou grave uma " & _Tela_Pai.Controlador_Movimento.Entrada_Saida_Minusculo & ".",
                      Nothing,
                      Nothing,
                      False,
                      "",
                      Tamanhos_Dialogo_Modal.Medio,
                      Nothing,
                      Me.B_Conhecimento,
                      Nothing,
                      "",
                      TextAlignment.Center,
                      False,
                      True,
                      False)

            Exit Sub

        End If

        ' The waybill screen gets only the movement's Ordem, read after the check above has ruled
        ' out 0.
        Dim UC_Entrega_Conhecimento_Frete As New UC_Entrega_Conhecimento_Frete(_Tela_Pai.Controlador_Movimento.Linha.Ordem)

        Modulo_Animacoes.Exibir_Tela(UC_Entrega_Conhecimento_Frete, _Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

    End Sub
    Private Sub Busca_Transportadora_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_Transportadora.Clicou_Lupa

        Exibir_Tela_Busca_Transportadora()

    End Sub
    ''' <summary>
    ''' The carrier search opens with the text already typed in the carrier box, and the chosen
    ''' carrier's Ordem becomes the value the delivery controller saves.
    ''' </summary>
    Private Sub Exibir_Tela_Busca_Transportadora()

        Dim Tela As New Tela_Busca_Simples(Of S9DbContext, Frete, Frete_Transportadora_Busca, Classe_Frete_Transportadora, UC_Tela_Transportadora)("Transportadoras - Busca",
                                                                                                                                                     {"Busca_Simples_Transporte"},
                                                                                                                                                     "Estilo_Expander_Busca_Movimento",
                                                                                                                                                     "Estilo_Borda_Externa_Movimento",
                                                                                                                                                     "Nome",
                                                                                                                                                     New UC_Frete_Busca_Filtro_Transportadora, Nothing, Nothing, False, False,
                                                                                                                                                     Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False,
                                                                                                                                                     Ambiente.Versao_Shop.Todas, Nothing, Nothing, Nothing, "", Nothing)

        Tela.Width = 900

        Tela.Height = 500

        ' Width and height are set before Abrir_Selecao, which opens the search with the carrier
        ' box text as its starting value.
        Tela.Abrir_Selecao(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, Me, Busca_Transportadora.Text, New Thickness(), Nothing, False, True, True, True, True)

        AddHandler Tela.Terminou_Pesquisa, Sub(Cancelado As Boolean, Entidade_Selecionada As Frete_Transportadora_Busca)

                                               Busca_Transportadora.Focus()

                                               ' On cancel only focus moves back, and any carrier
                                               ' already picked stays as it was.
                                               If Cancelado Then

                                               Else

                                                   ' The controller is cast to the entry-screen class
                                                   ' to reach its delivery controller; with any other
                                                   ' controller type the cast throws.
                                                   Dim Detalhe_Transportadora As Detalhes_Sub_Tabela(Of View_Frete_Transporte_Transportadora) = CType(_Controlador_Movimento, Classe_Movimento_Entrada_Tela_Entrada).Controlador_Movimento_Entrega.Detalhe_Transportadora

                                                   ' Only Valor_Salvar is written; the key and extra
                                                   ' value read by the payment checks come from this
                                                   ' detail and not from this handler.
                                                   Detalhe_Transportadora.Valor_Salvar = Entidade_Selecionada.Ordem

                                               End If

                                           End Sub

    End Sub
    Private Sub B_Ajuda_Descricao_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Descricao.MouseUp

        ' Clicking while the popup is open does nothing, so repeated clicks never stack popups; a
        ' closed popup is replaced by a new instance, not reopened.
        If _ajudaDescricaoAbaEntrega Is Nothing OrElse _ajudaDescricaoAbaEntrega.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then

            _ajudaDescricaoAbaEntrega = New Ajuda_Descricao_Aba_Entrega

            _ajudaDescricaoAbaEntrega.Mostrar(Me, B_Ajuda_Descricao, Nothing)

        End If

    End Sub
    Private Sub B_Volumes_Click(sender As Object, e As RoutedEventArgs) Handles B_Volumes.Click

        ' Same rule as the waybill button: volumes need a saved or loaded movement with a non-zero
        ' Ordem.
        If _Tela_Pai.Controlador_Movimento.Linha.Ordem = 0 Then

            Dialogo.Exibir(_Tela_Pai.Tela_Raiz,
                        Tela_Em_Si,
                        "Atenção",
                        "Encontre ou grave uma " & _Tela_Pai.Controlador_Movimento.Entrada_Saida_Minusculo & ".",
                        Nothing,
                        Nothing,
                        False,
                        "",
                        Tamanhos_Dialogo_Modal.Medio,
                        Nothing,
                        Me.B_Volumes,
                        Nothing,
                        "",
                        TextAlignment.Center,
                        False,
                        True,
                        False)

            Exit Sub

        End If

        Dim UC_Endereco_Entrega_Volumes As New UC_Endereco_Entrega_Volumes

        AddHandler UC_Endereco_Entrega_Volumes.Fechou,
        Sub()

            B_Volumes.Focus()

        End Sub

        ' The volumes screen works on the movement's own delivery controller, so edits made there
        ' land on this movement; it is assigned before the screen is shown.
        UC_Endereco_Entrega_Volumes.Controlador_Movimento_Entrega = _Tela_Pai.Controlador_Movimento.Controlador_Movimento_Entrega

        Modulo_Animacoes.Exibir_Tela(UC_Endereco_Entrega_Volumes, _Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, UC_Endereco_Entrega_Volumes.B_Voltar)

    End Sub
    ''' <summary>
    ''' Being WithEvents, each new instance assigned on a click takes the two handlers below, and
    ''' the instance it replaces loses them.
    ''' </summary>
    Private WithEvents _Tela_Informar_Valor As Tela_Informar_Valor
    Private Sub B_Informar_Valor_Frete_Click(sender As Object, e As RoutedEventArgs) Handles B_Informar_Valor_Frete.Click

        ' A new value screen is built on every click, so an earlier entry does not carry over into
        ' the next one.
        _Tela_Informar_Valor = New Tela_Informar_Valor("Frete", Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, 7, 2)

        Modulo_Animacoes.Exibir_Tela(_Tela_Informar_Valor, _Tela_Pai.Grid_Raiz, _Tela_Pai.Grid_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

    End Sub
    Private Sub _Tela_Informar_Valor_Confirmou(Valor As Decimal) Handles _Tela_Informar_Valor.Confirmou

        ' The value is passed on as a callback of Ocultar_Tela, so the check and the recalculation
        ' are handed to the same call that hides the value screen.
        Modulo_Animacoes.Ocultar_Tela(_Tela_Informar_Valor, 300, 0, True, Sub() Confirmar_Valor_Frete(Valor), False, Nothing)

    End Sub
    Private Sub _Tela_Informar_Valor_Voltar() Handles _Tela_Informar_Valor.Voltar

        Modulo_Animacoes.Ocultar_Tela(_Tela_Informar_Valor,
                                      300, 0, True,
                                      Sub()

                                          B_Informar_Valor_Frete.Focus()

                                      End Sub,
                                      False, Nothing)

    End Sub
    ''' <summary>
    ''' Takes the freight informed as the purchase's freight, which Configurar_Impostos_Itens then spreads over its products
    ''' in proportion to their totals (each item's Frete_Valor). Returns why it cannot (a negative value, or no product
    ''' to carry it); empty when done.
    ''' </summary>
    Private Function Validar_Frete_Tela(Valor As Decimal) As Task(Of String)
        ' For example, -10 is rejected here and nothing is written to the line.
        If Valor < 0 Then Return Task.FromResult("O valor do frete não pode ser negativo.")
        Dim Itens = _Controlador_Movimento.Controlador_Itens.Lista_Produtos_Sem_Excluidos
        ' An empty product list blocks only positive freight: 0 with no products still passes and
        ' sets the total to 0, while 50 with no products is refused.
        If Itens.Count = 0 AndAlso Valor > 0 Then Return Task.FromResult("Informe os produtos da entrada antes do frete.")
        ' The freight total is written only after both checks pass, so a refused value leaves the
        ' earlier total in place.
        _Controlador_Movimento.Linha.Frete_Valor_Somado = Valor
        Return Task.FromResult("")
    End Function

    ''' <summary>
    ''' Runs once the value screen is hidden; an empty message from the check means the value was
    ''' stored and the recalculation can follow.
    ''' </summary>
    Private Async Sub Confirmar_Valor_Frete(Valor As Decimal)

        Dim Mensagem As String = Await Validar_Frete_Tela(Valor)

        If String.IsNullOrEmpty(Mensagem) Then

            ' Item taxes are reconfigured from the new freight total first, and the screen totals
            ' are reloaded right after, in that order.
            _Tela_Pai.Controlador_Movimento.Controlador_Itens.Configurar_Impostos_Itens()

            _Controlador_Movimento.Carregar_Totais_Tela_Movimento()

            ' After a valid value, focus moves on to the payment-type box.
            Funcoes.Focar_Elemento(Pago_Por)

        Else

            ' On a refused value, focus goes back to the button so the user can enter the value
            ' again.
            Funcoes.Focar_Elemento(B_Informar_Valor_Frete)

            ' This dialog uses the same grid containers that hosted the value screen, not the root
            ' and inner screens the other dialogs here use.
            Dialogo.Exibir(_Tela_Pai.Grid_Raiz,
                           _Tela_Pai.Grid_Em_Si,
                           "Atenção",
                           Mensagem,
                           Nothing,
                           Nothing,
                           False,
                           "",
                           Tamanhos_Dialogo_Modal.Medio,
                           Nothing,
                           Me.B_Informar_Valor_Frete,
                           Nothing,
                           "",
                           TextAlignment.Center,
                           False,
                           True,
                           False)

        End If

    End Sub
#End Region

End Class
