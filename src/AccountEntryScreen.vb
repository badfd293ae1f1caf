' Handles the option menu and the payment-method clicks of an accounts payable/receivable entry
' screen, opening the chosen overlay over Tela_Em_Si through Exibir_Tela. Controlador supplies the
' pay/receive type, the current account line, permissions, configuration and lookups, so every
' branch reads it before choosing what to show. Menu choices are checked against permissions and
' account state before any overlay is built. Row clicks turn the selected row's paid/received type
' and its related order fields into one of several link screens. The cancel screen and the dirty
' checker are instance state kept across calls.
Imports System.Windows
Imports S9_Classes
Imports S9_Funcoes

Partial Public Class AccountEntryScreen
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    ''' <summary>
    ''' Reflete o conhecimento das classes que o utiliza
    ''' </summary>
    Public ReadOnly Controlador As S9_Classes.Classe_Financeiro_Contas_Lancamento_v2

#Region "   MEMBROS DE INSTANCIA    "

    ''' <summary>
    ''' Created on the first allowed cancel and reused afterwards, so the same cancel screen
    ''' instance, with whatever state it holds, comes back on each later cancel.
    ''' </summary>
    Private _Tela_Cancelar As Tela_Contas_Pagar_Receber_Lancamento_Cancelar_Conta
    ''' <summary>
    ''' Only IsDirty is read here, to block cancelling while edits are unsaved; WithEvents lets
    ''' handlers bind to the checker's events.
    ''' </summary>
    Private WithEvents _DChecker As S9_DirtyChecker.DirtyChecker

#End Region

#Region "   EVENTOS DO MENU "

    ''' <summary>
    ''' Dispatches on the clicked item's header, read late-bound from OriginalSource and uppercased,
    ''' so "menu_cancelar_conta" matches the same case as "MENU_CANCELAR_CONTA". A header matching
    ''' no case does nothing.
    ''' </summary>
    Private Sub Menu_Opcoes_Click(sender As Object, e As RoutedEventArgs)
        Dim menu_header = e.OriginalSource.Header.ToString.ToUpper

        Select Case menu_header
            Case "MENU_CONFIGURAR_TELA"

                ' Pay and receive each check their own configuration permission. A denied user
                ' gets a dialog that returns focus to B_Novo, and the method returns before any
                ' screen is built. A type that is neither value skips both checks.
                If Controlador.Tipo_RecPag.Equals(S9_Ambiente.Enumerador.Financeiro.Pagar_Receber.Pagar) Then
                    If Not Classe_Permissoes_Telas_Configuracao.LANCAMENTO_CONTA_A_PAGAR Then
                        Dialogo.Exibir(Tela_Raiz, Me.Tela_Em_Si, "Atenção", "O funcionário '" & S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para abrir a tela de configurações.", , , , , 1, , Me.B_Novo)
                        Return
                    End If
                ElseIf Controlador.Tipo_RecPag.Equals(S9_Ambiente.Enumerador.Financeiro.Pagar_Receber.Receber) Then

                    If Not Classe_Permissoes_Telas_Configuracao.LANCAMENTO_CONTAS_RECEBER Then
                        Dialogo.Exibir(Tela_Raiz, Me.Tela_Em_Si, "Atenção", "O funcionário '" & S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para abrir a tela de configurações.", , , , , 1, , Me.B_Novo)
                        Return
                    End If
                End If
                ' Any type other than Pagar gets the receivables control. Either control is built
                ' fresh from Controlador.Configuracoes on every opening, and the opening is logged
                ' under the matching screen.
                If Me.Controlador.Tipo_RecPag = S9_Ambiente.Enumerador.Financeiro.Pagar_Receber.Pagar Then
                    _Tela_Configuracao = New UC_Financeiro_Configuracao_Lancamento_Contas_Pagar(Me.Controlador.Configuracoes)
                    S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.BARRA, S9_Classe_Dados.Util.Log.Enum.Telas.Configurações_da_Tela__Contas_a_Pagar, S9_Classe_Dados.Util.Log.Enum.Acao_BASICO.Abrir)
                Else 'caso tipo_recpag.receber
                    _Tela_Configuracao = New UC_Financeiro_Configuracao_Lancamento_Recebiveis(Me.Controlador.Configuracoes)
                    S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.BARRA, S9_Classe_Dados.Util.Log.Enum.Telas.Configurações_da_Tela__Contas_a_Receber, S9_Classe_Dados.Util.Log.Enum.Acao_BASICO.Abrir)
                End If

                ' FocusNextInConfiguration is passed to Exibir_Tela as a callback together with
                ' the other arguments.
                Exibir_Tela(_Tela_Configuracao, Tela_Raiz, Tela_Em_Si, True, 300, , , AddressOf FocusNextInConfiguration)
            ' The conditions are tested in order: receivable permission, a located account, no
            ' unsaved edits, not already cancelled. Only the first failing one shows its dialog.
            ' The overlay opens only when all of them pass.
            Case "MENU_CANCELAR_CONTA"
                'verificar se é recebivel para permissão
                If Controlador.Tipo_RecPag = S9_Ambiente.Enumerador.Financeiro.Pagar_Receber.Receber _
                AndAlso Not Controlador.Permissoes.FIN_LANC_PERM_CANCELAR_CONTA_REC Then
                    ' This branch has no Return, but being part of the ElseIf chain it still ends
                    ' the case without opening the cancel screen.
                    Dialogo.Exibir(Tela_Raiz, Me.Tela_Em_Si, "Erro", "O funcionário '" & S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para cancelar um recebível.", , , , , 1, , Me.DataGrid_Resultados)
                ElseIf Controlador.Linha.Ordem = 0 Then
                    ' Ordem 0 on the current line means no account has been loaded, so the user is
                    ' sent to B_Buscar.
                    Dialogo.Exibir(Tela_Raiz, Me.Tela_Em_Si, "Atenção", "Localize a conta que será cancelada.", , , , , 1, , Me.B_Buscar)
                    Return
                ElseIf Me._DChecker.IsDirty Then
                    ' Cancelling with pending edits is refused and focus goes to B_Gravar, so the
                    ' edits must be saved before the account can be cancelled.
                    Dialogo.Exibir(Tela_Raiz, Me.Tela_Em_Si, "Atenção", "Existem alterações não gravadas. Antes de cancelar a conta, é necessário gravar as alterações.", , , , , 1, , Me.B_Gravar)
                    Return
                ElseIf Controlador.Linha.Situacao = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Financeiro.Situacao_Conta.Cancelada) Then
                    Dialogo.Exibir(Tela_Raiz, Me.Tela_Em_Si, "Atenção", "Esta conta já está cancelada.", , , , , 1, , Me.B_Buscar)
                    Return
                Else
                    If _Tela_Cancelar Is Nothing Then
                        _Tela_Cancelar = New Tela_Contas_Pagar_Receber_Lancamento_Cancelar_Conta
                        ' Gives the cancel screen a reference to this screen, set once when the
                        ' instance is first created.
                        _Tela_Cancelar.Tela_Pai = Me
                    End If
                    Exibir_Tela(_Tela_Cancelar, Tela_Raiz, Tela_Em_Si, True, 300)
                End If

            Case "MENU_CONTAGEM_CONTA"
                ' The count comes from the controller. The message joins the lowercased type name,
                ' the current branch code and the number, so a count of 12 ends the text with ":
                ' 12".
                Dim Numero_Contas_Lancamento = Me.Controlador.Numero_Total_De_Contas_Pendentes
                Dialogo.Exibir(Tela_Raiz, Me.Tela_Em_Si, "Atenção", "Quantidade de contas a " & JaltaRio_Funcoes.Ex_Enumeradores.Ler_Nome(Controlador.Tipo_RecPag).ToLower & " na filial " & S9_Ambiente.Ambiente.Filial_Atual.Instancia.Codigo & ": " & Numero_Contas_Lancamento, , , , , 1, , Me.B_Gravar)

            Case "MENU_CONTAS_PREVISTAS"
                ' A new forecast control is built for each opening. The controller fills the
                ' forecast data before the control is displayed, with focus then handled by
                ' FocusPrevistasCloseButton.
                _UC_Contas_Previstas = New PayableReceivableForecastControl(Controlador.Tipo_RecPag)
                Me.Controlador.Preencher_Contas_Previstas()

                Exibir_Tela(_UC_Contas_Previstas, Tela_Raiz, Me.Tela_Em_Si, True, 300, , , AddressOf FocusPrevistasCloseButton)

        End Select

    End Sub
#End Region

#Region "   EVENTOS DA LINHA    "
    ''' <summary>
    ''' Expects a row to be selected in DataGrid_Resultados, since its fields are read without a
    ''' check. The row's Tipo_Recebido_Pago is converted to the enum with Ler_Item, and that value
    ''' picks the branch and the link screen.
    ''' </summary>
    Private Sub Forma_Pagamento_Clicado(sender As Object, e As RoutedEventArgs)
        Dim Linha_Selecionada As S9_Classe_Dados.IFinanceiro_Contas = DataGrid_Resultados.SelectedItem

        'antes de qualquer click tem que saber qual tipo de tela é enviada
        If JaltaRio_Funcoes.Ex_Enumeradores.Ler_Item(Of S9_Ambiente.Enumerador.Financeiro.Tipos_De_Recebido_Pago, String)(Linha_Selecionada.Tipo_Recebido_Pago) = S9_Ambiente.Enumerador.Financeiro.Tipos_De_Recebido_Pago.Lancamento_Conta_Bancaria Then
            ' For bank entries on receivables, a non-zero relation order opens the link by the
            ' row's own Ordem. Otherwise a non-zero bank entry order opens the link by that order.
            ' Otherwise the link opens by Ordem with a different set of flags.
            If Linha_Selecionada.Pagar_Receber = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Financeiro.Pagar_Receber.Receber) Then
                If Not Linha_Selecionada.Ordem_Financeiro_Relacao = 0 Then
                    'Se a relação de contas é uma 'Conta_fatura_de_cartao, buscará as linhaa da tabela de Contas_Bancarias relacionado à conta
                    Dim Tela_Link_Banco As New Tela_Link_Conta_Bancaria(Linha_Selecionada.Ordem, True, False, False, False, True)
                    Exibir_Tela(Tela_Link_Banco, Tela_Raiz, Tela_Em_Si, True, 200)
                ElseIf Not Linha_Selecionada.Ordem_Lancamento_Bancario = 0 Then
                    Dim Tela_Link_Conta As New Tela_Link_Conta_Bancaria(Linha_Selecionada.Ordem_Lancamento_Bancario, True)
                    Exibir_Tela(Tela_Link_Conta, Tela_Raiz, Tela_Em_Si, True, 200)
                Else

                    Dim Tela_Link_Banco As New Tela_Link_Conta_Bancaria(Linha_Selecionada.Ordem, True, , True, False, False)
                    Exibir_Tela(Tela_Link_Banco, Tela_Raiz, Tela_Em_Si, True, 200)
                End If
            Else
                ' Covers every row whose code is not Receber. For a numeric field, comparing with
                ' Nothing is the same as comparing with 0, so this matches the zero test used
                ' above.
                If Not Linha_Selecionada.Ordem_Financeiro_Relacao = Nothing Then
                    'Se a relação de contas é uma 'Conta_fatura_de_cartao, buscará as linhaa da tabela de Contas_Bancarias relacionado à conta
                    Dim Tela_Link_Banco As New Tela_Link_Conta_Bancaria(Linha_Selecionada.Ordem, True, , , , True)
                    Exibir_Tela(Tela_Link_Banco, Tela_Raiz, Tela_Em_Si, True, 200)

                ElseIf Linha_Selecionada.Ordem_Renegociado_Agrupado Is Nothing Then
                    Dim Tela_Link_Banco As New Tela_Link_Conta_Bancaria(Linha_Selecionada.Ordem, True, True)
                    Exibir_Tela(Tela_Link_Banco, Tela_Raiz, Tela_Em_Si, True, 200)

                ElseIf Not Linha_Selecionada.Ordem_Lancamento_Bancario = Nothing Then
                    Dim Tela_Link_Conta As New Tela_Link_Conta_Bancaria(Linha_Selecionada.Ordem_Lancamento_Bancario, True)
                    Exibir_Tela(Tela_Link_Conta, Tela_Raiz, Tela_Em_Si, True, 200)
                Else
                    Dim Tela_Link_Banco As New Tela_Link_Conta_Bancaria(Linha_Selecionada.Ordem, True, , True)
                    Exibir_Tela(Tela_Link_Banco, Tela_Raiz, Tela_Em_Si, True, 200)
                End If

            End If

        ElseIf JaltaRio_Funcoes.Ex_Enumeradores.Ler_Item(Of S9_Ambiente.Enumerador.Financeiro.Tipos_De_Recebido_Pago, String)(Linha_Selecionada.Tipo_Recebido_Pago) = S9_Ambiente.Enumerador.Financeiro.Tipos_De_Recebido_Pago.Caixa _
            OrElse JaltaRio_Funcoes.Ex_Enumeradores.Ler_Item(Of S9_Ambiente.Enumerador.Financeiro.Tipos_De_Recebido_Pago, String)(Linha_Selecionada.Tipo_Recebido_Pago) = S9_Ambiente.Enumerador.Financeiro.Tipos_De_Recebido_Pago.Caixa_por_Lote Then
            Dim Linha_Parcela_Filha As Integer = 0
            ' A renegotiated row shows the cash link of the order returned by
            ' Retorna_Parcela_Filha. Any other row uses its own Ordem.
            If Linha_Selecionada.Ordem_Renegociado_Agrupado IsNot Nothing Then
                'Se a conta for uma parcela de renegociação de outras parcelas, mostrar a Tela_Link_Caixa relacionada à sua parcela Mãe agrupadora
                'pois as outras telas de link, embora tenham outras parcelas filhas mostram o valor de origem em seu cabeçalho sem retroceder
                'as informações de seu pai agrupador pois quando recebidos os dados já são os definitivos.
                Dim linha_agrupada As Integer = Controlador.Retorna_Parcela_Filha(Linha_Selecionada.Ordem)
                Linha_Parcela_Filha = linha_agrupada
            Else
                Linha_Parcela_Filha = Linha_Selecionada.Ordem
            End If
            Dim Tela_Link_Caixa As New Tela_Link_Caixa(Linha_Parcela_Filha)
            Exibir_Tela(Tela_Link_Caixa, Tela_Raiz, Tela_Em_Si, True, 200)
            ' The margin is applied after Exibir_Tela, on the instance already displayed.
            Tela_Link_Caixa.Margin = New Thickness(10, 40, 10, 20)

        ElseIf JaltaRio_Funcoes.Ex_Enumeradores.Ler_Item(Of S9_Ambiente.Enumerador.Financeiro.Tipos_De_Recebido_Pago, String)(Linha_Selecionada.Tipo_Recebido_Pago) = S9_Ambiente.Enumerador.Financeiro.Tipos_De_Recebido_Pago.Lancamento_de_Produto_ou_Servico Then
            Dim Tela_Link_Produto_Servico As New Tela_Link_Varias_Contas(Linha_Selecionada.Ordem, Tela_Raiz, False)

            Exibir_Tela(Tela_Link_Produto_Servico, Tela_Raiz, Tela_Em_Si, True, 200)

        ElseIf JaltaRio_Funcoes.Ex_Enumeradores.Ler_Item(Of S9_Ambiente.Enumerador.Financeiro.Tipos_De_Recebido_Pago, String)(Linha_Selecionada.Tipo_Recebido_Pago) = S9_Ambiente.Enumerador.Financeiro.Tipos_De_Recebido_Pago.Lancamento_de_Parcela Then
            'verifica se o filho tem mais de uma parcela
            Dim Tambem_Tem_Rateio As Integer = Me.Controlador.Retorna_Todas_Parcelas_Filhas(Linha_Selecionada.Ordem)
            ' Exactly one child installment opens the single-account link. A count of 0, or of 2
            ' or more, opens the multi-account screen instead.
            If Tambem_Tem_Rateio = 1 Then
                Dim Tela_Link_Parcela_Conta As New Tela_Link_Financeiro_Contas(Linha_Selecionada.Ordem, True)
                Exibir_Tela(Tela_Link_Parcela_Conta, Tela_Raiz, Tela_Em_Si, True, 200)
            Else
                Dim Tela_Link_Rateio As New Tela_Link_Varias_Contas(Linha_Selecionada.Ordem, Tela_Raiz, False)
                Exibir_Tela(Tela_Link_Rateio, Tela_Raiz, Tela_Em_Si, True, 200)
            End If


        ElseIf JaltaRio_Funcoes.Ex_Enumeradores.Ler_Item(Of S9_Ambiente.Enumerador.Financeiro.Tipos_De_Recebido_Pago, String)(Linha_Selecionada.Tipo_Recebido_Pago) = S9_Ambiente.Enumerador.Financeiro.Tipos_De_Recebido_Pago.Credito_de_Cliente Then

            'Exibe a conta de crédito de cliente relacionada
            Dim Tela_Link_Cliente As New Tela_Link_Credito_Cliente(Linha_Selecionada.Ordem, True, True)
            Exibir_Tela(Tela_Link_Cliente, Tela_Raiz, Tela_Em_Si, True, 200)

        ElseIf JaltaRio_Funcoes.Ex_Enumeradores.Ler_Item(Of S9_Ambiente.Enumerador.Financeiro.Tipos_De_Recebido_Pago, String)(Linha_Selecionada.Tipo_Recebido_Pago) = S9_Ambiente.Enumerador.Financeiro.Tipos_De_Recebido_Pago.Outros Then

            ' Rows of type Outros open a screen only when they belong to a renegotiation group.
            ' Other Outros rows, and any type not listed in this chain, do nothing.
            If Not Linha_Selecionada.Ordem_Renegociado_Agrupado Is Nothing Then
                Dim Tela_Link_Outros As New Tela_Link_Varias_Contas(Linha_Selecionada.Ordem, Tela_Raiz, False)
                Exibir_Tela(Tela_Link_Outros, Tela_Raiz, Tela_Em_Si, True, 200)
            End If

        End If
    End Sub

#End Region

End Class
